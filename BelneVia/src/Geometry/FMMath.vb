' Static geometry helpers used when matching drawing elements: point-in-circle and
' point-on-segment tests, projection of one segment onto another, minimum distances between point
' sets and polylines, merged bounding boxes, side-of-line tests, and arc pairing. Most helpers are
' independent, but GetMaxBoundingBox's collection overloads fold every corner through the ByRef
' overload. GetParallelCenterArc and IsTwoArcPalarr both use CxCurve's closest-point queries on
' CxArc. GetParallelCenterArc edits the arcs it is given.
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxGraphic
Namespace Geometry
Public Class FMMath
    ''' <summary>
    ''' Returns True for any point whose distance from the centre does not exceed the radius, so
    ''' interior points count too: centre (0,0), radius 10 and point (3,4) give distance 5, so the
    ''' result is True.
    ''' </summary>
    Public Shared Function IsPtOnCircle(pCircle As MxDrawXLib.MxDrawCircle, pt As MxDrawXLib.MxDrawPoint) As Boolean
        Dim dist As Double = GeometryMath.CalcDistance(pCircle.Center, pt, False)
        If pCircle.Radius >= dist Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' 判断直线A是否包含在直线B上
    ''' </summary>
    Public Shared Function IsContainLine(line1pt1 As MxDrawXLib.MxDrawPoint, line1pt2 As MxDrawXLib.MxDrawPoint, line2pt1 As MxDrawXLib.MxDrawPoint, line2pt2 As MxDrawXLib.MxDrawPoint, Optional Precision As Double = 1) As Boolean
        ' The second segment's two endpoints are tested against the first segment, each within
        ' Precision.
        If GeometryMath.IsPointOnLine(line2pt1, line1pt1, line1pt2, False, Precision) AndAlso GeometryMath.IsPointOnLine(line2pt2, line1pt1, line1pt2, False, Precision) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' 判断点在线段的垂足处
    ''' </summary>
    Public Shared Function IsProjectPtOnSegmentEnd(outpt As MxDrawXLib.MxDrawPoint, lePt1 As MxDrawXLib.MxDrawPoint, lePt2 As MxDrawXLib.MxDrawPoint) As Boolean
        Dim pedalPt1 As MxDrawXLib.MxDrawPoint = GeometryMath.GetPedalPoint(outpt, lePt1, lePt2)
        ' A tolerance of 2 is used at both ends, so a foot within 2 of either endpoint counts.
        If pedalPt1.IsEqualTo(lePt1, 2) Then
            Return True
        ElseIf pedalPt1.IsEqualTo(lePt2, 2) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' 线线转投影P线P
    ''' </summary>
    Public Shared Function TwoLineToPs(linePt1 As MxDrawXLib.MxDrawPoint, linePt2 As MxDrawXLib.MxDrawPoint, lePt1 As MxDrawXLib.MxDrawPoint, lePt2 As MxDrawXLib.MxDrawPoint) As MxDrawXLib.MxDrawPoints
        ' Both endpoints of the second segment are dropped onto the first line, making four
        ' collinear points whose farthest pair is the combined span.
        Dim pedal1 As MxDrawXLib.MxDrawPoint = GeometryMath.GetPedalPoint(lePt1, linePt1, linePt2)
        Dim pedal2 As MxDrawXLib.MxDrawPoint = GeometryMath.GetPedalPoint(lePt2, linePt1, linePt2)
        Dim maxPtCol As MxDrawXLib.MxDrawPoints = GeometryMath.GetMaxLenTwoPoint(New MxDrawXLib.MxDrawPoint() {linePt1, linePt2, pedal1, pedal2})
        Dim anglePL As Double = GeometryMath.GetLineAngle(linePt1, linePt2)
        Dim angleLe As Double = GeometryMath.GetLineAngle(maxPtCol.Item(0), maxPtCol.Item(1))
        Dim pdStart As MxDrawXLib.MxDrawPoint
        Dim pdEnd As MxDrawXLib.MxDrawPoint
        ' When the span already runs in the direction linePt1→linePt2, within a tolerance of 1,
        ' its order is kept; otherwise it is reversed so the result always follows that direction.
        If GeometryMath.IsSameAngle(angleLe, anglePL, 1) Then
            pdStart = GeometryMath.GetPedalPoint(maxPtCol.Item(0), lePt1, lePt2)
            pdEnd = GeometryMath.GetPedalPoint(maxPtCol.Item(1), lePt1, lePt2)
            ' End foot before start foot makes the four points a loop: span start, span end, then
            ' back along the second segment. For example, line (0,0)-(10,0) and segment
            ' (2,5)-(12,5) give span (0,0)-(12,0) and result (0,0),(12,0),(12,5),(0,5).
            maxPtCol.Add2(pdEnd)
            maxPtCol.Add2(pdStart)
            Return maxPtCol
        Else
            Dim maxPtCol1 As MxDrawXLib.MxDrawPoints = New MxDrawXLib.MxDrawPointsClass
            maxPtCol1.Add2(maxPtCol.Item(1))
            maxPtCol1.Add2(maxPtCol.Item(0))
            pdStart = GeometryMath.GetPedalPoint(maxPtCol1.Item(0), lePt1, lePt2)
            pdEnd = GeometryMath.GetPedalPoint(maxPtCol1.Item(1), lePt1, lePt2)
            maxPtCol1.Add2(pdEnd)
            maxPtCol1.Add2(pdStart)
            Return maxPtCol1
        End If
    End Function
    ''' <summary>
    ''' 返回单个点集的所有点之间的最小距离
    ''' </summary>
    Public Shared Function GetMinLenBy2Ps(ps1 As MxDrawXLib.MxDrawPoint(), ps2 As MxDrawXLib.MxDrawPoint()) As Double
        ' Distances are taken from each ps2 point to the nearest point of a polyline built from
        ' ps1, not to ps1's vertices; Double.MaxValue is returned when ps2 is empty.
        Dim pl As MxDrawXLib.MxDrawPolyline = PolylineUtil.NewPolyline(ps1, True)
        Dim minLen As Double = Double.MaxValue
        For i As Integer = 0 To ps2.Length - 1
            Dim closePt As MxDrawXLib.MxDrawPoint = pl.GetClosestPointTo2(ps2(i), False)
            Dim dist As Double = closePt.DistanceTo(ps2(i))
            If minLen > dist Then
                minLen = dist
            End If
        Next
        Return minLen
    End Function
    ''' <summary>
    ''' Brute-force vertex-to-vertex minimum over every pair, costing |ps1|×|ps2| distance calls;
    ''' returns Double.MaxValue when either array is empty.
    ''' </summary>
    Public Shared Function GetMinLenBy2Ps1(ps1 As MxDrawXLib.MxDrawPoint(), ps2 As MxDrawXLib.MxDrawPoint()) As Double
        Dim minLen As Double = Double.MaxValue
        For Each pt1 As MxDrawXLib.MxDrawPoint In ps1
            For Each pt2 As MxDrawXLib.MxDrawPoint In ps2
                Dim dist As Double = pt1.DistanceTo(pt2)
                If minLen > dist Then
                    minLen = dist
                End If
            Next
        Next
        Return minLen
    End Function
    ''' <summary>
    ''' Widens the box given by minPt/maxPt to include inPt by writing the coordinates of those two
    ''' point objects directly.
    ''' </summary>
    Public Shared Sub GetMaxBoundingBox(ByRef minPt As MxDrawXLib.MxDrawPoint, ByRef maxPt As MxDrawXLib.MxDrawPoint, inPt As MxDrawXLib.MxDrawPoint)
        If minPt.x > inPt.x Then
            minPt.x = inPt.x
        End If
        If minPt.y > inPt.y Then
            minPt.y = inPt.y
        End If

        If inPt.x > maxPt.x Then
            maxPt.x = inPt.x
        End If
        If inPt.y > maxPt.y Then
            maxPt.y = inPt.y
        End If
    End Sub
    Public Shared Function GetMaxBoundingBox(listGeo As IEnumerable(Of CxGeometry)) As MxDrawXLib.MxDrawPoints
        ' The min corner starts at Double.MaxValue and the max corner at Double.MinValue, so the
        ' first corner processed replaces both; an empty input returns these inverted seeds
        ' unchanged.
        Dim inMinPt As MxDrawXLib.MxDrawPoint = GraphicConstruct.ConstructPoint(Double.MaxValue, Double.MaxValue, 0)
        Dim inMaxPt As MxDrawXLib.MxDrawPoint = GraphicConstruct.ConstructPoint(Double.MinValue, Double.MinValue, 0)
        For Each geo As CxGeometry In listGeo
            ' Item(0) and Item(1) are used as the two corners of each geometry's box.
            Dim tempCol As MxDrawXLib.MxDrawPoints = geo.GetBoundingBox
            GetMaxBoundingBox(inMinPt, inMaxPt, tempCol.Item(0))
            GetMaxBoundingBox(inMinPt, inMaxPt, tempCol.Item(1))
        Next
        Dim allPtCol = New MxDrawXLib.MxDrawPointsClass
        allPtCol.Add2(inMinPt)
        allPtCol.Add2(inMaxPt)
        Return allPtCol
    End Function
    Public Shared Function GetMaxBoundingBox(listEnt As IEnumerable(Of MxDrawXLib.MxDrawEntity)) As MxDrawXLib.MxDrawPoints
        Dim inMinPt As MxDrawXLib.MxDrawPoint = GraphicConstruct.ConstructPoint(Double.MaxValue, Double.MaxValue, 0)
        Dim inMaxPt As MxDrawXLib.MxDrawPoint = GraphicConstruct.ConstructPoint(Double.MinValue, Double.MinValue, 0)
        For Each ent In listEnt
            Dim tempCol As MxDrawXLib.MxDrawPoints = ent.GetBoundingBox2
            ' Entities that return no bounding box are skipped instead of failing the whole merge.
            If tempCol Is Nothing Then
                Continue For
            End If
            GetMaxBoundingBox(inMinPt, inMaxPt, tempCol.Item(0))
            GetMaxBoundingBox(inMinPt, inMaxPt, tempCol.Item(1))
        Next
        Dim allPtCol = New MxDrawXLib.MxDrawPointsClass
        allPtCol.Add2(inMinPt)
        allPtCol.Add2(inMaxPt)
        Return allPtCol
    End Function
    Public Shared Function GetMinlenByPsToPl(pl As MxDrawXLib.MxDrawPolyline, ps As MxDrawXLib.MxDrawPoints) As Double
        Dim minLen As Double = Double.MaxValue
        For i As Integer = 0 To ps.Count - 1
            Dim pt As MxDrawXLib.MxDrawPoint = ps.Item(i)
            ' The False argument is passed through unchanged to
            ' GeometryMath.GetPointToCurveDistance; the smallest result wins, and an empty ps
            ' gives Double.MaxValue.
            Dim dist As Double = GeometryMath.GetPointToCurveDistance(pl, pt, False)
            If minLen > dist Then
                minLen = dist
            End If
        Next
        Return minLen
    End Function
    <Obsolete("请使用ChenXi.MxBase.Layer.LayerOperate.ConvertColorToInt32(R,G,B)")>
    Public Shared Function ChangeColor(ByVal R As Integer, ByVal G As Integer, ByVal B As Integer) As Double
        ' Each channel becomes a two-digit hex string and red, green, blue are concatenated with
        ' red highest; R=255, G=0, B=16 gives "FF0010", which parses to 16711696.
        Dim sRed As String = Hex(R)
        Dim sGreen As String = Hex(G)
        Dim sBlue As String = Hex(B)

        If sRed.Length = 1 Then sRed = "0" & sRed
        If sGreen.Length = 1 Then sGreen = "0" & sGreen

        If sBlue.Length = 1 Then sBlue = "0" & sBlue
        Dim sHKEYSTR As String = sRed & sGreen & sBlue
        Dim ssHKEYSTR As Double
        ssHKEYSTR = Val("&H" & sHKEYSTR)
        Return ssHKEYSTR
    End Function
    ''' <summary>
    ''' 判断点在线段的方向
    ''' </summary>
    Public Shared Function JudgePtOrientation1(ByVal linePt0 As MxDrawXLib.MxDrawPoint, ByVal linePt1 As MxDrawXLib.MxDrawPoint, ByVal pt As MxDrawXLib.MxDrawPoint) As EnumOrientation
        Dim P As Double
        ' P is the cross product of linePt0→linePt1 with linePt0→pt: positive means left of the
        ' direction of travel, negative right. For line (0,0)-(10,0) and pt (5,3), P = 30, which
        ' gives Left.
        P = CDbl((linePt0.y - linePt1.y) * pt.x + (linePt1.x - linePt0.x) * pt.y + linePt0.x * linePt1.y - linePt1.x * linePt0.y)
        Dim eOrientation As EnumOrientation
        ' Values with magnitude under 0.0001 are treated as lying on the line.
        If Math.Abs(P) < 0.0001 Then
            eOrientation = EnumOrientation.Center
        ElseIf P < 0 Then
            eOrientation = EnumOrientation.Right
        ElseIf P > 0 Then
            eOrientation = EnumOrientation.Left
        End If
        Return eOrientation
    End Function
    ''' <summary>
    ''' Both input arcs are modified: at each end, whichever arc extends farther takes the other's
    ''' angle, trimming the pair to their common angular range.
    ''' </summary>
    Public Shared Function GetParallelCenterArc(arc1 As CxArc, arc2 As CxArc) As CxArc
        ' If arc2's start projects onto arc1, arc1 already reaches that far, so arc2 takes arc1's
        ' start angle; otherwise arc1 is cut back to arc2's.
        If arc1.IsProjectPtOnCurve(arc2.GetStartPoint) Then
            arc2.StartAngle = arc1.StartAngle
        Else
            arc1.StartAngle = arc2.StartAngle
        End If
        If arc1.IsProjectPtOnCurve(arc2.GetEndPoint) Then
            arc2.EndAngle = arc1.EndAngle
        Else
            arc1.EndAngle = arc2.EndAngle
        End If
        Dim center1 As MxDrawXLib.MxDrawPoint = GeometryMath.GetCenterPoint(arc1.GetStartPoint, arc2.GetStartPoint)
        Dim center2 As MxDrawXLib.MxDrawPoint = GeometryMath.GetCenterPoint(arc1.GetEndPoint, arc2.GetEndPoint)
        ' The result keeps arc2's centre and trimmed angles, with radius equal to the distance
        ' from that centre to the midpoint of the two start points, placing it midway between the
        ' arcs.
        Dim centerArc As CxArc = New CxArc(arc2.StartAngle, arc2.EndAngle, arc2.Center, arc2.Center.DistanceTo(center1))
        Return centerArc
    End Function
    Public Shared Function IsTwoArcPalarr(oriArc As CxArc, currArc As CxArc, width As Double) As Boolean
        ' A zero width tests only radius and centre closeness; a nonzero width also requires the
        ' gap at currArc's start to match the width.
        If width = 0 Then
            Dim deltaRadius As Double = Math.Abs(oriArc.Radius - currArc.Radius)
            Dim disCent As Double = Math.Abs(oriArc.Center.DistanceTo(currArc.Center))
            ' Radii must be within a factor of roughly 0.8 to 1.2 of each other before any
            ' distance test is made.
            Dim radiusRatio As Double = oriArc.Radius / currArc.Radius
            If radiusRatio > 0.8 AndAlso radiusRatio < 1.2 Then
                ' For radii above 30000 both tolerances scale with the radius: radius 60000 gives
                ' scale 2, allowing a radius difference up to 3000 and centres up to 3000 apart.
                If oriArc.Radius > 30000 Then
                    Dim scale As Double = oriArc.Radius / 30000
                    If deltaRadius > 100 AndAlso deltaRadius < scale * 1500 Then
                        If disCent < scale * 1500 Then
                            Return True
                        End If
                    End If
                Else
                    ' For smaller arcs, the radius difference must lie between 100 and 1500 and
                    ' the centres must be within 100.
                    If deltaRadius > 100 AndAlso deltaRadius < 1500 Then
                        If disCent < 100 Then
                            Return True
                        End If
                    End If
                End If
            End If
            Return False
        Else

            ' A band of ±10 around the requested width, exclusive at both ends: width 200 accepts
            ' gaps strictly between 190 and 210.
            Dim maxWidth As Double = width + 10
            Dim minWidth As Double = width - 10
            ' The gap is measured from currArc's start point to its foot on oriArc extended, so
            ' the result does not depend on where oriArc's own endpoints lie.
            Dim closePt As MxDrawXLib.MxDrawPoint = oriArc.GetClosePt(currArc.GetStartPoint, True)
            Dim disPt As Double = closePt.DistanceTo(currArc.GetStartPoint)
            Dim deltaRadius As Double = Math.Abs(oriArc.Radius - currArc.Radius)
            Dim disCent As Double = Math.Abs(oriArc.Center.DistanceTo(currArc.Center))
            Dim radiusRatio As Double = oriArc.Radius / currArc.Radius
            If radiusRatio > 0.8 AndAlso radiusRatio < 1.2 Then
                If oriArc.Radius > 30000 Then
                    Dim scale As Double = oriArc.Radius / 30000
                    If deltaRadius > 100 AndAlso deltaRadius < scale * 1500 Then
                        If disCent < scale * 1500 Then

                            If disPt > minWidth AndAlso disPt < maxWidth Then
                                Return True
                            End If
                        End If
                    End If
                Else
                    If deltaRadius > 100 AndAlso deltaRadius < 1500 Then
                        If disCent < 100 Then

                            If disPt > minWidth AndAlso disPt < maxWidth Then
                                Return True
                            End If
                        End If
                    End If
                End If
            End If
            Return False
        End If

    End Function

End Class
End Namespace
