''' <summary>
''' The two-character prefixes that mark a count item (ComponentMath.IsSameCountItem). Their text is
''' in no file of the project, so none is made up here: they are empty and match no prefix.
''' </summary>
Public NotInheritable Class ComponentChar
    Public Const frontCountType1 As String = ""
    Public Const frontCountType2 As String = ""
    Public Const frontCountType3 As String = ""
End Class
