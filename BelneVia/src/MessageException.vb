''' <summary>
''' An error whose message is meant for the user (a missing step, a missing recognition), as
''' opposed to a fault of the program. CxExceptionUtil.CatchException tells the two apart.
''' </summary>
Public Class MessageException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
