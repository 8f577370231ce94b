Imports DevExpress.XtraWaitForm

''' <summary>
''' The wait window LoadingProgress shows: a caption and a description line.
''' </summary>
Public Class LoadingProgressForm
    Inherits WaitForm

    Private ReadOnly progressPanel1 As New ProgressPanel()

    Public Sub New()
        progressPanel1.Dock = DockStyle.Fill
        Controls.Add(progressPanel1)
        ClientSize = New Size(260, 66)
    End Sub

    Public Overrides Sub SetCaption(caption As String)
        MyBase.SetCaption(caption)
        progressPanel1.Caption = caption
    End Sub

    Public Overrides Sub SetDescription(description As String)
        MyBase.SetDescription(description)
        progressPanel1.Description = description
    End Sub
End Class
