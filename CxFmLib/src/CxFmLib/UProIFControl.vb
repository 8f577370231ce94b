' A property panel that previews the current symbol's outline on four rotation buttons and applies
' the chosen angle and mirror flag. Each button keeps its angle in Tag, paints that angle through
' GetTranform and then GetDrawPoints, and on click either passes the angle to DrawPointCpt (symbol
' mode) or applies it to every currently selected entity. The angle editor checks its input and
' combines the offset with each button's base angle. InitUI and the paint handler read mSy, so
' RefreshData must set it before the control loads or paints.
Imports MxDrawXLib
Imports RenraRio
Imports System.Windows.Forms
Imports RenraRio.XDbSymble
Imports BelneVia.Sort


Namespace CxFmLib
Public Class UProIFControl
    Implements QuickUpdata.IUpdataProperty


    ''' <summary>
    ''' Symbol whose geometry is previewed, set by RefreshData.
    ''' </summary>
    Private mSy As XSymbleIndependentFoundation
    Private listSy As List(Of XSymble)
    ''' <summary>
    ''' True makes button clicks go to DrawPointCpt instead of changing the selected entities.
    ''' </summary>
    Private mIsSymble As Boolean
    Private mIsSetting As Boolean
    Sub New()
        InitializeComponent()
    End Sub
    Private Sub UpdataPropertyForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Call InitUI()
    End Sub
    Private Sub InitUI()
        If mIsSymble = True Then
        Else
            ' Only outside symbol mode: symbols of the same component type and floor, sorted by
            ' "InsertPt".
            listSy = PubModule.m_DbM.MxDraw.GetXSymbleOfType(mSy.ComponentType, mSy.FloorNum)
            listSy = SortObjClass.SortObject(listSy, "InsertPt")
        End If

        Call RefreshName()
        Call Refresh()

    End Sub
    Private Sub RefreshName()
        mIsSetting = True

        mIsSetting = False
    End Sub
    ''' <summary>
    ''' Works on a clone of the symbol geometry. When mirroring is checked, it flips across the
    ''' vertical line through the bounding-box centre (the extend point lies at PI/2). It then
    ''' rotates about that centre by the angle in degrees, skipping rotation for zero.
    ''' </summary>
    Private Function GetTranform(ratetion As Double) As MxDrawPolyline
        Dim pl As MxDrawPolyline = mSy.GetGeometry
        Dim newPl As MxDrawPolyline = pl.Clone
        Dim minPt As MxDrawPoint = New MxDrawPoint, maxPt As MxDrawPoint = New MxDrawPoint
        newPl.GetBoundingBox(minPt, maxPt)
        Dim centerPt As MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetCenterPoint(minPt, maxPt)
        If Me.ceditIsMirror.Checked = True Then
            Dim mirrorPt As MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetExtendPoint(centerPt, Math.PI / 2, 1000)
            newPl.Mirror(centerPt, mirrorPt)
        End If
        If ratetion <> 0.0 Then newPl.Rotate(centerPt, RaldaZa.MxBase.MxMath.GeometryMath.AngleToRadian(ratetion))
        Return newPl
    End Function

    ''' <summary>
    ''' Fits the polyline into button pixels and changes inPl in place, so each paint needs a fresh
    ''' polyline from GetTranform. Example: a 40×20 outline on a 30-pixel-high button gives rate
    ''' (30−10)/40 = 0.5.
    ''' </summary>
    Private Function GetDrawPoints(inPl As MxDrawPolyline, width As Double, height As Double) As Point()
        Dim minPt As MxDrawPoint = New MxDrawPoint, maxPt As MxDrawPoint = New MxDrawPoint
        inPl.GetBoundingBox(minPt, maxPt)
        Dim h As Double = maxPt.y - minPt.y
        Dim w As Double = maxPt.x - minPt.x

        ' Scaling by the larger side keeps the aspect ratio and fits both dimensions.
        If h < w Then
            h = w
        End If

        Dim rate As Double = height - 10
        rate = rate / h
        Dim centerPt As MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetCenterPoint(minPt, maxPt)

        ' Flips across the horizontal axis, because screen y grows downward while drawing y grows
        ' upward.
        Dim mirrorPt As MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetExtendPoint(centerPt, 0, 1000)
        inPl.Mirror(centerPt, mirrorPt)

        inPl.ScaleEntity(centerPt, rate)

        Dim toPt As MxDrawPoint = New MxDrawPoint
        toPt.x = width / 2
        toPt.y = height / 2
        inPl.Move(centerPt, toPt)

        ' One extra slot repeats the first vertex so the outline closes.
        Dim p(inPl.NumVerts) As Point
        For i As Integer = 0 To inPl.NumVerts - 1
            Dim d As MxDrawPoint = inPl.GetPointAt(i)
            p(i) = New Point(CInt(d.x), CInt(d.y))
        Next
        p(inPl.NumVerts) = p(0)
        Return p
    End Function
    Private Sub SimpleButton2_Paint(sender As Object, e As Windows.Forms.PaintEventArgs) Handles btnRotate0.Paint, btnRotate90.Paint, btnRotate180.Paint, btnRotate270.Paint
        Dim btn As DevExpress.XtraEditors.SimpleButton = sender
        ' Tag holds the angle assigned in AngleEdit_EditValueChanged.
        Dim ang As Double = CInt(btn.Tag)
        Dim drawPt() As Point = GetDrawPoints(GetTranform(ang), btn.Width, btn.Height)
        Using p As New Pen(Color.Black)
            e.Graphics.DrawPolygon(p, drawPt)
        End Using
    End Sub

    ''' <summary>
    ''' Mirroring changes every preview, so all four buttons repaint.
    ''' </summary>
    Private Sub CheckEdit1_CheckedChanged(sender As Object, e As EventArgs) Handles ceditIsMirror.CheckedChanged
        Me.btnRotate90.Refresh()
        Me.btnRotate270.Refresh()
        Me.btnRotate0.Refresh()
        Me.btnRotate180.Refresh()
    End Sub
    Private Sub btnRotate0_Click(sender As Object, e As EventArgs) Handles btnRotate0.Click, btnRotate90.Click, btnRotate180.Click, btnRotate270.Click
        Dim ang As Integer = CType(sender, DevExpress.XtraEditors.SimpleButton).Tag
        If mIsSymble = True Then
            GeneralDrawingMethod.DrawPointCpt(Me.ceditIsMirror.Checked, ang, 2)
        Else
            Call SetEntityTransfrom(ang)
        End If
    End Sub
    ''' <summary>
    ''' Returns early on an empty selection. It clears the selection and re-adds each entity after
    ''' setting its parameters, so the same entities stay selected. If any entity reports a repair,
    ''' one event is raised, built from the first entity's symbol.
    ''' </summary>
    Private Sub SetEntityTransfrom(ang As Double)
        Dim m_selectss = New MxDrawSelectionSet
        m_selectss.CurrentSelect(Nothing)
        If m_selectss.Count = 0 Then Return
        PubModule.m_DbM.CptCadObj.ClearCurrentSelect()
        Dim bRe As Boolean = False
        For i As Integer = 0 To m_selectss.Count - 1 Step 1
            Dim ent As MxDrawCustomEntity = m_selectss.Item(i)
            XComponentParam.SetPointComponentParam(ent, ang, Me.ceditIsMirror.Checked)
            If UpdataPropertyControl.SetRepairError(ent) = True Then bRe = True
            PubModule.m_DbM.AddCurrentSelect(ent.ObjectID)
        Next
        If bRe = True Then
            Dim ent As MxDrawCustomEntity = m_selectss.Item(0)

            Dim arg As New CxEvent.UpdataErrorEndArgs(PubModule.m_DbM.MxDraw.GetXSymbleByInsId(ent.ObjectID))
            PubModule.m_DbM.RaiseUpdataErrorEnd(Me, arg)
        End If

        PubModule.m_DbM.CptCadObj.UpdateDisplay()
    End Sub

    ''' <summary>
    ''' Empty text forces "0". Other input must be numeric and, after Integer conversion, lie
    ''' between 0 and 360 inclusive; otherwise a message is shown and the change is cancelled.
    ''' </summary>
    Private Sub TextEdit2_EditValueChanging(sender As Object, e As DevExpress.XtraEditors.Controls.ChangingEventArgs) Handles AngleEdit.EditValueChanging
        If AngleEdit.Text = "" Then
            e.NewValue = "0"
            Return
        End If
        If IsNumeric(e.NewValue) = False Then
            MsgBox("请输入数字！", , "提示")
            e.Cancel = True
        Else
            Dim ang As Integer = e.NewValue
            If ang < 0 OrElse ang > 360 Then
                MsgBox("请输入0~360的角度！", , "提示")
                e.Cancel = True
                Return
            End If
            e.NewValue = ang
        End If
    End Sub

    ''' <summary>
    ''' Each button's base angle (0, 90, 180, 270) is combined with the offset through AddAngle.
    ''' Refresh then repaints the previews with the new Tags.
    ''' </summary>
    Private Sub AngleEdit_EditValueChanged(sender As Object, e As EventArgs) Handles AngleEdit.EditValueChanged
        Dim ang As Double
        ang = CInt(AngleEdit.Text)
        Me.btnRotate0.Tag = RaldaZa.MxBase.MxMath.GeometryMath.AddAngle(0, ang)
        Me.btnRotate90.Tag = RaldaZa.MxBase.MxMath.GeometryMath.AddAngle(90, ang)
        Me.btnRotate180.Tag = RaldaZa.MxBase.MxMath.GeometryMath.AddAngle(180, ang)
        Me.btnRotate270.Tag = RaldaZa.MxBase.MxMath.GeometryMath.AddAngle(270, ang)
        Call Refresh()

    End Sub
    Public Function GetComponentType() As String Implements QuickUpdata.IUpdataProperty.GetComponentType
        Return "基础形状"
    End Function

    ''' <summary>
    ''' Interface entry point that supplies the symbol and mode, then rebuilds the UI.
    ''' </summary>
    Private Sub RefreshData(sy As XSymble, isXSymble As Boolean) Implements QuickUpdata.IUpdataProperty.RefreshData
        mSy = sy
        mIsSymble = isXSymble
        Call InitUI()
    End Sub
End Class
End Namespace
