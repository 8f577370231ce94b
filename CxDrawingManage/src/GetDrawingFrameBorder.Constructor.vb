Partial Public Class GetDrawingFrameBorder

    ''' <summary>
    ''' A frame search on cadObj for the drawing tree tvw, as a sub-command of the command running
    ''' (DrawingFrame); borderKind is what the caller
    ''' calls the frames (图纸边界, 图幅边界), which the search does not depend on.
    ''' </summary>
    Public Sub New(cadObj As AxMxDrawXLib.AxMxDrawX, tvw As TreeView, borderKind As String)
        MyBase.New(cadObj, GetPlanBorder.RunningCommand(), False)
        mxCadObj = cadObj
        tvwDrawingList = tvw
        ' The sheet sizes ReadXml reads in when the command runs.
        DrawingFrameSizeList = New List(Of DrawingFrame)
    End Sub
End Class
