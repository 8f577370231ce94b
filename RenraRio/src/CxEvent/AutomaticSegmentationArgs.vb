' Event data whose only member, IsSuc, defaults to True unless set.
Namespace CxEvent
    Public Class AutomaticSegmentationArgs
        Inherits CxEventArgs
        Public Property IsSuc As Boolean = True
    End Class

End Namespace
