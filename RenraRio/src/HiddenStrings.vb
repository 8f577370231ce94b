' Stand-ins for the obfuscator's string decoders this part calls (dbclassxxxx, Pub.CodeValue):
' the strings behind the numbers are hidden, and these decode nothing.

''' <summary>
''' Decoder of the hidden strings of the undo code; decodes nothing.
''' </summary>
Friend Module HiddenStrings
    Friend Function dbclassxxxx(ByVal n As Integer) As String
        Return String.Empty
    End Function
End Module

''' <summary>
''' Decoder of the hidden code values (the selection filter of LayerManager); decodes nothing.
''' </summary>
Friend NotInheritable Class Pub
    Friend Shared Function CodeValue(ByVal n As Integer) As String
        Return String.Empty
    End Function
End Class
