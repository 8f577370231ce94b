' Stand-ins for the hidden-string tables the main window reads its texts through (DicKey and
' MxCad.MxFunLang.FmFuncLs). The keys are blanked and the table is not in the sources: these decode
' nothing and return String.Empty.

''' <summary>Named string table of frmFmMain; decodes nothing.</summary>
Friend Module HiddenStringTable
    Friend Function DicKey(ByVal key As String) As String
        Return String.Empty
    End Function
End Module

Namespace Global.MxCad
    ''' <summary>Numbered string table of the DWG publish command; decodes nothing.</summary>
    Friend NotInheritable Class MxFunLang
        Private Sub New()
        End Sub

        Friend Shared Function FmFuncLs(ByVal index As Integer) As String
            Return String.Empty
        End Function
    End Class
End Namespace
