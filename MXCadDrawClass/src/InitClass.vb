''' <summary>
''' Start-up of the drawing libraries when a project is opened.
''' </summary>
Public Class InitClass
    ''' <summary>
    ''' Reads the system settings beside the program (sysPath, ending with a separator, holds Sys\):
    ''' CadLib's system and area configuration.
    ''' </summary>
    Public Sub InitAiFm(ByVal sysPath As String)
        Dim cadInit As New CadLib.InitClass
        cadInit.Init(sysPath)
    End Sub
End Class
