''' <summary>The About box: the program's title, version and copyright, as its assembly gives them.</summary>
Public Class AboutForm
    Inherits Form

    Public Sub New()
        Dim info = My.Application.Info
        Text = info.Title
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(320, 120)
        Dim label As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter,
            .Text = info.Title & vbCrLf & info.Version.ToString() & vbCrLf & info.Copyright}
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
        Controls.Add(label)
        Controls.Add(ok)
        AcceptButton = ok
    End Sub
End Class
