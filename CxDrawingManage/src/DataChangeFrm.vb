''' <summary>
''' Edits one text (tbName). 确定 keeps the edit; 取消 or closing puts the text back as it was when
''' the window opened, so a caller that reads tbName afterwards gets the unchanged value.
''' </summary>
Public Class DataChangeFrm
    Inherits Form

    Friend WithEvents tbName As New TextBox
    Private WithEvents btnOK As New Button
    Private WithEvents btnCancel As New Button
    Private mOriginal As String = ""

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(260, 74)
        tbName.SetBounds(10, 10, 240, 21)
        btnOK.Text = "确定"
        btnOK.SetBounds(94, 40, 75, 26)
        btnCancel.Text = "取消"
        btnCancel.SetBounds(175, 40, 75, 26)
        Me.Controls.AddRange(New Control() {tbName, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
    End Sub

    Private Sub DataChangeFrm_Load(sender As Object, e As EventArgs) Handles Me.Load
        mOriginal = tbName.Text
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub DataChangeFrm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If Me.DialogResult <> DialogResult.OK Then tbName.Text = mOriginal
    End Sub
End Class
