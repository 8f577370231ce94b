''' <summary>
''' On load, builds a DrawingManage and a DrawingCatalogue, docks each to fill its own panel, and
''' exposes both through public fields that stay Nothing until Load has run.
''' </summary>
Public Class DrawingInfoControl
    Public pDrawingManage As DrawingManage
    Public pDrawingCatalogue As DrawingCatalogue
    Private Sub DrawingInfoControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        pDrawingManage = New DrawingManage
        pDrawingManage.Dock = DockStyle.Fill
        PanelControl1.Controls.Add(pDrawingManage)
        pDrawingCatalogue = New DrawingCatalogue
        pDrawingCatalogue.Dock = DockStyle.Fill
        PanelControl2.Controls.Add(pDrawingCatalogue)
    End Sub
End Class
