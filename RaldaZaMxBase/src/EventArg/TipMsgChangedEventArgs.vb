' Event data holding the new tip message text passed to the constructor, returned unchanged by
' NewTipMsg.
Namespace EventArg
Public Class TipMsgChangedEventArgs
    Inherits EventArgs
    Public ReadOnly Property NewTipMsg() As String
        Get
            Return _newTimpMsg
        End Get
    End Property
    Public Sub New(ByVal newTipMsg As String)
        _newTimpMsg = newTipMsg
    End Sub
    ''' <summary>
    ''' Assigned only in the constructor.
    ''' </summary>
    Private _newTimpMsg As String

End Class
End Namespace
