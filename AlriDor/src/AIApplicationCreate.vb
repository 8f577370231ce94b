''' <summary>
''' Constructs an AIApplication and returns it, or returns Nothing when its DbM is still Nothing
''' after construction.
''' </summary>
Public Class AIApplicationCreate
    Public Shared Function Create(sysPath As String, projectSrcPath As String, projectName As String) As AIApplication
        Dim o As AIApplication = New AIApplication(sysPath, projectSrcPath, projectName)
        If o.DbM Is Nothing Then Return Nothing
        Return o

    End Function
End Class
