' Stand-ins for the string tables and decoders of hidden strings that 008's files call (numbered
' string tables, the obfuscator's decoders and its protection runtime). The strings behind the
' numbers are hidden: these decode nothing and return String.Empty.

Namespace CxFmLib
    ''' <summary>Numbered string table (GeneralDrawingMethod); decodes nothing.</summary>
    Friend NotInheritable Class Language
        Public Shared Function GetString(ByVal index As Integer) As String
            Return String.Empty
        End Function
    End Class

    ''' <summary>Numbered string table (BaseBeam, RecoBeamRebar); decodes nothing.</summary>
    Friend NotInheritable Class BaseText
        Public Shared Function GetTextById(ByVal index As Integer) As String
            Return String.Empty
        End Function
    End Class

    ''' <summary>Named string table (AiRecoCoreWall); holds no text.</summary>
    Friend NotInheritable Class LANG
        Public Shared ReadOnly Property AiRecoCoreWall_001 As String = String.Empty
        Public Shared ReadOnly Property AiRecoCoreWall_002 As String = String.Empty
        Public Shared ReadOnly Property AiRecoCoreWall_003 As String = String.Empty
        Public Shared ReadOnly Property AiRecoCoreWall_004 As String = String.Empty
        Public Shared ReadOnly Property AiReducededParam_002 As String = String.Empty
        Public Shared ReadOnly Property AiReducededParam_011 As String = String.Empty
    End Class
End Namespace

Namespace BelneVia.Geometry
    ''' <summary>Numbered string table the recognisers read as Geometry.CxLanguage; decodes nothing.</summary>
    Friend NotInheritable Class CxLanguage
        Public Shared Function GetLanguage(ByVal index As Integer) As String
            Return String.Empty
        End Function

        Public Shared Function GetStructureColumn() As String
            Return String.Empty
        End Function
    End Class
End Namespace

Namespace ObfuscatedStrings
    ''' <summary>The obfuscator's string decoder (UpdataPropertyControl); decodes nothing.</summary>
    Friend NotInheritable Class Decoder
        Public Shared Function GetString(ByVal index As Integer) As String
            Return String.Empty
        End Function
    End Class
End Namespace

Namespace ProtectionRuntime
    ''' <summary>The obfuscator's runtime start-up call; there is no protected code to start.</summary>
    Friend NotInheritable Class Bootstrap
        Public Shared Sub Start()
        End Sub
    End Class

    ''' <summary>The obfuscator's loader start-up call; there is nothing to load.</summary>
    Friend NotInheritable Class Loader
        Public Shared Sub Start()
        End Sub
    End Class
End Namespace

Namespace RaldaZa
    ''' <summary>The obfuscator's string decoder (CustomRebarFun.RefreshZzFun); decodes nothing.</summary>
    Friend NotInheritable Class Main
        Public Shared Function GetString(ByVal index As Integer) As String
            Return String.Empty
        End Function
    End Class
End Namespace
