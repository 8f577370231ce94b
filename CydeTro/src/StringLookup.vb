' Stand-in for the program's string tables: Resources.StringLookup.GetString(id) and GetStringResByID(id)
' read encoded texts by number from tables that are not among the files. They decode nothing: every id
' gives an empty string.
Namespace Resources
    Friend NotInheritable Class StringLookup
        Private Sub New()
        End Sub

        Public Shared Function GetString(id As Integer) As String
            Return String.Empty
        End Function
    End Class
End Namespace

Friend Module StringResource
    ' The ids ToolFunc reads, named after their numbers.
    Public Const LngStrResID_8200 As Integer = 8200
    Public Const LngStrResID_8770 As Integer = 8770

    ''' <summary>The xdata application under which an exploded part keeps the id of its parent.</summary>
    Public Const EntityTreeParentArcX As String = "EntityTreeParentArcX"

    Public Function GetStringResByID(id As Integer) As String
        Return String.Empty
    End Function
End Module
