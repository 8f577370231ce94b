' Event data pairing a command number, fixed at construction and read back through CommandType,
' with a Cancel flag that handlers may set.
Namespace EventArg
Public Class CommandRunningEventArgs
    Inherits EventArgs

    Public Property Cancel As Boolean

    Public Sub New(commandId As Short)
        Me._commandId = commandId
    End Sub

    Public ReadOnly Property CommandType() As Short
        Get
            Return _commandId
        End Get
    End Property

    Private ReadOnly _commandId As Short
End Class
End Namespace
