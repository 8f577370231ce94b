''' <summary>
''' A question with three answers: the Yes button (yesText, or 是), the No button (noText, or 否)
''' and 取消. The answer is in result; closing the window otherwise counts as Cancel.
''' </summary>
Public Class SpliteMsgForm
    Inherits Form

    ''' <summary>Yes, No or Cancel.</summary>
    Public result As MsgBoxResult = MsgBoxResult.Cancel

    Private ReadOnly lblMessage As New Label
    Private WithEvents btnYes As New Button
    Private WithEvents btnNo As New Button
    Private WithEvents btnCancel As New Button

    Public Sub New(message As String, caption As String, yesText As String, noText As String, parentForm As Form)
        Me.Text = If(String.IsNullOrEmpty(caption), "提示", caption)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = If(parentForm Is Nothing, FormStartPosition.CenterScreen, FormStartPosition.CenterParent)
        Me.ClientSize = New Size(380, 120)
        lblMessage.Text = message
        lblMessage.SetBounds(12, 12, 356, 60)
        btnYes.Text = If(String.IsNullOrEmpty(yesText), "是", yesText)
        btnNo.Text = If(String.IsNullOrEmpty(noText), "否", noText)
        btnCancel.Text = "取消"
        ' The Yes button is as wide as its text needs.
        Dim yesWidth = Math.Max(75, TextRenderer.MeasureText(btnYes.Text, Me.Font).Width + 16)
        btnCancel.SetBounds(293, 84, 75, 26)
        btnNo.SetBounds(212, 84, 75, 26)
        btnYes.SetBounds(206 - yesWidth, 84, yesWidth, 26)
        Me.Controls.AddRange(New Control() {lblMessage, btnYes, btnNo, btnCancel})
        Me.AcceptButton = btnYes
        Me.CancelButton = btnCancel
    End Sub

    Private Sub btnYes_Click(sender As Object, e As EventArgs) Handles btnYes.Click
        result = MsgBoxResult.Yes
        Me.Close()
    End Sub

    Private Sub btnNo_Click(sender As Object, e As EventArgs) Handles btnNo.Click
        result = MsgBoxResult.No
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        result = MsgBoxResult.Cancel
        Me.Close()
    End Sub
End Class
