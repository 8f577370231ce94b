Public Class GeometryTests
    Private Shared Function Pts(ParamArray xy() As Double) As PointDouble()
        Dim r(xy.Length \ 2 - 1) As PointDouble
        For i = 0 To r.Length - 1
            r(i) = New PointDouble(xy(2 * i), xy(2 * i + 1))
        Next
        Return r
    End Function

    <Fact> Public Sub BoundingBoxFromPointsOrdersGrowsAndContains()
        Dim a As New MBRDoubleVar
        a.SetValue(Pts(5, 1, -2, 7, 3, 3))
        Assert.Equal({-2.0, 1.0, 5.0, 7.0}, {a.XMin, a.YMin, a.XMax, a.YMax})
        Dim b As New MBRDoubleVar With {.XMin = 10, .YMin = 0, .XMax = 6, .YMax = 2}
        b.GetMaxMin()
        Assert.False(a.InterSectWith(b))
        a.AddValue(b)
        Assert.Equal(10.0, a.XMax)
        Assert.True(a.FullContain(b))
    End Sub

    <Fact> Public Sub PolylineLengthIsOpenAndAreaIsClosed()
        Dim pl As New PolyLineBlock With {.ps = Pts(0, 0, 3, 0, 3, 4)}
        Assert.Equal(7.0, pl.CalcLen())
        Assert.Equal(6.0, pl.CalcArea())
    End Sub

    <Fact> Public Sub ArcEndsAndLengthComeFromItsBox()
        ' Kept angles 0 to 90 run clockwise: the drawing's arc from 270 to 360.
        Dim arc As New ArcBlock With {.StartAng = 0, .EndAng = 90}
        arc.DblMbr = New MBRDoubleVar With {.XMin = -10, .YMin = -10, .XMax = 10, .YMax = 10}
        Dim b, e As PointDouble
        arc.GetBegEndPoint(b, e)
        Assert.Equal(10.0, b.X, 6) : Assert.Equal(0.0, b.Y, 6)
        Assert.Equal(0.0, e.X, 6) : Assert.Equal(-10.0, e.Y, 6)
        Assert.Equal(15.708, arc.CalcLen())
    End Sub

    <Fact> Public Sub LinesCrossOnlyWithinSegmentsAndNeverWhenParallel()
        Dim c As Point
        Assert.True(MathClass.LineCross(New Point(0, 0), New Point(10, 10), New Point(0, 10), New Point(10, 0), c, True))
        Assert.Equal(New Point(5, 5), c)
        Assert.False(MathClass.LineCross(New Point(0, 0), New Point(1, 1), New Point(0, 10), New Point(10, 0), c, True))
        Assert.True(MathClass.LineCross(New Point(0, 0), New Point(1, 1), New Point(0, 10), New Point(10, 0), c, False))
        Assert.False(MathClass.LineCross(New Point(0, 0), New Point(10, 0), New Point(0, 5), New Point(10, 5), c, False))
        Assert.Equal(Integer.MaxValue, c.Y)
    End Sub

    <Fact> Public Sub RayMeetsOnlyTheArcPart()
        Dim rs As New Collection
        ' Upper half of the circle of radius 10 about the origin (arc angles run clockwise), ray upward from (0,0).
        MathClass.LineArc(0, 0, 0, 100, -10, -10, 10, 10, 180, 360, rs, True)
        Assert.Equal(2, rs.Count)
        Assert.Equal(10.0, CDbl(rs(2)), 6)
        rs.Clear()
        MathClass.LineArc(0, 0, 0, 100, -10, -10, 10, 10, 0, 180, rs, True)
        Assert.Equal(0, rs.Count)
    End Sub

    ''' <summary>Layer 7 holding a 10 square of lines, its diagonal and a dangling edge.</summary>
    Private Shared Function SquareWithADiagonal() As CadCore
        Dim cad As New CadCore
        Dim c = Pts(0, 0, 10, 0, 10, 10, 0, 10)
        For i = 0 To 3
            cad.AppendObject(7, New PolyLineBlock With {.ps = {c(i), c((i + 1) Mod 4)}}, New GraphyRec)
        Next
        cad.AppendObject(7, New PolyLineBlock With {.ps = {c(0), c(2)}}, New GraphyRec)
        cad.AppendObject(7, New PolyLineBlock With {.ps = Pts(10, 10, 20, 20)}, New GraphyRec) ' dangling edge
        Return cad
    End Function

    <Fact> Public Sub SquareWithADiagonalGivesTwoClosedTriangles()
        Dim cad = SquareWithADiagonal()
        Dim inner() As GraphicsBlock = Nothing
        cad.GetInnerArea({7}, inner)
        Assert.Equal(2, inner.Length)
        Assert.All(inner, Sub(g) Assert.Equal(50.0, g.CalcArea()))
    End Sub

    <Fact> Public Sub ClosedPolylineOnTheLayerLeavesTheOtherAreasTraced()
        Dim cad = SquareWithADiagonal()
        cad.AppendObject(7, New PolyLineBlock With {.ps = Pts(30, 0, 40, 0, 40, 10, 30, 0)}, New GraphyRec) ' closed triangle
        Dim inner() As GraphicsBlock = Nothing
        cad.GetInnerArea({7}, inner)
        Assert.Equal(2, inner.Length)
        Assert.All(inner, Sub(g) Assert.Equal(50.0, g.CalcArea()))
    End Sub

    <Fact> Public Sub UnionOfAPolylineAndAnArcHasTheAreaOfTheSameOutlineInLines()
        Dim top As New ArcBlock With {.StartAng = 0, .EndAng = 180}
        top.DblMbr = New MBRDoubleVar With {.XMin = -10, .YMin = -10, .XMax = 10, .YMax = 10}
        Dim byPolyline As New UnionBlock
        byPolyline.data.Add(New PolyLineBlock With {.ps = Pts(10, 0, 10, -10, -10, -10, -10, 0)})
        byPolyline.data.Add(top)
        Dim byLines As New UnionBlock
        byLines.data.Add(New PolyLineBlock With {.ps = Pts(10, 0, 10, -10)})
        byLines.data.Add(New PolyLineBlock With {.ps = Pts(10, -10, -10, -10)})
        byLines.data.Add(New PolyLineBlock With {.ps = Pts(-10, -10, -10, 0)})
        byLines.data.Add(top)
        Assert.Equal(byLines.CalcArea(), byPolyline.CalcArea())
    End Sub

    <Fact> Public Sub DeleteLayerRemovesTheLayer()
        Dim cad As New CadCore
        cad.AppendObject(3, New LineBlock, New GraphyRec)
        Assert.False(cad.IsLayerEmpty(3))
        Assert.True(cad.DeleteLayer(3, True))
        Assert.True(cad.IsLayerEmpty(3))
    End Sub
End Class
