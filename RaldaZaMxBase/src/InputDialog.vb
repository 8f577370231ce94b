''' <summary>
''' Declares an empty class that holds no members or behavior.
''' </summary>
Public Class InputDialog

End Class
