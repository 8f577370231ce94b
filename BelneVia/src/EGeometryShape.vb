''' <summary>
''' An empty class with no members; it only declares the type.
''' </summary>
Public Class EGeometryShape

End Class
