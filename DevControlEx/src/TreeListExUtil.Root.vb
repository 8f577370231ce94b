Partial Public Class TreeListExUtil
    ''' <summary>
    ''' Caption of the root row that InitTreeList puts above the items; ticking it ticks them all
    ''' in a TreeListEx with IsOpenLinkStake.
    ''' </summary>
    Public Const RootValue As String = "全部"
End Class
