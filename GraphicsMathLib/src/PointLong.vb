''' <summary>A point with whole-number coordinates.</summary>
Public Structure PointLong
    Public X As Integer
    Public Y As Integer
End Structure
