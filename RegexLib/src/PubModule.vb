''' <summary>
''' Shared state of the part: the folder that holds the rule file. Init.SetSysPath changes it; until
''' then it is the folder of this assembly, where the build puts the file.
''' </summary>
Public Module PubModule
    Public sysPath As String = IO.Path.GetDirectoryName(GetType(PubModule).Assembly.Location)
End Module
