''' <summary>
''' Carries a caught exception on, with an optional prefix to its message, and keeps the stack trace
''' of where it was first thrown.
''' </summary>
Public Class StackTraceException
    Inherits Exception

    Public Sub New(ByVal inner As Exception, Optional ByVal prefix As String = "")
        MyBase.New(prefix & inner.Message, inner)
    End Sub

    ''' <summary>
    ''' The trace of the original exception, then the one of this rethrow.
    ''' </summary>
    Public Overrides ReadOnly Property StackTrace As String
        Get
            Return InnerException.StackTrace & Environment.NewLine & MyBase.StackTrace
        End Get
    End Property
End Class
