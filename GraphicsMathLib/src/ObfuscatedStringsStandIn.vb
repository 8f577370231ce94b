' Stand-in for the obfuscator's string decoder (class kgbOBx7BanbFa22Hp9 in namespace
' btFy13pd5uf4WC4h18), which the obfuscation tool injected and which is not in the sources.
' It decodes nothing: every call returns String.Empty.
Namespace Global.btFy13pd5uf4WC4h18
    Public NotInheritable Class kgbOBx7BanbFa22Hp9
        Private Sub New()
        End Sub

        Public Shared Function ol99ukmDA(ByVal index As Integer) As String
            Return String.Empty
        End Function
    End Class
End Namespace
