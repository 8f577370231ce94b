''' <summary>
''' A small window that shows a long drawing job is running: StartProgress opens it with a title,
''' SetProgress shows a step and how many items it has, EndProgress closes it.
''' </summary>
Public Class FormProgress
    Inherits Form

    Private ReadOnly lblInfo As New Label
    Private ReadOnly barProgress As New ProgressBar

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ShowInTaskbar = False
        Me.ControlBox = False
        Me.TopMost = True
        Me.ClientSize = New Size(300, 64)
        lblInfo.SetBounds(10, 8, 280, 18)
        barProgress.SetBounds(10, 32, 280, 20)
        barProgress.Style = ProgressBarStyle.Marquee
        Me.Controls.Add(lblInfo)
        Me.Controls.Add(barProgress)
    End Sub

    Public Sub StartProgress(title As String)
        Me.Text = title
        lblInfo.Text = title
        If Not Me.Visible Then Me.Show()
        Application.DoEvents()
    End Sub

    Public Sub SetProgress(info As String, count As Integer)
        lblInfo.Text = info & " (" & count & ")"
        Application.DoEvents()
    End Sub

    Public Sub EndProgress()
        Me.Close()
    End Sub
End Class
