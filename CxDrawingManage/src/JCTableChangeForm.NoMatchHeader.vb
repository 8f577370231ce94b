Partial Public Class JCTableChangeForm

    ''' <summary>The header of a column no field is mapped to (as in the other table forms).</summary>
    Private Const NOMATCH As String = "未匹配"
End Class
