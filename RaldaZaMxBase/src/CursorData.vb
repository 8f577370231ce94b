''' <summary>
''' Cursor shape, with default lengths of 15 for cross and 5 for rectangle.
''' </summary>
Public Class CursorData
    Public Property CursorShape As ECursor
    Public Property CrossLen As Double = 15
    Public Property RectLen As Double = 5
End Class
