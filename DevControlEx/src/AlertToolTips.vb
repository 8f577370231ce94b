Imports DevExpress.XtraBars.Alerter

''' <summary>
''' A short notice near the corner of the screen that closes by itself.
''' </summary>
Public Class AlertToolTips
    Public Shared Sub Start(owner As Form, caption As String, text As String)
        Dim alert As New AlertControl()
        alert.Show(owner, caption, text)
    End Sub
End Class
