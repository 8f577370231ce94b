' Immutable event data carrying a caption and a description, each trimmed once in the constructor
' and exposed unchanged through read-only properties.
Namespace EventArg
Public Class MxSetProgressEventArgs
    Inherits EventArgs
    Private ReadOnly _caption As String = ""
    Private ReadOnly _description As String = ""
    Public ReadOnly Property Caption() As String
        Get
            Return _caption
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return _description
        End Get
    End Property
    ''' <summary>
    ''' Friend, so only code in this assembly can create it; passing Nothing for either argument
    ''' throws NullReferenceException at Trim.
    ''' </summary>
    Friend Sub New(ByVal caption As String, ByVal description As String)
        _caption = caption.Trim()
        _description = description.Trim()
    End Sub

End Class
End Namespace
