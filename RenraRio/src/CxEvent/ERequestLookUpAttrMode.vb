Namespace CxEvent

    Public Enum ERequestLookUpAttrMode
        ''' <summary>
        ''' Close is 0, the value an unset field takes.
        ''' </summary>
        Close
        Update
        Refresh
        ' The names the property panel's handler reads: clear it, reload its grid from XElems, refresh its names.
        Clear = Close
        DataGrid = Update
        Name = Refresh
    End Enum

End Namespace
