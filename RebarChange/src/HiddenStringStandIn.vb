' Stand-in for the obfuscator's second string decoder ra2wc6crpds(n), which the files call but which
' ships with none of them. It decodes nothing: every call gives an empty string.
Friend Module HiddenStringStandIn
    Friend Function ra2wc6crpds(n As Integer) As String
        Return String.Empty
    End Function
End Module
