' Clips each element of a union shape against a target polyline or union and returns the pieces to
' keep as new line and arc blocks. A piece is kept if it lies on the target's path and IsLineOver
' is set, or if it is off the path and the target's visibility test passes. Each element is split
' at its intersections with the target, and the split points are ordered along it. Each piece
' between neighbouring points is then classified, and the kept pieces are merged end to end by
' UnionLine or UnionArc before being rebuilt. MBR overlap tests skip element and target pairs that
' cannot meet. Stored arc angles are mirrored as 360 minus the stored angle before every arc
' intersection and span test.
Imports System.Drawing.Drawing2D
Imports CadLib
Imports MXDRAWXLib
Partial Public Class OverlayClass
    ''' <summary>
    ''' mbrcol1 must hold one MBR per UnioObj element, in the same 1-based order as UnioObj.data.
    ''' For a polyline target, mbrcol2 holds one MBR per segment, with item j+1 for ps(j) to
    ''' ps(j+1). For a union target, mbrcol2 holds one MBR per element of obj.
    ''' </summary>
    Public Shared Sub UnionOverLayGraphy(ByVal UnioObj As UnionBlock, ByVal mbr1 As MBRDoubleVar, ByVal mbrcol1 As Collection, _
                                    ByVal obj As GraphicsBlock, ByVal mbr2 As MBRDoubleVar, ByVal mbrcol2 As Collection, _
                                    ByVal Path As GraphicsPath, ByVal IsLineOver As Boolean, _
                                    ByRef LineObjs() As PolyLineBlock, ByRef ArcObjs() As ArcBlock)
        '求UBOBJ to obj的重叠
        'UBOBJ 为Union,obj可以是pline,arc,也可以是union
        '根据两个目标的属性条件进行重叠
        If obj Is Nothing Then Exit Sub
        ' The outputs are cleared only after the Nothing check, so a Nothing obj leaves the
        ' caller's arrays untouched. After this line, Nothing means that no piece survived.
        LineObjs = Nothing
        ArcObjs = Nothing
        ' Whole-shape rejection: if the two overall MBRs do not overlap, no element can produce a
        ' piece, and both outputs stay Nothing.
        If Not IsMbrOver(mbr1, mbr2) Then Exit Sub
        If TypeOf obj Is PolyLineBlock Then
            Dim ps() As PointDouble = DirectCast(obj, PolyLineBlock).ps
            If ps Is Nothing Then Exit Sub
            Dim obj1 As GraphicsBlock = Nothing
            Dim I As Integer
            ' UnioObj.data is a 1-based Collection. mbrcol1.Item(I) must be the MBR of the same
            ' element.
            For I = 1 To UnioObj.data.Count
                obj1 = UnioObj.data.Item(I)
                If Not IsMbrOver(mbrcol1.Item(I), mbr2) Then Continue For
                '现有一个条件是加入路径时除去多边形中和路径多边形中的重叠公共部分
                If TypeOf obj1 Is PolyLineBlock Then
                    ' Only the first two points of a union line element are used, so it is treated
                    ' as one segment. Its endpoints seed polyps, and split points are appended
                    ' after them.
                    Dim polyps(1) As PointDouble, j As Integer
                    polyps(0) = DirectCast(obj1, PolyLineBlock).ps(0)
                    polyps(1) = DirectCast(obj1, PolyLineBlock).ps(1)
                    For j = 0 To ps.Length - 2
                        ' The target segment's MBR comes from mbrcol2.Item(j + 1), so mbrcol2
                        ' needs at least ps.Length - 1 items.
                        If Not IsLineOverMbr(obj1, mbrcol2.Item(j + 1)) Then Continue For
                        Dim interPt As PointDouble = ComponentMath.GetTowLineIntersecPt(DirectCast(obj1, PolyLineBlock).ps(0), DirectCast(obj1, PolyLineBlock).ps(1), ps(j), ps(j + 1))
                        If Not ComponentMath.IsPtDblNothing(interPt) Then
                            ' A crossing at the segment's own endpoint would only make a
                            ' zero-length piece. Continue For here moves on to the next target
                            ' segment.
                            If ComponentMath.IsSamePoint(interPt, polyps(0)) Or ComponentMath.IsSamePoint(interPt, polyps(1)) Then Continue For
                            If ComponentMath.IsLineLineBreak(DirectCast(obj1, PolyLineBlock).ps(0), DirectCast(obj1, PolyLineBlock).ps(1), ps(j), ps(j + 1), interPt) = False Then Continue For
                            ' Grows polyps by one slot, because the new upper bound equals the old
                            ' length.
                            ReDim Preserve polyps(polyps.Length)
                            polyps(polyps.Length - 1) = interPt
                        End If
                    Next
                    '重新排列
                    OrderLine(polyps, DirectCast(obj1, PolyLineBlock).ps(0), DirectCast(obj1, PolyLineBlock).ps(1))
                    If polyps Is Nothing Then Continue For
                    Dim lineps() As PointDouble = Nothing, ii As Integer
                    ' Each pair of neighbouring ordered points is one piece. For example, segment
                    ' (0,0)-(10,0) crossed at x=4 and x=7 gives polyps (0,0),(4,0),(7,0),(10,0).
                    ' That makes three pieces, tested at midpoints (2,0), (5.5,0) and (8.5,0).
                    For ii = 0 To polyps.Length - 2
                        Dim midPt As New PointDouble, interptLine As New PointDouble
                        midPt.X = (polyps(ii).X + polyps(ii + 1).X) / 2.0
                        midPt.Y = (polyps(ii).Y + polyps(ii + 1).Y) / 2.0
                        ' An on-path piece survives only when IsLineOver is True. An off-path
                        ' piece survives only if IsVisible passes for interptLine, the point given
                        ' as IsOnObjPath's last argument, not midPt.
                        If IsOnObjPath(obj, polyps(ii), polyps(ii + 1), midPt, interptLine) Then
                            '在路径上
                            If IsLineOver = False Then
                                Continue For
                            End If
                        Else
                            '不在路径上
                            If LayerObjectClass.IsVisible(obj, interptLine) = False Then
                                Continue For
                            End If
                        End If
                        ' lineps grows by two slots per kept piece, so it always holds start and
                        ' end pairs in order along the segment.
                        If lineps Is Nothing Then
                            ReDim lineps(1)
                        Else
                            ReDim Preserve lineps(lineps.Length + 1)
                        End If
                        lineps(lineps.Length - 2) = polyps(ii)
                        lineps(lineps.Length - 1) = polyps(ii + 1)
                    Next
                    If lineps Is Nothing Then Continue For
                    Dim newps() As PointDouble = Nothing
                    ' newps is read two entries at a time, as the start and end of each merged
                    ' output line.
                    UnionLine(lineps, newps)
                    For ii = 0 To newps.Length - 1 Step 2
                        If LineObjs Is Nothing Then
                            ReDim LineObjs(0)
                        Else
                            ReDim Preserve LineObjs(LineObjs.Length)
                        End If
                        LineObjs(LineObjs.Length - 1) = LayerObjectClass.ConstructGraphy(newps(ii), newps(ii + 1))
                    Next
                Else
                    ' Any element that is not a polyline is cast to ArcBlock here. Its center and
                    ' radius are derived from its MBR, not read from the block.
                    Dim ori As PointDouble = ComponentMath.GetOriginPtByMbr(obj1.DblMbr)
                    Dim rr As Double = ComponentMath.GetRadiusByMbr(obj1.DblMbr)
                    ' The stored angles are mirrored and swapped. For example, StartAng 30 and
                    ' EndAng 90 give angb 270 and ange 330. The same mapping is repeated in the
                    ' IsBreakArc calls below.
                    Dim angb As Double = 360 - DirectCast(obj1, ArcBlock).EndAng
                    Dim ange As Double = 360 - DirectCast(obj1, ArcBlock).StartAng
                    Dim begP As New PointDouble, eP As New PointDouble
                    obj1.GetBegEndPoint(begP, eP)
                    Dim polyps(1) As PointDouble, j As Integer
                    ' The arc's own begin and end points seed the split list, so pieces run
                    ' between them and the crossings.
                    polyps(0) = begP
                    polyps(1) = eP
                    If polyps Is Nothing Then Continue For
                    For j = 0 To ps.Length - 2
                        '判断线是否要找区域包括
                        If Not IsLineOverMbr(ps(j), ps(j + 1), mbrcol1.Item(I)) Then Continue For
                        Dim arcPt() As PointDouble = Nothing
                        ComponentMath.GetArcLineIntersectPt(ps(j), ps(j + 1), ori, rr, angb, ange, arcPt)
                        ' A segment that yields fewer than two intersection points adds no split
                        ' at all.
                        If arcPt Is Nothing OrElse arcPt.Length < 2 Then Continue For
                        Dim kk As Integer
                        For kk = 0 To arcPt.Length - 1
                            ' A point is added only if it lies on the arc's span and on the
                            ' segment, and is not already an endpoint. Continue For here moves on
                            ' to the next point, kk.
                            If ComponentMath.IsBreakArc(ori, rr, 360 - DirectCast(obj1, ArcBlock).EndAng, 360 - DirectCast(obj1, ArcBlock).StartAng, arcPt(kk)) Then
                                If ComponentMath.IsBreakLine(ps(j), ps(j + 1), arcPt(kk)) Then
                                    If ComponentMath.IsSamePoint(arcPt(kk), polyps(0)) Or ComponentMath.IsSamePoint(arcPt(kk), polyps(1)) Then Continue For
                                    ReDim Preserve polyps(polyps.Length)
                                    polyps(polyps.Length - 1) = arcPt(kk)
                                End If
                            End If
                        Next
                    Next
                    '重新排列
                    OrderArc(polyps, obj1)
                    If polyps Is Nothing Then Continue For
                    Dim lines() As PointDouble = Nothing
                    ' Neighbouring points that coincide would build a zero-length arc, so they are
                    ' skipped.
                    For j = 0 To polyps.Length - 2
                        If ComponentMath.IsSamePoint(polyps(j), polyps(j + 1)) Then
                            Continue For
                        End If
                        ' dd and dd1 are the angles of the piece's endpoints, measured about the
                        ' arc center.
                        Dim dd As Double = ComponentMath.GetLineAngle(polyps(j), ori)
                        Dim dd1 As Double = ComponentMath.GetLineAngle(polyps(j + 1), ori)
                        ' The angles are swapped only when dd exceeds dd1 by less than 2 and both
                        ' are positive. For example, 100.5 and 99 become 99 and 100.5. A pair of
                        ' 350 and 10 is left as it is, since 350 - 10 = 340.
                        If dd - dd1 < 2 AndAlso dd > 0 AndAlso dd1 > 0 Then
                            If dd > dd1 Then
                                Dim dtmp As Double = dd
                                dd = dd1
                                dd1 = dtmp
                            End If
                        End If
                        ' A temporary arc built from the piece is classified by the arc overload
                        ' of IsOnObjPath. Its middle point is used for the visibility test.
                        Dim arcobj As GraphicsBlock = LayerObjectClass.ConstructGraphy1(ori, rr, dd, dd1)
                        Dim midPt As PointDouble = ComponentMath.GetLineArcMiddlePoint(arcobj)
                        If IsOnObjPath(obj, arcobj) Then
                            '在路径上
                            If IsLineOver = False Then
                                Continue For
                            End If
                        Else
                            '不在路径上
                            If LayerObjectClass.IsVisible(obj, midPt) = False Then
                                Continue For
                            End If
                        End If
                        ' Kept pieces are stored as endpoint pairs, not angles. UnionArc turns
                        ' them into angle pairs after merging chained pieces.
                        If lines Is Nothing Then
                            ReDim lines(1)
                        Else
                            ReDim Preserve lines(lines.Length + 1)
                        End If
                        lines(lines.Length - 2) = polyps(j)
                        lines(lines.Length - 1) = polyps(j + 1)
                    Next
                    If lines Is Nothing Then Continue For
                    Dim angs() As Double = Nothing
                    ' angs alternates start and end angles. Each pair is rebuilt on the element's
                    ' own center and radius.
                    UnionArc(lines, ori, angs)
                    For kk As Integer = 0 To angs.Length - 1 Step 2
                        Dim arc1 As ArcBlock = LayerObjectClass.ConstructGraphy1(ori, rr, angs(kk), angs(kk + 1))
                        If ArcObjs Is Nothing Then
                            ReDim ArcObjs(0)
                        Else
                            ReDim Preserve ArcObjs(ArcObjs.Length)
                        End If
                        ArcObjs(ArcObjs.Length - 1) = arc1
                    Next
                End If
            Next
        ElseIf TypeOf obj Is UnionBlock Then
            ' For a union target, each union element is intersected with every element of obj, not
            ' with the segments of a point list.
            Dim obj1 As GraphicsBlock = Nothing
            Dim I As Integer
            For I = 1 To UnioObj.data.Count
                obj1 = UnioObj.data.Item(I)
                If obj1 Is Nothing Then Continue For
                If Not IsMbrOver(mbrcol1.Item(I), mbr2) Then Continue For
                '现有一个条件是加入路径时除去多边形中和路径多边形中的重叠公共部分
                If TypeOf obj1 Is PolyLineBlock Then
                    Dim polyps(1) As PointDouble, j As Integer
                    polyps(0) = DirectCast(obj1, PolyLineBlock).ps(0)
                    polyps(1) = DirectCast(obj1, PolyLineBlock).ps(1)
                    Dim obj2 As GraphicsBlock = Nothing
                    For j = 1 To DirectCast(obj, UnionBlock).data.Count
                        ' Here mbrcol2.Item(j) is the MBR of obj's j-th element. Only the first
                        ' two points of a line obj2 are used.
                        If Not IsLineOverMbr(obj1, mbrcol2.Item(j)) Then Continue For
                        obj2 = DirectCast(obj, UnionBlock).data.Item(j)
                        If TypeOf obj2 Is PolyLineBlock Then
                            Dim interPt As PointDouble = ComponentMath.GetTowLineIntersecPt(DirectCast(obj1, PolyLineBlock).ps(0), DirectCast(obj1, PolyLineBlock).ps(1), DirectCast(obj2, PolyLineBlock).ps(0), DirectCast(obj2, PolyLineBlock).ps(1))
                            If Not ComponentMath.IsPtDblNothing(interPt) Then
                                ' In this branch, Continue For skips to the next element of obj.
                                If ComponentMath.IsSamePoint(interPt, polyps(0)) Or ComponentMath.IsSamePoint(interPt, polyps(1)) Then Continue For
                                If ComponentMath.IsLineLineBreak(DirectCast(obj1, PolyLineBlock).ps(0), DirectCast(obj1, PolyLineBlock).ps(1), DirectCast(obj2, PolyLineBlock).ps(0), DirectCast(obj2, PolyLineBlock).ps(1), interPt) = False Then Continue For
                                ReDim Preserve polyps(polyps.Length)
                                polyps(polyps.Length - 1) = interPt
                            End If
                        Else
                            ' An arc element of the target gets the same MBR-derived center and
                            ' radius and the same mirrored span.
                            Dim oriPt2 As PointDouble = ComponentMath.GetOriginPtByMbr(obj2.DblMbr)
                            Dim rr2 As Double = ComponentMath.GetRadiusByMbr(obj2.DblMbr)
                            Dim angb2 As Double = 360 - DirectCast(obj2, ArcBlock).EndAng
                            Dim ange2 As Double = 360 - DirectCast(obj2, ArcBlock).StartAng
                            Dim arcPt() As PointDouble = Nothing
                            ComponentMath.GetArcLineIntersectPt(DirectCast(obj1, PolyLineBlock).ps(0), DirectCast(obj1, PolyLineBlock).ps(1), oriPt2, rr2, angb2, ange2, arcPt)
                            If arcPt Is Nothing OrElse arcPt.Length < 2 Then Continue For
                            Dim kk As Integer
                            For kk = 0 To arcPt.Length - 1
                                If ComponentMath.IsBreakArc(oriPt2, rr2, 360 - DirectCast(obj2, ArcBlock).EndAng, 360 - DirectCast(obj2, ArcBlock).StartAng, arcPt(kk)) Then
                                    ' The point must lie on segment polyps(0)-polyps(1). These are
                                    ' still obj1's own endpoints, because new points are only
                                    ' appended after them.
                                    If ComponentMath.IsBreakLine(polyps(0), polyps(1), arcPt(kk)) Then
                                        If ComponentMath.IsSamePoint(arcPt(kk), polyps(0)) Or ComponentMath.IsSamePoint(arcPt(kk), polyps(1)) Then Continue For
                                        ReDim Preserve polyps(polyps.Length)
                                        polyps(polyps.Length - 1) = arcPt(kk)
                                    End If
                                End If
                            Next
                        End If
                    Next
                    If polyps Is Nothing Then Continue For
                    '重新排列
                    OrderLine(polyps, DirectCast(obj1, PolyLineBlock).ps(0), DirectCast(obj1, PolyLineBlock).ps(1))
                    Dim lineps() As PointDouble = Nothing
                    For j = 0 To polyps.Length - 2
                        Dim midPt As New PointDouble, interptLine As New PointDouble
                        midPt.X = (polyps(j).X + polyps(j + 1).X) / 2.0
                        midPt.Y = (polyps(j).Y + polyps(j + 1).Y) / 2.0
                        If IsOnObjPath(obj, polyps(j), polyps(j + 1), midPt, interptLine) Then
                            '在路径上
                            If IsLineOver = False Then
                                Continue For
                            End If
                        Else
                            '不在路径上
                            If LayerObjectClass.IsVisible(obj, interptLine) = False Then
                                Continue For
                            End If
                        End If
                        If lineps Is Nothing Then
                            ReDim lineps(1)
                        Else
                            ReDim Preserve lineps(lineps.Length + 1)
                        End If
                        lineps(lineps.Length - 2) = polyps(j)
                        lineps(lineps.Length - 1) = polyps(j + 1)
                    Next
                    If lineps Is Nothing Then Continue For
                    Dim newps() As PointDouble = Nothing
                    UnionLine(lineps, newps)
                    For j = 0 To newps.Length - 1 Step 2
                        If LineObjs Is Nothing Then
                            ReDim LineObjs(0)
                        Else
                            ReDim Preserve LineObjs(LineObjs.Length)
                        End If
                        LineObjs(LineObjs.Length - 1) = LayerObjectClass.ConstructGraphy(newps(j), newps(j + 1))
                    Next
                Else
                    '现有一个条件是加入路径时除去圆中的重叠部分


                    Dim obj2 As GraphicsBlock = Nothing
                    ' For a union target, the arc element's endpoints are computed with
                    ' GetExtendPt at angb and ange, instead of GetBegEndPoint.
                    Dim oriPt As PointDouble = ComponentMath.GetOriginPtByMbr(obj1.DblMbr)
                    Dim r As Double = ComponentMath.GetRadiusByMbr(obj1.DblMbr)
                    Dim extPt1 As New PointDouble, extPt2 As New PointDouble
                    Dim angb As Double = 360 - DirectCast(obj1, ArcBlock).EndAng
                    Dim ange As Double = 360 - DirectCast(obj1, ArcBlock).StartAng
                    extPt1 = ComponentMath.GetExtendPt(oriPt, angb, r)
                    extPt2 = ComponentMath.GetExtendPt(oriPt, ange, r)
                    Dim j As Integer, polyps(1) As PointDouble
                    polyps(0) = extPt1
                    polyps(1) = extPt2
                    Dim kk As Integer
                    For j = 1 To DirectCast(obj, UnionBlock).data.Count
                        ' Element-to-element MBR test: mbrcol1.Item(I) for this union element
                        ' against mbrcol2.Item(j) for the target element.
                        If Not IsMbrOver(mbrcol1.Item(I), mbrcol2.Item(j)) Then Continue For
                        obj2 = DirectCast(obj, UnionBlock).data.Item(j)
                        If TypeOf obj2 Is PolyLineBlock Then
                            Dim pss() As PointDouble = DirectCast(obj2, PolyLineBlock).ps
                            ' A target polyline with no points ends the whole method. The outputs
                            ' keep only the pieces already gathered from earlier union elements.
                            If pss Is Nothing Then
                                Exit Sub
                            End If
                            ' Unlike line elements, every segment of a target polyline is tested
                            ' against the arc.
                            For kk = 0 To pss.Length - 2
                                Dim arcPt() As PointDouble = Nothing
                                ComponentMath.GetArcLineIntersectPt(pss(kk), pss(kk + 1), oriPt, r, angb, ange, arcPt)
                                If arcPt Is Nothing OrElse arcPt.Length < 2 Then Continue For
                                Dim m As Integer
                                For m = 0 To arcPt.Length - 1
                                    If ComponentMath.IsBreakArc(oriPt, r, 360 - DirectCast(obj1, ArcBlock).EndAng, 360 - DirectCast(obj1, ArcBlock).StartAng, arcPt(m)) Then
                                        If ComponentMath.IsBreakLine(pss(kk), pss(kk + 1), arcPt(m)) Then
                                            If ComponentMath.IsSamePoint(arcPt(m), polyps(0)) Or ComponentMath.IsSamePoint(arcPt(m), polyps(1)) Then Continue For
                                            ReDim Preserve polyps(polyps.Length)
                                            polyps(polyps.Length - 1) = arcPt(m)
                                        End If
                                    End If
                                Next
                            Next
                        Else
                            Dim oriPt2 As PointDouble = ComponentMath.GetOriginPtByMbr(obj2.DblMbr)
                            Dim rr As Double = ComponentMath.GetRadiusByMbr(obj2.DblMbr)
                            Dim angB2 As Double = 360 - DirectCast(obj2, ArcBlock).EndAng
                            Dim angE2 As Double = 360 - DirectCast(obj2, ArcBlock).StartAng
                            Dim objPt1 As PointDouble, objPt2 As PointDouble
                            obj2.GetBegEndPoint(objPt1, objPt2)
                            ' When IsArcParallel is True for the two arcs, with a tolerance of 2,
                            ' circle intersections are not used. Instead, obj2's endpoints that
                            ' lie on both spans become split points, so the shared stretch is cut
                            ' at its ends.
                            If ComponentMath.IsArcParallel(oriPt, r, angb, ange, oriPt2, rr, 2) Then
                                '判断是不是平行圆弧
                                Dim objPts(1) As PointDouble
                                obj2.GetBegEndPoint(objPts(0), objPts(1))
                                Dim m As Integer
                                For m = 0 To objPts.Length - 1
                                    If ComponentMath.IsBreakArc(oriPt, r, angb, ange, objPts(m)) Then
                                        If ComponentMath.IsBreakArc(oriPt2, rr, angB2, angE2, objPts(m)) Then
                                            If ComponentMath.IsSamePoint(objPts(m), polyps(0)) Or ComponentMath.IsSamePoint(objPts(m), polyps(1)) Then Continue For
                                            ReDim Preserve polyps(polyps.Length)
                                            polyps(polyps.Length - 1) = objPts(m)
                                        End If
                                    End If
                                Next
                            Else
                                Dim arcPt() As PointDouble = Nothing
                                ' For non-parallel arcs, both circle intersections are found. Each
                                ' one is kept only if it falls inside both arc spans.
                                ComponentMath.GetTowArcIntersectPt(oriPt, r, oriPt2, rr, arcPt)
                                If arcPt Is Nothing OrElse arcPt.Length < 2 Then Continue For
                                Dim m As Integer
                                For m = 0 To arcPt.Length - 1
                                    If ComponentMath.IsBreakArc(oriPt, r, angb, ange, arcPt(m)) Then
                                        If ComponentMath.IsBreakArc(oriPt2, rr, 360 - DirectCast(obj2, ArcBlock).EndAng, 360 - DirectCast(obj2, ArcBlock).StartAng, arcPt(m)) Then
                                            If ComponentMath.IsSamePoint(arcPt(m), polyps(0)) Or ComponentMath.IsSamePoint(arcPt(m), polyps(1)) Then Continue For
                                            ReDim Preserve polyps(polyps.Length)
                                            polyps(polyps.Length - 1) = arcPt(m)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                    ' OrderArc sorts the split points along obj1, so that neighbours bound the
                    ' pieces tested next.
                    OrderArc(polyps, obj1)
                    If polyps Is Nothing Then Continue For
                    Dim lines() As PointDouble = Nothing
                    For j = 0 To polyps.Length - 2
                        If ComponentMath.IsSamePoint(polyps(j), polyps(j + 1)) Then
                            Continue For
                        End If

                        Dim dd As Double = ComponentMath.GetLineAngle(polyps(j), oriPt)
                        Dim dd1 As Double = ComponentMath.GetLineAngle(polyps(j + 1), oriPt)
                        ' The end angle is unwrapped past 360. For example, dd 350 and dd1 20
                        ' become 350 and 380, a 30-degree piece across zero instead of 330 degrees
                        ' the other way.
                        If dd1 < dd Then
                            dd1 += 360
                        End If
                        If dd - dd1 < 2 AndAlso dd > 0 AndAlso dd1 > 0 Then
                            If dd > dd1 Then
                                Dim dtmp As Double = dd
                                dd = dd1
                                dd1 = dtmp
                            End If
                        End If
                        Dim arcobj As GraphicsBlock = LayerObjectClass.ConstructGraphy1(oriPt, r, dd, dd1)
                        ' The piece is classified with the endpoint overload of IsOnObjPath, using
                        ' a midpoint from GetMidPt. Visibility is then tested at pto rather than
                        ' at midPt.
                        Dim midPt As PointDouble = GetMidPt(arcobj, polyps(j), polyps(j + 1))
                        Dim pto As New PointDouble
                        If IsOnObjPath(obj, polyps(j), polyps(j + 1), midPt, pto) Then
                            '在路径上
                            If IsLineOver = False Then
                                Continue For
                            End If
                        Else
                            '不在路径上
                            If LayerObjectClass.IsVisible(obj, pto) = False Then
                                Continue For
                            End If
                        End If

                        If lines Is Nothing Then
                            ReDim lines(1)
                        Else
                            ReDim Preserve lines(lines.Length + 1)
                        End If
                        lines(lines.Length - 2) = polyps(j)
                        lines(lines.Length - 1) = polyps(j + 1)
                    Next
                    If lines Is Nothing Then Continue For
                    Dim angs() As Double = Nothing
                    ' Merged angle pairs are rebuilt as arcs on the element's own center oriPt and
                    ' radius r.
                    UnionArc(lines, oriPt, angs)
                    For kk = 0 To angs.Length - 1 Step 2
                        Dim arc1 As ArcBlock = LayerObjectClass.ConstructGraphy1(oriPt, r, angs(kk), angs(kk + 1))
                        If ArcObjs Is Nothing Then
                            ReDim ArcObjs(0)
                        Else
                            ReDim Preserve ArcObjs(ArcObjs.Length)
                        End If
                        ArcObjs(ArcObjs.Length - 1) = arc1
                    Next
                End If
            Next
        ElseIf TypeOf obj Is ArcBlock Then
            ' An arc target produces no pieces. Any other type of obj falls through here as well,
            ' and both outputs stay Nothing.
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Merges ordered point pairs into runs, joining a pair to the current run when its start
    ''' equals the run's end. Each run is returned as a start and end angle about ori. For example,
    ''' pairs (A,B),(B,C),(D,E) give the runs A to C and D to E, so angs =
    ''' ang(A),ang(C),ang(D),ang(E).
    ''' </summary>
    Public Shared Sub UnionArcOriginal(ByVal ps() As PointDouble, ByVal ori As PointDouble, ByRef angs() As Double)
        Dim lines() As PointDouble = Nothing
        Dim startPt As PointDouble = ps(0)
        Dim endPt As PointDouble = ps(1)
        Dim i As Integer
        ' ps must have an even length of at least 2. Each pair after the first either extends the
        ' current run or closes it.
        For i = 2 To ps.Length - 2 Step 2
            If ComponentMath.IsSamePoint(ps(i), endPt) Then
                endPt = ps(i + 1)
            Else
                If lines Is Nothing Then
                    ReDim lines(1)
                Else
                    ReDim Preserve lines(lines.Length + 1)
                End If
                lines(lines.Length - 2) = startPt
                lines(lines.Length - 1) = endPt

                startPt = ps(i)
                endPt = ps(i + 1)
            End If
        Next
        ' If no run was closed, all pairs chained into one run and a single angle pair is
        ' returned.
        If lines Is Nothing Then
            ReDim angs(1)
            angs(angs.Length - 2) = ComponentMath.GetLineAngle(startPt, ori)
            angs(angs.Length - 1) = ComponentMath.GetLineAngle(endPt, ori)
        Else
            ' Closed runs become angle pairs in the order they were closed.
            For i = 0 To lines.Length - 2 Step 2
                If angs Is Nothing Then
                    ReDim angs(1)
                Else
                    ReDim Preserve angs(angs.Length + 1)
                End If
                angs(angs.Length - 2) = ComponentMath.GetLineAngle(lines(i), ori)
                angs(angs.Length - 1) = ComponentMath.GetLineAngle(lines(i + 1), ori)
            Next
            ' The last run is still open when the loop ends, so it is appended after the closed
            ' runs.
            ReDim Preserve angs(angs.Length + 1)
            angs(angs.Length - 2) = ComponentMath.GetLineAngle(startPt, ori)
            angs(angs.Length - 1) = ComponentMath.GetLineAngle(endPt, ori)
        End If
    End Sub
    ''' <summary>
    ''' Gives the same result as UnionArcOriginal, but writes angle pairs straight into angs as each
    ''' run closes. ps must hold an even number of points, with pairs ordered along the arc.
    ''' </summary>
    Public Shared Sub UnionArc(ByVal ps() As PointDouble, ByVal ori As PointDouble, ByRef angs() As Double)
        ' With a single pair the loop below would not run, so the final flush at i = ps.Length - 2
        ' would never happen. That case is handled here.
        If ps.Length = 2 Then
            ReDim angs(1)
            angs(angs.Length - 2) = ComponentMath.GetLineAngle(ps(0), ori)
            angs(angs.Length - 1) = ComponentMath.GetLineAngle(ps(1), ori)
        Else
            Dim lines() As PointDouble = Nothing
            Dim startPt As PointDouble = ps(0)
            Dim endPt As PointDouble = ps(1)
            Dim i As Integer
            For i = 2 To ps.Length - 2 Step 2
                ' A pair is compared only with the current run's end, so out-of-order pieces start
                ' a new run rather than merging.
                If ComponentMath.IsSamePoint(ps(i), endPt) Then
                    endPt = ps(i + 1)
                Else
                    If angs Is Nothing Then
                        ReDim angs(1)
                    Else
                        ReDim Preserve angs(angs.Length + 1)
                    End If
                    angs(angs.Length - 2) = ComponentMath.GetLineAngle(startPt, ori)
                    angs(angs.Length - 1) = ComponentMath.GetLineAngle(endPt, ori)
                    startPt = ps(i)
                    endPt = ps(i + 1)
                End If
                ' On the last pair, the open run is flushed whether it was just extended or just
                ' started.
                If i = ps.Length - 2 Then
                    If angs Is Nothing Then
                        ReDim angs(1)
                    Else
                        ReDim Preserve angs(angs.Length + 1)
                    End If
                    angs(angs.Length - 2) = ComponentMath.GetLineAngle(startPt, ori)
                    angs(angs.Length - 1) = ComponentMath.GetLineAngle(endPt, ori)
                End If
            Next
        End If
    End Sub
End Class
