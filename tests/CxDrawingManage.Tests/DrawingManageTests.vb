Imports CxDrawingManage
Imports RenraRio.DB

' The drawing panel, the automatic split and the detail-table import of 009, on a project of 006's
' application (with 007's program files beside the tests) and the CAD control stand-in. The part
' reads the one application through ManageDeclare, so the tests run one after the other.
<Collection("009 session")>
Public Class DrawingManageTests

    Private Shared ReadOnly RunTimeFiles As String() = {"SysData.pre", "DefaultProjectDefault.pre", "config.cxbase", "config.cxlib", "config.cdb", "db.xml", "DbData\Rebar.xml", "CacheFiles\Template.mxg", "Template\共享参数.xml"}

    ' A new project with one drawing list, the open application of the session, on the program's
    ' shipped settings.
    Private Shared Function NewApp(ByRef dir As String) As AlriDor.AIApplication
        dir = Path.Combine(Path.GetTempPath(), "t009_" & Guid.NewGuid().ToString("N"))
        Dim sysDir = Path.Combine(dir, "sys") & Path.DirectorySeparatorChar
        Dim projDir = Path.Combine(dir, "proj") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(projDir)
        Dim here = Path.GetDirectoryName(GetType(DrawingManageTests).Assembly.Location)
        For Each f In RunTimeFiles
            Dim rel = f.Replace("\"c, Path.DirectorySeparatorChar)
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(sysDir, rel)))
            File.Copy(Path.Combine(here, rel), Path.Combine(sysDir, rel))
        Next
        Dim app = AlriDor.AIApplicationCreate.Create(sysDir, projDir, "P")
        app.UiM.MainForm = New Form()
        Dim guidance As New DevExpress.XtraBars.Bar()
        guidance.AddItem(New DevExpress.XtraBars.BarStaticItem())
        app.UiM.GuidanceTool = New AlriDor.GuidanceTool(guidance)
        app.DbM.FloorManager = New RenraRio.FloorManager(New List(Of RenraRio.FloorLevel))
        app.DbM.FloorManager.AddFloor(1, 3000, 2)
        app.DbM.ProjectDb.Add(New DrawingList("图纸"))
        Return app
    End Function

    ' A drawing file of the stand-in control holding one line, named name.dwg.
    Private Shared Function WriteDwg(dir As String, name As String) As String
        Dim cad As New AxMxDrawXLib.AxMxDrawX()
        cad.DrawLine(0, 0, 1000, 0)
        Dim file = Path.Combine(dir, name & ".dwg")
        Assert.True(cad.SaveDwgFile(file))
        Return file
    End Function

    <Fact>
    Public Sub ImportedDrawings_AreAddedToTheTree_AndFoundByName()
        Dim dir As String = Nothing
        Dim app = NewApp(dir)
        Dim panel As New DrawingManage()
        panel.CreateControl()

        panel.OpenFile(WriteDwg(dir, "一层平面"))
        panel.OpenFile(WriteDwg(dir, "二层平面"))

        Dim nodes = panel.tvwDrawingList.Nodes(0).Nodes.Cast(Of TreeNode)().ToList()
        Assert.Equal({"一层平面", "二层平面"}, nodes.Select(Function(n) n.Text).ToArray())
        Dim second = app.DbM.ProjectDb.GetDrawingByName("二层平面")
        Assert.NotNull(second)
        Assert.Equal(CStr(second.GetHashCode()), nodes(1).Name)
        Assert.Same(nodes(1), panel.tvwDrawingList.SelectedNode)
        app.DbM.CloseAll()
    End Sub

    ' A table of lines and texts drawn in the drawing control: rows from the top, cells 1000 wide and
    ' 400 high, Nothing for a cell left empty. Returns the entities, as a box pick gives them.
    Private Shared Function DrawTable(cad As AxMxDrawXLib.AxMxDrawX, rows As String()()) As List(Of Object)
        Dim ids As New List(Of Long)
        Dim cols = rows(0).Length
        ' Each cell edge is a line of its own, from grid point to grid point.
        For r = 0 To rows.Length
            For c = 0 To cols
                If c < cols Then ids.Add(cad.DrawLine(1000 * c, -400 * r, 1000 * (c + 1), -400 * r))
                If r < rows.Length Then ids.Add(cad.DrawLine(1000 * c, -400 * r, 1000 * c, -400 * (r + 1)))
            Next
        Next
        For r = 0 To rows.Length - 1
            For c = 0 To cols - 1
                If rows(r)(c) Is Nothing Then Continue For
                ids.Add(cad.DrawText(1000 * c + 500, -400 * r - 200, rows(r)(c), 150, 0,
                                     MxDrawXLib.MCAD_McHorizontalAlignment.mcHorizontalAlignmentCenter,
                                     MxDrawXLib.MCAD_McVerticalAlignment.mcVerticalAlignmentMiddle))
            Next
        Next
        Return ids.Select(Function(id) CObj(cad.ObjectIdToObject(id))).ToList()
    End Function

    ' Picks the table into the beam table form and returns the rows it shows for import.
    Private Shared Function ImportBeamTable(app As AlriDor.AIApplication, rows As String()()) As List(Of Object)
        Dim form As New BeamTableChangeForm()
        form.Show()
        Dim pick As New Collection From {DrawTable(app.DrawingCadObj, rows)}
        form.PickBoxChange(pick, New List(Of String))
        Dim shown = CType(form.GridDest.DataSource, IList).Cast(Of Object)().ToList()
        form.Close()
        Return shown
    End Function

    <Fact>
    Public Sub BeamTable_OfLinesAndTexts_BecomesBeamRebarData()
        Dim dir As String = Nothing
        Dim app = NewApp(dir)

        Dim beams = ImportBeamTable(app, {
            New String() {"梁号", "截面", "箍筋"},
            New String() {"KL1", "300x600", "Φ8@100/200"},
            New String() {"KL2", "250x500", "Φ8@200"}})

        Assert.Equal(2, beams.Count)
        ' The stirrups read with their number of legs, two unless the text gives another.
        Assert.Equal({"KL1", "300x600", "Φ8@100/200-2肢"}, New String() {beams(0).BeamName, beams(0).SectionSize, beams(0).Hooppj})
        Assert.Equal({"KL2", "250x500", "Φ8@200-2肢"}, New String() {beams(1).BeamName, beams(1).SectionSize, beams(1).Hooppj})
        app.DbM.CloseAll()
    End Sub

    <Fact>
    Public Sub BeamTable_WithAnEmptyCell_KeepsTheOtherValuesInTheirColumns()
        Dim dir As String = Nothing
        Dim app = NewApp(dir)

        Dim beams = ImportBeamTable(app, {
            New String() {"梁号", "截面", "箍筋"},
            New String() {"KL1", Nothing, "Φ8@100/200"},
            New String() {"KL2", "250x500", "Φ8@200"}})

        Assert.Equal(2, beams.Count)
        Assert.Equal("KL1", beams(0).BeamName)
        Assert.True(String.IsNullOrEmpty(beams(0).SectionSize))
        Assert.Equal("Φ8@100/200-2肢", beams(0).Hooppj)
        Assert.Equal("250x500", beams(1).SectionSize)
        app.DbM.CloseAll()
    End Sub

    ' A wall table row takes the name read from its cell; giving it one returns.
    <Fact>
    Public Sub WallTable_RowGivenAWallName_KeepsIt()
        Dim wallType = GetType(WallTableChangeForm).GetNestedType("WallData", Reflection.BindingFlags.NonPublic)
        Dim wall = Activator.CreateInstance(wallType, True)
        Dim wallName = wallType.GetProperty("WallName")
        Dim naming = Threading.Tasks.Task.Run(Sub() wallName.SetValue(wall, "Q1"))
        Assert.True(naming.Wait(5000), "Giving the row a wall name did not return.")
        Assert.Equal("Q1", wallName.GetValue(wall))
    End Sub

    <Fact>
    Public Sub AutomaticSplit_OfADrawingWithTwoFrames_GivesTwoDrawings()
        Dim dir As String = Nothing
        Dim app = NewApp(dir)
        ' Two plans far apart, each a frame of lines with its title under it.
        Dim cad As New AxMxDrawXLib.AxMxDrawX()
        For Each plan In {New With {.X = 0.0, .Title = "一层平面图"}, New With {.X = 100000.0, .Title = "二层平面图"}}
            cad.DrawLine(plan.X, 0, plan.X + 20000, 0)
            cad.DrawLine(plan.X + 20000, 0, plan.X + 20000, 15000)
            cad.DrawLine(plan.X + 20000, 15000, plan.X, 15000)
            cad.DrawLine(plan.X, 15000, plan.X, 0)
            cad.DrawText(plan.X + 10000, -1000, plan.Title, 500, 0, MxDrawXLib.MCAD_McHorizontalAlignment.mcHorizontalAlignmentCenter, MxDrawXLib.MCAD_McVerticalAlignment.mcVerticalAlignmentMiddle)
        Next
        Dim file = Path.Combine(dir, "总图.dwg")
        Assert.True(cad.SaveDwgFile(file))
        ' The panel's tree without its Load, whose split handler asks the user first.
        Dim panel As New DrawingManage()
        pCxDrawingManageDb.LoadDrawingView(panel.tvwDrawingList)
        panel.OpenFile(file)
        ' The split the panel runs once the user chose the region: here the whole drawing, its
        ' bound as the panel takes it (the window takes what lies on its edge).
        AddHandler app.DbM.AutomaticSegmentation,
            Sub(sender, e)
                Dim bound(3) As Double
                app.DrawingCadObj.GetMcDbDatabaseBound(bound(0), bound(1), bound(2), bound(3))
                Dim split As New GetPlanBorder(app.DrawingCadObj, panel.tvwDrawingList, "图纸边界")
                split.PlaneSegmentation(RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructPoint(bound(0), bound(1), 0),
                                        RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructPoint(bound(2), bound(3), 0))
                e.IsSuc = True
            End Sub

        BelneVia.Command.ExcuteCmdManager.Excute(app.DrawingCadObj, GetType(AutoSegmentation))
        Dim list = Application.OpenForms.OfType(Of frmDrawingList2)().Single()
        list.SimpleButton6.PerformClick()

        Dim names = app.DbM.ProjectDb.GetDrawingByName("总图").DrawingBorders.Select(Function(b) b.Name).ToArray()
        Assert.Equal(2, names.Length)
        Assert.Contains("一层平面图", names)
        Assert.Contains("二层平面图", names)
        app.DbM.CloseAll()
    End Sub

    ' A frame block put into the drawing after the split window opened is picked by hand; taking
    ' all of that block then counts its frames.
    <Fact>
    Public Sub FrameSplit_TakingAllOfABlockPickedAfterOpening_CountsItsFrames()
        Dim dir As String = Nothing
        Dim app = NewApp(dir)
        Dim cad = app.DrawingCadObj
        cad.MakeCurrentOcx()
        BelneVia.Command.ExcuteCmdManager.Excute(cad, GetType(DrawingFrameSplitFrm))
        Dim frm = Application.OpenForms.OfType(Of DrawingFrameSplitFrm)().Single()
        Dim edge = CType(cad.ObjectIdToObject(cad.DrawLine(0, 0, 20000, 0)), MxDrawXLib.MxDrawEntity)
        RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructBlockReference(cad, {edge}, RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructPoint(0, 0, 0), "图框", True, False)

        cad.SendStringToExecute("10000,0" & vbLf)
        frm.btnBlock.PerformClick()
        Assert.Equal("图框", CStr(frm.cbBlock.SelectedItem))
        ' A failing command reports itself in a message box, which is closed here.
        Using closer As New Timer With {.Interval = 50}
            AddHandler closer.Tick, Sub()
                                        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                                            f.Close()
                                        Next
                                    End Sub
            closer.Start()
            frm.btnAll.PerformClick()
        End Using

        Assert.Equal("图框数量：1", frm.lbDrawingNum.Text)
        frm.Close()
        app.DbM.CloseAll()
    End Sub

    ' A frame of sheet size A3 takes every outline lying inside it out of the lists that the later
    ' frame searches look at, the last one of each list too.
    <Fact>
    Public Sub FrameOfASheetSize_TakesAllOutlinesInsideIt_TheLastToo()
        Dim dir As String = Nothing
        Dim app = NewApp(dir)
        Dim cad = app.DrawingCadObj
        cad.MakeCurrentOcx()
        BelneVia.Command.ExcuteCmdManager.Excute(cad, GetType(DrawingFrameSplitFrm))
        Dim frm = Application.OpenForms.OfType(Of DrawingFrameSplitFrm)().Single()
        Dim frame As New MxDrawXLib.MxDrawPolylineClass()
        For Each corner In {New Double() {0, 0}, New Double() {420, 0}, New Double() {420, 297}, New Double() {0, 297}}
            frame.AddVertexAt(RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructPoint(corner(0), corner(1), 0))
        Next
        Dim line = Function(x1 As Double, y1 As Double, x2 As Double, y2 As Double) CType(cad.ObjectIdToObject(cad.DrawLine(x1, y1, x2, y2)), MxDrawXLib.MxDrawEntity)
        Dim outlines As New List(Of MxDrawXLib.MxDrawEntity) From {line(10, 10, 100, 10), line(20, 200, 300, 200)}
        Dim lines As New List(Of MxDrawXLib.MxDrawEntity) From {line(50, 50, 50, 250), line(400, 20, 400, 280)}

        Dim search As New GetDrawingFrameBorder(cad, New TreeView(), "图幅边界")
        search.ReadXml()
        Dim frames = search.GetRightDrawing(New List(Of MxDrawXLib.MxDrawEntity) From {frame}, outlines, lines)

        Assert.Single(frames)
        Assert.Empty(outlines)
        Assert.Empty(lines)
        frm.Close()
        app.DbM.CloseAll()
    End Sub

    ' Replace all after the find text was cleared changes no cell: the cells found by the earlier
    ' search keep their text.
    <Fact>
    Public Sub TableFind_ReplaceAllAfterTheFindTextWasCleared_ChangesNoCell()
        Dim grid As New DataGridView()
        grid.Columns.Add("num", "*")
        grid.Columns.Add("del", "删除")
        grid.Columns.Add("name", "名称")
        grid.Rows.Add("1", "", "KL1")
        grid.Rows.Add("2", "", "KL2")
        Dim find As New TableFindFrm With {.mDataGridView = grid}
        find.Show()

        find.txtFindText.Text = "KL1"
        find.btnFindNext.PerformClick()
        find.txtFindText.Text = ""
        find.txtReplaceText.Text = "KL9"
        find.btnReplaceAll.PerformClick()

        Assert.Equal({"KL1", "KL2"}, {CStr(grid.Rows(0).Cells(2).Value), CStr(grid.Rows(1).Cells(2).Value)})
        find.Close()
    End Sub
    ' A corner bar of a rectangular column, mirrored without a turn, lands on the mirrored corner:
    ' the bar points are mirrored with the boundary.
    <Fact>
    Public Sub RebarMirrored_MovesACornerBarToTheMirroredCorner()
        Dim outline As New MxDrawXLib.MxDrawPolylineClass()
        For Each corner In {New Double() {0, 0}, New Double() {440, 0}, New Double() {440, 240}, New Double() {0, 240}}
            outline.AddVertexAt(RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructPoint(corner(0), corner(1), 0))
        Next
        outline.IsClosedStatus = True
        Dim sample As New BulkSampleCustom()
        Dim lines = sample.GetListBhcLine(RaldaZa.MxBase.MxMath.PolylineUtil.ScalePolyline(outline, -20))
        Dim index = Function(x1 As Double, y1 As Double, x2 As Double, y2 As Double) CStr(lines.FindIndex(Function(l) Math.Abs(Math.Min(l.StartPoint.x, l.EndPoint.x) - x1) < 0.01 AndAlso Math.Abs(Math.Min(l.StartPoint.y, l.EndPoint.y) - y1) < 0.01 AndAlso Math.Abs(Math.Max(l.StartPoint.x, l.EndPoint.x) - x2) < 0.01 AndAlso Math.Abs(Math.Max(l.StartPoint.y, l.EndPoint.y) - y2) < 0.01) + 1)
        Dim rebar As New RenraRio.Rebar.RebarManage()
        ' At the bottom-left corner of the boundary (20,20)-(420,220): x of its left side, y of its bottom.
        rebar.ListLongitudinalRebar.Add(New RenraRio.Rebar.LongitudinalRebar With {.linexh = index(20, 20, 20, 220), .dfb = 0.5, .linexh1 = index(20, 20, 420, 20), .dfb1 = 0.5})

        Dim bar = sample.RotateRebarManage(rebar, outline, 0, True).ListLongitudinalRebar.Single()

        Assert.Equal("", bar.linexh1)
        Dim line = lines(CInt(bar.linexh) - 1)
        Assert.Equal(420, line.StartPoint.x + (line.EndPoint.x - line.StartPoint.x) * bar.dfb, 3)
        Assert.Equal(20, line.StartPoint.y + (line.EndPoint.y - line.StartPoint.y) * bar.dfb, 3)
    End Sub
End Class
