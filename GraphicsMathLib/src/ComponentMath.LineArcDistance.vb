' Measures how far a straight segment is from a circular arc, projects a point onto an arc, and
' builds bounding boxes for arcs and grouped blocks. The arc routines take the centre and radius
' from the arc's DblMbr, and they mirror the stored angles before use. The distance routine
' gathers candidate distances from intersections, perpendicular feet and endpoint pairs, and keeps
' the smallest. The projection routine intersects the line from the centre through the point with
' the arc. The box routines start from endpoint boxes and widen them with points that lie on the
' arc.
Imports CadLib
Partial Public Class ComponentMath

    ''' <summary>
    ''' Returns 0 as soon as an intersection lies on both the segment and the arc. Otherwise it
    ''' returns the smallest candidate gathered below, and Int32.MaxValue serves as the starting
    ''' value.
    ''' </summary>
    Public Shared Function CalcLineArcNearestDistance(plb As PolyLineBlock, ac As ArcBlock) As Double
        Dim PLPt1 As New PointDouble
        Dim PLPt2 As New PointDouble
        plb.GetBegEndPoint(PLPt1, PLPt2)
        '计算 直线与圆弧的最近距离 
        ' 获取圆弧的两个端点坐标
        Dim acStartPt As New PointDouble
        Dim acEndPt As New PointDouble
        ac.GetBegEndPoint(acStartPt, acEndPt)

        ' 计算圆弧的半径、圆心和起始角度、结束角度
        Dim rd2 = GetRadiusByMbr(ac.DblMbr)
        Dim centerPt As PointDouble = GetOriginPtByMbr(ac.DblMbr)
        ' Each stored angle is mirrored as 360 minus itself, which reverses the direction, so the
        ' stored end becomes the start. For example, StartAng 30 and EndAng 120 give the range 240
        ' to 330.
        Dim st_angle = 360 - ac.EndAng
        Dim en_angle = 360 - ac.StartAng

        Dim minDist As Double = 2147483647.0

        Dim intesectPt() As PointDouble = Nothing
        ' Intersects the segment's line with the arc's circle. intesectPt stays Nothing when there
        ' is no intersection.
        GetArcLineIntersectPt(PLPt1, PLPt2, centerPt, rd2, st_angle, en_angle, intesectPt)
        If intesectPt IsNot Nothing Then
            ' 与圆弧相交，计算距离
            For Each pt1 As PointDouble In intesectPt
                If IsOnSect(pt1, PLPt1, PLPt2) AndAlso IsOnArc(pt1, ac) Then
                    Return 0
                Else
                    ' An intersection on the segment but off the arc gives an upper bound through
                    ' its distance to each arc endpoint. An intersection off the segment uses its
                    ' distance to each segment endpoint instead.
                    If IsOnSect(pt1, PLPt1, PLPt2) Then
                        minDist = Math.Min(CalcDistance(pt1, acStartPt), minDist)
                        minDist = Math.Min(CalcDistance(pt1, acEndPt), minDist)
                    Else
                        minDist = Math.Min(CalcDistance(pt1, PLPt1), minDist)
                        minDist = Math.Min(CalcDistance(pt1, PLPt2), minDist)
                    End If
                End If
            Next
        End If

        ' This is the foot of the perpendicular from the centre. When it lies on the segment and
        ' the circle point in its direction lies on the arc, the gap is |d - r|. For example, d 7
        ' and r 5 give 2.
        Dim interPt As PointDouble = NormalLineInterSect(centerPt, PLPt1, PLPt2)
        If Not IsPtDblNothing(interPt) Then
            If IsOnSect(interPt, PLPt1, PLPt2) AndAlso IsOnArc(GetExtendPt(centerPt, GetLineAngle(interPt, centerPt), rd2), ac) Then
                Dim footDist As Double = CalcDistance(interPt, centerPt)
                If footDist > rd2 Then
                    footDist -= rd2
                Else
                    footDist = rd2 - footDist
                End If
                minDist = Math.Min(minDist, footDist)
            End If
        End If
        ' Endpoint-to-endpoint pairs cover cases where the closest approach lies at the ends of
        ' both pieces.
        minDist = Math.Min(minDist, CalcDistance(acStartPt, PLPt1))
        minDist = Math.Min(minDist, CalcDistance(acEndPt, PLPt1))
        minDist = Math.Min(minDist, CalcDistance(acStartPt, PLPt2))
        minDist = Math.Min(minDist, CalcDistance(acEndPt, PLPt2))
        ' Perpendiculars from each arc endpoint cover the case where an arc end is closest to an
        ' interior point of the segment.
        interPt = NormalLineInterSect(acStartPt, PLPt1, PLPt2)
        If Not IsPtDblNothing(interPt) Then
            If IsOnSect(interPt, PLPt1, PLPt2) Then
                minDist = Math.Min(CalcDistance(interPt, acStartPt), minDist)
            End If
        End If
        interPt = NormalLineInterSect(acEndPt, PLPt1, PLPt2)
        If Not IsPtDblNothing(interPt) Then
            If IsOnSect(interPt, PLPt1, PLPt2) Then
                minDist = Math.Min(CalcDistance(interPt, acEndPt), minDist)
            End If
        End If
        Return minDist
    End Function
    ''' <summary>
    ''' Returns the arc point nearest pt among those on the line through the centre and pt. When pt
    ''' coincides with the centre, it returns the arc's begin point. When no intersection lies on
    ''' the arc, it returns a new default PointDouble.
    ''' </summary>
    Public Shared Function ProjectPointToArc(pt As PointDouble, ac As ArcBlock) As PointDouble
        ' 计算圆弧的半径、圆心和起始角度、结束角度
        Dim rd2 = GetRadiusByMbr(ac.DblMbr)
        Dim centerPt As PointDouble = GetOriginPtByMbr(ac.DblMbr)
        Dim st_angle = 360 - ac.EndAng
        Dim en_angle = 360 - ac.StartAng
        If IsSamePoint(centerPt, pt) Then
            Dim recentPt = New PointDouble
            ac.GetBegEndPoint(recentPt, New PointDouble)
            Return recentPt
        End If
        Dim intesectPt() As PointDouble = Nothing
        ' The line through the centre meets the circle on both sides of the centre. Of the meeting
        ' points that lie on the arc, the loop keeps the one closest to pt.
        GetArcLineIntersectPt(centerPt, pt, centerPt, rd2, st_angle, en_angle, intesectPt)
        Dim resultPt As New PointDouble
        ' A negative value marks that no point on the arc has been taken yet.
        Dim minDist As Double = -1
        If intesectPt IsNot Nothing Then

            For Each pt1 As PointDouble In intesectPt
                If IsOnArc(pt1, ac) AndAlso minDist < 0 Then
                    resultPt = pt1
                    minDist = CalcDistance(resultPt, pt)
                ElseIf IsOnArc(pt1, ac) Then
                    If CalcDistance(pt1, pt) < minDist Then
                        resultPt = pt1
                        minDist = CalcDistance(resultPt, pt)
                    End If
                End If
            Next
        End If
        Return resultPt
    End Function
    ''' <summary>
    ''' Returns a copy of the block's DblMbr. For an arc, the box is rebuilt from the arc's
    ''' endpoints, plus the edge midpoints that lie on the arc.
    ''' </summary>
    Public Shared Function GetMbr(obj As GraphicsBlock) As MBRDoubleVar
        Dim objMbr As New MBRDoubleVar
        objMbr.SetValue(obj.DblMbr)
        If TypeOf obj Is ArcBlock Then
            Dim beg_pt As New PointDouble
            Dim end_pt As New PointDouble
            obj.GetBegEndPoint(beg_pt, end_pt)
            ' These are the midpoints of the four box edges. Each one on the arc widens the
            ' endpoint box. For example, a half arc with endpoints (-5,0) and (5,0) starts with
            ' zero height, and the top midpoint (0,5), if it lies on the arc, raises YMax to 5.
            Dim extendPt As New List(Of PointDouble) From {
                            New PointDouble((objMbr.XMax + objMbr.XMin) / 2, objMbr.YMax),
                            New PointDouble((objMbr.XMax), (objMbr.YMax + objMbr.YMin) / 2),
                            New PointDouble((objMbr.XMin), (objMbr.YMax + objMbr.YMin) / 2),
                            New PointDouble((objMbr.XMax + objMbr.XMin) / 2, objMbr.YMin)}
            objMbr.XMax = Math.Max(beg_pt.X, end_pt.X)
            objMbr.XMin = Math.Min(beg_pt.X, end_pt.X)
            objMbr.YMax = Math.Max(beg_pt.Y, end_pt.Y)
            objMbr.YMin = Math.Min(beg_pt.Y, end_pt.Y)
            For Each dblPt As PointDouble In extendPt
                If IsOnArc(dblPt, obj) Then
                    objMbr.XMax = Math.Max(objMbr.XMax, dblPt.X)
                    objMbr.XMin = Math.Min(objMbr.XMin, dblPt.X)
                    objMbr.YMax = Math.Max(objMbr.YMax, dblPt.Y)
                    objMbr.YMin = Math.Min(objMbr.YMin, dblPt.Y)
                End If
            Next
        End If
        Return objMbr
    End Function

    ''' <summary>
    ''' Builds a box from sampled points of each child of a UnionBlock, and DirectCast throws
    ''' InvalidCastException for any other block type. Each child adds its two endpoints, and each
    ''' arc child also adds three interior points.
    ''' </summary>
    Public Shared Function GetGraphyMbr(obj As GraphicsBlock) As MBRDoubleVar
        Dim allPt() As PointDouble = Nothing
        For Each jig As GraphicsBlock In DirectCast(obj, UnionBlock).data
            Dim begGpt As New PointDouble
            Dim endGpt As New PointDouble
            jig.GetBegEndPoint(begGpt, endGpt)
            If allPt Is Nothing Then
                ReDim allPt(1)
            Else
                ' ReDim takes an upper bound, so ReDim allPt(1) gives two slots, and Length + 1
                ' adds two more for the new endpoints.
                ReDim Preserve allPt(allPt.Length + 1)
            End If
            allPt(allPt.Length - 1) = begGpt
            allPt(allPt.Length - 2) = endGpt
            If TypeOf jig Is ArcBlock Then
                Dim arc = DirectCast(jig, ArcBlock)
                Dim arcCenter = GetOriginPtByMbr(arc.DblMbr)
                Dim radius = GetRadiusByMbr(arc.DblMbr)
                Dim st_angle = 360 - arc.EndAng
                Dim en_angle = 360 - arc.StartAng
                ' Adding 360 keeps the span positive when the range wraps past 0. For example, 300
                ' to 30 becomes 300 to 390, a span of 90.
                If en_angle < st_angle Then en_angle += 360
                Dim ang As Double = Math.Abs(st_angle - en_angle)
                ' Samples the middle of the span and the points a quarter span on either side of
                ' it. For 0 to 90 these are 45, 67.5 and 22.5 degrees.
                Dim midPt As PointDouble = GetExtendPt(arcCenter, (st_angle + en_angle) / 2, radius)
                Dim quadOnePt As PointDouble = GetExtendPt(arcCenter, (st_angle + en_angle) / 2 + ang / 4, radius)
                Dim quadTwoPt As PointDouble = GetExtendPt(arcCenter, (st_angle + en_angle) / 2 - ang / 4, radius)
                If allPt Is Nothing Then
                    ReDim allPt(2)
                Else
                    ReDim Preserve allPt(allPt.Length + 2)
                End If
                allPt(allPt.Length - 3) = midPt
                allPt(allPt.Length - 2) = quadOnePt
                allPt(allPt.Length - 1) = quadTwoPt
            End If
        Next
        Return LayerObjectClass.GetMbrValue(allPt)
    End Function
End Class
