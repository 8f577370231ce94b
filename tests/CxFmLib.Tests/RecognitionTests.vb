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

    ' A beam end's supports are cleared when the end turns out to be cantilevered, and the end can
    ' take new supports afterwards: the type checks then answer for the new one.
    <Fact>
    Public Sub BeamEndSupport_ClearedAndGivenANewOne_IsCheckedOnTheNewOne()
        Dim outline As New MxDrawPolyline
        Dim ends As New Support()
        ends.AddSupport(New SupportColumn(outline))
        Assert.True(ends.IsColumnSupport())

        ends.Clear()
        ends.AddSupport(New SupportCoreWall(outline))

        Assert.True(ends.IsCoreWallSupport())
        Assert.False(ends.IsColumnSupport())
    End Sub

    Friend Shared Function Pt(x As Double, y As Double) As MxDrawPoint
        Dim p As New MxDrawPoint
        p.x = x : p.y = y
        Return p
    End Function

    ' Three beams side by side make three groups of paragraphs; a wide paragraph across all three
    ' merges them into one group.
    <Fact>
    Public Sub BeamParagraphs_AWideParagraphAcrossThreeGroups_MergesThemIntoOne()
        Dim app = RebarTextTests.OpenSession("G")
        Try
            Dim mgr As New GroupGriderParagraphManager(New BelneVia.CalLayerColor(), Pt(-1000, -1000), Pt(9000, 3000))
            Dim beams = {New GriderParagraph(Pt(0, 0), Pt(1000, 0), 200),
                         New GriderParagraph(Pt(2000, 300), Pt(3000, 300), 200),
                         New GriderParagraph(Pt(4000, 600), Pt(5000, 600), 200)}
            For Each gp In beams
                mgr.AddGriderParagraph(gp)
            Next
            Assert.Equal(3, mgr.GetALLGroupGriderParagraph().Count)

            Dim wide As New GriderParagraph(Pt(1500, 300), Pt(1800, 300), 800)
            mgr.AddGriderParagraph(wide)

            Dim groups = mgr.GetALLGroupGriderParagraph()
            Assert.Single(groups)
            Assert.Equal({beams(0).Id, beams(1).Id, beams(2).Id, wide.Id}, groups(0).mHasId.OrderBy(Function(id) id).ToArray())
        Finally
            app.DbM.CloseAll()
        End Try
    End Sub

    ' Two beams on one line, drawn in opposite directions and 150 apart across their width of 200,
    ' overlap across the width, so they make one group, as they do when drawn the same way.
    <Fact>
    Public Sub BeamParagraphs_OppositeDirectionsOverlappingAcross_MakeOneGroup()
        Dim app = RebarTextTests.OpenSession("H")
        Try
            Dim mgr As New GroupGriderParagraphManager(New BelneVia.CalLayerColor(), Pt(15000, 0), Pt(25000, 3000))
            mgr.AddGriderParagraph(New GriderParagraph(Pt(20000, 1000), Pt(19000, 1000), 200))
            mgr.AddGriderParagraph(New GriderParagraph(Pt(21000, 1150), Pt(22000, 1150), 200))

            Assert.Single(mgr.GetALLGroupGriderParagraph())
        Finally
            app.DbM.CloseAll()
        End Try
    End Sub

    ' The beam check of a recognised beam of one span, 6000 long, held at an end by a column
    ' outline there: the label's "A" is one cantilever, at the start, and "B" two.
    <Theory>
    <InlineData("(1)", True, True, False)>
    <InlineData("(1)", True, False, True)>
    <InlineData("(1A)", False, True, False)>
    <InlineData("(1A)", True, True, True)>
    <InlineData("(1B)", False, False, False)>
    <InlineData("(1B)", True, False, True)>
    Public Sub BeamCheck_ASpanIsMissingOnlyWhereTheSupportsDisagreeWithTheLabel(spans As String, startHeld As Boolean, endHeld As Boolean, missing As Boolean)
        Dim gp As New GriderParagraph(Pt(0, 0), Pt(6000, 0), 300)
        If startHeld Then gp.StartSupport.AddSupport(New SupportColumn(RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(RaldaZa.MxBase.MxMath.GeometryMath.GetLineBoundPoints(Pt(-200, 0), Pt(200, 0), 200), True)))
        If endHeld Then gp.EndSupport.AddSupport(New SupportColumn(RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(RaldaZa.MxBase.MxMath.GeometryMath.GetLineBoundPoints(Pt(5800, 0), Pt(6200, 0), 200), True)))
        Dim label As New DorroVio.BeamInfo.BeamDim With {.Name = "KL1", .Width = 300, .Height = 600, .SpanStr = spans, .SpanNum = 1}

        Dim errs = Beam.NewBeam(label, gp).GetBeamErr()

        Assert.Equal(missing, errs.ContainsKey(RenraRio.DB.CptErrorType.BeamMissSpan))
    End Sub
End Class
