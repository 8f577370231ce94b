Imports MxDrawXLib

Namespace MxMath
    ''' <summary>
    ''' Plane geometry on drawing points. Angles named "Angle" are degrees, "Radian" radians; both
    ''' are measured counterclockwise from the X axis. Z is ignored unless a member says otherwise.
    ''' </summary>
    Public Module GeometryMath

        Private Const Eps As Double = 0.000000001

        Friend Function NewPt(x As Double, y As Double, Optional z As Double = 0) As MxDrawPoint
            Dim pt As MxDrawPoint = New MxDrawPoint()
            pt.x = x
            pt.y = y
            pt.z = z
            Return pt
        End Function

        Friend Function NormRadian(value As Double) As Double
            Dim r As Double = value Mod (2 * Math.PI)
            If r < 0 Then r += 2 * Math.PI
            If r >= 2 * Math.PI - 0.000000000001 Then r = 0
            Return r
        End Function

        Friend Function NormAngle(value As Double) As Double
            Dim r As Double = value Mod 360.0
            If r < 0 Then r += 360.0
            If r >= 360.0 - 0.000000001 Then r = 0
            Return r
        End Function

        ''' <summary>Smallest difference of two directions in degrees, 0 to 180.</summary>
        Private Function AngleGap(a1 As Double, a2 As Double) As Double
            Dim d As Double = NormAngle(a1 - a2)
            Return Math.Min(d, 360.0 - d)
        End Function

        ''' <summary>Parameter of the foot of pt on the line p1-p2 (0 at p1, 1 at p2).</summary>
        Friend Function ProjectParam(px As Double, py As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
            Dim dx As Double = x2 - x1, dy As Double = y2 - y1
            Dim l2 As Double = dx * dx + dy * dy
            If l2 < Eps Then Return 0
            Return ((px - x1) * dx + (py - y1) * dy) / l2
        End Function

        Friend Function SegmentDistance(px As Double, py As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double, isExtend As Boolean) As Double
            Dim t As Double = ProjectParam(px, py, x1, y1, x2, y2)
            If Not isExtend Then t = Math.Max(0, Math.Min(1, t))
            Dim fx As Double = x1 + t * (x2 - x1), fy As Double = y1 + t * (y2 - y1)
            Return Math.Sqrt((px - fx) * (px - fx) + (py - fy) * (py - fy))
        End Function

        Public Function AngleToRadian(angle As Double) As Double
            Return angle * Math.PI / 180.0
        End Function

        Public Function RadianToAngle(radian As Double) As Double
            Return radian * 180.0 / Math.PI
        End Function

        ''' <summary>Sum normalised to 0 - 360.</summary>
        Public Function AddAngle(angle As Double, addValue As Double) As Double
            Return NormAngle(angle + addValue)
        End Function

        ''' <summary>Sum normalised to 0 - 2π.</summary>
        Public Function AddRadian(radian As Double, addValue As Double) As Double
            Return NormRadian(radian + addValue)
        End Function

        ''' <summary>
        ''' Turns a direction into the one of the pair (r, r + π) that reads left to right: the
        ''' result lies in [0, π/2] or (3π/2, 2π).
        ''' </summary>
        Public Function GetLevelRadian(radian As Double) As Double
            Dim r As Double = NormRadian(radian)
            If r > Math.PI / 2 + Eps AndAlso r <= 3 * Math.PI / 2 + Eps Then r = NormRadian(r - Math.PI)
            Return r
        End Function

        ''' <summary>Distance of two points; in the plane unless isIncludeZ.</summary>
        Public Function CalcDistance(pt1 As MxDrawPoint, pt2 As MxDrawPoint, Optional isIncludeZ As Boolean = False) As Double
            Dim dx As Double = pt2.x - pt1.x, dy As Double = pt2.y - pt1.y
            Dim dz As Double = If(isIncludeZ, pt2.z - pt1.z, 0)
            Return Math.Sqrt(dx * dx + dy * dy + dz * dz)
        End Function

        ''' <summary>Direction from pt1 to pt2 in degrees, 0 to 360.</summary>
        Public Function GetLineAngle(pt1 As MxDrawPoint, pt2 As MxDrawPoint) As Double
            Return RadianToAngle(GetLineRadian(pt1, pt2))
        End Function

        ''' <summary>Direction from pt1 to pt2 in radians, 0 to 2π.</summary>
        Public Function GetLineRadian(pt1 As MxDrawPoint, pt2 As MxDrawPoint) As Double
            Return NormRadian(Math.Atan2(pt2.y - pt1.y, pt2.x - pt1.x))
        End Function

        ''' <summary>Smallest angle in radians (0 to π/2) between the line and the X axis. A segment shorter than tol has no direction and gives π/2.</summary>
        Public Function GetMinRadianToXAxis(pt1 As MxDrawPoint, pt2 As MxDrawPoint, tol As Double) As Double
            If CalcDistance(pt1, pt2) < tol Then Return Math.PI / 2
            Dim r As Double = GetLineRadian(pt1, pt2) Mod Math.PI
            Return Math.Min(r, Math.PI - r)
        End Function

        ''' <summary>Counterclockwise turn in degrees (0 to 360) from vertex→pt1 to vertex→pt2.</summary>
        Public Function GetTwoLineRotateAngle(pt1 As MxDrawPoint, vertex As MxDrawPoint, pt2 As MxDrawPoint) As Double
            Return NormAngle(GetLineAngle(vertex, pt2) - GetLineAngle(vertex, pt1))
        End Function

        ''' <summary>The point at distance dist past pt2 on the line from pt1 through pt2 (back toward pt1 for a negative dist).</summary>
        Public Function GetExtendPoint(pt1 As MxDrawPoint, pt2 As MxDrawPoint, dist As Double) As MxDrawPoint
            Dim len As Double = CalcDistance(pt1, pt2)
            If len < Eps Then Return NewPt(pt2.x, pt2.y, pt2.z)
            Return NewPt(pt2.x + (pt2.x - pt1.x) / len * dist, pt2.y + (pt2.y - pt1.y) / len * dist, pt2.z)
        End Function

        ''' <summary>The point at distance dist from pt in the direction radian.</summary>
        Public Function GetExtendPoint(pt As MxDrawPoint, radian As Double, dist As Double) As MxDrawPoint
            Return NewPt(pt.x + Math.Cos(radian) * dist, pt.y + Math.Sin(radian) * dist, pt.z)
        End Function

        Public Function GetCenterPoint(pt1 As MxDrawPoint, pt2 As MxDrawPoint) As MxDrawPoint
            Return NewPt((pt1.x + pt2.x) / 2, (pt1.y + pt2.y) / 2, (pt1.z + pt2.z) / 2)
        End Function

        ''' <summary>Rotates pt about center by angle degrees counterclockwise.</summary>
        Public Function RotatePoint(center As MxDrawPoint, pt As MxDrawPoint, angle As Double) As MxDrawPoint
            Dim r As Double = AngleToRadian(angle)
            Dim dx As Double = pt.x - center.x, dy As Double = pt.y - center.y
            Return NewPt(center.x + dx * Math.Cos(r) - dy * Math.Sin(r), center.y + dx * Math.Sin(r) + dy * Math.Cos(r), pt.z)
        End Function

        ''' <summary>Foot of the perpendicular from pt to the (unbounded) line through linePt1 and linePt2.</summary>
        Public Function GetPedalPoint(pt As MxDrawPoint, linePt1 As MxDrawPoint, linePt2 As MxDrawPoint) As MxDrawPoint
            Return GetPedalPoint(pt.x, pt.y, linePt1.x, linePt1.y, linePt2.x, linePt2.y)
        End Function

        Public Function GetPedalPoint(x As Double, y As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double) As MxDrawPoint
            Dim t As Double = ProjectParam(x, y, x1, y1, x2, y2)
            Return NewPt(x1 + t * (x2 - x1), y1 + t * (y2 - y1))
        End Function

        ''' <summary>
        ''' The two ends of a segment through center, perpendicular to the direction radian:
        ''' len1 to its left and len2 to its right.
        ''' </summary>
        Public Function GetPedalLine(center As MxDrawPoint, radian As Double, len1 As Double, len2 As Double) As MxDrawPoint()
            Dim n As Double = radian + Math.PI / 2
            Return New MxDrawPoint() {GetExtendPoint(center, n, len1), GetExtendPoint(center, n, -len2)}
        End Function

        ''' <summary>Distance from pt to the line (isExtend) or to the segment linePt1-linePt2.</summary>
        Public Function GetPointToLineDistance(pt As MxDrawPoint, linePt1 As MxDrawPoint, linePt2 As MxDrawPoint, Optional isExtend As Boolean = True) As Double
            Return SegmentDistance(pt.x, pt.y, linePt1.x, linePt1.y, linePt2.x, linePt2.y, isExtend)
        End Function

        ''' <summary>True when the foot of pt falls between the segment's ends (ends included).</summary>
        Public Function IsPointProjectOnSegment(pt As MxDrawPoint, linePt1 As MxDrawPoint, linePt2 As MxDrawPoint) As Boolean
            Dim t As Double = ProjectParam(pt.x, pt.y, linePt1.x, linePt1.y, linePt2.x, linePt2.y)
            Return t >= -Eps AndAlso t <= 1 + Eps
        End Function

        ''' <summary>True when pt lies within tol of the segment, or of the whole line if isExtend.</summary>
        Public Function IsPointOnLine(pt As MxDrawPoint, linePt1 As MxDrawPoint, linePt2 As MxDrawPoint, isExtend As Boolean, tol As Double) As Boolean
            Return GetPointToLineDistance(pt, linePt1, linePt2, isExtend) <= tol
        End Function

        Public Function IsSamePoint(pt1 As MxDrawPoint, pt2 As MxDrawPoint, Optional tol As Double = 0.001) As Boolean
            If pt1 Is Nothing OrElse pt2 Is Nothing Then Return False
            Return CalcDistance(pt1, pt2) <= tol
        End Function

        ''' <summary>Directions (degrees) equal within tol.</summary>
        Public Function IsSameAngle(angle1 As Double, angle2 As Double, tol As Double) As Boolean
            Return AngleGap(angle1, angle2) <= tol
        End Function

        ''' <summary>Directions (degrees) opposite within tol.</summary>
        Public Function IsInverseAngle(angle1 As Double, angle2 As Double, tol As Double) As Boolean
            Return AngleGap(angle1, angle2 + 180.0) <= tol
        End Function

        Public Function IsSameOrInverseAngle(angle1 As Double, angle2 As Double, Optional tol As Double = 0.001) As Boolean
            Return IsSameAngle(angle1, angle2, tol) OrElse IsInverseAngle(angle1, angle2, tol)
        End Function

        ''' <summary>Directions (degrees) at right angles within tol.</summary>
        Public Function IsTwoAngleVerticle(angle1 As Double, angle2 As Double, tol As Double) As Boolean
            Return Math.Abs(AngleGap(angle1, angle2) - 90.0) <= tol
        End Function

        ''' <summary>
        ''' True when the segments are parallel: the sine of the angle between them is at most tol.
        ''' With isSameDirection they must also point the same way.
        ''' </summary>
        Public Function IsParallel(pt1 As MxDrawPoint, pt2 As MxDrawPoint, pt3 As MxDrawPoint, pt4 As MxDrawPoint, Optional tol As Double = 0.001, Optional isSameDirection As Boolean = False) As Boolean
            Dim l1 As Double = CalcDistance(pt1, pt2), l2 As Double = CalcDistance(pt3, pt4)
            If l1 < Eps OrElse l2 < Eps Then Return False
            Dim ux As Double = (pt2.x - pt1.x) / l1, uy As Double = (pt2.y - pt1.y) / l1
            Dim vx As Double = (pt4.x - pt3.x) / l2, vy As Double = (pt4.y - pt3.y) / l2
            If Math.Abs(ux * vy - uy * vx) > tol Then Return False
            If isSameDirection AndAlso ux * vx + uy * vy < 0 Then Return False
            Return True
        End Function

        ''' <summary>True when the two segments are at right angles (within 0.001 of the sine).</summary>
        Public Function IsTwoLineVerticle(pt1 As MxDrawPoint, pt2 As MxDrawPoint, pt3 As MxDrawPoint, pt4 As MxDrawPoint) As Boolean
            Dim l1 As Double = CalcDistance(pt1, pt2), l2 As Double = CalcDistance(pt3, pt4)
            If l1 < Eps OrElse l2 < Eps Then Return False
            Dim dot As Double = ((pt2.x - pt1.x) * (pt4.x - pt3.x) + (pt2.y - pt1.y) * (pt4.y - pt3.y)) / (l1 * l2)
            Return Math.Abs(dot) <= 0.001
        End Function

        ''' <summary>True when both ends of the second segment lie within tol of the line of the first.</summary>
        Public Function IsTwoLineColinear(pt1 As MxDrawPoint, pt2 As MxDrawPoint, pt3 As MxDrawPoint, pt4 As MxDrawPoint, Optional tol As Double = 0.001) As Boolean
            If CalcDistance(pt1, pt2) < Eps Then Return False
            Return GetPointToLineDistance(pt3, pt1, pt2, True) <= tol AndAlso GetPointToLineDistance(pt4, pt1, pt2, True) <= tol
        End Function

        ''' <summary>Same segment in the same direction: pt1 meets pt3 and pt2 meets pt4 within tol.</summary>
        Public Function IsSameLine(pt1 As MxDrawPoint, pt2 As MxDrawPoint, pt3 As MxDrawPoint, pt4 As MxDrawPoint, tol As Double) As Boolean
            Return IsSamePoint(pt1, pt3, tol) AndAlso IsSamePoint(pt2, pt4, tol)
        End Function

        ''' <summary>
        ''' True when the segment pt3-pt4 lies on the segment pt1-pt2 (collinear and between its
        ''' ends, within tol). With isExtend the first is taken as a whole line.
        ''' </summary>
        Public Function IsSegmentCoverSegment(pt1 As MxDrawPoint, pt2 As MxDrawPoint, pt3 As MxDrawPoint, pt4 As MxDrawPoint, Optional isExtend As Boolean = False, Optional tol As Double = 1) As Boolean
            Return IsPointOnLine(pt3, pt1, pt2, isExtend, tol) AndAlso IsPointOnLine(pt4, pt1, pt2, isExtend, tol)
        End Function

        ''' <summary>Intersection of the two unbounded lines; Nothing when they are parallel.</summary>
        Public Function GetTwoLineIntersectPoint(pt1 As MxDrawPoint, pt2 As MxDrawPoint, pt3 As MxDrawPoint, pt4 As MxDrawPoint) As MxDrawPoint
            Dim d1x As Double = pt2.x - pt1.x, d1y As Double = pt2.y - pt1.y
            Dim d2x As Double = pt4.x - pt3.x, d2y As Double = pt4.y - pt3.y
            Dim den As Double = d1x * d2y - d1y * d2x
            Dim scale As Double = Math.Sqrt(d1x * d1x + d1y * d1y) * Math.Sqrt(d2x * d2x + d2y * d2y)
            If scale < Eps OrElse Math.Abs(den) <= scale * 0.000000000001 Then Return Nothing
            Dim t As Double = ((pt3.x - pt1.x) * d2y - (pt3.y - pt1.y) * d2x) / den
            Return NewPt(pt1.x + t * d1x, pt1.y + t * d1y)
        End Function

        ''' <summary>
        ''' True when the two lines cross. Each is a segment unless its isExtend flag is set; the
        ''' crossing may lie up to tol beyond a segment's ends. Parallel lines never cross.
        ''' </summary>
        Public Function IsTwoLineIntersect(pt1 As MxDrawPoint, pt2 As MxDrawPoint, pt3 As MxDrawPoint, pt4 As MxDrawPoint, isExtend1 As Boolean, Optional isExtend2 As Boolean = False, Optional tol As Double = 0.001) As Boolean
            Dim ip As MxDrawPoint = GetTwoLineIntersectPoint(pt1, pt2, pt3, pt4)
            If ip Is Nothing Then Return False
            If Not isExtend1 AndAlso Not IsPointOnLine(ip, pt1, pt2, False, tol) Then Return False
            If Not isExtend2 AndAlso Not IsPointOnLine(ip, pt3, pt4, False, tol) Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Corners of the band around the segment pt1-pt2: points 0 and 1 lie leftWidth to its
        ''' left (start, end), points 2 and 3 rightWidth to its right (end, start). The band
        ''' reaches startExtend before pt1 and endExtend past pt2.
        ''' </summary>
        Public Function GetLineBoundPoints(pt1 As MxDrawPoint, pt2 As MxDrawPoint, rightWidth As Double, startExtend As Double, leftWidth As Double, endExtend As Double) As MxDrawPoints
            Dim r As Double = GetLineRadian(pt1, pt2)
            Dim s As MxDrawPoint = GetExtendPoint(pt1, r, -startExtend)
            Dim e As MxDrawPoint = GetExtendPoint(pt2, r, endExtend)
            Dim n As Double = r + Math.PI / 2
            Dim pts As MxDrawPoints = New MxDrawPoints()
            pts.Add2(GetExtendPoint(s, n, leftWidth))
            pts.Add2(GetExtendPoint(e, n, leftWidth))
            pts.Add2(GetExtendPoint(e, n, -rightWidth))
            pts.Add2(GetExtendPoint(s, n, -rightWidth))
            Return pts
        End Function

        ''' <summary>Band of width rightWidth to the right and leftWidth to the left of the segment.</summary>
        Public Function GetLineBoundPoints(pt1 As MxDrawPoint, pt2 As MxDrawPoint, rightWidth As Double, leftWidth As Double) As MxDrawPoints
            Return GetLineBoundPoints(pt1, pt2, rightWidth, 0, leftWidth, 0)
        End Function

        ''' <summary>Band of halfWidth on both sides of the segment.</summary>
        Public Function GetLineBoundPoints(pt1 As MxDrawPoint, pt2 As MxDrawPoint, halfWidth As Double) As MxDrawPoints
            Return GetLineBoundPoints(pt1, pt2, halfWidth, 0, halfWidth, 0)
        End Function

        ''' <summary>The two points farthest apart; Nothing for fewer than two points.</summary>
        Public Function GetMaxLenTwoPoint(ParamArray pts() As MxDrawPoint) As MxDrawPoints
            If pts Is Nothing OrElse pts.Length < 2 Then Return Nothing
            Dim bi As Integer = 0, bj As Integer = 1, best As Double = -1
            For i As Integer = 0 To pts.Length - 2
                For j As Integer = i + 1 To pts.Length - 1
                    Dim d As Double = CalcDistance(pts(i), pts(j))
                    If d > best Then best = d : bi = i : bj = j
                Next
            Next
            Dim res As MxDrawPoints = New MxDrawPoints()
            res.Add2(pts(bi))
            res.Add2(pts(bj))
            Return res
        End Function

        Public Function GetMaxLenTwoPoint(pts As MxDrawPoints) As MxDrawPoints
            Dim arr(pts.Count - 1) As MxDrawPoint
            For i As Integer = 0 To pts.Count - 1
                arr(i) = pts.Item(i)
            Next
            Return GetMaxLenTwoPoint(arr)
        End Function

        ''' <summary>Moves minPt down-left and maxPt up-right by value (new point objects).</summary>
        Public Sub ScaleBoudingBox(ByRef minPt As MxDrawPoint, ByRef maxPt As MxDrawPoint, value As Double)
            minPt = NewPt(minPt.x - value, minPt.y - value, minPt.z)
            maxPt = NewPt(maxPt.x + value, maxPt.y + value, maxPt.z)
        End Sub

        ''' <summary>Box around all entities: item 0 the lower-left, item 1 the upper-right corner.</summary>
        Public Function GetMaxBoundingBox(entities As IList) As MxDrawPoints
            Dim minX As Double = Double.MaxValue, minY As Double = Double.MaxValue
            Dim maxX As Double = Double.MinValue, maxY As Double = Double.MinValue
            For Each obj In entities
                Dim ent As MxDrawEntity = TryCast(obj, MxDrawEntity)
                If ent Is Nothing Then Continue For
                Dim p1 As MxDrawPoint = Nothing, p2 As MxDrawPoint = Nothing
                ent.GetBoundingBox(p1, p2)
                If p1 Is Nothing OrElse p2 Is Nothing Then Continue For
                minX = Math.Min(minX, Math.Min(p1.x, p2.x)) : minY = Math.Min(minY, Math.Min(p1.y, p2.y))
                maxX = Math.Max(maxX, Math.Max(p1.x, p2.x)) : maxY = Math.Max(maxY, Math.Max(p1.y, p2.y))
            Next
            If minX > maxX Then Return Nothing
            Dim res As MxDrawPoints = New MxDrawPoints()
            res.Add(minX, minY, 0)
            res.Add(maxX, maxY, 0)
            Return res
        End Function

        ''' <summary>Boxes overlap, each widened by tol.</summary>
        Public Function IsTwoRectangleIntersect2(minPt1 As MxDrawPoint, maxPt1 As MxDrawPoint, minPt2 As MxDrawPoint, maxPt2 As MxDrawPoint, Optional tol As Double = 0) As Boolean
            Return Not (maxPt1.x + tol < minPt2.x OrElse maxPt2.x + tol < minPt1.x OrElse
                        maxPt1.y + tol < minPt2.y OrElse maxPt2.y + tol < minPt1.y)
        End Function

        ''' <summary>Box 1 holds box 2, with tol of slack.</summary>
        Public Function IsTwoRectangleInclude(minPt1 As MxDrawPoint, maxPt1 As MxDrawPoint, minPt2 As MxDrawPoint, maxPt2 As MxDrawPoint, tol As Double) As Boolean
            Return minPt2.x >= minPt1.x - tol AndAlso minPt2.y >= minPt1.y - tol AndAlso
                   maxPt2.x <= maxPt1.x + tol AndAlso maxPt2.y <= maxPt1.y + tol
        End Function

        ''' <summary>Point inside the box or within tol of it.</summary>
        Public Function IsPointOnRectangle(x As Double, y As Double, minPt As MxDrawPoint, maxPt As MxDrawPoint, tol As Double) As Boolean
            Return x >= minPt.x - tol AndAlso x <= maxPt.x + tol AndAlso y >= minPt.y - tol AndAlso y <= maxPt.y + tol
        End Function

        Public Function IsPointOnRectangle(pt As MxDrawPoint, minPt As MxDrawPoint, maxPt As MxDrawPoint, tol As Double) As Boolean
            Return IsPointOnRectangle(pt.x, pt.y, minPt, maxPt, tol)
        End Function

        ''' <summary>As IsPointOnRectangle, with the two corners given in any order.</summary>
        Public Function IsPointOnRectangle2(pt As MxDrawPoint, pt1 As MxDrawPoint, pt2 As MxDrawPoint, tol As Double) As Boolean
            Return pt.x >= Math.Min(pt1.x, pt2.x) - tol AndAlso pt.x <= Math.Max(pt1.x, pt2.x) + tol AndAlso
                   pt.y >= Math.Min(pt1.y, pt2.y) - tol AndAlso pt.y <= Math.Max(pt1.y, pt2.y) + tol
        End Function

        ''' <summary>
        ''' True when the curves cross; the crossings are returned in intersectPts. extendOption
        ''' says which of the two is taken as extended.
        ''' </summary>
        Public Function IsEntityInserct(ent1 As MxDrawEntity, ent2 As MxDrawEntity, Optional extendOption As MCAD_McExtendOption = MCAD_McExtendOption.mcExtendNone, Optional ByRef intersectPts As MxDrawPoints = Nothing) As Boolean
            Dim curve As MxDrawCurve = TryCast(ent1, MxDrawCurve)
            If curve Is Nothing OrElse ent2 Is Nothing Then
                intersectPts = New MxDrawPoints()
                Return False
            End If
            intersectPts = curve.IntersectWith(ent2, extendOption)
            Return intersectPts IsNot Nothing AndAlso intersectPts.Count > 0
        End Function

        ''' <summary>
        ''' Shortest distance from pt to a line, arc, circle or polyline (arcs of polylines
        ''' included). isExtend takes a line as unbounded. Other entities give Double.MaxValue.
        ''' </summary>
        Public Function GetPointToCurveDistance(curve As MxDrawEntity, pt As MxDrawPoint, isExtend As Boolean) As Double
            If TypeOf curve Is MxDrawLine Then
                Dim l As MxDrawLine = CType(curve, MxDrawLine)
                Return GetPointToLineDistance(pt, l.StartPoint, l.EndPoint, isExtend)
            ElseIf TypeOf curve Is MxDrawCircle Then
                Dim c As MxDrawCircle = CType(curve, MxDrawCircle)
                Return Math.Abs(CalcDistance(pt, c.Center) - c.Radius)
            ElseIf TypeOf curve Is MxDrawArc Then
                Dim a As MxDrawArc = CType(curve, MxDrawArc)
                Return ArcDistance(pt, a.Center, a.Radius, a.StartAngle, NormRadian(a.EndAngle - a.StartAngle))
            ElseIf TypeOf curve Is MxDrawPolyline Then
                Dim pl As MxDrawPolyline = CType(curve, MxDrawPolyline)
                Dim best As Double = Double.MaxValue
                Dim n As Integer = pl.NumVerts
                If n = 1 Then Return CalcDistance(pt, pl.GetPointAt(0))
                Dim last As Integer = If(pl.IsClosedStatus, n - 1, n - 2)
                For i As Integer = 0 To last
                    Dim p1 As MxDrawPoint = pl.GetPointAt(i), p2 As MxDrawPoint = pl.GetPointAt((i + 1) Mod n)
                    Dim b As Double = pl.GetBulgeAt(i)
                    Dim d As Double
                    If Math.Abs(b) < Eps Then
                        d = GetPointToLineDistance(pt, p1, p2, False)
                    Else
                        Dim c As MxDrawPoint = Nothing, r As Double, sa As Double, sweep As Double
                        BulgeArc(p1, p2, b, c, r, sa, sweep)
                        d = ArcDistance(pt, c, r, sa, sweep)
                    End If
                    best = Math.Min(best, d)
                Next
                Return best
            End If
            Return Double.MaxValue
        End Function

        ''' <summary>True when pt lies within tol of the curve (see GetPointToCurveDistance).</summary>
        Public Function IsPointOnCurve(curve As MxDrawEntity, pt As MxDrawPoint, isExtend As Boolean, tol As Double) As Boolean
            Return GetPointToCurveDistance(curve, pt, isExtend) <= tol
        End Function

        ''' <summary>Distance from pt to the arc (counterclockwise from startRadian over sweep).</summary>
        Friend Function ArcDistance(pt As MxDrawPoint, center As MxDrawPoint, radius As Double, startRadian As Double, sweep As Double) As Double
            Dim a As Double = NormRadian(GetLineRadian(center, pt) - startRadian)
            If a <= sweep + Eps Then Return Math.Abs(CalcDistance(pt, center) - radius)
            Dim sp As MxDrawPoint = GetExtendPoint(center, startRadian, radius)
            Dim ep As MxDrawPoint = GetExtendPoint(center, startRadian + sweep, radius)
            Return Math.Min(CalcDistance(pt, sp), CalcDistance(pt, ep))
        End Function

        ''' <summary>
        ''' Circle of the polyline segment p1-p2 with the given bulge: the arc runs
        ''' counterclockwise from startRadian over sweep (for a negative bulge it runs from p2).
        ''' </summary>
        Friend Sub BulgeArc(p1 As MxDrawPoint, p2 As MxDrawPoint, bulge As Double, ByRef center As MxDrawPoint, ByRef radius As Double, ByRef startRadian As Double, ByRef sweep As Double)
            Dim theta As Double = 4 * Math.Atan(bulge)
            Dim chord As Double = CalcDistance(p1, p2)
            radius = chord / (2 * Math.Abs(Math.Sin(theta / 2)))
            ' The centre lies on the chord's perpendicular bisector, to the left for a positive bulge.
            Dim h As Double = radius * Math.Cos(theta / 2)
            Dim m As MxDrawPoint = GetCenterPoint(p1, p2)
            Dim dir As Double = GetLineRadian(p1, p2)
            center = GetExtendPoint(m, dir + Math.PI / 2, If(bulge > 0, h, -h))
            sweep = Math.Abs(theta)
            If bulge > 0 Then
                startRadian = GetLineRadian(center, p1)
            Else
                startRadian = GetLineRadian(center, p2)
            End If
        End Sub

    End Module
End Namespace
