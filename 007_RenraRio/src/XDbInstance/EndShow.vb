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
    End Enum

End Namespace
