''' <summary>
''' Mutable 2D point with X and Y coordinates plus an arbitrary attached Tag object.
''' </summary>
Public Class PointType
    Public X As Double
    Public Y As Double
    Public Tag As Object
    Public Sub New()
    End Sub
    Public Sub New(x As Double, y As Double, tag As Object)
        Me.X = x
        Me.Y = y
        Me.Tag = tag
    End Sub
End Class
