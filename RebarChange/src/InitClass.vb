''' <summary>
''' Points this project's PubModule at GraphicsMathLib's CAD object and stores the system path.
''' </summary>
Public Class InitClass
    Public Shared Sub Init(sysPath As String, projectPath As String, projectName As String)
        PubModule.CadObj = GraphicsMathLib.PubModule.CadObj
        PubModule.SysPath = sysPath
    End Sub
End Class
