' Wraps a docking panel and classifies it by its caption. Name exposes the caption, and each flag
' compares it with a fixed text, so a renamed caption changes both flags.
Imports DevExpress.XtraBars.Docking
Imports RenraRio
Imports RenraRio.DB
Public Class ActivityDockPanal

    Private pDockPanel As DockPanel
    Public Sub New(ByVal pan As DockPanel)
        pDockPanel = pan
    End Sub
    Public ReadOnly Property Name() As String
        Get
            Return pDockPanel.Text
        End Get
    End Property
    Public ReadOnly Property IsComponentList As Boolean
        Get
            Return pDockPanel.Text = "构建预览"
        End Get
    End Property

    Public ReadOnly Property IsCheckModel As Boolean
        Get
            Return pDockPanel.Text = "审图"
        End Get
    End Property
End Class
