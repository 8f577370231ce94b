' Plane geometry helpers for a drawing library. They cover angles between lines and arc sweeps,
' and height interpolation along a segment or around a centre. They also test whether segments and
' unbounded lines meet closed point rings, and find minimum distances between points, segments,
' rectangles, point chains and composite blocks. Most methods build on shared ComponentMath
' helpers such as NormalLineInterSect, GetLineAngle, IsSamePoint, IsOnSect and CalcDistance, with
' angles in degrees and sweeps folded by adding one turn of 360. The distance routines build on
' each other: point-to-segment and segment-to-segment results feed the rectangle, chain and block
' searches, and each search keeps a running minimum.
Imports System.Math
Imports CadLib
Partial Public Class ComponentMath


    ''' <summary>
    ''' Returns the direction from the point NormalLineInterSect gives for lineOut to lineOut
    ''' itself. When the two coincide, that pair has no direction, so the line's own angle plus 90
    ''' is returned instead, with no wrap applied to the sum.
    ''' </summary>
    Public Shared Function EnsurDirectAngle(linePt1 As PointDouble, linePt2 As PointDouble, lineOut As PointDouble) As Double
        Dim linept As PointDouble = NormalLineInterSect(lineOut, linePt1, linePt2)
        If IsSamePoint(linept, lineOut) Then
            Return GetLineAngle(linePt1, linePt2) + 90
        End If
        Return GetLineAngle(linept, lineOut)
    End Function


    ''' <summary>
    ''' Sweep from StarAngle to EndAng in increasing-angle order. A negative difference is lifted by
    ''' one turn: start 350 and end 10 give -340 + 360 = 20. Equal angles give 0, not 360, and only
    ''' one 360 is ever added.
    ''' </summary>
    Public Shared Function GetArcAngle(StarAngle As Double, EndAngle As Double) As Double
        Dim angValue As Double = EndAngle - StarAngle
        If angValue < 0 Then
            Return angValue + 360
        Else
            Return angValue
        End If
    End Function

    ''' <summary>
    ''' Same computation as GetArcAngle. For example, 90 to 45 gives -45 + 360 = 315.
    ''' </summary>
    Public Shared Function GetArcBegEndAngle(StarAngle As Double, EndAngle As Double) As Double
        Dim angValue As Double = EndAngle - StarAngle
        If angValue < 0 Then
            Return angValue + 360
        Else
            Return angValue
        End If
    End Function

    '获取新的高度为斜率地面的
    '1.需要知道校正的高程为
    '2.需要知道已知点
    Public Shared Function GetCPTHeightByTipboard(curPt As PointDouble, pt1 As PointDouble, pt2 As PointDouble, angle As Double, height As Double) As Double
        '如果坡度角为0则,则高程当前数字高程
        If angle = 0 Then
            Return height
        End If


        '计算法线交点
        Dim p As PointDouble = NormalLineInterSect(curPt, pt1, pt2)
        ' When the projection lands on pt1, the distance along the slope is zero and the base
        ' height stands.
        If IsSamePoint(pt1, p) Then
            Return height
        End If
        ' dis is measured from pt1 to the projection of curPt, so a point off the pt1–pt2 line
        ' takes the height of its projection.
        Dim dis As Double = CalcDistance(p, pt1)

        '如果角度为锐角则,高程增高
        '如果角度为钝角则,高程降低
        If ComponentMath.IsSameAngle1(GetLineAngle(p, pt1), ComponentMath.GetLineAngle(pt2, pt1)) Then
            '增加的高程
            Dim addHeight As Double = dis * Tan(angle / 180 * PI)
            ' This branch runs when the direction from the projection to pt1 matches that from pt2
            ' to pt1, meaning the projection is on pt2's side of pt1. Example: dis 10 and angle 45
            ' give Tan(PI/4) = 1, so the height rises by 10.
            Return addHeight + height
        Else
            '降低的高程
            Dim desHeight As Double = dis * Tan(angle / 180 * PI)
            ' Projection on the far side of pt1 from pt2: the same slope distance is subtracted
            ' instead.
            Return height - desHeight
        End If
    End Function

    ''' <summary>
    ''' Copies fids into outfids, keeping the first occurrence of each value in input order. Each
    ''' value is checked by a linear search of what has been kept so far, so cost grows with the
    ''' square of the input length. Example: {3,5,3,7} gives {3,5,7}.
    ''' </summary>
    Public Shared Sub PickdIstinct(fids() As Integer, ByRef outfids() As Integer)
        ' A Nothing input leaves outfids as the caller passed it.
        If fids Is Nothing Then
            Exit Sub
        End If
        ReDim outfids(0)
        outfids(0) = fids(0)
        Dim i As Integer = 0

        For j As Integer = 1 To fids.Length - 1
            For i = 0 To outfids.Length - 1
                If fids(j) = outfids(i) Then
                    Exit For
                End If
            Next
            ' i reaches outfids.Length only when the inner loop ran every pass without Exit For,
            ' that is, when no kept value matched. A VB For variable holds the end value plus one
            ' after the loop completes.
            If i >= outfids.Length Then
                ' Grows the result by one slot per new value. ReDim Preserve copies the array each
                ' time.
                ReDim Preserve outfids(outfids.Length)
                outfids(outfids.Length - 1) = fids(j)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Linear interpolation of an integer height by the straight distance from pt1 to pt. pt is not
    ''' projected onto the segment, so the ratio is plain distance over segment length. Example:
    ''' heights 10 and 30, length 100, pt 25 from pt1 gives 25/100*20 = 5, so the result is 15.
    ''' </summary>
    Public Shared Function CalHeight(pt1 As PointDouble, height1 As Integer, pt2 As PointDouble, height2 As Integer, pt As PointDouble) As Integer
        Dim detaHei As Integer = height2 - height1
        ' With equal heights the result cannot depend on position, so no distances are computed.
        If detaHei = 0 Then
            Return height2
        End If
        If IsPtDblNothing(pt) Then
            ' With no usable pt the midpoint height is returned. The Double quotient is rounded to
            ' Integer to the nearest even value, so (10+13)/2 = 11.5 becomes 12.
            Return (height1 + height2) / 2
        End If
        Dim len1 As Double = CalcDistance(pt1, pt2)
        Dim len2 As Double = CalcDistance(pt1, pt)
        ' Assigning to Integer rounds the Double product, so a rise under 0.5 becomes 0.
        Dim heightRise As Integer = len2 / len1 * detaHei
        Return heightRise + height1
    End Function

    ''' <summary>
    ''' Angular interpolation around orig. Each point's direction is taken with GetLineAngle against
    ''' orig. The height changes by the sweep from bpt's direction to pt's, divided by the sweep
    ''' from bpt's to ept's, both measured with GetArcAngle. Example: bpt at 0, ept at 90, pt at 30,
    ''' heights 0 and 90 give 30/90*90 = 30.
    ''' </summary>
    Public Shared Function CalHeight(bpt As PointDouble, height1 As Integer, ept As PointDouble, height2 As Integer, pt As PointDouble, orig As PointDouble) As Integer

        Dim angle1 As Double = GetLineAngle(bpt, orig)
        Dim angle2 As Double = GetLineAngle(ept, orig)
        Dim angle3 As Double = GetLineAngle(pt, orig)
        Dim detaAng As Double = GetArcAngle(angle1, angle2)
        Dim detaAng1 As Double = GetArcAngle(angle1, angle3)

        Dim detaHei As Integer = height2 - height1


        ' If bpt and ept share a direction there is no sweep to divide by, so 0 is returned rather
        ' than a height.
        If detaAng = 0 Then
            Return 0
        End If

        ' pt lies on the sweep that runs from bpt's direction through its own to ept's.
        If detaAng1 > detaAng Then
            ' Both sweeps are moved down one turn, so the ratio is taken between negative values.
            ' Example: full sweep 90 and pt sweep 300 become -270 and -60, giving a ratio of about
            ' 0.222.
            detaAng = detaAng - 360
            detaAng1 = detaAng1 - 360
        End If
        Dim heightRise As Integer = detaAng1 / detaAng * detaHei
        Return heightRise + height1
    End Function

    ''' <summary>
    ''' Both parameters are ByRef, so the exchange is seen in the caller's variables.
    ''' </summary>
    Public Shared Sub SwapValue(ByRef Pt1 As PointDouble, ByRef Pt2 As PointDouble)
        Dim temp As PointDouble = Pt1
        Pt1 = Pt2
        Pt2 = temp
    End Sub


    ''' <summary>
    ''' Point reflection of pt through the point NormalLineInterSect returns for it, computed as 2*p
    ''' - pt. If that point is (3,0) for pt (3,4), the result is (6-3, 0-4) = (3,-4).
    ''' </summary>
    Public Shared Function GetJXPt(pt1 As PointDouble, pt2 As PointDouble, pt As PointDouble) As PointDouble
        Dim pNormal As PointDouble = NormalLineInterSect(pt, pt1, pt2)

        Dim p As PointDouble
        p.X = pNormal.X * 2 - pt.X
        p.Y = pNormal.Y * 2 - pt.Y
        Return p
    End Function

    '判断弧是否与一矩形相交是的判断条件
    Public Shared Function IsArcRectBreak(pt As PointDouble, r As Double, starteng As Double, endeng As Double, ByRef pts() As PointDouble) As Boolean
    End Function

    '两根线的夹角
    Public Shared Function LineLineAngle(pt0 As PointDouble, pt1 As PointDouble, linept0 As PointDouble, linept1 As PointDouble) As Double
        ' The angle is measured at the intersection p. From each pair, the point that does not
        ' coincide with p is chosen, because a direction from p to itself has no angle.
        Dim p As PointDouble = GetTowLineIntersecPt(pt0, pt1, linept0, linept1)
        Dim p0, p1 As PointDouble
        If Not IsSamePoint(pt0, p) Then
            p0 = pt0
        Else
            p0 = pt1
        End If
        If Not IsSamePoint(linept0, p) Then
            p1 = linept0
        Else
            p1 = linept1
        End If

        Dim angle1 As Double = ComponentMath.GetLineAngle(p0, p)
        Dim angle2 As Double = ComponentMath.GetLineAngle(p1, p)
        ' The difference is folded into 0..360 by one added turn, so the order of the pairs
        ' matters. For angles in 0..360, swapping the pairs gives 360 minus a nonzero result.
        Dim detaAngle As Double = angle2 - angle1
        If detaAngle < 0 Then
            Return detaAngle + 360
        Else
            Return detaAngle
        End If
    End Function

    ''' <summary>
    ''' Casts a ray from pt1 at pt2's direction plus half of the angle GetTowLinesAngle gives for
    ''' pt2 and pt3 around pt1, then does the same from pt2. The method returns where the two rays
    ''' cross. Each ray is extended 3000 units so that GetTowLineIntersecPt gets two finite point
    ''' pairs.
    ''' </summary>
    Public Shared Function GetTrianglePt(pt1 As PointDouble, pt2 As PointDouble, pt3 As PointDouble) As PointDouble
        Dim angle As Double = 0.0
        Dim detAngle As Double = GetTowLinesAngle(pt2, pt3, pt1)
        angle = GetLineAngle(pt2, pt1) + detAngle / 2
        Dim ep1 As PointDouble = GetExtendPt(pt1, angle, 3000)

        detAngle = GetTowLinesAngle(pt1, pt3, pt2)
        angle = GetLineAngle(pt1, pt2) + detAngle / 2
        Dim ep2 As PointDouble = GetExtendPt(pt2, angle, 3000)
        Return ComponentMath.GetTowLineIntersecPt(pt1, ep1, pt2, ep2)
    End Function

    ''' <summary>
    ''' Arc length to sweep in degrees, computed as Length over the circumference times 360. Radius
    ''' 10 and length 31.4159 give about 180. Radius 0 gives an infinite or NaN Double, not an
    ''' exception.
    ''' </summary>
    Public Shared Function GetArcAngleByLength(Radius As Double, Length As Double) As Double
        Return Length * 360 / (2 * Radius * PI)
    End Function

    ''' <summary>
    ''' True when segment pt1–pt2 meets any edge of the ring pts. The ring is closed by appending
    ''' pts(0) when the first and last points differ. pts is ByVal, so ReDim Preserve replaces only
    ''' the local reference and the caller's array keeps its length.
    ''' </summary>
    Public Shared Function IsSectRectBreak(pt1 As PointDouble, pt2 As PointDouble, pts() As PointDouble) As Boolean
        If (pts Is Nothing) OrElse (pts.Length = 0) Then
            Return False
        End If
        If Not IsSamePoint(pts(0), pts(pts.Length - 1)) Then
            ReDim Preserve pts(pts.Length)
            pts(pts.Length - 1) = pts(0)
        End If
        For k As Integer = 0 To pts.Length - 2
            ' Zero-length edges from repeated vertices are skipped, so a repeated vertex is not
            ' tested as a point against the segment.
            If IsSamePoint(pts(k), pts(k + 1)) Then
                Continue For
            End If
            '线段是缺刑还是切割是有很大争议的,通常情况下是不考虑切割的
            If IsSectSectBreak(pt1, pt2, pts(k), pts(k + 1)) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Walks the ring as IsSectRectBreak does, but treats pt1–pt2 as an unbounded line. Only the
    ''' crossing point has to lie on the edge, as tested by IsBreakLine, so a segment that stops
    ''' short of an edge still counts.
    ''' </summary>
    Public Shared Function IsLineRectBreak(pt1 As PointDouble, pt2 As PointDouble, pts() As PointDouble) As Boolean
        If (pts Is Nothing) OrElse (pts.Length = 0) Then
            Return False
        End If
        If Not IsSamePoint(pts(0), pts(pts.Length - 1)) Then
            ReDim Preserve pts(pts.Length)
            pts(pts.Length - 1) = pts(0)
        End If
        For k As Integer = 0 To pts.Length - 2
            If IsSamePoint(pts(k), pts(k + 1)) Then
                Continue For
            End If
            '直线是缺刑还是切割是有很大争议的,通常情况下是不考虑切割的
            If IsParallel(pt1, pt2, pts(k), pts(k + 1)) Then
                ' A parallel edge has no single crossing point to test, so an edge running along
                ' the line does not count by itself.
                Continue For
            End If
            Dim p As PointDouble = GetTowLineIntersecPt(pt1, pt2, pts(k), pts(k + 1))
            If IsBreakLine(pts(k), pts(k + 1), p) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Degenerate segments reduce to a point-on-segment test. Parallel pairs return False.
    ''' Otherwise the crossing point of the two carrier lines must lie on both segments.
    ''' </summary>
    Public Shared Function IsSectSectBreak(linept0 As PointDouble, linept1 As PointDouble, pt0 As PointDouble, pt1 As PointDouble) As Boolean
        If IsSamePoint(linept0, linept1) Then
            Return IsOnSect(linept0, pt0, pt1)
        End If
        If IsSamePoint(pt0, pt1) Then
            Return IsOnSect(pt0, linept0, linept1)
        End If

        If IsParallel(linept0, linept1, pt0, pt1) Then
            Return False
        Else
            Dim p As PointDouble = GetTowLineIntersecPt(linept0, linept1, pt0, pt1)
            If IsOnSect(p, linept0, linept1) AndAlso IsOnSect(p, pt0, pt1) Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Minimum distance between two segments. It is the smallest of up to four perpendicular
    ''' distances and the four endpoint-to-endpoint distances. A perpendicular distance from an
    ''' endpoint to the other segment is used only where its projection falls on that segment.
    ''' GetLineToMbrMinLength checks IsSectSectBreak itself before calling this.
    ''' </summary>
    Public Shared Function GetSectToSectMinLen(pt0 As PointDouble, pt1 As PointDouble, linept0 As PointDouble, linept1 As PointDouble) As Double
        ' Both segments are points: plain point distance. One is a point: GetMinPtToLine against
        ' the other.
        If IsSamePoint(pt0, pt1) AndAlso IsSamePoint(linept0, linept1) Then
            Return CalcDistance(pt0, linept0)
        End If
        If IsSamePoint(pt0, pt1) Then
            Return GetMinPtToLine(pt0, linept0, linept1)
        End If
        If IsSamePoint(linept0, linept1) Then
            Return GetMinPtToLine(linept0, pt0, pt1)
        End If
        ' flag records whether any perpendicular candidate has set minValue. It starts False, so
        ' the first candidate found is taken as is.
        Dim flag As Boolean = False
        Dim p As PointDouble = NormalLineInterSect(pt0, linept0, linept1)
        Dim minValue As Double
        Dim value As Double
        If IsOnSect(p, linept0, linept1) Then
            ' GetPtToLine is called only after the projection is confirmed on the segment, so its
            ' perpendicular distance is a true distance to the segment.
            value = GetPtToLine(linept0, linept1, pt0)
            If flag Then
                If value < minValue Then
                    minValue = value
                End If
            Else
                flag = True
                minValue = value
            End If

        End If
        p = NormalLineInterSect(pt1, linept0, linept1)
        If IsOnSect(p, linept0, linept1) Then
            value = GetPtToLine(linept0, linept1, pt1)
            If flag Then
                If value < minValue Then
                    minValue = value
                End If
            Else
                flag = True
                minValue = value
            End If
        End If
        p = NormalLineInterSect(linept0, pt0, pt1)
        If IsOnSect(p, pt0, pt1) Then
            value = GetPtToLine(pt0, pt1, linept0)
            If flag Then
                If value < minValue Then
                    minValue = value
                End If
            Else
                flag = True
                minValue = value
            End If
        End If
        p = NormalLineInterSect(linept1, pt0, pt1)
        If IsOnSect(p, pt0, pt1) Then
            value = GetPtToLine(pt0, pt1, linept1)
            If flag Then
                If value < minValue Then
                    minValue = value
                End If
            Else
                flag = True
                minValue = value
            End If
        End If
        ' No projection fell on a segment, so MaxValue lets the endpoint comparisons below set the
        ' result.
        If Not flag Then
            minValue = Double.MaxValue
        End If
        ' The nearest endpoint pair is also compared, since an endpoint whose foot misses the
        ' other segment is nearest to one of its ends.
        value = CalcDistance(pt0, linept0)
        If value < minValue Then
            minValue = value
        End If
        value = CalcDistance(pt0, linept1)
        If value < minValue Then
            minValue = value
        End If
        value = CalcDistance(pt1, linept0)
        If value < minValue Then
            minValue = value
        End If
        value = CalcDistance(pt1, linept1)
        If value < minValue Then
            minValue = value
        End If
        Return minValue
    End Function

    ''' <summary>
    ''' Perpendicularity test with a 2-degree tolerance on the absolute direction difference. Both
    ''' 90 and 270 are accepted because directions are oriented: 10 and 280 differ by 270 and pass.
    ''' </summary>
    Public Shared Function IsLineChLine(pt1 As PointDouble, pt2 As PointDouble, linept1 As PointDouble, linept2 As PointDouble) As Boolean
        Dim angle1 As Double = GetLineAngle(pt1, pt2)
        Dim angle2 As Double = GetLineAngle(linept1, linept2)
        Dim detAngle As Double = Abs(angle1 - angle2)
        If Abs(detAngle - 90) < 2 Or Abs(detAngle - 270) < 2 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Perpendicularity test with a 0.5-degree tolerance. Negative inputs are raised by one turn,
    ''' once only. Example: -90 and 0 become 270 and 0, which differ by 270 and pass.
    ''' </summary>
    Public Shared Function IsCh(angle1 As Double, angle2 As Double) As Boolean
        If angle1 < 0 Then
            angle1 = angle1 + 360
        End If
        If angle2 < 0 Then
            angle2 = angle2 + 360
        End If
        If (Abs((Abs(angle1 - angle2) - 90)) < 0.5) _
            OrElse (Abs((Abs(angle1 - angle2) - 270)) < 0.5) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Distance from a point to a segment. The result is 0 when IsBreakLine places pt on the
    ''' segment and the perpendicular distance when the projection lands on it. Otherwise it is the
    ''' nearer endpoint distance: for segment (0,0)-(10,0) and pt (15,3), that is min(sqrt 234, sqrt
    ''' 34), about 5.83.
    ''' </summary>
    Public Shared Function GetMinPtToLine(pt As PointDouble, linept0 As PointDouble, linept1 As PointDouble) As Double
        If (IsBreakLine(linept0, linept1, pt)) Then
            Return 0
        End If
        Dim p As PointDouble = NormalLineInterSect(pt, linept0, linept1)
        If (IsBreakLine(linept0, linept1, p)) Then
            Return GetPtToLine(linept0, linept1, pt)
        End If
        Dim minValue As Double = 0
        minValue = CalcDistance(pt, linept0)
        Dim x As Double = CalcDistance(pt, linept1)
        ' IIf returns Object, which is converted back to Double on return. Both branches are
        ' already computed values.
        Return IIf(minValue <= x, minValue, x)
    End Function

    ''' <summary>
    ''' Minimum distance from pt1 to a block. UnionBlock members are walked with 1-based indices.
    ''' Polyline members use only their first two vertices, and any other member is handled as an
    ''' ArcBlock. A plain PolyLineBlock is measured on every consecutive vertex pair. Segments
    ''' follow the projection-or-nearer-endpoint rule of GetMinPtToLine without its on-segment
    ''' shortcut.
    ''' </summary>
    Public Shared Function GetPtToObjMinLen(pt1 As PointDouble, obj As GraphicsBlock) As Double
        Dim minValue As Double = Double.MaxValue
        If TypeOf obj Is UnionBlock Then
            Dim section As UnionBlock = obj
            Dim n As Integer = -1
            For i As Integer = 1 To section.data.Count
                Dim p As GraphicsBlock = section.data(i)
                If TypeOf p Is PolyLineBlock Then
                    Dim pl As PolyLineBlock = section.data(i)
                    ' Only ps(0) and ps(1) of a member polyline take part.
                    Dim linept As PointDouble = NormalLineInterSect(pt1, pl.ps(0), pl.ps(1))
                    Dim v As Double = 0
                    If IsOnSect(linept, pl.ps(0), pl.ps(1)) Then
                        v = GetPtToLine(pl.ps(0), pl.ps(1), pt1)
                    Else
                        Dim x0 As Double = CalcDistance(pt1, pl.ps(0))
                        Dim x1 As Double = CalcDistance(pt1, pl.ps(1))
                        If x0 < x1 Then
                            v = x0
                        Else
                            v = x1
                        End If
                    End If
                    If minValue > v Then
                        n = i
                        minValue = v
                    End If
                Else
                    Dim arc As ArcBlock = section.data(i)
                    Dim pt10, pt11 As PointDouble
                    pt10 = New PointDouble
                    pt11 = New PointDouble
                    arc.GetBegEndPoint(pt10, pt11)
                    Dim orig As PointDouble = GetOriginPtByMbr(arc.DblMbr)
                    Dim r As Double = GetRadiusByMbr(arc.DblMbr)
                    Dim ep As Double = 360 - arc.EndAng
                    Dim sp As Double = 360 - arc.StartAng

                    ' pt1 faces the arc when GetTowLinesAngle about the centre from the start
                    ' point to pt1 is smaller than from the start point to the end point. In that
                    ' case the distance is the gap between pt1's distance to the centre and r,
                    ' otherwise the nearer end. Example: centre (0,0), r 5, pt1 (0,8) facing the
                    ' arc gives 3.
                    Dim detAngle1 As Double = GetTowLinesAngle(pt10, pt11, orig)
                    Dim detAngle2 As Double = GetTowLinesAngle(pt10, pt1, orig)

                    Dim v As Double = 0

                    If detAngle2 < detAngle1 Then
                        v = Abs(CalcDistance(orig, pt1) - r)
                    Else
                        Dim distance1 As Double = CalcDistance(pt1, pt10)
                        Dim distance2 As Double = CalcDistance(pt1, pt11)
                        If (distance1 < distance2) Then
                            v = distance1
                        Else
                            v = distance2
                        End If
                    End If
                    If minValue > v Then
                        n = i
                        minValue = v
                    End If
                End If
            Next
            Return minValue
        End If

        If TypeOf obj Is PolyLineBlock Then
            Dim polyline As PolyLineBlock = obj
            ' A polyline with fewer than two points skips the loop and returns Double.MaxValue.
            For i As Integer = 0 To polyline.ps.Length - 2
                Dim linept As PointDouble = NormalLineInterSect(pt1, polyline.ps(i), polyline.ps(i + 1))
                Dim v As Double = 0
                If IsOnSect(linept, polyline.ps(i), polyline.ps(i + 1)) Then
                    v = GetPtToLine(polyline.ps(i), polyline.ps(i + 1), pt1)
                Else
                    Dim x0 As Double = CalcDistance(pt1, polyline.ps(i))
                    Dim x1 As Double = CalcDistance(pt1, polyline.ps(i + 1))
                    If x0 < x1 Then
                        v = x0
                    Else
                        v = x1
                    End If
                End If
                If minValue > v Then
                    minValue = v
                End If
            Next
            Return minValue
        End If

        If TypeOf obj Is EllipseBlock Then

        End If
    End Function

    ''' <summary>
    ''' Distance from a segment to the outline of the rectangle mbr. Corners are built in the order
    ''' (XMin,YMin), (XMax,YMin), (XMax,YMax), (XMin,YMax). Any edge contact gives 0; otherwise the
    ''' result is the least GetSectToSectMinLen over the four edges. A segment wholly inside touches
    ''' no edge, so it gets its distance to the nearest edge.
    ''' </summary>
    Public Shared Function GetLineToMbrMinLength(linept0 As PointDouble, linept1 As PointDouble, mbr As MBRVar) As Double
        Dim points(3) As PointDouble
        points(0) = New PointDouble(mbr.XMin, mbr.YMin)
        points(1) = New PointDouble(mbr.XMax, mbr.YMin)
        points(2) = New PointDouble(mbr.XMax, mbr.YMax)
        points(3) = New PointDouble(mbr.XMin, mbr.YMax)
        ' The double negation reads as: return 0 if the segment meets any of the four edges.
        If Not (Not IsSectSectBreak(linept0, linept1, points(0), points(1)) _
            AndAlso Not IsSectSectBreak(linept0, linept1, points(1), points(2)) _
            AndAlso Not IsSectSectBreak(linept0, linept1, points(2), points(3)) _
            AndAlso Not IsSectSectBreak(linept0, linept1, points(3), points(0))) Then
            Return 0
        End If

        Dim minValue As Double = GetSectToSectMinLen(linept0, linept1, points(0), points(1))
        Dim value As Double = GetSectToSectMinLen(linept0, linept1, points(1), points(2))
        If value < minValue Then
            minValue = value
        End If
        value = GetSectToSectMinLen(linept0, linept1, points(2), points(3))
        If value < minValue Then
            minValue = value
        End If
        value = GetSectToSectMinLen(linept0, linept1, points(3), points(0))
        If value < minValue Then
            minValue = value
        End If
        Return minValue

    End Function

    ''' <summary>
    ''' Least GetMinPtToLine over the four rectangle edges. This measures to the outline, so an
    ''' inside point such as (2,3) in a 0..10 by 0..10 box gives 2, not 0.
    ''' </summary>
    Public Shared Function PtToMbrMinlen(pt As PointDouble, mbr As MBRVar) As Double
        Dim points(3) As PointDouble
        points(0) = New PointDouble(mbr.XMin, mbr.YMin)
        points(1) = New PointDouble(mbr.XMax, mbr.YMin)
        points(2) = New PointDouble(mbr.XMax, mbr.YMax)
        points(3) = New PointDouble(mbr.XMin, mbr.YMax)
        Dim minValue As Double = GetMinPtToLine(pt, points(0), points(1))
        Dim value As Double = GetMinPtToLine(pt, points(1), points(2))
        If value < minValue Then
            minValue = value
        End If
        value = GetMinPtToLine(pt, points(2), points(3))
        If value < minValue Then
            minValue = value
        End If
        value = GetMinPtToLine(pt, points(3), points(0))
        If value < minValue Then
            minValue = value
        End If
        Return minValue
    End Function

    '在处理单线关系或单线双线关系时会要求不能有重点
    Public Shared Sub GetUnionOrderPS(ByRef section As UnionBlock, ByRef points() As PointDouble)
        '先移除重复的点
        section.SortSegment()
        '删除多有的重复点 

        section.RemoveRepeatPt()
        ' With fewer than three members after cleaning, points is left as the caller passed it.
        If section.data.Count < 3 Then
            Exit Sub
        End If
        ' ltpts holds each member's begin and end points as a pair: member k, counted from 1,
        ' fills slots 2(k-1) and 2(k-1)+1.
        Dim ltpts(section.data.Count * 2 - 1) As PointDouble
        ' points holds Count+1 entries: a start point plus one point per member.
        ReDim points(section.data.Count)
        For k As Integer = 1 To section.data.Count
            Dim dblO As GraphicsBlock = section.data(k)
            dblO.GetBegEndPoint(ltpts((k - 1) * 2), ltpts((k - 1) * 2 + 1))
        Next
        ' j and f are Manhattan distances from the first member's begin and end points to the
        ' nearer end of the second member. The end of the first member farther from the second
        ' member starts the chain. Example: first (0,0)-(5,0) and second starting at (5,0) give j
        ' = 5 and f = 0, so i = 0 and the chain starts at (0,0).
        Dim j As Double = Math.Min(Math.Abs(ltpts(0).X - ltpts(2).X) + Math.Abs(ltpts(0).Y - ltpts(2).Y), Math.Abs(ltpts(0).X - ltpts(3).X) + Math.Abs(ltpts(0).Y - ltpts(3).Y))
        Dim f As Double = Math.Min(Math.Abs(ltpts(1).X - ltpts(2).X) + Math.Abs(ltpts(1).Y - ltpts(2).Y), Math.Abs(ltpts(1).X - ltpts(3).X) + Math.Abs(ltpts(1).Y - ltpts(3).Y))
        Dim i As Integer
        If j < f Then
            i = 1
        Else
            i = 0
        End If
        Dim tx As Single = ltpts(i).X
        Dim ty As Single = ltpts(i).Y
        points(0) = ltpts(i)
        Dim k1 As Integer = 0
        '从最短的线段开始
        For k As Integer = 1 To section.data.Count
            ' For each member, the end farther in Manhattan distance from the last chained point
            ' is appended and becomes the new reference; a tie takes slot k1+1. Example: last
            ' point (5,0) and member (5,0)-(5,4) append (5,4).
            If Math.Abs(ltpts(k1).X - tx) + Math.Abs(ltpts(k1).Y - ty) <= Math.Abs(ltpts(k1 + 1).X - tx) + Math.Abs(ltpts(k1 + 1).Y - ty) Then
                tx = ltpts(k1 + 1).X
                ty = ltpts(k1 + 1).Y
                points(k) = ltpts(k1 + 1)
            Else
                tx = ltpts(k1).X
                ty = ltpts(k1).Y
                points(k) = ltpts(k1)
            End If
            ' Steps to the next member's begin slot.
            k1 = k1 + 2
        Next
    End Sub

    ''' <summary>
    ''' Least GetSectToSectMinLen from the segment to each consecutive pair of ps, treated as an
    ''' open chain that does not return to ps(0). Fewer than two points give 0.
    ''' </summary>
    Public Shared Function GetLineToPsMinlen(linept0 As PointDouble, linept1 As PointDouble, ByVal ps() As PointDouble) As Double
        Dim minValue As Double = 0
        If (ps Is Nothing) OrElse (ps.Length < 2) Then
            Return 0
        End If
        ' The first edge seeds minValue, so the loop starts at k = 1.
        minValue = GetSectToSectMinLen(linept0, linept1, ps(0), ps(1))
        Dim value As Double
        For k As Integer = 1 To ps.Length - 2
            value = GetSectToSectMinLen(linept0, linept1, ps(k), ps(k + 1))
            If value < minValue Then
                minValue = value
            End If
        Next
        Return minValue
    End Function

    ''' <summary>
    ''' For a PolyLineBlock, returns the midpoint of its begin and end points. For an ArcBlock,
    ''' returns the point on the arc hit by the line from the chord midpoint through the centre.
    ''' Other types, arcs whose ends coincide and lines with no hit on the arc give Nothing.
    ''' </summary>
    Public Shared Function GetLineArcMiddlePoint(graphy As GraphicsBlock) As PointDouble
        If graphy Is Nothing Then
            Return Nothing
        End If
        If TypeOf graphy Is PolyLineBlock Then
            Dim pt10, pt11 As PointDouble
            pt10 = New PointDouble
            pt11 = New PointDouble
            graphy.GetBegEndPoint(pt10, pt11)
            Return New PointDouble((pt10.X + pt11.X) / 2, (pt10.Y + pt11.Y) / 2)
        Else
            If TypeOf graphy Is ArcBlock Then
                Dim pt10, pt11 As PointDouble
                pt10 = New PointDouble
                pt11 = New PointDouble
                graphy.GetBegEndPoint(pt10, pt11)
                If IsSamePoint(pt10, pt11) Then
                    Return Nothing
                End If
                Dim linePt1 As PointDouble = New PointDouble((pt10.X + pt11.X) / 2, (pt10.Y + pt11.Y) / 2)
                Dim orig As PointDouble = GetOriginPtByMbr(CType(graphy, ArcBlock).DblMbr)
                ' A chord midpoint on the centre gives the line no direction, so a point 100 units
                ' out along the negated mean of StartAng and EndAng is used instead.
                If IsSamePoint(linePt1, orig) Then
                    Dim midangle As Double = ((CType(graphy, ArcBlock).StartAng + CType(graphy, ArcBlock).EndAng) / 2)
                    linePt1 = GetExtendPt(orig, -midangle, 100)
                End If
                Dim r As Double = GetRadiusByMbr(CType(graphy, ArcBlock).DblMbr)
                ' Angles are converted as 360 minus the block's value before GetArcLineIntersectPt
                ' receives them, with the end angle passed first.
                Dim ep As Double = 360 - CType(graphy, ArcBlock).EndAng
                Dim sp As Double = 360 - CType(graphy, ArcBlock).StartAng
                Dim tmpLine As GraphicsBlock = LayerObjectClass.ConstructGraphy(linePt1, orig)
                Dim pts() As PointDouble = Nothing
                ComponentMath.GetArcLineIntersectPt(linePt1, orig, orig, r, ep, sp, pts)
                If pts Is Nothing Then
                    Return Nothing
                End If
                ' A line through the centre meets the circle twice. IsOnArc keeps a point inside
                ' the arc's sweep, and the first match is returned.
                For Each pt As PointDouble In pts
                    If IsOnArc(pt, graphy) Then
                        Return pt
                    End If
                Next
            End If
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Point at fraction parameter of the block's length. A fraction outside 0..1 or a Nothing
    ''' block gives Nothing.
    ''' </summary>
    Public Shared Function GetPointOnLineArc(obj As GraphicsBlock, parameter As Double) As PointDouble
        If obj Is Nothing Then
            Return Nothing
        End If
        If parameter < 0 OrElse parameter > 1 Then
            Return Nothing
        End If
        If TypeOf obj Is PolyLineBlock Then
            Dim pt10, pt11 As PointDouble
            pt10 = New PointDouble
            pt11 = New PointDouble
            obj.GetBegEndPoint(pt10, pt11)
            Dim len As Double = obj.CalcLen() * parameter
            ' Near-vertical segments (X differing by under 1 unit) step len up from the lower Y;
            ' near-horizontal ones step right from the smaller X.
            If Abs(pt10.X - pt11.X) < 1 Then
                If pt10.Y < pt11.Y Then
                    Return New PointDouble(pt10.X, pt10.Y + len)
                Else
                    Return New PointDouble(pt10.X, pt11.Y + len)
                End If
            Else
                If Abs(pt10.Y - pt11.Y) < 1 Then
                    If pt10.X < pt11.X Then
                        Return New PointDouble(pt10.X + len, pt10.Y)
                    Else
                        Return New PointDouble(pt11.X + len, pt10.Y)
                    End If
                Else
                    ' Other slopes step len along a GetLineAngle direction from an endpoint chosen
                    ' by X order and by comparing the absolute Y values.
                    Dim angle As Double = 0
                    If (pt10.X < pt11.X) AndAlso (Abs(pt10.Y) <= Abs(pt11.Y)) Then
                        angle = GetLineAngle(pt11, pt10) * PI / 180
                        Return New PointDouble(pt10.X + len * Cos(angle), pt10.Y + len * Sin(angle))
                    Else
                        If (pt11.X < pt10.X) AndAlso (Abs(pt11.Y) <= Abs(pt10.Y)) Then
                            angle = GetLineAngle(pt10, pt11) * PI / 180
                            Return New PointDouble(pt11.X + len * Cos(angle), pt11.Y + len * Sin(angle))
                        Else
                            If (pt10.X < pt11.X) AndAlso (Abs(pt10.Y) > Abs(pt11.Y)) Then
                                angle = GetLineAngle(pt10, pt11) * PI / 180
                                Return New PointDouble(pt11.X + len * Cos(angle), pt11.Y + len * Sin(angle))
                            Else
                                If (pt11.X < pt10.X) AndAlso (Abs(pt11.Y) > Abs(pt10.Y)) Then
                                    angle = GetLineAngle(pt11, pt10) * PI / 180
                                    Return New PointDouble(pt10.X + len * Cos(angle), pt10.Y + len * Sin(angle))
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        ElseIf TypeOf obj Is ArcBlock Then
            Dim orig As PointDouble = GetOriginPtByMbr(CType(obj, ArcBlock).DblMbr)
            Dim r As Double = GetRadiusByMbr(CType(obj, ArcBlock).DblMbr)
            Dim ep As Double = 360 - CType(obj, ArcBlock).EndAng
            Dim sp As Double = 360 - CType(obj, ArcBlock).StartAng
            Dim len As Double = obj.CalcLen() * parameter
            ' Arc length to degrees, computed as len / r radians times 180/PI. A quarter of the
            ' way along a 90-degree arc adds 22.5 degrees.
            Dim ang As Double = len / r * 180 / PI
            ' The walk starts from ep, which is 360 minus EndAng.
            Dim midangle As Double = ep + ang
            Dim x As Double = orig.X + r * Cos(midangle * PI / 180)
            Dim y As Double = orig.Y + r * Sin(midangle * PI / 180)
            Return New PointDouble(x, y)
        End If

        Return Nothing
    End Function



End Class
