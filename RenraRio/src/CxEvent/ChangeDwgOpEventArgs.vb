' Event data that adds no members to what CxEventArgs provides.
Namespace CxEvent

    Public Class ChangeDwgOpEventArgs
        Inherits CxEventArgs

    End Class

End Namespace
