''' <summary>
''' Lays out and fills the two progress windows: their rows top to bottom, then the time on the
''' left and the cancel button on the right.
''' </summary>
Friend Class ProgressFormLayout
    Private Const RowWidth As Integer = 360

    Friend Shared Sub Arrange(form As Form, rows As Control(), lblTime As Control, btnCancel As DevExpress.XtraEditors.SimpleButton)
        Dim y = 12
        For Each row In rows
            row.Location = New Point(12, y)
            row.Width = RowWidth
            If TypeOf row Is ProgressBar Then
                row.Height = 18
                CType(row, ProgressBar).Maximum = 100
            End If
            form.Controls.Add(row)
            y += row.Height + 6
        Next
        lblTime.Location = New Point(12, y + 8)
        form.Controls.Add(lblTime)
        btnCancel.Text = "取消"
        btnCancel.Size = New Size(75, 25)
        btnCancel.Location = New Point(12 + RowWidth - btnCancel.Width, y + 2)
        form.Controls.Add(btnCancel)
        form.ClientSize = New Size(RowWidth + 24, y + btnCancel.Height + 14)
    End Sub

    ''' <summary>Shows the text and the value, kept within 0 to 100.</summary>
    Friend Shared Sub Show(label As Control, bar As ProgressBar, text As String, value As Integer)
        label.Text = text
        bar.Value = Math.Max(bar.Minimum, Math.Min(bar.Maximum, value))
    End Sub
End Class
