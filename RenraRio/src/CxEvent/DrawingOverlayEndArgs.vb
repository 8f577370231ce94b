' Carries a List(Of Long) of border IDs, held by reference from the constructor argument.
Namespace CxEvent

    Public Class DrawingOverlayEndArgs
        Inherits CxEventArgs
        Public Property ListBorderId As List(Of Long)

        Public Sub New(ByVal pListBorderId As List(Of Long))
            ListBorderId = pListBorderId
        End Sub

    End Class

End Namespace
