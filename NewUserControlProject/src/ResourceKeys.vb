' Stands in for the hidden resource-key table the resource designers read their keys from (both of
' its lookups): it decodes nothing, so every key is empty and the lookups find no resource.
Friend NotInheritable Class ResourceKeys
    Friend NotInheritable Class KeyTable
        Friend Shared Function GetString(index As Integer) As String
            Return String.Empty
        End Function

        Friend Shared Function ol99ukmDA(index As Integer) As String
            Return String.Empty
        End Function
    End Class
End Class
