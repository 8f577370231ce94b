''' <summary>
''' 设置对象路径
''' </summary>
Public Class Init

    Public Sub New()

    End Sub
    ''' <summary>
    ''' 设置对象路径
    ''' </summary>
    Public Sub SetSysPath(ByVal Path As String)
        ' Stored on PubModule, so every caller sees the last path set.
        PubModule.sysPath = Path
    End Sub
End Class
