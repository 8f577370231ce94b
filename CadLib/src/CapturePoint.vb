''' <summary>
''' Holds screen and origin points with a layer ID; Equal copies only the points.
''' </summary>
Public Structure CapturePoint
    Dim ScreenPoint As Point
    Dim OriginPoint As Point
    Dim LayerID As Integer
    Sub [Equal](ByVal SPoint As CapturePoint)
        Me.ScreenPoint = SPoint.ScreenPoint
        Me.OriginPoint = SPoint.OriginPoint
    End Sub
End Structure
