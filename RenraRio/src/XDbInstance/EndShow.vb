Namespace XDbInstance

    ''' <summary>
    ''' 梁跨标注线端头类型
    ''' </summary>
    Public Enum EndShow
        ''' <summary>
        ''' Unnumbered, so Start is 0, the value an unset field holds.
        ''' </summary>
        Start
        [End]
        All
        None
        ' The names other parts give the same four values: one member set for every caller.
        ''' <summary>
        ''' Start: the bubble at the lower end of the (ordered) axis.
        ''' </summary>
        StartShow = Start
        Down = Start
        ''' <summary>
        ''' End: the bubble at the far end (right for a horizontal axis).
        ''' </summary>
        EndShow = [End]
        Over = [End]
        Right = [End]
        ''' <summary>
        ''' All: bubbles at both ends.
        ''' </summary>
        BothShow = All
        Both = All
        Show = All
        ''' <summary>
        ''' None: no bubble.
        ''' </summary>
        NotShow = None
        No = None
    End Enum

End Namespace
