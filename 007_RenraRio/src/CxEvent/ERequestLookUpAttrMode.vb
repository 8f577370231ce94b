Namespace CxEvent

    Public Enum ERequestLookUpAttrMode
        ''' <summary>
        ''' Close is 0, the value an unset field takes.
        ''' </summary>
        Close
        Update
        Refresh
    End Enum

End Namespace
