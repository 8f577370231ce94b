Imports Draw = MXCadDrawClass.MXCadDrawClass

' One recogniser per kind on a small drawing made in the CAD control's stand-in; each test checks
' the data the recogniser builds from it.
Public Class DrawingRecognitionTests
    Private Shared Function Pt(x As Double, y As Double) As MxDrawPoint
        Return Draw.PointDoubleToMxDrawPoint(New PointDouble(x, y))
    End Function

    Private Shared Function Line(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As MxDrawEntity
        Dim l As New MxDrawLine
        l.StartPoint = Pt(x1, y1) : l.EndPoint = Pt(x2, y2)
        Return l
    End Function

    Private Shared Function Circle(x As Double, y As Double, r As Double) As MxDrawEntity
        Dim c As New MxDrawCircle
        c.Center = Pt(x, y) : c.Radius = r
        Return c
    End Function

    Private Shared Function Text(s As String, x As Double, y As Double, Optional height As Double = 300) As MxDrawEntity
        Dim t As New MxDrawText
        t.TextString = s : t.Position = Pt(x, y) : t.Height = height
        Return t
    End Function

    ' A closed outline as the drawing keeps it: a polyline carrying its sides.
    Private Shared Function Outline(ParamArray xy As Double()) As MxDrawEntity
        Dim pl As New MxDrawPolyline
        Dim sides As New MxDrawResbuf
        Dim n = xy.Length \ 2
        For i = 0 To n - 1
            pl.AddVertexAt(Pt(xy(2 * i), xy(2 * i + 1)))
            Dim j = (i + 1) Mod n
            sides.AddObject(Line(xy(2 * i), xy(2 * i + 1), xy(2 * j), xy(2 * j + 1)))
        Next
        pl.SetProp(MXCadDrawClass.enumProperty.UNIONBLOCKDATA, sides)
        Return pl
    End Function

    Private Shared Function Box(g As GraphicsBlock) As Double()
        Return {g.DblMbr.XMin, g.DblMbr.YMin, g.DblMbr.XMax, g.DblMbr.YMax}
    End Function

    ' A graphic's box, rounded, as text.
    Private Shared Function BoxText(g As GraphicsBlock) As String
        Return String.Join(",", Box(g).Select(Function(v) Math.Round(v, 3)))
    End Function

    Private Shared Function Cad(e As MxDrawEntity) As GraphicsBlock
        Return Draw.GetGraphyByEntity(e)
    End Function

    <Fact> Public Sub AxisGridGivesEachAxisLineTheLabelOfItsBubble()
        ' Two upright axes 1 and 2 with bubbles on top, one level axis A with its bubble on the left.
        Dim axes As New List(Of MxDrawEntity) From {Line(0, 0, 0, 9000), Line(6000, 0, 6000, 9000), Line(-1000, 0, 7000, 0)}
        Dim bubbles As New List(Of MxDrawEntity) From {
            Circle(0, 9400, 400), Text("1", -80, 9250), Circle(6000, 9400, 400), Text("2", 5920, 9250),
            Circle(-1400, 0, 400), Text("A", -1480, -150)}
        Dim ax As New Axischange
        ax.InitInfoChange(bubbles, axes)
        Dim res As New List(Of AxisLineClassMx)
        ax.ChangeAxis(res)
        Dim got = res.Select(Function(a) String.Join(",", a.AxisLineSx, a.AxisLineSy, a.AxisLineEx, a.AxisLineEy, a.AxisOperatorStart, a.AxisOperatorEnd))
        ' Each axis runs to the centre of its bubble; the other end stays as drawn.
        Assert.Equal({"0,0,0,9400,,1", "6000,0,6000,9400,,2", "-1400,0,7000,0,A,"}, got)
    End Sub

    <Fact> Public Sub BeamLabelGivesTheBeamBetweenItsLinesItsNameSizeAndSpans()
        ' A 300 wide beam along X from 0 to 6000, labelled by a leader from its upper line.
        Dim data As New GirderRebarDataClass
        data.graphyObjList.AddRange({Cad(Line(0, 0, 6000, 0)), Cad(Line(0, 300, 6000, 300))})
        data.bzLineList.Add(Cad(Line(2000, 300, 2000, 1000)))
        data.bzTextList.Add(CType(Cad(Text("KL1(1) 300x600", 2050, 1000)), TextObjectBlock))
        data.NameKeyDic.Add("框架梁", {"KL", "WKL"})
        Dim beams As New ComGirderChangeClass
        beams.Init(data)
        Dim g = beams.ComGirder().linelastCol.Single()
        Assert.Equal({"KL1", "框架梁", "1"}, {g.lbz.name, g.lbz.classname, g.lbz.SpansStr})
        Assert.Equal({300, 600}, {g.lbz.width, g.lbz.higth})
        ' The beam runs along the middle of its two lines.
        Dim centre = CType(g.CenterLine, PolyLineBlock).ps
        Assert.Equal({0.0, 150.0, 6000.0, 150.0}, centre.SelectMany(Function(p) {Math.Round(p.X, 6), Math.Round(p.Y, 6)}))
    End Sub

    <Fact> Public Sub CoverOfABarInsideARoundColumnIsItsGapToTheEdge()
        ' A round column edge: an arc of radius 500 about (1000, 1000), and a bar 450 from the centre
        ' within its sweep.
        Dim edge = GraphicsMathLib.LayerObjectClass.ConstructGraphy(New PointDouble(1000, 1000), 500, 0, 180)
        Assert.Equal(50.0, Math.Round(RebarCommClass.GetPtToObjbhcPLy(New PointDouble(1000, 550), edge), 6))
    End Sub

    ' A 500 square column outline (fid 1) added to pole's drawing and saved as KZ1 of floor 1F in
    ' smart mode.
    Private Shared Function SaveSquareColumn(pole As PolegjzsClass) As ColumnRebarManage
        Dim area As New PolyLineBlock With {.ps = {New PointDouble(0, 0), New PointDouble(500, 0), New PointDouble(500, 500), New PointDouble(0, 500), New PointDouble(0, 0)}, .PenCode = 3}
        pole.CadObj.AppendObject(pole.fno + 1, area, New GraphyRec With {.fid = 1})
        Dim mode = GJPoleChange.changeType_enum
        GJPoleChange.changeType_enum = ChangeTypeEnum.smart
        Try
            Return pole.SaveIns(area, CType(Cad(Text("KZ1", 0, 600)), TextObjectBlock), False, "1F", "500x500", False, New Dictionary(Of String, GraphicsBlock))
        Finally
            GJPoleChange.changeType_enum = mode
        End Try
    End Function

    <Fact> Public Sub StirrupWithNoRecordedCrossingBarsIsSavedWithAnEmptyBarList()
        ' A 500 square column outline and one stirrup whose crossing bars were never recorded.
        Dim pole As New PolegjzsClass With {.CadObj = New CadCore}
        Dim hoop As New PolyLineBlock With {.ps = {New PointDouble(50, 50), New PointDouble(450, 50), New PointDouble(450, 450)}}
        pole.CadObj.AppendObject(pole.fno + 2, hoop, New GraphyRec With {.fid = 2, .caption = "c8@100"})
        Dim saved = SaveSquareColumn(pole)
        Dim gj = saved.ListGj.Single()
        Assert.Equal({"", "C8@100"}, {gj.cjxy, gj.info})
    End Sub

    <Fact> Public Sub LevelTextGoesToTheNearCornerOfEachSlabItStandsBetween()
        ' Two 4000 square slabs 3 apart; a level text above the gap is about 500 from a corner
        ' of each, nearer the left one by less than 2.
        Dim slabs As New List(Of GraphicsBlock) From {
            Cad(Outline(0, 0, 4000, 0, 4000, 4000, 0, 4000)), Cad(Outline(4003, 0, 8003, 0, 8003, 4000, 4003, 4000))}
        Dim level = CType(Cad(Text("3.500", 4001, 4500, 100)), TextObjectBlock)
        Dim pav As New ComPavementIdentify
        pav.InitData("1F", "", Nothing, New List(Of GraphicsBlock), New List(Of TextObjectBlock) From {level}, slabs)
        Dim res = pav.PavementChangeMain()
        Dim got = res.Select(Function(p) String.Join(";", p.PointHeightDic.Where(Function(kv) kv.Value IsNot Nothing).Select(Function(kv) kv.Key.X & "," & kv.Key.Y & "=" & kv.Value.TextObj.TextStr))).OrderBy(Function(t) t)
        Assert.Equal({"4000,4000=3.500", "4003,4000=3.500"}, got)
    End Sub

    ' A 6000 x 4000 slab between two 300 wide beams, and one bottom bar across it with its label;
    ' the bar the recogniser finds, with the given columns added to the drawing's members.
    Private Shared Function SlabBarBetweenTwoBeams(ParamArray columns As IndependentProfle()) As BoardInfoClass
        Dim boards As New List(Of BoardData) From {New BoardData With {.MxId = "B1", .Profle = Outline(0, 0, 6000, 0, 6000, 4000, 0, 4000)}}
        Dim beams As New List(Of BeamData) From {
            New BeamData With {.MxId = "L1", .width = 300, .Profle = Outline(-300, -300, 0, -300, 0, 4300, -300, 4300)},
            New BeamData With {.MxId = "L2", .width = 300, .Profle = Outline(6000, -300, 6300, -300, 6300, 4300, 6000, 4300)}}
        Dim rebar As New List(Of MxDrawEntity) From {Line(-150, 2000, 6150, 2000), Line(6150, 2000, 6150, 1800)}
        Dim label As New List(Of MxDrawEntity) From {Text("1C10@200", 2500, 2050, 250)}
        Dim slab As New GJBoardChange
        Dim param As New BoardParam
        slab.BoardRebar(label, rebar, New List(Of CoreWallData), beams, boards, param)
        param.IndependentCol.AddRange(columns)
        Return slab.GetBoardInfo(param, Nothing).Single()
    End Function

    <Fact> Public Sub SlabRebarLineGetsItsLabelAndTheSlabItLiesIn()
        Dim bar = SlabBarBetweenTwoBeams()
        Assert.Equal("1C10@200", bar.bjBz)
        Assert.Equal({"B1"}, bar.BoardList.Select(Function(b) b.MxId))
        Assert.Equal({"L1", "L2"}, bar.BeamList.Select(Function(b) b.MxId).OrderBy(Function(m) m))
        ' The hook at the right end turns down, to the bar's right: a bottom bar.
        Assert.Equal(CStr(GJBoardProperty.BJ_DJ), bar.bjType)
        Assert.Equal(CStr(GJBoardProperty.BJ_DJMBLP), bar.bjName)
    End Sub

    <Fact> Public Sub ColumnNameOnALeaderGoesToTheOutlineTheLeaderPointsAt()
        ' A 600 x 800 column named KZ1 by a bent leader from its corner, and a second column with no label.
        Dim named = Cad(Outline(0, 0, 600, 0, 600, 800, 0, 800))
        Dim other = Cad(Outline(3000, 0, 3600, 0, 3600, 800, 3000, 800))
        Dim leader As New List(Of GraphicsBlock) From {Cad(Line(600, 800, 1200, 1400)), Cad(Line(1200, 1400, 2000, 1400))}
        Dim texts As New List(Of TextObjectBlock) From {CType(Cad(Text("KZ1", 1250, 1450)), TextObjectBlock)}
        Dim columns As New PoleChangeClass
        columns.Init(texts, leader, New List(Of GraphicsBlock) From {named, other}, New List(Of String) From {"KZ"})
        Dim res As New List(Of pole)
        columns.ComPole(New PointDouble(), res)
        Assert.Equal(2, res.Count)
        Dim kz = res(0)
        Assert.Equal("KZ1", kz.zBzStr.TextStr)
        Assert.Equal({0.0, 0.0, 600.0, 800.0}, Box(kz.graphyObj))
        Assert.Equal({leader(1), leader(0)}, kz.lineList) ' the leader, from the text to the column
        ' An outline no label reaches is still a column, without a name.
        Assert.Equal({3000.0, 0.0, 3600.0, 800.0}, Box(res(1).graphyObj))
        Assert.Null(res(1).zBzStr)
    End Sub

    <Fact> Public Sub SlabRebarLineBetweenTwoBeamsIsKeptBesideAColumn()
        ' The same slab and bar, with a column at the slab's top edge.
        Dim bar = SlabBarBetweenTwoBeams(New IndependentProfle With {.MxId = "Z1", .width = 400, .Profle = Cad(Outline(2800, 3800, 3200, 3800, 3200, 4200, 2800, 4200))})
        Assert.Equal("1C10@200", bar.bjBz)
        Assert.Equal({"L1", "L2"}, bar.BeamList.Select(Function(b) b.MxId).OrderBy(Function(m) m))
    End Sub

    <Fact> Public Sub CrossingExpansionJointsAreEachSplitInTwoAtTheCrossing()
        ' Joint 7 along X and joint 8 along Y cross at (3000, 0), away from their ends.
        Dim joints As New List(Of ExpansionJointDataClass)
        For Each j In {(7, Line(0, 0, 6000, 0)), (8, Line(3000, -2000, 3000, 2000))}
            Dim joint As New ExpansionJointDataClass With {.id = j.Item1}
            joint.slabShapeDatas.Add(New SlabShapeDataClass With {.obj = Cad(j.Item2)})
            joints.Add(joint)
        Next
        Call New ExpansionJointIdentify().BreakLineByIntersect(joints)
        Dim got = joints.Select(Function(d) d.id & ":" & BoxText(d.slabShapeDatas.Single().obj)).OrderBy(Function(t) t, StringComparer.Ordinal)
        Assert.Equal({"7:0,0,3000,0", "7:3000,0,6000,0", "8:3000,-2000,3000,0", "8:3000,0,3000,2000"}, got)
    End Sub

    ' The column recogniser has no public entry; its grouping step is reached by reflection.
    Private Shared Function SplitColumnByNames(group As PoleDataGroupClass) As List(Of PoleDataGroupClass)
        Dim m = GetType(GJPoleChange).GetMethod("BzClassification", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return CType(m.Invoke(New GJPoleChange, {group}), List(Of PoleDataGroupClass))
    End Function

    Private Shared Function Entry(s As String, Optional type As DataTypeEnum = DataTypeEnum.InSituInformation) As GraphyTableClass
        Return New GraphyTableClass With {.obj = Cad(Text(s, 0, 0)), .type = type}
    End Function

    Private Shared Function Strs(entries As List(Of GraphyTableClass)) As String()
        Return entries.Select(Function(e) CType(e.obj, TextObjectBlock).TextStr).ToArray()
    End Function

    ' A stirrup-only annotation, with its leader line.
    Private Shared Function StirrupAnnotation() As ColumnDetailsConcentTextClass
        Dim a As New ColumnDetailsConcentTextClass With {.type = DataTypeEnum.ConcentrateLine}
        a.ColumnDetailsText.HoopingTexts.Add(Entry("A8@100"))
        a.GraphyList.Add(Cad(Line(0, 0, 0, 500)))
        Return a
    End Function

    <Fact> Public Sub CommaNamedColumnsEachGetTheirLevelAndTheStirrupsAndCentralBarsOnce()
        ' "KZ1,KZ2" with levels "-0.050~3.600,3.600~7.200", a stirrup, a core stirrup, a side bar, one
        ' central bar text that the two columns share, and a stirrup-only annotation.
        Dim col As New PoleDataGroupClass
        Dim pos = col.ColumnDetailsData.ColumnDetailsPosText
        pos.NameTexts.Add(Entry("KZ1,KZ2"))
        pos.LevelTexts.Add(Entry("-0.050~3.600,3.600~7.200"))
        pos.HoopingTexts.AddRange({Entry("A8@200"), Entry("A10@100", DataTypeEnum.kernelHooping)})
        pos.ZXSteelTexts.AddRange({Entry("4C25"), Entry("2C20", DataTypeEnum.CentralTendon)})
        Dim ann = StirrupAnnotation()
        col.ColumnDetailsData.ColumnDetailsConcentTextList.Add(ann)
        Dim res = SplitColumnByNames(col)
        Assert.Equal({"KZ1", "KZ2"}, res.SelectMany(Function(g) Strs(g.ColumnDetailsData.ColumnDetailsPosText.NameTexts)))
        Assert.Equal({"-0.050~3.600", "3.600~7.200"}, res.SelectMany(Function(g) Strs(g.ColumnDetailsData.ColumnDetailsPosText.LevelTexts)))
        For Each g In res
            Assert.Equal({"A8@200", "A10@100"}, Strs(g.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts))
            Assert.Equal({"4C25", "2C20"}, Strs(g.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts))
            Dim a = g.ColumnDetailsData.ColumnDetailsConcentTextList.Single()
            Assert.Equal({"A8@100"}, Strs(a.ColumnDetailsText.HoopingTexts))
            Assert.Equal(DataTypeEnum.ConcentrateLine, a.type)
            Assert.Same(ann.GraphyList, a.GraphyList)
        Next
    End Sub

    <Fact> Public Sub BracketNamedColumnsBothGetTheirCentralBarsAllAtOneAngle()
        ' "KZ1(KZ2)" with two central bar texts at the same angle and a stirrup-only annotation.
        Dim col As New PoleDataGroupClass
        Dim pos = col.ColumnDetailsData.ColumnDetailsPosText
        pos.NameTexts.Add(Entry("KZ1(KZ2)"))
        pos.ZXSteelTexts.AddRange({Entry("2C20", DataTypeEnum.CentralTendon), Entry("2C22", DataTypeEnum.CentralTendon)})
        Dim ann = StirrupAnnotation()
        col.ColumnDetailsData.ColumnDetailsConcentTextList.Add(ann)
        Dim res = SplitColumnByNames(col)
        Assert.Equal({"KZ1", "KZ2"}, res.SelectMany(Function(g) Strs(g.ColumnDetailsData.ColumnDetailsPosText.NameTexts)))
        For Each g In res
            Assert.Equal({"2C22", "2C20"}, Strs(g.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts))
            Dim a = g.ColumnDetailsData.ColumnDetailsConcentTextList.Single()
            Assert.Equal(DataTypeEnum.ConcentrateLine, a.type)
            Assert.Same(ann.GraphyList, a.GraphyList)
        Next
    End Sub

    <Fact> Public Sub StirrupSidesCrossedByATieAreJoinedAtTheirEndsNotAtTheTie()
        ' A 1000 x 500 stirrup whose top side falls 20 short, and a tie crossing the bottom side at
        ' its middle, drawn before the two upright sides: the tie is no corner of the bottom side,
        ' so the stirrup is closed by the upright sides and the tie stays a tie piece.
        Dim lines = {Line(0, 0, 1000, 0), Line(0, 500, 980, 500), Line(500, -10, 500, 490), Line(0, 0, 0, 500), Line(1000, 0, 1000, 500)}.Select(Function(l) CType(Cad(l), PolyLineBlock)).ToList()
        Dim m = GetType(GJPoleChange).GetMethod("UnionDetailGraphy", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim shapes = CType(m.Invoke(New GJPoleChange, {New List(Of List(Of PolyLineBlock)) From {lines}}), List(Of List(Of GraphyTableClass))).Single()
        Assert.Equal({"Tiepiece:500,-10,500,490", "Hooping:0,0,1000,500"}, shapes.Select(Function(g) g.type.ToString() & ":" & BoxText(CType(g.obj, GraphicsBlock))))
    End Sub

    ' The pieces of a stirrup outline, each as its rounded box.
    Private Shared Function StirrupPieces(ParamArray xy As Double()) As String()
        Dim ps = Enumerable.Range(0, xy.Length \ 2).Select(Function(i) New PointDouble(xy(2 * i), xy(2 * i + 1))).ToArray()
        Dim hoop = CType(New PolegjzsClass().ApendPolyGJ1(ps, ps.First().Equals(ps.Last())), UnionBlock)
        Return hoop.data.Cast(Of GraphicsBlock)().Select(Function(g) TypeName(g) & ":" & BoxText(g)).ToArray()
    End Function

    <Fact> Public Sub CornerOfAnOpenStirrupIsRoundedAboutTheCorner()
        ' A bar bent once at (1100, 100), with cover 10: its three arcs are the hooks at both ends
        ' and, last, the rounding at the bend, each of radius 10 about its own point.
        Dim arcs = StirrupPieces(100, 100, 1100, 100, 1100, 1100).Where(Function(t) t.StartsWith("ArcBlock"))
        Assert.Equal({"ArcBlock:90,90,110,110", "ArcBlock:1090,1090,1110,1110", "ArcBlock:1090,90,1110,110"}, arcs)
    End Sub

    <Fact> Public Sub ClosedStirrupIsTheSameWhicheverCornerItIsDrawnFrom()
        ' One square stirrup, drawn from its lower left and from its upper right corner: the hooks
        ' go to the lower left corner both times.
        Assert.Equal(StirrupPieces(100, 100, 1100, 100, 1100, 1100, 100, 1100, 100, 100),
                     StirrupPieces(1100, 1100, 100, 1100, 100, 100, 1100, 100, 1100, 1100))
    End Sub

    Private Shared Function Arc(x As Double, y As Double, r As Double, fromDeg As Double, toDeg As Double) As GraphicsBlock
        Dim a As New MxDrawArc
        a.Center = Pt(x, y) : a.Radius = r : a.StartAngle = fromDeg * Math.PI / 180 : a.EndAngle = toDeg * Math.PI / 180
        Return Cad(a)
    End Function

    ' An arc's circle box and its end points, rounded.
    Private Shared Function ArcAt(g As GraphicsBlock) As String
        Dim b As PointDouble, e As PointDouble
        g.GetBegEndPoint(b, e)
        Return String.Join(",", Box(g).Concat({b.X, b.Y, e.X, e.Y}).Select(Function(v) Math.Round(v, 3)))
    End Function

    <Fact> Public Sub ArcOfAColumnIsMirroredWithItsCentre()
        ' A quarter arc about (1000, 1000), alone and in an outline, mirrored about the X axis:
        ' its circle and both ends go to the other side.
        Dim m = GetType(PolegjzsClass).GetMethod("GetJXObj", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim quarter = Arc(1000, 1000, 100, 0, 90)
        Assert.Equal("900,900,1100,1100,1000,1100,1100,1000", ArcAt(quarter))
        For Each obj In {quarter, GraphicsMathLib.LayerObjectClass.ConstructGraphy(New GraphicsBlock() {quarter, Cad(Line(1100, 1000, 1200, 1000))})}
            Dim args As Object() = {obj, New PointDouble(0, 0), New PointDouble(10000, 0), Nothing}
            m.Invoke(New PolegjzsClass, args)
            Dim got = If(TypeOf args(3) Is UnionBlock, CType(args(3), UnionBlock).data.OfType(Of ArcBlock)().Single(), CType(args(3), GraphicsBlock))
            Assert.Equal("900,-1100,1100,-900,1100,-1000,1000,-1100", ArcAt(got))
        Next
    End Sub

    <Fact> Public Sub RectangularColumnLyingOnItsSideIsMatchedWithItsTurn()
        ' A 400 by 600 column outline and the same outline lying on its side elsewhere: every
        ' corner is a right angle, and the lying one turns 270 degrees about a corner to match.
        Dim m = GetType(PolegjzsClass).GetMethod("GetRotateAreaGraphy", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim args As Object() = {Cad(Outline(0, 0, 400, 0, 400, 600, 0, 600)), Cad(Outline(5000, 5000, 5600, 5000, 5600, 5400, 5000, 5400)), 0.0, New PointDouble, False}
        Dim turned = CType(m.Invoke(New PolegjzsClass, args), GraphicsBlock)
        Assert.Equal(270.0, CDbl(args(2)))
        Assert.Equal({5200.0, 5400, 5600, 6000}, Box(turned))
    End Sub

    ' The vertical pipes found among the shapes, at most 300 across, each as its box and diameter.
    Private Shared Function Pipes(diameterTexts As List(Of TextObjectBlock), ParamArray shapes As GraphicsBlock()) As String()
        Dim v As New VerticalPipeIdentify
        v.Init(shapes.Select(Function(g) New AZFMDataClass(g, "P", 1, 0)).ToList(), diameterTexts, New List(Of TextObjectBlock), New List(Of GraphicsBlock), 100, 300)
        Return v.ComPipeIdentify().Select(Function(p) String.Join(",", Box(p.Obj1)) & ":" & p.Diameter).ToArray()
    End Function

    <Fact> Public Sub VerticalPipesAreTheWholeCirclesThatFit()
        ' A circle drawn in two halves is a pipe; a lone half circle and a circle 1000 across are not.
        Assert.Equal({"900,900,1100,1100:100"}, Pipes(New List(Of TextObjectBlock), Arc(1000, 1000, 100, 0, 180), Arc(1000, 1000, 100, 180, 360), Arc(3000, 1000, 100, 0, 180), Arc(5000, 1000, 500, 0, 360)))
    End Sub

    <Fact> Public Sub SizeTextBesideAVerticalPipeGivesItsDiameter()
        ' A pipe drawn in two halves, with "DN80" beside it and no leader.
        Assert.Equal({"900,900,1100,1100:80"}, Pipes(New List(Of TextObjectBlock) From {CType(Cad(Text("DN80", 1150, 1000)), TextObjectBlock)}, Arc(1000, 1000, 100, 0, 180), Arc(1000, 1000, 100, 180, 360)))
    End Sub

    <Fact> Public Sub VerticalPipeRecognitionThatFailsSaysSo()
        ' A candidate that is a circle, not an arc, stops the sorting of the shapes: the error
        ' reaches the caller, and the circle 1000 across is not handed back as a pipe.
        Assert.Throws(Of InvalidCastException)(Sub() Pipes(New List(Of TextObjectBlock), Arc(5000, 1000, 500, 0, 360), Cad(Circle(15000, 1000, 100))))
    End Sub

    ' A 200 high text whose MBR carries its width and height, as the girder recogniser reads them.
    Private Shared Function SizedText(s As String, x As Double, y As Double) As TextObjectBlock
        Dim t = CType(Cad(Text(s, x, y, 200)), TextObjectBlock)
        t.MBR.XMax = CInt(t.DblMbr.XMax - t.DblMbr.XMin) : t.MBR.YMax = CInt(t.DblMbr.YMax - t.DblMbr.YMin)
        Return t
    End Function

    <Fact> Public Sub GirderLeaderAnnotationKeepsItsSpacedHoopAndWaistText()
        ' A 300 wide girder along X, named by a leader from its top with a hoop text in the
        ' spacing form and a waist text below the name.
        Dim girder As New GirderKsDataClass With {.curEleId = 1}
        Dim seg As New GraphsKsDataClass
        seg.GirderGraphs.elemId = 11 : seg.GirderGraphs.width = 300 : seg.GirderGraphs.lineObj = CType(Cad(Line(0, 0, 6000, 0)), PolyLineBlock)
        girder.GraphsKsDataList.Add(seg)
        Dim texts As New List(Of TextObjectBlock) From {
            SizedText("桩号=DK1", 2050, 1050), SizedText("⌀10@100", 2050, 800), SizedText("N4⌀12", 2050, 550)}
        Dim rec As New GirderRebarRecognizeClass
        rec.Init(texts, New List(Of GraphicsBlock) From {Cad(Line(2000, 0, 2000, 1000))}, New List(Of GirderKsDataClass) From {girder}, New Dictionary(Of String, List(Of String)), False)
        Dim jz = rec.RebarRecognizeMain().Single().JZRebarInfo
        Assert.Equal({"桩号=DK1", "⌀10@100", "", "N.4⌀12"}, {jz.namestr, jz.gjstr, jz.gjzs, jz.yjstr})
    End Sub

    <Fact> Public Sub GirdersOfOneNameShareInSituBarsButKeepTheirOwnSegmentIds()
        ' Two 300 wide girders named 桩号=DK1, the lower one with its top bar and an unnamed
        ' leader below it carrying a bar and a hoop text.
        Dim girders As New List(Of GirderKsDataClass)
        For Each g In {(1, 11, 0.0), (2, 22, 5000.0)}
            Dim girder As New GirderKsDataClass With {.curEleId = g.Item1}
            Dim seg As New GraphsKsDataClass
            seg.GirderGraphs.elemId = g.Item2 : seg.GirderGraphs.width = 300 : seg.GirderGraphs.lineObj = CType(Cad(Line(0, g.Item3, 6000, g.Item3)), PolyLineBlock)
            girder.GraphsKsDataList.Add(seg)
            girders.Add(girder)
        Next
        Dim texts As New List(Of TextObjectBlock) From {
            SizedText("桩号=DK1", 2050, 1050), SizedText("4⌀25", 2050, 800), SizedText("桩号=DK1", 2050, 6050),
            SizedText("2⌀20", 4050, -1200), SizedText("⌀8@200", 4050, -1450)}
        Dim leaders As New List(Of GraphicsBlock) From {Cad(Line(2000, 0, 2000, 1000)), Cad(Line(2000, 5000, 2000, 6000)), Cad(Line(4000, 0, 4000, -1000))}
        Dim rec As New GirderRebarRecognizeClass
        rec.Init(texts, leaders, girders, New Dictionary(Of String, List(Of String)), False)
        Dim res = rec.RebarRecognizeMain(True).OrderBy(Function(g) g.curEleId).ToList()
        Assert.Equal({"4⌀25", "4⌀25"}, res.Select(Function(g) g.JZRebarInfo.upzjstr))
        ' The upper girder takes the lower one's in-situ bars, each entry keeping its own segment.
        Assert.Equal({"11:2⌀20:⌀8@200", "22:2⌀20:⌀8@200"}, res.Select(Function(g) String.Join(":", g.YWRebarInfo(0).elemID, g.YWRebarInfo(0).midstr, g.YWRebarInfo(0).gjstr)))
    End Sub

    <Fact> Public Sub BeamLabelWhoseLeaderStopsShortOfTheBeamStillFindsIt()
        ' The beam of the label test. Its leader drops beside the text onto the middle of a slanted
        ' line, which stops 100 above the beam, some 2600 from the origin.
        Dim data As New GirderRebarDataClass
        data.graphyObjList.AddRange({Cad(Line(0, 0, 6000, 0)), Cad(Line(0, 300, 6000, 300))})
        data.bzLineList.AddRange({Cad(Line(2000, 900, 2000, 1300)), Cad(Line(2500, 400, 1900, 1000))})
        data.bzTextList.Add(CType(Cad(Text("KL1(1) 300x600", 2050, 1020)), TextObjectBlock))
        data.NameKeyDic.Add("框架梁", {"KL", "WKL"})
        Dim beams As New ComGirderChangeClass
        beams.Init(data)
        Dim g = beams.ComGirder().linelastCol.Single()
        Assert.Equal({"KL1", "1"}, {g.lbz.name, g.lbz.SpansStr})
        Assert.Equal({0.0, 150.0, 6000.0, 150.0}, CType(g.CenterLine, PolyLineBlock).ps.SelectMany(Function(p) {Math.Round(p.X, 6), Math.Round(p.Y, 6)}))
    End Sub

    <Fact> Public Sub AxisDrawnInOverlappingPiecesBecomesOneAxis()
        ' Axis 1 drawn as three overlapping pieces; the first two merge, then the third joins them.
        Dim axes As New List(Of MxDrawEntity) From {Line(0, 0, 0, 4000), Line(0, 3500, 0, 7000), Line(0, 6500, 0, 9000)}
        Dim bubbles As New List(Of MxDrawEntity) From {Circle(0, 9400, 400), Text("1", -80, 9250)}
        Dim ax As New Axischange
        ax.InitInfoChange(bubbles, axes)
        Dim res As New List(Of AxisLineClassMx)
        ax.ChangeAxis(res)
        Dim got = res.Select(Function(a) String.Join(",", a.AxisLineSx, a.AxisLineSy, a.AxisLineEx, a.AxisLineEy, a.AxisOperatorStart, a.AxisOperatorEnd))
        Assert.Equal({"0,0,0,9400,,1"}, got)
    End Sub

    <Fact> Public Sub ArcAxesGetTheLabelsOfTheirBubbles()
        ' A sector about (0,0): radial axis 1 along x, bubble on a leader from its end; arc axes A
        ' (radius 6000) and B (radius 9000) from 0 to 90 degrees end on axis 1. At their upper ends A
        ' runs to the centre of its bubble and B reaches its bubble by a leader.
        Dim arcA As New MxDrawArc, arcB As New MxDrawArc
        arcA.Center = Pt(0, 0) : arcA.Radius = 6000 : arcA.StartAngle = 0 : arcA.EndAngle = Math.PI / 2
        arcB.Center = Pt(0, 0) : arcB.Radius = 9000 : arcB.StartAngle = 0 : arcB.EndAngle = Math.PI / 2
        Dim bubbles As New List(Of MxDrawEntity) From {
            Circle(10000, 0, 400), Text("1", 9920, -150), Line(9000, 0, 9600, 0),
            Circle(0, 6000, 400), Text("A", -80, 5850),
            Circle(0, 10000, 400), Text("B", -80, 9850), Line(0, 9000, 0, 9600)}
        Dim ax As New Axischange
        ax.InitInfoChange(bubbles, New List(Of MxDrawEntity) From {Line(0, 0, 9000, 0), arcA, arcB})
        Dim lines As New List(Of AxisLineClass), arcs As New List(Of AxisArcClass)
        ax.ZNFMAxisChangeMain(lines, arcs)
        Dim labels = Function(signs As zfSign()) If(signs Is Nothing, "", String.Join(",", signs.Select(Function(s) s.zftext.zfstr)))
        Assert.Equal({"1"}, lines.Select(Function(a) labels(a.AxisOperator)))
        ' Label 1 went to its axis by the leader, so it stays off arc B, whose end that leader starts at.
        Assert.Equal({"A", "B"}, arcs.OrderBy(Function(a) a.Radius).Select(Function(a) labels(a.AxisOperator)))
    End Sub

    ' A pit edge from (4100, 2000) to (8000, 2000) whose left end reaches the pit outline at
    ' x = 4000, beside the given beam sides, as the edge-type step leaves it.
    Private Shared Function PitEdge(ParamArray beams As BeamProfle()) As BoardInfoClass
        Dim info As New BoardInfoClass With {.bjName = ComponentTypeEnum.集水坑.ToString(), .bjTCType = ComponentTypeEnum.扣边梁.ToString(),
            .boardLine = CType(Cad(Line(4100, 2000, 8000, 2000)), PolyLineBlock)}
        info.BoardList.Add(New BoardProfle With {.Profle = Cad(Outline(0, 0, 4000, 0, 4000, 4000, 0, 4000))})
        info.BeamList.AddRange(beams)
        Dim m = GetType(GJBoardChange).GetMethod("GetTypeByPtToBEdgesLen", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim ui As New Dictionary(Of String, String) From {{mp_RebarSize2, "300,400"}}
        Assert.True(CBool(m.Invoke(New GJBoardChange, {ui, info})))
        Return info
    End Function

    <Fact> Public Sub PitEdgeIsMeasuredToTheNearestMemberItsLineReaches()
        ' Beam side 1 at x = 8100 is reached by the line; side 2, above the line, is nearer but
        ' never reached, so the edge is measured to side 1.
        Dim info = PitEdge(New BeamProfle With {.width = 400, .Profle = Cad(Line(8100, 1000, 8100, 3000))},
                           New BeamProfle With {.width = 300, .Profle = Cad(Line(5000, 2500, 7000, 2500))})
        Assert.Equal("4100,400", info.bjSize)
        Assert.Equal("4000,2000,8000,2000", BoxText(info.boardLine))
    End Sub

    <Fact> Public Sub PitEdgeThatReachesNoMemberIsNotMeasuredToTheOrigin()
        ' The only beam side lies above the line, never reached: as with no member listed, no
        ' size is measured and the edge stays as drawn.
        Dim info = PitEdge(New BeamProfle With {.width = 300, .Profle = Cad(Line(5000, 2500, 7000, 2500))})
        Assert.Null(info.bjSize)
        Assert.Equal("4100,2000,8000,2000", BoxText(info.boardLine))
    End Sub

    <Fact> Public Sub BarMarkedOnTwoLinesThatItNoLongerReachesIsLeftOutAndTheStirrupIsSaved()
        ' The column of the stirrup case, with a bar at its middle marked on lines 1 and 2 and only
        ' one bar line, beside the left edge, that neither its rightward nor its upward ray meets.
        Dim pole As New PolegjzsClass With {.CadObj = New CadCore}
        Dim barLine = Cad(Line(50, 0, 50, 500))
        barLine.PenCode = 1
        pole.CadObj.AppendObject(pole.fno + 1, barLine, New GraphyRec With {.fid = 2})
        pole.CadObj.AppendObject(pole.fno, Cad(Circle(250, 250, 10)), New GraphyRec With {.fid = 3, .caption = "1-0.5-2-0.5-C25"})
        Dim hoop As New PolyLineBlock With {.ps = {New PointDouble(50, 50), New PointDouble(450, 50), New PointDouble(450, 450)}}
        pole.CadObj.AppendObject(pole.fno + 2, hoop, New GraphyRec With {.fid = 4, .caption = "c8@100"})
        Dim saved = SaveSquareColumn(pole)
        Assert.Empty(saved.ListCj)
        Assert.Equal("C8@100", saved.ListGj.Single().info)
    End Sub

    <Fact> Public Sub BarSavedInLineOrderKeepsItsNumberLineAndLabel()
        ' The column of the stirrup case, saved in line order, with one bar line up its left side
        ' and a bar at its middle.
        Dim pole As New PolegjzsClass With {.CadObj = New CadCore, .IssPro = True}
        Dim barLine = Cad(Line(50, 0, 50, 500))
        barLine.PenCode = 1
        pole.CadObj.AppendObject(pole.fno + 1, barLine, New GraphyRec With {.fid = 2})
        pole.CadObj.AppendObject(pole.fno, Cad(Circle(50, 250, 10)), New GraphyRec With {.fid = 3, .caption = "C25"})
        Dim saved = SaveSquareColumn(pole)
        Dim cj = saved.ListCj.Single()
        Assert.Equal({"1", "1", "C25"}, {CStr(cj.id), CStr(cj.linexh), CStr(cj.info)})
    End Sub
End Class
