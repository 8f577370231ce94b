' Fills two group boxes at load, one with a component-visibility control and one with a
' base-graphics visibility control, each docked to fill its box.
Namespace CxFmLib
Public Class LayerVisibleControl
    Private Sub LayerVisibleControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim ctrl As New ComponentVisibleControl
        ctrl.Dock = DockStyle.Fill
        gpCptVisible.Controls.Add(ctrl)
        Dim ctrl1 As New BaseGraphyVisibleControl
        ctrl1.Dock = DockStyle.Fill
        gpBaseGraphy.Controls.Add(ctrl1)
    End Sub
End Class
End Namespace
