Imports MxDrawXLib
Imports RaldaZa.MxBase.MxGraphic

''' <summary>
''' Fill find: lists the hatches of the drawing whose pattern name holds the find text (any case),
''' with their layer; choosing one selects it and brings it into view.
''' </summary>
Public Class FillSearchFrm
    Inherits BelneVia.Command.ExcuteFormCmdBase

    Private MxCadObj As AxMxDrawXLib.AxMxDrawX
    '列表中各行对应的填充
    Private ReadOnly lisHatches As New List(Of MxDrawHatch)

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Function Executing(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal ParamArray inargs() As Object) As Boolean
        MxCadObj = pCadObj
        Me.Show(PubModule.AppUiManager.MainForm)
        Return True
    End Function

    Public Overrides Function GetName() As String
        Return "字符处理.填充查找"
    End Function

    Private Sub btnFind_Click(sender As Object, e As EventArgs) Handles btnFind.Click
        If txtFindText.Text = "" Then
            MessageBox.Show(Me, "查找内容不能为空,请输入查找内容", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        MxCadObj.MakeCurrentOcx()
        lisHatches.Clear()
        lstFill.Items.Clear()
        For Each entity As MxDrawEntity In GraphicFilter.GetAllEntity("", "HATCH", True)
            Dim hatch As MxDrawHatch = CType(entity, MxDrawHatch)
            If hatch.PatternName.IndexOf(txtFindText.Text, StringComparison.OrdinalIgnoreCase) < 0 Then Continue For
            lisHatches.Add(hatch)
            lstFill.Items.Add(hatch.PatternName & "  [" & hatch.Layer & "]")
        Next
        If lisHatches.Count = 0 Then
            MessageBox.Show(Me, "未找到匹配的填充", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub lstFill_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstFill.SelectedIndexChanged
        If lstFill.SelectedIndex < 0 Then Return
        Dim hatch = lisHatches(lstFill.SelectedIndex)
        MxCadObj.ClearCurrentSelect()
        MxCadObj.AddCurrentSelect(hatch.ObjectID, True, False)
        MxCadObj.PutEntityInView(hatch.ObjectID, 80)
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub FillSearchFrm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        PubModule.AppUiManager.GuidanceTool.SetInfo("填充查找")
    End Sub

    Private Sub FillSearchFrm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        PubModule.AppUiManager.GuidanceTool.SetInfo("就绪")
    End Sub
End Class
