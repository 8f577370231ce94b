''' <summary>Operations of the drawing tree on the frames a segmentation found.</summary>
Public Module TreeOperation

    ''' <summary>
    ''' Adds the frames as borders (drawing regions) of the drawing tree node: a drawing at level 1,
    ''' or, at level 0, the drawing open in the CAD control. Frames whose names repeat among them are
    ''' reported instead and then none is added; count is how many frames bear a repeated name, so 0
    ''' means they were added. A name already used by another border is made unique as the border is
    ''' added (CxDrawingManageDb). Without a node nothing is added.
    ''' </summary>
    Public Sub ExcludeSameName(frames As List(Of DrawingType), node As TreeNode, ByRef count As Integer)
        count = 0
        If frames Is Nothing OrElse frames.Count = 0 Then Return

        Dim repeated = frames.GroupBy(Function(f) If(f.DrawingName, "").Trim()).Where(Function(g) g.Count() > 1).ToList()
        If repeated.Count > 0 Then
            count = repeated.Sum(Function(g) g.Count())
            MsgBox("以下图纸名称重复，请修改后再继续：" & vbCrLf & String.Join(vbCrLf, repeated.Select(Function(g) g.Key)), MsgBoxStyle.OkOnly, "提示")
            Return
        End If
        If node Is Nothing Then Return

        Dim drawingName As String = ""
        If node.Level = 0 Then drawingName = IO.Path.GetFileNameWithoutExtension(projDBManage.DrawingCadObj.GetFileName())
        For Each frame In frames
            If node.Level = 0 Then
                pCxDrawingManageDb.newAddDrawingBorderNode(CInt(node.Name), frame.DrawingName.Trim(), frame.Keyvalue, If(frame.FloorNum, ""), If(frame.GouJian, ""), node.Level, drawingName)
            Else
                pCxDrawingManageDb.newAddDrawingBorderNode(CInt(node.Name), frame.DrawingName.Trim(), frame.Keyvalue, If(frame.FloorNum, ""), If(frame.GouJian, ""), node.Level)
            End If
        Next
        pCxDrawingManageDb.loadTreeList(True)
    End Sub
End Module
