Imports MxDrawXLib
Imports CxFmLib

' The slope arrow dialog (GradientArrow), applied to the axis y = 0 with no panel picked.
Public Class WallEditTests

    ' The edge elevation box accepts a value with the unit m, as its own message suggests
    ' ("15.000m"); applying a signed one runs to the end and closes the dialog.
    <Fact>
    Public Sub GradientArrow_EdgeElevationInMetres_IsAccepted()
        Dim app = RebarTextTests.OpenSession("G")
        Try
            app.DbM.FloorManager = New RenraRio.FloorManager(New List(Of RenraRio.FloorLevel))
            app.DbM.FloorManager.AddFloor(1, 3000, 1)
            app.UiM.ActivityFloorNode.SetActivityFloor(app.DbM.FloorManager.GetFloorLevel(1))
            Dim axis As New MxDrawLine
            axis.StartPoint = New MxDrawPoint
            axis.EndPoint = New MxDrawPoint With {.x = 4000}
            GradientArrowParent.TiltAxis = axis
            Using form As New GradientArrow()
                form.Show()
                form.Controls.Find("SlopeFactorComboBoxEdit", True)(0).Text = "0.05"
                form.Controls.Find("EdgeElevationComboBoxEdit", True)(0).Text = "-0.500m"
                CType(form.Controls.Find("SimpleButton2", True)(0), System.Windows.Forms.Button).PerformClick()
                Assert.False(form.Visible)
            End Using
            Assert.Null(GradientArrowParent.TiltAxis)
        Finally
            app.DbM.CloseAll()
        End Try
    End Sub
End Class
