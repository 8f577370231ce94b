Imports MxDrawXLib
Imports CxFmLib

' The three-point tilt reads the elevation of each picked point from the level labels around it.
Public Class ThreePointTiltTests

    Private Shared Function P(x As Double, y As Double) As MxDrawPoint
        Dim pt As New MxDrawPoint
        pt.x = x : pt.y = y
        Return pt
    End Function

    Private Shared Function Label(cad As AxMxDrawXLib.AxMxDrawX, x As Double, level As String, vertex As MxDrawPoint) As ThreePointTilt.TxtPoint
        Dim id = cad.DrawText(x, 100, level, 5, 0, MCAD_McHorizontalAlignment.mcHorizontalAlignmentCenter, MCAD_McVerticalAlignment.mcVerticalAlignmentMiddle)
        Return New ThreePointTilt.TxtPoint With {.DrawText = CType(cad.ObjectIdToObject(id), MxDrawText), .level = level, .point = vertex}
    End Function

    <Fact>
    Public Sub LevelLabel_ALabelAtThePointWins_ElseTheNearestInTheWindow()
        Dim app = RebarTextTests.OpenSession("T")
        Dim cad = app.CptCadObj
        cad.MakeCurrentOcx()
        app.DbM.FloorManager = New RenraRio.FloorManager(New List(Of RenraRio.FloorLevel))
        app.DbM.FloorManager.AddFloor(1, 3000, 1)
        app.UiM.ActivityFloorNode.SetActivityFloor(app.DbM.FloorManager.GetFloorLevel(1))
        Dim far = P(5000, 5000)
        Dim labels As New List(Of ThreePointTilt.TxtPoint) From {Label(cad, 100, "1.2", far), Label(cad, 112, "1.5", far)}
        Dim tilt As New ThreePointTilt()
        Dim picked = P(108, 100)

        Assert.Equal({"1.5"}, tilt.getTextPoint(picked, labels).Values.ToArray())

        labels(0).point = P(109, 101)
        Assert.Equal({"1.2"}, tilt.getTextPoint(picked, labels).Values.ToArray())
        Assert.Null(tilt.getTextPoint(P(400, 400), labels))
        app.DbM.CloseAll()
    End Sub
End Class
