''' <summary>
''' Holds four public string fields, each starting empty rather than Nothing.
''' </summary>
Public Class TypeRuleData

    Public Num As String = ""
    Public ElemName As String = ""
    Public KeyWords As String = ""
    Public ID As String = ""

End Class
