''' <summary>
''' Holds a single flag, IsCallMirror, which starts as True.
''' </summary>
Public Class TestParam
    Public Sub New()

    End Sub
    Public Property IsCallMirror As Boolean = True
End Class
