' A small dialog with two buttons: SimpleButton1 closes it with OK and SimpleButton2 closes it
' with No. On load it sets its label text and shows or hides the second row according to
' isZjOrGjOrAll, so the caller must set that field before showing the form.
Imports System.Windows.Forms
Imports DevExpress.XtraEditors.Repository

Public Class DataModifyFrm

    ''' <summary>
    ''' Values 0 and 1 show one row with different label text, and 2 shows both rows. Any other
    ''' value keeps the designer layout.
    ''' </summary>
    Public isZjOrGjOrAll As Integer = 0
    Private Sub SimpleButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton1.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
    Private Sub SimpleButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton2.Click
        ' The dialog returns No rather than Cancel, so callers should test for OK.
        Me.DialogResult = DialogResult.No
        Me.Close()
    End Sub


    Private Sub DataModifyFrm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If isZjOrGjOrAll = 0 Then
            Label1.Text = "直径:"
            Label2.Visible = False
            CbH.Visible = False
            Me.Size = New Size(271, 126 + 6)
        ElseIf isZjOrGjOrAll = 1 Then
            Label1.Text = "根径:"
            Label2.Visible = False
            CbH.Visible = False
            Me.Size = New Size(271, 126 + 6)
        ElseIf isZjOrGjOrAll = 2 Then
            Label1.Text = "直径:"
            Label2.Text = "根径:"
            Label2.Visible = True
            CbH.Visible = True
            ' The form is 36 pixels taller to fit the Label2/CbH row.
            Me.Size = New Size(271, 126 + 36 + 6)
        End If
    End Sub
End Class
