' Draws a column's rebar in the embedded drawing control and clears it again. Draw positions the
' rebar at the minimum point of the column's edge geometry before drawing. ClearData drops that
' rebar and erases every entity.
Imports RenraRio.XDbSymble
Imports RaldaZa.MxBase.MxCadSystemVar
Imports MxDrawXLib
Imports RaldaZa.MxBase.MxGraphic.GraphicFilter
Imports BelneVia.Command

Partial Public Class RebarEdit
    Inherits System.Windows.Forms.UserControl

    Private Sub RebarEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        BarZj.Visible = False
        BarGj.Visible = False

        SetBlnSysVar(AxMxDrawX1, MxblnSysVarName.MXSYSVAR_ShowAllLinePoint, True)

        icmd = ExcuteCmdManager.GetRuningExcute("撤销构件修改命令")

    End Sub

    Public Sub Draw()
        ' With no selected column, nothing is drawn and the view is left as it was.
        If Me.currXSymbleColunm Is Nothing Then Exit Sub
        currColumnRebar = currXSymbleColunm.ColumnRebar
        If Not currColumnRebar Is Nothing Then
            mEageLineClass.Init(currXSymbleColunm.GetGeometry)
            ' The rebar origin follows the minimum point that Init just computed, so Init must run
            ' first.
            currColumnRebar.X = mEageLineClass.mMinPt.X
            currColumnRebar.Y = mEageLineClass.mMinPt.Y
            Dim BulkSampleCustom As New BulkSampleCustom
            BulkSampleCustom.Draw(AxMxDrawX1, mEageLineClass.mEageLine, currColumnRebar)
        End If
        ' The view is refreshed even when the column has no rebar.
        PutOnView()
        BarZj.Visible = False
        BarGj.Visible = False
    End Sub

    Sub ClearData()
        currColumnRebar = Nothing
        ' Makes this control current before the entity query, so the erase acts on this drawing.
        AxMxDrawX1.MakeCurrentOcx()
        Dim lstEntity() As MxDrawEntity = GetAllEntity("", Nothing, False)
        ' When the query returns Nothing, the display is not refreshed.
        If lstEntity Is Nothing Then Exit Sub

        For Each MxEnt As MxDrawEntity In lstEntity
            MxEnt.Erase()
        Next
        AxMxDrawX1.UpdateDisplay()
    End Sub

End Class
