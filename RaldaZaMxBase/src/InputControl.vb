''' <summary>
''' One shared Boolean, isShowDialog, starting False and visible to all code.
''' </summary>
Public Class InputControl
    Public Shared isShowDialog As Boolean = False
End Class
