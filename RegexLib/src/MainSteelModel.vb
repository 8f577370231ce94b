''' <summary>
''' Holds a steel grade number with zone and level text, which default to 0 and empty.
''' </summary>
Public Class MainSteelModel
    Public Property Grade As Integer = 0
    Public Property Zone As String = ""
    Public Property Level As String = ""
End Class
