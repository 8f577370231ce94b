Imports MxDrawXLib

Namespace MxMath
    ''' <summary>
    ''' Polyline helpers. Bulges follow the CAD rule: bulge = tan(sweep / 4), positive for a
    ''' counterclockwise arc from a vertex to the next one.
    ''' </summary>
    Public Module PolylineUtil

        Private Const Eps As Double = 0.000000001

        Private Function Verts(pl As MxDrawPolyline) As List(Of MxDrawPoint)
            Dim list As New List(Of MxDrawPoint)
            For i As Integer = 0 To pl.NumVerts - 1
                list.Add(pl.GetPointAt(i))
            Next
            Return list
        End Function

        Private Function Bulges(pl As MxDrawPolyline) As List(Of Double)
            Dim list As New List(Of Double)
            For i As Integer = 0 To pl.NumVerts - 1
                list.Add(pl.GetBulgeAt(i))
            Next
            Return list
        End Function

        Private Function Build(pts As IList(Of MxDrawPoint), bulgeList As IList(Of Double), isClosed As Boolean) As MxDrawPolyline
            Dim pl As MxDrawPolyline = New MxDrawPolyline()
            For i As Integer = 0 To pts.Count - 1
                Dim b As Double = If(bulgeList Is Nothing, 0, bulgeList(i))
                pl.AddVertexAt(GeometryMath.NewPt(pts(i).x, pts(i).y, pts(i).z), b, -1, -1)
            Next
            pl.IsClosedStatus = isClosed
            Return pl
        End Function

        ''' <summary>Vertex list without a last vertex that repeats the first.</summary>
        Private Function Ring(pl As MxDrawPolyline, ByRef bulgeList As List(Of Double)) As List(Of MxDrawPoint)
            Dim pts As List(Of MxDrawPoint) = Verts(pl)
            bulgeList = Bulges(pl)
            If pts.Count > 2 AndAlso GeometryMath.IsSamePoint(pts(0), pts(pts.Count - 1), 0.000001) Then
                pts.RemoveAt(pts.Count - 1)
                bulgeList.RemoveAt(bulgeList.Count - 1)
            End If
            Return pts
        End Function

        ''' <summary>Signed area (positive when counterclockwise), arcs included.</summary>
        Private Function SignedArea(pts As List(Of MxDrawPoint), bulgeList As List(Of Double)) As Double
            Dim a As Double = 0
            Dim n As Integer = pts.Count
            For i As Integer = 0 To n - 1
                Dim p1 As MxDrawPoint = pts(i), p2 As MxDrawPoint = pts((i + 1) Mod n)
                a += (p1.x * p2.y - p2.x * p1.y) / 2
                Dim b As Double = bulgeList(i)
                If Math.Abs(b) > Eps Then
                    Dim theta As Double = 4 * Math.Atan(b)
                    Dim r As Double = GeometryMath.CalcDistance(p1, p2) / (2 * Math.Abs(Math.Sin(theta / 2)))
                    a += r * r * (theta - Math.Sin(theta)) / 2
                End If
            Next
            Return a
        End Function

        ''' <summary>
        ''' Outline of the polyline as a plain polygon: arcs are replaced by points no farther
        ''' than precision from the arc.
        ''' </summary>
        Private Function Flatten(pl As MxDrawPolyline, precision As Double) As List(Of MxDrawPoint)
            Dim bl As List(Of Double) = Nothing
            Dim pts As List(Of MxDrawPoint) = Ring(pl, bl)
            Dim res As New List(Of MxDrawPoint)
            Dim n As Integer = pts.Count
            Dim last As Integer = If(pl.IsClosedStatus OrElse n > 2, n - 1, n - 2)
            For i As Integer = 0 To n - 1
                res.Add(pts(i))
                If i > last OrElse i + 1 > n - 1 AndAlso Not pl.IsClosedStatus Then Continue For
                Dim b As Double = bl(i)
                If Math.Abs(b) < Eps Then Continue For
                Dim c As MxDrawPoint = Nothing, r As Double, sa As Double, sweep As Double
                GeometryMath.BulgeArc(pts(i), pts((i + 1) Mod n), b, c, r, sa, sweep)
                Dim stepAng As Double = 2 * Math.Acos(Math.Max(-1, Math.Min(1, 1 - Math.Max(precision, 0.0001) / r)))
                Dim count As Integer = Math.Max(2, CInt(Math.Ceiling(sweep / Math.Max(stepAng, 0.01))))
                For k As Integer = 1 To count - 1
                    Dim f As Double = If(b > 0, k / count, 1 - k / count)
                    res.Add(GeometryMath.GetExtendPoint(c, sa + sweep * f, r))
                Next
            Next
            Return res
        End Function

        ''' <summary>Distance from pt to the polyline's outline, closing edge included.</summary>
        Private Function OutlineDistance(pt As MxDrawPoint, pl As MxDrawPolyline) As Double
            Dim closed As MxDrawPolyline = pl
            If Not pl.IsClosedStatus AndAlso pl.NumVerts > 2 Then
                Dim bl As List(Of Double) = Nothing
                closed = Build(Ring(pl, bl), bl, True)
            End If
            Return GeometryMath.GetPointToCurveDistance(closed, pt, False)
        End Function

        Private Function InsideCore(pt As MxDrawPoint, pl As MxDrawPolyline, tol As Double, precision As Double) As Boolean
            If pl Is Nothing OrElse pl.NumVerts = 0 Then Return False
            If OutlineDistance(pt, pl) <= tol Then Return True
            Dim poly As List(Of MxDrawPoint) = Flatten(pl, precision)
            If poly.Count < 3 Then Return False
            Dim inside As Boolean = False
            Dim j As Integer = poly.Count - 1
            For i As Integer = 0 To poly.Count - 1
                Dim pi As MxDrawPoint = poly(i), pj As MxDrawPoint = poly(j)
                If (pi.y > pt.y) <> (pj.y > pt.y) Then
                    Dim xCross As Double = pi.x + (pt.y - pi.y) * (pj.x - pi.x) / (pj.y - pi.y)
                    If pt.x < xCross Then inside = Not inside
                End If
                j = i
            Next
            Return inside
        End Function

        ''' <summary>
        ''' True when pt lies inside the closed outline or within tol of its edge. Arcs are
        ''' followed to within arcPrecision.
        ''' </summary>
        Public Function IsPointInPolygon(pt As MxDrawPoint, pl As MxDrawPolyline, Optional tol As Double = 0.001, Optional arcPrecision As Double = 1) As Boolean
            Return InsideCore(pt, pl, tol, arcPrecision)
        End Function

        ''' <summary>As IsPointInPolygon, with arcs followed to within 0.01.</summary>
        Public Function IsPointInPolygon2(pt As MxDrawPoint, pl As MxDrawPolyline, Optional tol As Double = 0.001) As Boolean
            Return InsideCore(pt, pl, tol, 0.01)
        End Function

        ''' <summary>
        ''' True when the outline inner lies within outer: every vertex and every segment midpoint of
        ''' inner is inside outer or within tol of its edge.
        ''' </summary>
        Public Function IsContains(outer As MxDrawPolyline, inner As MxDrawPolyline, Optional isIncludeEdge As Boolean = True, Optional tol As Double = 0.001) As Boolean
            If outer Is Nothing OrElse inner Is Nothing OrElse inner.NumVerts = 0 Then Return False
            Dim pts As List(Of MxDrawPoint) = Flatten(inner, 0.5)
            Dim n As Integer = pts.Count
            For i As Integer = 0 To n - 1
                Dim tests As MxDrawPoint() = {pts(i), GeometryMath.GetCenterPoint(pts(i), pts((i + 1) Mod n))}
                For Each p In tests
                    If Not InsideCore(p, outer, tol, 0.5) Then Return False
                    If Not isIncludeEdge AndAlso OutlineDistance(p, outer) <= tol Then Return False
                Next
            Next
            Return True
        End Function

        Public Function NewPolyline(pts As MxDrawPoints, Optional isClosed As Boolean = False) As MxDrawPolyline
            Dim list As New List(Of MxDrawPoint)
            For i As Integer = 0 To pts.Count - 1
                list.Add(pts.Item(i))
            Next
            Return Build(list, Nothing, isClosed)
        End Function

        Public Function NewPolyline(pts As IList(Of MxDrawPoint), Optional isClosed As Boolean = False) As MxDrawPolyline
            Return Build(pts, Nothing, isClosed)
        End Function

        ''' <summary>Closed polyline of two half circles.</summary>
        Public Function NewPolyline(circle As MxDrawCircle) As MxDrawPolyline
            Dim c As MxDrawPoint = circle.Center
            Dim pts As New List(Of MxDrawPoint) From {
                GeometryMath.NewPt(c.x - circle.Radius, c.y), GeometryMath.NewPt(c.x + circle.Radius, c.y)}
            Return Build(pts, New List(Of Double) From {1, 1}, True)
        End Function

        ''' <summary>Two-vertex polyline of the arc.</summary>
        Public Function NewPolyline(arc As MxDrawArc) As MxDrawPolyline
            Return Build(New List(Of MxDrawPoint) From {arc.GetStartPoint(), arc.GetEndPoint()},
                         New List(Of Double) From {GetBulge(arc.StartAngle, arc.EndAngle), 0}, False)
        End Function

        ''' <summary>
        ''' Arc from startPt through midPt to endPt as a two-vertex polyline; Nothing when the
        ''' three points lie on one line or two of them coincide.
        ''' </summary>
        Public Function NewPolyline(startPt As MxDrawPoint, midPt As MxDrawPoint, endPt As MxDrawPoint) As MxDrawPolyline
            Dim b As Double = ThreePointBulge(startPt, midPt, endPt)
            If Double.IsNaN(b) Then Return Nothing
            Return Build(New List(Of MxDrawPoint) From {startPt, endPt}, New List(Of Double) From {b, 0}, False)
        End Function

        Friend Function ThreePointBulge(p1 As MxDrawPoint, p2 As MxDrawPoint, p3 As MxDrawPoint) As Double
            Dim cross As Double = (p2.x - p1.x) * (p3.y - p1.y) - (p2.y - p1.y) * (p3.x - p1.x)
            Dim scale As Double = GeometryMath.CalcDistance(p1, p2) * GeometryMath.CalcDistance(p1, p3)
            If scale < Eps OrElse Math.Abs(cross) <= scale * 0.000000001 Then Return Double.NaN
            ' The arc bends away from the chord on the side of midPt; its sweep is twice the
            ' angle between the chord and the tangent, i.e. 2(π - angle at midPt).
            Dim a As Double = GeometryMath.GetLineRadian(p2, p1) - GeometryMath.GetLineRadian(p2, p3)
            a = GeometryMath.NormRadian(a)
            If a > Math.PI Then a = 2 * Math.PI - a
            Dim sweep As Double = 2 * (Math.PI - a)
            Dim b As Double = Math.Tan(sweep / 4)
            ' midPt to the left of the chord p1→p3 means a counterclockwise arc.
            Return If(cross > 0, b, -b)
        End Function

        ''' <summary>Bulge of an arc running counterclockwise from startAngle to endAngle (radians).</summary>
        Public Function GetBulge(startAngle As Double, endAngle As Double) As Double
            Return Math.Tan(GeometryMath.NormRadian(endAngle - startAngle) / 4)
        End Function

        ''' <summary>Same outline with the vertices in the opposite order.</summary>
        Public Function Reverse(pl As MxDrawPolyline) As MxDrawPolyline
            Dim pts As List(Of MxDrawPoint) = Verts(pl)
            Dim bl As List(Of Double) = Bulges(pl)
            Dim n As Integer = pts.Count
            Dim newPts As New List(Of MxDrawPoint), newB As New List(Of Double)
            For i As Integer = 0 To n - 1
                newPts.Add(pts(n - 1 - i))
                If i < n - 1 Then
                    newB.Add(-bl(n - 2 - i))
                Else
                    newB.Add(If(pl.IsClosedStatus, -bl(n - 1), 0))
                End If
            Next
            Return Build(newPts, newB, pl.IsClosedStatus)
        End Function

        ''' <summary>True when the outline runs clockwise.</summary>
        Public Function GetRatateDirection(pl As MxDrawPolyline) As Boolean
            Dim bl As List(Of Double) = Nothing
            Dim pts As List(Of MxDrawPoint) = Ring(pl, bl)
            Return SignedArea(pts, bl) < 0
        End Function

        ''' <summary>
        ''' Offsets every segment by dist to its left (negative: right); arcs stay concentric,
        ''' straight neighbours meet at the crossing of their offset lines.
        ''' </summary>
        Private Function OffsetLeft(pts As List(Of MxDrawPoint), bl As List(Of Double), closed As Boolean, dist As Double) As MxDrawPolyline
            Dim n As Integer = pts.Count
            If n < 2 Then Return Nothing
            Dim segCount As Integer = If(closed, n, n - 1)
            Dim sStart(segCount - 1) As MxDrawPoint, sEnd(segCount - 1) As MxDrawPoint
            For i As Integer = 0 To segCount - 1
                Dim p1 As MxDrawPoint = pts(i), p2 As MxDrawPoint = pts((i + 1) Mod n)
                If Math.Abs(bl(i)) < Eps Then
                    Dim nr As Double = GeometryMath.GetLineRadian(p1, p2) + Math.PI / 2
                    sStart(i) = GeometryMath.GetExtendPoint(p1, nr, dist)
                    sEnd(i) = GeometryMath.GetExtendPoint(p2, nr, dist)
                Else
                    Dim c As MxDrawPoint = Nothing, r As Double, sa As Double, sweep As Double
                    GeometryMath.BulgeArc(p1, p2, bl(i), c, r, sa, sweep)
                    ' The centre is to the left of a counterclockwise arc.
                    Dim nrad As Double = If(bl(i) > 0, r - dist, r + dist)
                    If nrad <= Eps Then Return Nothing
                    sStart(i) = GeometryMath.GetExtendPoint(c, p1, nrad - r)
                    sEnd(i) = GeometryMath.GetExtendPoint(c, p2, nrad - r)
                End If
            Next
            Dim res As New List(Of MxDrawPoint)
            For i As Integer = 0 To n - 1
                Dim prev As Integer = If(i = 0, If(closed, segCount - 1, -1), i - 1)
                Dim cur As Integer = If(i < segCount, i, -1)
                If prev < 0 Then
                    res.Add(sStart(cur))
                ElseIf cur < 0 Then
                    res.Add(sEnd(prev))
                ElseIf Math.Abs(bl(prev)) < Eps AndAlso Math.Abs(bl(cur)) < Eps Then
                    Dim ip As MxDrawPoint = GeometryMath.GetTwoLineIntersectPoint(sStart(prev), sEnd(prev), sStart(cur), sEnd(cur))
                    res.Add(If(ip, sStart(cur)))
                ElseIf Math.Abs(bl(prev)) < Eps Then
                    res.Add(sStart(cur))
                Else
                    res.Add(sEnd(prev))
                End If
            Next
            Return Build(res, bl, closed)
        End Function

        ''' <summary>Outline moved outward by dist (inward for a negative dist).</summary>
        Public Function ScalePolyline(pl As MxDrawPolyline, dist As Double) As MxDrawPolyline
            Dim bl As List(Of Double) = Nothing
            Dim pts As List(Of MxDrawPoint) = Ring(pl, bl)
            If pts.Count < 2 Then Return Nothing
            ' Outward is to the right of a counterclockwise outline.
            Dim sign As Double = If(SignedArea(pts, bl) >= 0, -1, 1)
            Return OffsetLeft(pts, bl, True, sign * dist)
        End Function

        ''' <summary>Copy of the polyline moved by dist towards the side of sidePt; Nothing if it cannot be built.</summary>
        Public Function OfferSet(pl As MxDrawPolyline, sidePt As MxDrawPoint, dist As Double) As MxDrawPolyline
            Dim pts As List(Of MxDrawPoint) = Verts(pl)
            Dim bl As List(Of Double) = Bulges(pl)
            Dim n As Integer = pts.Count
            If n < 2 Then Return Nothing
            Dim closed As Boolean = pl.IsClosedStatus
            Dim segCount As Integer = If(closed, n, n - 1)
            ' The side is taken from the segment nearest sidePt.
            Dim best As Double = Double.MaxValue, side As Double = 1
            For i As Integer = 0 To segCount - 1
                Dim p1 As MxDrawPoint = pts(i), p2 As MxDrawPoint = pts((i + 1) Mod n)
                Dim d As Double, s As Double
                If Math.Abs(bl(i)) < Eps Then
                    d = GeometryMath.GetPointToLineDistance(sidePt, p1, p2, False)
                    s = (p2.x - p1.x) * (sidePt.y - p1.y) - (p2.y - p1.y) * (sidePt.x - p1.x)
                Else
                    Dim c As MxDrawPoint = Nothing, r As Double, sa As Double, sweep As Double
                    GeometryMath.BulgeArc(p1, p2, bl(i), c, r, sa, sweep)
                    d = GeometryMath.ArcDistance(sidePt, c, r, sa, sweep)
                    Dim insideCircle As Boolean = GeometryMath.CalcDistance(sidePt, c) < r
                    s = If(insideCircle = (bl(i) > 0), 1, -1)
                End If
                If d < best Then best = d : side = If(s >= 0, 1, -1)
            Next
            Return OffsetLeft(pts, bl, closed, side * dist)
        End Function

        ''' <summary>
        ''' Removes repeated vertices and vertices lying within tol of the straight line through
        ''' their neighbours. Returns a new polyline.
        ''' </summary>
        Public Function MergeColinearPoint(pl As MxDrawPolyline, tol As Double) As MxDrawPolyline
            Dim closed As Boolean = pl.IsClosedStatus
            Dim bl As List(Of Double) = Nothing
            Dim pts As List(Of MxDrawPoint) = If(closed, Ring(pl, bl), Verts(pl))
            If Not closed Then bl = Bulges(pl)
            Dim changed As Boolean = True
            While changed AndAlso pts.Count > 2
                changed = False
                Dim n As Integer = pts.Count
                For i As Integer = 0 To n - 1
                    If Not closed AndAlso (i = 0 OrElse i = n - 1) Then Continue For
                    Dim ip As Integer = (i - 1 + n) Mod n, inx As Integer = (i + 1) Mod n
                    Dim same As Boolean = GeometryMath.IsSamePoint(pts(ip), pts(i), tol) AndAlso Math.Abs(bl(ip)) < Eps
                    Dim straight As Boolean = Math.Abs(bl(ip)) < Eps AndAlso Math.Abs(bl(i)) < Eps AndAlso
                        GeometryMath.IsPointOnLine(pts(i), pts(ip), pts(inx), False, tol)
                    If same Then
                        bl(ip) = bl(i)
                    End If
                    If same OrElse straight Then
                        pts.RemoveAt(i)
                        bl.RemoveAt(i)
                        changed = True
                        Exit For
                    End If
                Next
            End While
            Return Build(pts, bl, closed)
        End Function

        ''' <summary>Closed by flag, or last vertex within tol of the first.</summary>
        Public Function IsClosed(pl As MxDrawPolyline, Optional tol As Double = 0) As Boolean
            If pl.IsClosedStatus Then Return True
            Dim n As Integer = pl.NumVerts
            If n < 3 Then Return False
            Return GeometryMath.CalcDistance(pl.GetPointAt(0), pl.GetPointAt(n - 1)) <= tol
        End Function

        ''' <summary>Two vertices joined by two half circles that turn the same way.</summary>
        Public Function IsCircle(pl As MxDrawPolyline) As Boolean
            Dim bl As List(Of Double) = Nothing
            Dim pts As List(Of MxDrawPoint) = Ring(pl, bl)
            If pts.Count <> 2 Then Return False
            Return Math.Abs(Math.Abs(bl(0)) - 1) < 0.001 AndAlso Math.Abs(bl(1) - bl(0)) < 0.001 AndAlso
                GeometryMath.CalcDistance(pts(0), pts(1)) > Eps
        End Function

        Public Function ToCircle(pl As MxDrawPolyline) As MxDrawCircle
            If Not IsCircle(pl) Then Return Nothing
            Dim c As MxDrawCircle = New MxDrawCircle()
            c.Center = GeometryMath.GetCenterPoint(pl.GetPointAt(0), pl.GetPointAt(1))
            c.Radius = GeometryMath.CalcDistance(pl.GetPointAt(0), pl.GetPointAt(1)) / 2
            Return c
        End Function

        ''' <summary>A single arc segment: two vertices with a bulge on the first.</summary>
        Public Function IsArc(pl As MxDrawPolyline) As Boolean
            Return pl.NumVerts = 2 AndAlso Not pl.IsClosedStatus AndAlso Math.Abs(pl.GetBulgeAt(0)) > Eps
        End Function

        ''' <summary>All segments straight and all vertices on one line.</summary>
        Public Function IsLine(pl As MxDrawPolyline) As Boolean
            Dim n As Integer = pl.NumVerts
            If n < 2 Then Return False
            For i As Integer = 0 To n - 2
                If Math.Abs(pl.GetBulgeAt(i)) > Eps Then Return False
            Next
            Dim ends As MxDrawPoints = GeometryMath.GetMaxLenTwoPoint(Verts(pl).ToArray())
            For i As Integer = 0 To n - 1
                If Not GeometryMath.IsPointOnLine(pl.GetPointAt(i), ends.Item(0), ends.Item(1), True, 0.001) Then Return False
            Next
            Return True
        End Function

        ''' <summary>Arc of the first curved segment; Nothing if every segment is straight.</summary>
        Public Function ToArc(pl As MxDrawPolyline) As MxDrawArc
            Dim n As Integer = pl.NumVerts
            For i As Integer = 0 To n - 1
                If i = n - 1 AndAlso Not pl.IsClosedStatus Then Exit For
                If Math.Abs(pl.GetBulgeAt(i)) > Eps Then Return ToArc(pl.GetPointAt(i), pl.GetPointAt((i + 1) Mod n), pl.GetBulgeAt(i))
            Next
            Return Nothing
        End Function

        ''' <summary>Arc from startPt to endPt with the bulge; Nothing for a zero bulge.</summary>
        Public Function ToArc(startPt As MxDrawPoint, endPt As MxDrawPoint, bulge As Double) As MxDrawArc
            If Math.Abs(bulge) < Eps Then Return Nothing
            Dim c As MxDrawPoint = Nothing, r As Double, sa As Double, sweep As Double
            GeometryMath.BulgeArc(startPt, endPt, bulge, c, r, sa, sweep)
            Dim arc As MxDrawArc = New MxDrawArc()
            arc.Center = c
            arc.Radius = r
            arc.StartAngle = sa
            arc.EndAngle = GeometryMath.NormRadian(sa + sweep)
            Return arc
        End Function

        ''' <summary>One line per segment (a curved segment gives its chord), closing segment included.</summary>
        Public Function ToLines(pl As MxDrawPolyline) As List(Of MxDrawLine)
            Dim res As New List(Of MxDrawLine)
            Dim n As Integer = pl.NumVerts
            Dim last As Integer = If(pl.IsClosedStatus, n - 1, n - 2)
            For i As Integer = 0 To last
                Dim l As MxDrawLine = New MxDrawLine()
                l.StartPoint = pl.GetPointAt(i)
                l.EndPoint = pl.GetPointAt((i + 1) Mod n)
                res.Add(l)
            Next
            Return res
        End Function

        Public Function ToPoints(pl As MxDrawPolyline) As MxDrawPoints
            Dim res As MxDrawPoints = New MxDrawPoints()
            For i As Integer = 0 To pl.NumVerts - 1
                res.Add2(pl.GetPointAt(i))
            Next
            Return res
        End Function

        ''' <summary>A point strictly inside the closed outline (its centre if that is inside).</summary>
        Public Function GetPolylineInnerPt(pl As MxDrawPolyline) As MxDrawPoint
            Dim poly As List(Of MxDrawPoint) = Flatten(pl, 0.1)
            If poly.Count = 0 Then Return Nothing
            Dim minY As Double = poly.Min(Function(p) p.y), maxY As Double = poly.Max(Function(p) p.y)
            Dim cx As Double = poly.Average(Function(p) p.x), cy As Double = poly.Average(Function(p) p.y)
            Dim center As MxDrawPoint = GeometryMath.NewPt(cx, cy)
            If InsideCore(center, pl, -1, 0.1) AndAlso OutlineDistance(center, pl) > 0.001 Then Return center
            ' Otherwise the middle of the widest inside stretch of a horizontal line is taken.
            For Each f In New Double() {0.5, 0.25, 0.75, 0.125, 0.375, 0.625, 0.875}
                Dim y As Double = minY + (maxY - minY) * f
                Dim xs As New List(Of Double)
                For i As Integer = 0 To poly.Count - 1
                    Dim a As MxDrawPoint = poly(i), b As MxDrawPoint = poly((i + 1) Mod poly.Count)
                    If (a.y > y) <> (b.y > y) Then xs.Add(a.x + (y - a.y) * (b.x - a.x) / (b.y - a.y))
                Next
                xs.Sort()
                Dim bestW As Double = 0, bestX As Double = 0
                For k As Integer = 0 To xs.Count - 2 Step 2
                    If xs(k + 1) - xs(k) > bestW Then bestW = xs(k + 1) - xs(k) : bestX = (xs(k) + xs(k + 1)) / 2
                Next
                If bestW > 0 Then Return GeometryMath.NewPt(bestX, y)
            Next
            Return center
        End Function

        ''' <summary>
        ''' Crossings of the line pt1-pt2 (unbounded if isExtend) with the polyline, ordered from
        ''' pt1 along the line.
        ''' </summary>
        Public Function GetIntersectPointWithLine(pl As MxDrawPolyline, pt1 As MxDrawPoint, pt2 As MxDrawPoint, isExtend As Boolean) As MxDrawPoints
            Dim line As MxDrawLine = New MxDrawLine()
            line.StartPoint = pt1
            line.EndPoint = pt2
            Dim opt As MCAD_McExtendOption = If(isExtend, MCAD_McExtendOption.mcExtendThisEntity, MCAD_McExtendOption.mcExtendNone)
            Dim found As MxDrawPoints = line.IntersectWith(pl, opt)
            Dim list As New List(Of MxDrawPoint)
            If found IsNot Nothing Then
                For i As Integer = 0 To found.Count - 1
                    If Not list.Any(Function(p) GeometryMath.IsSamePoint(p, found.Item(i), 0.000001)) Then list.Add(found.Item(i))
                Next
            End If
            Dim res As MxDrawPoints = New MxDrawPoints()
            For Each p In list.OrderBy(Function(q) GeometryMath.ProjectParam(q.x, q.y, pt1.x, pt1.y, pt2.x, pt2.y))
                res.Add2(p)
            Next
            Return res
        End Function

        ''' <summary>True when the line pt1-pt2 (unbounded if isExtend) meets the polyline, or passes within tol of it.</summary>
        Public Function IsIntersectPointWithLine(pl As MxDrawPolyline, pt1 As MxDrawPoint, pt2 As MxDrawPoint, tol As Double, isExtend As Boolean) As Boolean
            If GetIntersectPointWithLine(pl, pt1, pt2, isExtend).Count > 0 Then Return True
            If tol <= 0 Then Return False
            For i As Integer = 0 To pl.NumVerts - 1
                If GeometryMath.GetPointToLineDistance(pl.GetPointAt(i), pt1, pt2, isExtend) <= tol Then Return True
            Next
            Return False
        End Function

        Public Function IsEntityInserct(ent1 As MxDrawEntity, ent2 As MxDrawEntity) As Boolean
            Return GeometryMath.IsEntityInserct(ent1, ent2)
        End Function

        ''' <summary>First segment of the polyline (from its first vertex); False with fewer than two vertices.</summary>
        Public Function GetEndLine(pl As MxDrawPolyline, ByRef pt1 As MxDrawPoint, ByRef pt2 As MxDrawPoint) As Boolean
            If pl Is Nothing OrElse pl.NumVerts < 2 Then Return False
            pt1 = pl.GetPointAt(0)
            pt2 = pl.GetPointAt(1)
            Return True
        End Function

        ''' <summary>
        ''' Joins the line to an end of the polyline that one of its ends meets within tol (an empty
        ''' polyline takes both ends). False when it touches neither end.
        ''' </summary>
        Public Function AddLineOnEnd(line As MxDrawLine, pl As MxDrawPolyline, tol As Double) As Boolean
            Dim sp As MxDrawPoint = line.StartPoint, ep As MxDrawPoint = line.EndPoint
            Dim n As Integer = pl.NumVerts
            If n = 0 Then
                pl.AddVertexAt(sp, 0, -1, -1)
                pl.AddVertexAt(ep, 0, -1, -1)
                Return True
            End If
            Dim first As MxDrawPoint = pl.GetPointAt(0), last As MxDrawPoint = pl.GetPointAt(n - 1)
            If GeometryMath.IsSamePoint(sp, last, tol) Then
                pl.AddVertexAt(ep, 0, -1, -1)
            ElseIf GeometryMath.IsSamePoint(ep, last, tol) Then
                pl.AddVertexAt(sp, 0, -1, -1)
            ElseIf GeometryMath.IsSamePoint(ep, first, tol) Then
                PrependVertex(pl, sp)
            ElseIf GeometryMath.IsSamePoint(sp, first, tol) Then
                PrependVertex(pl, ep)
            Else
                Return False
            End If
            Return True
        End Function

        Private Sub PrependVertex(pl As MxDrawPolyline, pt As MxDrawPoint)
            Dim pts As List(Of MxDrawPoint) = Verts(pl)
            Dim bl As List(Of Double) = Bulges(pl)
            For i As Integer = pl.NumVerts - 1 To 0 Step -1
                pl.RemoveVertexAt(i)
            Next
            pl.AddVertexAt(pt, 0, -1, -1)
            For i As Integer = 0 To pts.Count - 1
                pl.AddVertexAt(pts(i), bl(i), -1, -1)
            Next
        End Sub

        ''' <summary>Same vertices (within 0.01) in the same or reverse order, from any start for closed ones.</summary>
        Public Function IsSamePolyline(pl1 As MxDrawPolyline, pl2 As MxDrawPolyline) As Boolean
            Dim b1 As List(Of Double) = Nothing, b2 As List(Of Double) = Nothing
            Dim a As List(Of MxDrawPoint) = Ring(pl1, b1), b As List(Of MxDrawPoint) = Ring(pl2, b2)
            If a.Count <> b.Count OrElse a.Count = 0 Then Return False
            Dim n As Integer = a.Count
            Dim cyclic As Boolean = IsClosed(pl1, 0.01) AndAlso IsClosed(pl2, 0.01)
            For Each dirSign In New Integer() {1, -1}
                For shift As Integer = 0 To If(cyclic, n - 1, If(dirSign = 1, 0, n - 1))
                    If Not cyclic AndAlso shift <> If(dirSign = 1, 0, n - 1) Then Continue For
                    Dim ok As Boolean = True
                    For i As Integer = 0 To n - 1
                        Dim j As Integer = ((shift + dirSign * i) Mod n + n) Mod n
                        If Not GeometryMath.IsSamePoint(a(i), b(j), 0.01) Then ok = False : Exit For
                    Next
                    If ok Then Return True
                Next
            Next
            Return False
        End Function

        ''' <summary>
        ''' True when some edge of pl1 and some edge of pl2 lie on one line and overlap by more
        ''' than 1 unit.
        ''' </summary>
        Public Function ExitsCoverEage(pl1 As MxDrawPolyline, pl2 As MxDrawPolyline) As Boolean
            For Each e1 In ToLines(pl1)
                For Each e2 In ToLines(pl2)
                    If Not GeometryMath.IsTwoLineColinear(e1.StartPoint, e1.EndPoint, e2.StartPoint, e2.EndPoint, 1) Then Continue For
                    Dim len As Double = GeometryMath.CalcDistance(e1.StartPoint, e1.EndPoint)
                    If len < Eps Then Continue For
                    Dim t1 As Double = GeometryMath.ProjectParam(e2.StartPoint.x, e2.StartPoint.y, e1.StartPoint.x, e1.StartPoint.y, e1.EndPoint.x, e1.EndPoint.y)
                    Dim t2 As Double = GeometryMath.ProjectParam(e2.EndPoint.x, e2.EndPoint.y, e1.StartPoint.x, e1.StartPoint.y, e1.EndPoint.x, e1.EndPoint.y)
                    Dim overlap As Double = (Math.Min(1, Math.Max(t1, t2)) - Math.Max(0, Math.Min(t1, t2))) * len
                    If overlap > 1 Then Return True
                Next
            Next
            Return False
        End Function

        ''' <summary>Mirror image about the line at angle degrees through the centre of the polyline's box.</summary>
        Public Function GetMirrorPolyline(pl As MxDrawPolyline, angle As Double) As MxDrawPolyline
            Dim pts As List(Of MxDrawPoint) = Verts(pl)
            If pts.Count = 0 Then Return Build(pts, Nothing, pl.IsClosedStatus)
            Dim c As MxDrawPoint = GeometryMath.NewPt((pts.Min(Function(p) p.x) + pts.Max(Function(p) p.x)) / 2,
                                                      (pts.Min(Function(p) p.y) + pts.Max(Function(p) p.y)) / 2)
            Dim r As Double = GeometryMath.AngleToRadian(angle)
            Dim res As New List(Of MxDrawPoint), bl As New List(Of Double)
            For i As Integer = 0 To pts.Count - 1
                res.Add(MirrorPt(pts(i), c, r))
                bl.Add(-pl.GetBulgeAt(i))
            Next
            Return Build(res, bl, pl.IsClosedStatus)
        End Function

        Private Function MirrorPt(pt As MxDrawPoint, c As MxDrawPoint, radian As Double) As MxDrawPoint
            Dim dx As Double = pt.x - c.x, dy As Double = pt.y - c.y
            Dim cs As Double = Math.Cos(2 * radian), sn As Double = Math.Sin(2 * radian)
            Return GeometryMath.NewPt(c.x + dx * cs + dy * sn, c.y + dx * sn - dy * cs, pt.z)
        End Function

        ''' <summary>
        ''' The shape in its standard place: the centre of its box at the origin and its longest
        ''' edge along the X axis.
        ''' </summary>
        Public Function GetDefultPolyline(pl As MxDrawPolyline) As MxDrawPolyline
            Dim bl As List(Of Double) = Nothing
            Dim pts As List(Of MxDrawPoint) = Ring(pl, bl)
            Dim n As Integer = pts.Count
            If n = 0 Then Return Nothing
            Dim longest As Integer = 0
            For i As Integer = 0 To n - 1
                If GeometryMath.CalcDistance(pts(i), pts((i + 1) Mod n)) > GeometryMath.CalcDistance(pts(longest), pts((longest + 1) Mod n)) + 0.000001 Then longest = i
            Next
            Dim rot As Double = -GeometryMath.GetLineRadian(pts(longest), pts((longest + 1) Mod n))
            Dim turned As New List(Of MxDrawPoint)
            For Each p In pts
                turned.Add(GeometryMath.NewPt(p.x * Math.Cos(rot) - p.y * Math.Sin(rot), p.x * Math.Sin(rot) + p.y * Math.Cos(rot)))
            Next
            Dim cx As Double = (turned.Min(Function(p) p.x) + turned.Max(Function(p) p.x)) / 2
            Dim cy As Double = (turned.Min(Function(p) p.y) + turned.Max(Function(p) p.y)) / 2
            Dim res As New List(Of MxDrawPoint)
            For Each p In turned
                res.Add(GeometryMath.NewPt(p.x - cx, p.y - cy))
            Next
            Return Build(res, bl, True)
        End Function

        Public Function IsSameClosedPolyline(pl1 As MxDrawPolyline, pl2 As MxDrawPolyline) As Boolean
            Dim insertPt As MxDrawPoint = Nothing, rotateAng As Double, isMirror As Boolean
            Return IsSameClosedPolyline(pl1, pl2, insertPt, rotateAng, isMirror)
        End Function

        ''' <summary>
        ''' True when the closed outline pl2 is pl1 placed elsewhere: optionally mirrored about the
        ''' Y axis, turned by rotateAng (radians) about the origin and moved by insertPt. Edges and
        ''' bulges must agree within 0.5 units.
        ''' </summary>
        Public Function IsSameClosedPolyline(pl1 As MxDrawPolyline, pl2 As MxDrawPolyline, ByRef insertPt As MxDrawPoint, ByRef rotateAng As Double, ByRef isMirror As Boolean) As Boolean
            Dim b1 As List(Of Double) = Nothing, b2 As List(Of Double) = Nothing
            Dim a As List(Of MxDrawPoint) = Ring(pl1, b1), b As List(Of MxDrawPoint) = Ring(pl2, b2)
            Dim n As Integer = a.Count
            If n = 0 OrElse n <> b.Count Then Return False
            For Each mirror In New Boolean() {False, True}
                ' Source after the mirror: x -> -x reverses the turning sense of arcs.
                Dim src As New List(Of MxDrawPoint)
                For Each p In a
                    src.Add(GeometryMath.NewPt(If(mirror, -p.x, p.x), p.y))
                Next
                For shift As Integer = 0 To n - 1
                    For Each dirSign In New Integer() {1, -1}
                        Dim j0 As Integer = shift, j1 As Integer = ((shift + dirSign) Mod n + n) Mod n
                        Dim i1 As Integer = 1 Mod n
                        Dim rot As Double = 0
                        If n > 1 Then rot = GeometryMath.GetLineRadian(b(j0), b(j1)) - GeometryMath.GetLineRadian(src(0), src(i1))
                        Dim cs As Double = Math.Cos(rot), sn As Double = Math.Sin(rot)
                        Dim tx As Double = b(j0).x - (src(0).x * cs - src(0).y * sn)
                        Dim ty As Double = b(j0).y - (src(0).x * sn + src(0).y * cs)
                        Dim ok As Boolean = True
                        For i As Integer = 0 To n - 1
                            Dim j As Integer = ((shift + dirSign * i) Mod n + n) Mod n
                            Dim qx As Double = src(i).x * cs - src(i).y * sn + tx, qy As Double = src(i).x * sn + src(i).y * cs + ty
                            If Math.Abs(qx - b(j).x) > 0.5 OrElse Math.Abs(qy - b(j).y) > 0.5 Then ok = False : Exit For
                            ' The bulge of edge i in the source must match the same edge in the target.
                            Dim srcB As Double = If(mirror, -b1(i), b1(i))
                            Dim tgtB As Double = If(dirSign = 1, b2(j), -b2(((j - 1) Mod n + n) Mod n))
                            If Math.Abs(srcB - tgtB) > 0.01 Then ok = False : Exit For
                        Next
                        If ok Then
                            insertPt = GeometryMath.NewPt(tx, ty)
                            rotateAng = GeometryMath.NormRadian(rot)
                            isMirror = mirror
                            Return True
                        End If
                    Next
                Next
            Next
            Return False
        End Function

    End Module
End Namespace
