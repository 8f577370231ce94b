Imports AxMxDrawXLib
Imports MxDrawXLib
Imports BelneVia.Command
Imports CxFmLib

' Recognition of components from a small drawing made in the stand-in: the floor's drawing region
' is a project border marked with the component type, as the drawing manager files it, and the
' recognised instances are drawn into the component drawing.
Public Class RecognitionTests

    Private Shared Function Session(floor As Integer, type As String) As AlriDor.AIApplication
        Dim app = RebarTextTests.OpenSession("R")
        app.CptCadObj.MakeCurrentOcx()
        ExcuteCmdManager.InitDta()
        app.DbM.FloorManager = New RenraRio.FloorManager(New List(Of RenraRio.FloorLevel))
        app.DbM.FloorManager.AddFloor(1, 3000, floor)
        app.UiM.ActivityFloorNode.SetActivityFloor(app.DbM.FloorManager.GetFloorLevel(floor))
        app.UiM.MainForm = New System.Windows.Forms.Form()
        Dim region As New RenraRio.DB.Border With {.ID = 7, .Name = "B", .XMin = -5000, .YMin = -5000, .XMax = 20000, .YMax = 20000}
        region.FloorNums.Add(floor)
        region.ComponentTypes.Add(type)
        Dim dwg As New RenraRio.DB.Drawing("D")
        dwg.Add(region)
        Dim list As New RenraRio.DB.DrawingList("L")
        list.Add(dwg)
        app.DbM.ProjectDb.Add(list)
        Return app
    End Function

    ' Two parallel lines on a wall layer; the project's brick wall widths are 100 and 200.
    Private Shared Sub DrawWallLines(cad As AxMxDrawX, Optional width As Integer = 200)
        cad.LayerName = "WALL"
        cad.DrawLine(0, 0, 6000, 0)
        cad.DrawLine(0, width, 6000, width)
        cad.LayerName = "0"
        cad.MakeCurrentOcx()
        PubModule.m_DbM.RefreshLayerManage()
    End Sub

    ' The centre lines of the wall instances drawn, as "x1,y1-x2,y2". Their layer is not asserted: a brick
    ' wall symbol keeps its floor and type under hidden keys, so its instances do not reach the floor's layer.
    Private Shared Function WallCentreLines() As String()
        Dim all As New MxDrawSelectionSet
        all.AllSelect()
        Return Enumerable.Range(0, all.Count).Select(Function(i) all.Item(i)).OfType(Of MxDrawCustomEntity)().
            Where(Function(e) e.GetLong("nCount") = 2).
            Select(Function(e) String.Format("{0:0},{1:0}-{2:0},{3:0}", e.GetPoint("ptVertex1").x, e.GetPoint("ptVertex1").y, e.GetPoint("ptVertex2").x, e.GetPoint("ptVertex2").y)).
            OrderBy(Function(s) s).ToArray()
    End Function

    <Fact>
    Public Sub BrickWall_TwoParallelLines_GiveOneWallOnTheirCentreLine()
        Dim app = Session(1, "砌体墙")
        Try
            DrawWallLines(app.CptCadObj)
            app.UiM.ActivityType = "砌体墙"

            RecoComponentUtil.RecoCurrentCpt()

            Assert.Equal({"0,100-6000,100"}, WallCentreLines())
        Finally
            app.DbM.CloseAll()
        End Try
    End Sub

    <Fact>
    Public Sub BrickWall_LinesNotAWallWidthApart_GiveNoWall()
        Dim app = Session(1, "砌体墙")
        Try
            DrawWallLines(app.CptCadObj, 150)
            app.UiM.ActivityType = "砌体墙"

            RecoComponentUtil.RecoCurrentCpt()

            Assert.Empty(WallCentreLines())
        Finally
            app.DbM.CloseAll()
        End Try
    End Sub

    <Fact>
    Public Sub OneClick_RecognisesEveryTypeOfTheFloors_HereItsBrickWall()
        Dim app = Session(1, "砌体墙")
        Try
            DrawWallLines(app.CptCadObj)

            ExcuteCmdManager.Excute(app.CptCadObj, GetType(OneClickRecognition))

            Assert.Equal({"0,100-6000,100"}, WallCentreLines())
        Finally
            app.DbM.CloseAll()
        End Try
    End Sub
End Class
