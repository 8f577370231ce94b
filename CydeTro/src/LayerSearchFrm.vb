Imports MxDrawXLib
Imports RaldaZa.MxBase.MxGraphic

''' <summary>
''' Layer find: lists the layers of the drawing whose names hold the find text (any case), each with
''' the number of entities on it; choosing one selects those entities and zooms to them.
''' </summary>
Public Class LayerSearchFrm
    Inherits BelneVia.Command.ExcuteFormCmdBase

    Private MxCadObj As AxMxDrawXLib.AxMxDrawX
    '列表中各行对应的图层名
    Private ReadOnly lisLayerNames As New List(Of String)

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Function Executing(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal ParamArray inargs() As Object) As Boolean
        MxCadObj = pCadObj
        Me.Show(PubModule.AppUiManager.MainForm)
        Return True
    End Function

    Public Overrides Function GetName() As String
        Return "字符处理.图层查找"
    End Function

    Private Sub btnFind_Click(sender As Object, e As EventArgs) Handles btnFind.Click
        If txtFindText.Text = "" Then
            MessageBox.Show(Me, "查找内容不能为空,请输入查找内容", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        MxCadObj.MakeCurrentOcx()
        lisLayerNames.Clear()
        lstLayer.Items.Clear()
        Dim iterator As MxDrawLayerTableIterator = MxCadObj.GetDatabase().GetLayerTable().NewIterator()
        Do While Not iterator.Done
            Dim layerName As String = iterator.GetRecord().Name
            If layerName.IndexOf(txtFindText.Text, StringComparison.OrdinalIgnoreCase) >= 0 Then
                lisLayerNames.Add(layerName)
                lstLayer.Items.Add(layerName & " (" & GraphicFilter.GetAllEntity(layerName, Nothing, False).Length & ")")
            End If
            iterator.Step(True, True)
        Loop
        Marshal.ReleaseComObject(iterator)
        If lisLayerNames.Count = 0 Then
            MessageBox.Show(Me, "未找到匹配的图层", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub lstLayer_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstLayer.SelectedIndexChanged
        If lstLayer.SelectedIndex < 0 Then Return
        MxCadObj.MakeCurrentOcx()
        MxCadObj.ClearCurrentSelect()
        Dim entities = GraphicFilter.GetAllEntity(lisLayerNames(lstLayer.SelectedIndex), Nothing, False)
        If entities.Length = 0 Then Return
        Dim minPt As MxDrawPoint = Nothing
        Dim maxPt As MxDrawPoint = Nothing
        For Each entity In entities
            MxCadObj.AddCurrentSelect(entity.ObjectID, True, False)
            Dim pt1 As New MxDrawPoint
            Dim pt2 As New MxDrawPoint
            entity.GetBoundingBox(pt1, pt2)
            If minPt Is Nothing Then
                minPt = pt1
                maxPt = pt2
            Else
                minPt.x = Math.Min(minPt.x, pt1.x)
                minPt.y = Math.Min(minPt.y, pt1.y)
                maxPt.x = Math.Max(maxPt.x, pt2.x)
                maxPt.y = Math.Max(maxPt.y, pt2.y)
            End If
        Next
        MxCadObj.ZoomWindow(minPt.x, minPt.y, maxPt.x, maxPt.y)
        MxCadObj.UpdateDisplay()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub LayerSearchFrm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        PubModule.AppUiManager.GuidanceTool.SetInfo("图层查找")
    End Sub

    Private Sub LayerSearchFrm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        PubModule.AppUiManager.GuidanceTool.SetInfo("就绪")
    End Sub
End Class
