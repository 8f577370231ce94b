' Event data for frame segmentation: IsSuc defaults to True, and DrawingPtDic, mapping MxDrawPoint
' keys to MxDrawPoint values, ends up referencing the caller's dictionary.
Imports MxDrawXLib

Namespace CxEvent

    Public Class DrawingFrameSegmentationArgs
        Inherits CxEventArgs

        Public Property IsSuc As Boolean = True
        Public DrawingPtDic As Dictionary(Of MxDrawPoint, MxDrawPoint)

        Public Sub New(pDrawingPtDic As Dictionary(Of MxDrawPoint, MxDrawPoint))
            DrawingPtDic = New Dictionary(Of MxDrawPoint, MxDrawPoint)
            DrawingPtDic = pDrawingPtDic
        End Sub
    End Class

End Namespace
