' Keys the callers name on classes of this part, kept apart from those classes' own files.

Partial Public Class XComponentParam
    ''' <summary>
    ''' Key of an instance's own top level (0 = the symbol's).
    ''' </summary>
    Public Const m_strTopLevel As String = XDbSymble.XConstKey.TopLevel
End Class

Namespace XDbInstance
    Partial Public Class XInstanceAxis
        ''' <summary>
        ''' Display name of the axis that marks a drawing's mirror line (AxisManager keeps it apart).
        ''' </summary>
        Public Const MiarrorLineTag As String = "MirrorLine"
    End Class
End Namespace
