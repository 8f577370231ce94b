''' <summary>
''' Logs by showing each message in a modal message box.
''' </summary>
Public Class SysLog
    Public Sub Log(ByVal LogInfo As String)
        MsgBox(LogInfo)
    End Sub
End Class
