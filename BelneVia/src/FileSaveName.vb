''' <summary>
''' String keys that name saved items: the drawing and modeling manager entries, plus the project,
''' default project and rebar XML.
''' </summary>
Public Class FileSaveName
    Public Const DrawingManagerMxg As String = "DrawingManagerMxg"
    Public Const ModeManagerMxg As String = "ModeManagerMxg"
    Public Const ProjectXml As String = "projectXml"
    Public Const ProjectDefaultXml As String = "ProjectDefaultXml"
    Public Const RebarXml As String = "RebarXml"
End Class
