''' <summary>
''' Each button click opens a new, modeless Tip window with its default content, and the load
''' handler does nothing.
''' </summary>
Public Class Form1
    Private Sub BtnShowTip_Click(sender As Object, e As EventArgs) Handles btnShowTip.Click
        Dim tipWindow = New Tip
        tipWindow.Show()
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
