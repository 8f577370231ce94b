' Carries the handle strings of deleted XSymble objects in the public ListHandle field.
Namespace CxEvent
    Public Class XSymbleDeleteEventArgs
        Inherits CxEventArgs
        Public ListHandle As List(Of String)

        Public Sub New(listHandle As List(Of String))
            Me.ListHandle = listHandle
        End Sub
    End Class

End Namespace
