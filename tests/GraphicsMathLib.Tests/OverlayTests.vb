Imports GraphicsMathLib.Tests.GeometryJobTests
Public Class OverlayTests
    <Fact> Public Sub AnArcCrossingACircleSplitsIntoItsPartsOutsideAndInside()
        Dim cover As GraphicsBlock = LayerObjectClass.ConstructGraphy(P(500, 500), 100, 0, 360)
        Dim arc As ArcBlock = LayerObjectClass.ConstructGraphy(P(600, 500), 50, 0, 180)
        Dim path As Drawing.Drawing2D.GraphicsPath = Nothing
        LayerObjectClass.GraphyTransPath(cover, path)
        Dim outside() As ArcBlock = Nothing, inside() As ArcBlock = Nothing, c1 As Collection = Nothing, c2 As Collection = Nothing
        OverlayClass.ArcNotOverLayGraphy(arc, cover, path, False, outside)
        OverlayClass.ArcOverLayGraphy(arc, OverlayClass.GetMbrByAreaObj(arc, c1), c1, cover, OverlayClass.GetMbrByAreaObj(cover, c2), c2, path, False, inside)
        path.Dispose()
        ' The circles cross where the arc is at acos(-1/4); from there to its end at 180 degrees it is inside.
        Assert.Equal(50 * Math.Acos(0.25), inside.Single().CalcLen(), 3)
        Assert.Equal(arc.CalcLen() - inside(0).CalcLen(), outside.Single().CalcLen(), 3)
    End Sub

    <Fact> Public Sub AnArcCutByTwoLinesBreaksIntoThreeEqualPieces()
        Dim arc As ArcBlock = LayerObjectClass.ConstructGraphy(P(1000, 1000), 100, 0, 180)
        Dim lines() As PolyLineBlock = {LayerObjectClass.ConstructGraphy(P(1050, 990), P(1050, 1200)), LayerObjectClass.ConstructGraphy(P(950, 990), P(950, 1200))}
        Dim pieces() As ArcBlock = Nothing, lineParts() As PolyLineBlock = Nothing
        OverlayClass.BreakObjs(lines, {arc}, lineParts, pieces)
        Assert.Equal(3, pieces.Length)
        Assert.All(pieces, Sub(a) Assert.Equal(arc.CalcLen() / 3, a.CalcLen(), 3))
    End Sub

    <Fact> Public Sub AnArcOnTheSameCircleCutsAnArcOfTheUnionAtItsEnd()
        Dim u As UnionBlock = LayerObjectClass.ConstructGraphy(New GraphicsBlock() {LayerObjectClass.ConstructGraphy(P(1000, 1000), 100, 0, 90)})
        Dim lines() As PolyLineBlock = Nothing, arcs() As ArcBlock = Nothing
        OverlayClass.UnionNotOverLayGraphy(u, LayerObjectClass.ConstructGraphy(P(1000, 1000), 100, 315, 45), Nothing, False, lines, arcs)
        ' The cutting arc runs along 0 to 45 degrees, so only 45 to 90 is left.
        Assert.Equal(100 * Math.PI / 4, arcs.Single().CalcLen(), 3)
    End Sub

    <Fact> Public Sub FilteringKeepsALineThatLiesOnNoOtherLine()
        Dim filter As Reflection.MethodInfo = GetType(OverlayClass).GetMethod("FilterOverLineArc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim apart As PolyLineBlock = Seg(0, 50, 300, 50)
        Dim args As Object() = {New GraphicsBlock() {Seg(100, 0, 200, 0), apart}, New GraphicsBlock() {Seg(0, 0, 400, 0)}}
        filter.Invoke(Nothing, args)
        ' The line on the long one leaves its two uncovered ends; the line lying on none is kept as it is.
        Dim kept() As GraphicsBlock = args(1)
        Assert.Equal(3, kept.Length)
        Assert.Same(apart, kept(2))
    End Sub

    <Fact> Public Sub ALineThatMissesACircleIsNotContainedInIt()
        Dim circle As GraphicsBlock = LayerObjectClass.ConstructGraphy(P(500, 500), 100, 0, 360)
        Assert.False(LayerObjectClass.IsFullContain(circle, Seg(570, 630, 630, 570)))
        Assert.True(LayerObjectClass.IsFullContain(circle, Seg(450, 500, 550, 500)))
    End Sub

    <Fact> Public Sub LinesAndArcsOfAUnionThatMissAnArcAreKeptWhole()
        Dim line As PolyLineBlock = Seg(570, 630, 630, 570)
        Dim arc As ArcBlock = LayerObjectClass.ConstructGraphy(P(800, 500), 50, 0, 90)
        Dim u As UnionBlock = LayerObjectClass.ConstructGraphy(New GraphicsBlock() {line, arc})
        Dim lines() As PolyLineBlock = Nothing, arcs() As ArcBlock = Nothing
        OverlayClass.UnionNotOverLayGraphy(u, LayerObjectClass.ConstructGraphy(P(500, 500), 100, 0, 360), Nothing, False, lines, arcs)
        Assert.Equal(line.CalcLen(), lines.Single().CalcLen(), 3)
        Assert.Equal(arc.CalcLen(), arcs.Single().CalcLen(), 3)
    End Sub

    <Fact> Public Sub SeparateArcRunsEachGiveTheirAnglesInUnionArcOriginal()
        Dim angs() As Double = Nothing
        OverlayClass.UnionArcOriginal({P(100, 0), P(0, 100), P(-100, 0), P(0, -100)}, P(0, 0), angs)
        Assert.Equal(New Double() {0, 90, 180, 270}, angs)
    End Sub

    <Fact> Public Sub AnArcCutByAUnionEdgeCarriesThatEdgesCodeAtTheCut()
        Dim edges() As GraphicsBlock = {Seg(1050, 800, 1300, 800), Seg(1300, 800, 1300, 1200), Seg(1300, 1200, 1050, 1200), Seg(1050, 1200, 1050, 800)}
        For k As Integer = 0 To 3
            edges(k).ObjCode = 11 + k
        Next
        Dim arc As ArcBlock = LayerObjectClass.ConstructGraphy(P(1000, 1000), 100, 0, 180)
        Dim objs() As GraphicsBlock = Nothing, bTypes() As Integer = Nothing, eTypes() As Integer = Nothing
        OverlayClass.GetOverObj1GraphyInfo(Nothing, arc, LayerObjectClass.ConstructGraphy(edges), objs, bTypes, eTypes)
        ' Only 0 to 60 degrees lies in the box: it begins at the arc's own end and ends on the left edge (code 14).
        Assert.Equal(100 * Math.PI / 3, objs.Single().CalcLen(), 3)
        Assert.Equal(0, bTypes.Single())
        Assert.Equal(14, eTypes.Single())
    End Sub
End Class
