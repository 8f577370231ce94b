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

    <Fact> Public Sub SlabRebarLineGetsItsLabelAndTheSlabItLiesIn()
        ' A 6000 x 4000 slab between two 300 wide beams, and one bottom bar across it with its label.
        Dim boards As New List(Of BoardData) From {New BoardData With {.MxId = "B1", .Profle = Outline(0, 0, 6000, 0, 6000, 4000, 0, 4000)}}
        Dim beams As New List(Of BeamData) From {
            New BeamData With {.MxId = "L1", .width = 300, .Profle = Outline(-300, -300, 0, -300, 0, 4300, -300, 4300)},
            New BeamData With {.MxId = "L2", .width = 300, .Profle = Outline(6000, -300, 6300, -300, 6300, 4300, 6000, 4300)}}
        Dim rebar As New List(Of MxDrawEntity) From {Line(-150, 2000, 6150, 2000), Line(6150, 2000, 6150, 1800)}
        Dim label As New List(Of MxDrawEntity) From {Text("1C10@200", 2500, 2050, 250)}
        Dim slab As New GJBoardChange
        Dim param As New BoardParam
        slab.BoardRebar(label, rebar, New List(Of CoreWallData), beams, boards, param)
        Dim infos = slab.GetBoardInfo(param, Nothing)
        Dim bar = infos.Single()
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
End Class
