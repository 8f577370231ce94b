' Cuts an arc against a polyline, a union of polylines and arcs, or another arc, and returns the
' kept pieces of that arc as new arcs. Both public subs take the same path. They seed a point list
' with the arc's own two end points and add every crossing with the other shape. They hand that
' list to OrderArc, then judge each piece between neighbouring points with GetMidPt, IsOnObjPath
' and LayerObjectClass.IsVisible, and store kept pieces as point pairs. Finally they merge those
' pairs with UnionArc and build one arc per merged pair. Angles passed to ComponentMath are always
' 360 minus the block's stored angle. The Info variant also reports, for each result's two ends,
' the ObjCode of the union member that made that crossing.
Imports CadLib
Partial Public Class OverlayClass


    ''' <summary>
    ''' mbrcol1 and Path are not read. mbrcol2 holds one MBR per polyline segment, or one per union
    ''' member when obj is a UnionBlock. IsLineOver decides whether pieces of the arc that run along
    ''' obj are kept. When obj is Nothing, ArcObjs is left as the caller passed it. Otherwise it is
    ''' reset and holds the resulting arcs, or Nothing when none remain.
    ''' </summary>
    Public Shared Sub ArcOverLayGraphy(ByVal ArcObj As ArcBlock, ByVal mbr1 As CadLib.MBRDoubleVar, ByVal mbrcol1 As Collection, ByVal obj As GraphicsBlock, ByVal mbr2 As CadLib.MBRDoubleVar, ByVal mbrcol2 As Collection, ByVal Path As System.Drawing.Drawing2D.GraphicsPath, ByVal IsLineOver As Boolean, ByRef ArcObjs() As ArcBlock)
        If obj Is Nothing Then Exit Sub
        ArcObjs = Nothing
        ' Exits with ArcObjs already Nothing when the two bounding rectangles do not overlap.
        If Not IsMbrOver(mbr1, mbr2) Then Exit Sub
        Dim ArcOrg As PointDouble = ComponentMath.GetOriginPtByMbr(ArcObj.DblMbr)
        Dim ArcRading As Double = ComponentMath.GetRadiusByMbr(ArcObj.DblMbr)
        ' Every angle is flipped the same way, so an EndAng of 90 becomes 270 and a StartAng of 30
        ' becomes 330. Each IsBreakArc call below uses this flipped pair.
        Dim ArcEndAng As Double = 360 - ArcObj.EndAng
        Dim ArcStartAng As Double = 360 - ArcObj.StartAng
        Dim ArcEndPoint, ArcStartPoint As New PointDouble
        ArcEndPoint = ComponentMath.GetExtendPt(ArcOrg, ArcEndAng, ArcRading)
        ArcStartPoint = ComponentMath.GetExtendPt(ArcOrg, ArcStartAng, ArcRading)
        ' The arc's own end and start points seed the split list, so the first and last pieces are
        ' bounded by the arc's ends even when no crossing lies near them.
        Dim pts(1) As PointDouble
        pts(0) = ArcEndPoint
        pts(1) = ArcStartPoint
        If TypeOf obj Is PolyLineBlock Then
            Dim polypts(1) As PointDouble
            polypts(0) = pts(0)
            polypts(1) = pts(1)
            ' Segment i runs from ps(i) to ps(i + 1), so n points give n - 1 segments.
            Dim lns() = CType(obj, PolyLineBlock).ps
            For i = 0 To lns.Length - 2
                ' Collections are 1-based, so segment i is matched with Item(i + 1); segment 0
                ' uses Item(1).
                If Not IsMbrOver(mbr1, mbrcol2.Item(i + 1)) Then Continue For
                Dim pps() As PointDouble = Nothing
                ComponentMath.GetArcLineIntersectPt(lns(i), lns(i + 1), ArcOrg, ArcRading, ArcEndAng, ArcStartAng, pps)
                If pps Is Nothing Then Continue For
                ' Only intersection results holding two or more points are used.
                If pps.Length < 2 Then Continue For
                For j = 0 To pps.Length - 1
                    ' A candidate must lie within the arc's span, lie within the segment, and
                    ' differ from both seeded end points. This keeps the arc's ends from entering
                    ' the list twice.
                    If ComponentMath.IsBreakArc(ArcOrg, ArcRading, ArcEndAng, ArcStartAng, pps(j)) = False Then Continue For
                    If ComponentMath.IsBreakLine(lns(i), lns(i + 1), pps(j)) = False Then Continue For
                    If ComponentMath.IsSamePoint(pps(j), polypts(0)) Or ComponentMath.IsSamePoint(pps(j), polypts(1)) Then Continue For
                    ' Grows the array by one slot so the new crossing can go at the end.
                    ReDim Preserve polypts(polypts.Length)
                    polypts(polypts.Length - 1) = pps(j)
                Next
            Next
            ' The walk below treats each pair of neighbouring entries as the ends of one piece, so
            ' it relies on the order OrderArc leaves in polypts.
            OrderArc(polypts, ArcObj)
            If polypts Is Nothing Then Exit Sub
            Dim midpt As New PointDouble
            Dim mbrpts() As PointDouble = Nothing
            ' Four ordered points P0 to P3 give three pieces: P0 to P1, P1 to P2 and P2 to P3.
            For i = 0 To polypts.Length - 2
                midpt = GetMidPt(ArcObj, polypts(i), polypts(i + 1))
                Dim pt As New PointDouble
                ' When all three points lie on obj, the piece runs along obj. In this polyline
                ' branch it is then kept only if IsLineOver is set and its midpoint is visible.
                ' Otherwise pt holds the first of midpt, start or end found off obj, and that
                ' point's visibility decides.
                If IsOnObjPath(obj, polypts(i), polypts(i + 1), midpt, pt) Then
                    If Not IsLineOver Then Continue For
                    If Not LayerObjectClass.IsVisible(obj, midpt) Then Continue For
                Else
                    If Not LayerObjectClass.IsVisible(obj, pt) Then Continue For
                End If
                ' Kept pieces are stored as flat pairs. The first keep gives length 2. The next
                ' ReDim Preserve to index 3 gives length 4, with the new pair written to indexes 2
                ' and 3.
                If mbrpts Is Nothing Then
                    ReDim mbrpts(1)
                Else
                    ReDim Preserve mbrpts(mbrpts.Length + 1)
                End If
                mbrpts(mbrpts.Length - 2) = polypts(i)
                mbrpts(mbrpts.Length - 1) = polypts(i + 1)
            Next
            If mbrpts Is Nothing Then Exit Sub
            Dim unionpts() As Double = Nothing
            ' UnionArc merges the kept pairs about the arc's centre and returns doubles that are
            ' read two at a time, one pair per output arc.
            UnionArc(mbrpts, ArcOrg, unionpts)
            If unionpts Is Nothing Then Exit Sub
            For i = 0 To unionpts.Length - 1 Step 2
                ' ReDim ArcObjs(0) gives one slot, and each later ReDim Preserve adds one more.
                If ArcObjs Is Nothing Then ReDim ArcObjs(0) Else ReDim Preserve ArcObjs(ArcObjs.Length)
                ' Every result shares the centre and radius of the arc being cut; only the value
                ' pair from unionpts differs.
                ArcObjs(ArcObjs.Length - 1) = LayerObjectClass.ConstructGraphy1(ArcOrg, ArcRading, unionpts(i), unionpts(i + 1))
            Next
        ElseIf TypeOf obj Is UnionBlock Then
            Dim polypts(1) As PointDouble
            polypts(0) = pts(0)
            polypts(1) = pts(1)
            Dim objtmp As GraphicsBlock = Nothing
            ' data and mbrcol2 are both indexed from 1, so member i is matched with Item(i).
            ' Polyline members get no per-segment MBR test in this branch.
            For i = 1 To CType(obj, UnionBlock).data.Count
                If Not IsMbrOver(mbr1, mbrcol2.Item(i)) Then Continue For
                objtmp = CType(obj, UnionBlock).data(i)
                If TypeOf objtmp Is PolyLineBlock Then
                    Dim lns() = CType(objtmp, PolyLineBlock).ps
                    For j = 0 To lns.Length - 2
                        Dim pps() As PointDouble = Nothing
                        ComponentMath.GetArcLineIntersectPt(lns(j), lns(j + 1), ArcOrg, ArcRading, ArcEndAng, ArcStartAng, pps)
                        If pps Is Nothing Then Continue For
                        If pps.Length < 2 Then Continue For
                        For k = 0 To pps.Length - 1
                            If ComponentMath.IsBreakArc(ArcOrg, ArcRading, ArcEndAng, ArcStartAng, pps(k)) = False Then Continue For
                            If ComponentMath.IsBreakLine(lns(j), lns(j + 1), pps(k)) = False Then Continue For
                            If ComponentMath.IsSamePoint(pps(k), polypts(0)) Or ComponentMath.IsSamePoint(pps(k), polypts(1)) Then Continue For
                            ReDim Preserve polypts(polypts.Length)
                            polypts(polypts.Length - 1) = pps(k)
                        Next
                    Next
                Else
                    ' Any member that is not a PolyLineBlock is cast to ArcBlock below. A member
                    ' of another type makes CType throw InvalidCastException.
                    Dim cent As PointDouble = ComponentMath.GetOriginPtByMbr(objtmp.DblMbr)
                    Dim rading As Double = ComponentMath.GetRadiusByMbr(objtmp.DblMbr)
                    Dim endang As Double = 360 - CType(objtmp, ArcBlock).EndAng
                    Dim startang As Double = 360 - CType(objtmp, ArcBlock).StartAng
                    ' IsArcParallel is called with the extra argument 2. When it returns True, no
                    ' crossings are computed. Instead, the member arc's own begin and end points
                    ' become candidates, kept only when they lie on both arcs.
                    If ComponentMath.IsArcParallel(ArcOrg, ArcRading, ArcEndAng, ArcStartAng, cent, rading, 2) Then
                        Dim lns(1) As PointDouble
                        objtmp.GetBegEndPoint(lns(0), lns(1))
                        For j = 0 To lns.Length - 1
                            If ComponentMath.IsBreakArc(ArcOrg, ArcRading, ArcEndAng, ArcStartAng, lns(j)) = False Then Continue For
                            If ComponentMath.IsBreakArc(cent, rading, endang, startang, lns(j)) = False Then Continue For
                            If ComponentMath.IsSamePoint(lns(j), polypts(0)) Or ComponentMath.IsSamePoint(lns(j), polypts(1)) Then Continue For
                            ReDim Preserve polypts(polypts.Length)
                            polypts(polypts.Length - 1) = lns(j)
                        Next
                    Else
                        Dim pps() As PointDouble = Nothing
                        ' Intersects the two full circles by centre and radius only; the span
                        ' tests below drop points outside either arc.
                        ComponentMath.GetTowArcIntersectPt(ArcOrg, ArcRading, cent, rading, pps)
                        If pps Is Nothing Then Continue For
                        If pps.Length < 2 Then Continue For
                        For j = 0 To pps.Length - 1
                            If ComponentMath.IsBreakArc(ArcOrg, ArcRading, ArcEndAng, ArcStartAng, pps(j)) = False Then Continue For
                            ' These angles equal endang and startang above, recomputed inline.
                            If ComponentMath.IsBreakArc(cent, rading, 360 - CType(objtmp, ArcBlock).EndAng, 360 - CType(objtmp, ArcBlock).StartAng, pps(j)) = False Then Continue For
                            If ComponentMath.IsSamePoint(pps(j), polypts(0)) Or ComponentMath.IsSamePoint(pps(j), polypts(1)) Then Continue For
                            ReDim Preserve polypts(polypts.Length)
                            polypts(polypts.Length - 1) = pps(j)
                        Next
                    End If
                End If
            Next
            OrderArc(polypts, ArcObj)
            If polypts Is Nothing Then Exit Sub
            Dim midpt As New PointDouble
            Dim mbrpts() As PointDouble = Nothing
            For i = 0 To polypts.Length - 2
                midpt = GetMidPt(ArcObj, polypts(i), polypts(i + 1))
                Dim pt As New PointDouble
                ' Unlike the polyline branch, a piece running along the union is kept on
                ' IsLineOver alone, with no visibility test of its midpoint.
                If IsOnObjPath(obj, polypts(i), polypts(i + 1), midpt, pt) Then
                    If Not IsLineOver Then Continue For
                Else
                    If Not LayerObjectClass.IsVisible(obj, pt) Then Continue For
                End If
                If mbrpts Is Nothing Then
                    ReDim mbrpts(1)
                Else
                    ReDim Preserve mbrpts(mbrpts.Length + 1)
                End If
                mbrpts(mbrpts.Length - 2) = polypts(i)
                mbrpts(mbrpts.Length - 1) = polypts(i + 1)
            Next
            If mbrpts Is Nothing Then Exit Sub
            Dim unionpts() As Double = Nothing
            UnionArc(mbrpts, ArcOrg, unionpts)
            If unionpts Is Nothing Then Exit Sub
            For i = 0 To unionpts.Length - 1 Step 2
                If ArcObjs Is Nothing Then ReDim ArcObjs(0) Else ReDim Preserve ArcObjs(ArcObjs.Length)
                ArcObjs(ArcObjs.Length - 1) = LayerObjectClass.ConstructGraphy1(ArcOrg, ArcRading, unionpts(i), unionpts(i + 1))
            Next
        ElseIf TypeOf obj Is ArcBlock Then
            ' A single arc obj follows the union's arc-member logic, except that two circles with
            ' fewer than two crossings are handled by the early exit below.
            Dim polypts(1) As PointDouble
            polypts(0) = pts(0)
            polypts(1) = pts(1)
            Dim objtmp As GraphicsBlock = Nothing
            If Not IsMbrOver(mbr1, mbr2) Then Exit Sub
            objtmp = obj
            Dim cent As PointDouble = ComponentMath.GetOriginPtByMbr(objtmp.DblMbr)
            Dim rading As Double = ComponentMath.GetRadiusByMbr(objtmp.DblMbr)
            Dim endang As Double = 360 - CType(objtmp, ArcBlock).EndAng
            Dim startang As Double = 360 - CType(objtmp, ArcBlock).StartAng
            ' For near-parallel arcs, the other arc's begin and end points split this arc when
            ' they lie on both spans.
            If ComponentMath.IsArcParallel(ArcOrg, ArcRading, ArcEndAng, ArcStartAng, cent, rading, 2) Then
                Dim lns(1) As PointDouble
                objtmp.GetBegEndPoint(lns(0), lns(1))
                For j = 0 To lns.Length - 1
                    If ComponentMath.IsBreakArc(ArcOrg, ArcRading, ArcEndAng, ArcStartAng, lns(j)) = False Then Continue For
                    If ComponentMath.IsBreakArc(cent, rading, endang, startang, lns(j)) = False Then Continue For
                    If ComponentMath.IsSamePoint(lns(j), polypts(0)) Or ComponentMath.IsSamePoint(lns(j), polypts(1)) Then Continue For
                    ReDim Preserve polypts(polypts.Length)
                    polypts(polypts.Length - 1) = lns(j)
                Next
            Else
                Dim pps() As PointDouble = Nothing
                ComponentMath.GetTowArcIntersectPt(ArcOrg, ArcRading, cent, rading, pps)
                ' With fewer than two crossings, concentric arcs give a single full circle from 0
                ' to 360 on the smaller of the two radii, and any other pair gives no result.
                ' Either way the sub ends here without walking the pieces.
                If pps Is Nothing OrElse pps.Length < 2 Then
                    If ComponentMath.IsSamePoint(ArcOrg, cent) Then
                        If ArcObjs Is Nothing Then ReDim ArcObjs(0) Else ReDim Preserve ArcObjs(ArcObjs.Length)
                        Dim radingtmp As Double = 0
                        If ArcRading < rading Then radingtmp = ArcRading Else radingtmp = rading
                        ArcObjs(ArcObjs.Length - 1) = LayerObjectClass.ConstructGraphy1(ArcOrg, radingtmp, 0, 360)
                    End If
                    Exit Sub
                End If
                ' Each circle crossing must lie on both spans and differ from the seeded end
                ' points before it becomes a split point.
                For j = 0 To pps.Length - 1
                    If ComponentMath.IsBreakArc(ArcOrg, ArcRading, ArcEndAng, ArcStartAng, pps(j)) = False Then Continue For
                    If ComponentMath.IsBreakArc(cent, rading, 360 - CType(objtmp, ArcBlock).EndAng, 360 - CType(objtmp, ArcBlock).StartAng, pps(j)) = False Then Continue For
                    If ComponentMath.IsSamePoint(pps(j), polypts(0)) Or ComponentMath.IsSamePoint(pps(j), polypts(1)) Then Continue For
                    ReDim Preserve polypts(polypts.Length)
                    polypts(polypts.Length - 1) = pps(j)
                Next
            End If
            OrderArc(polypts, ArcObj)
            If polypts Is Nothing Then Exit Sub
            Dim midpt As New PointDouble
            Dim mbrpts() As PointDouble = Nothing
            For i = 0 To polypts.Length - 2
                midpt = GetMidPt(ArcObj, polypts(i), polypts(i + 1))
                Dim pt As New PointDouble
                ' As in the union branch, pieces along obj are kept on IsLineOver alone.
                If IsOnObjPath(obj, polypts(i), polypts(i + 1), midpt, pt) Then
                    If Not IsLineOver Then Continue For
                Else
                    If Not LayerObjectClass.IsVisible(obj, pt) Then Continue For
                End If
                If mbrpts Is Nothing Then
                    ReDim mbrpts(1)
                Else
                    ReDim Preserve mbrpts(mbrpts.Length + 1)
                End If
                mbrpts(mbrpts.Length - 2) = polypts(i)
                mbrpts(mbrpts.Length - 1) = polypts(i + 1)
            Next
            If mbrpts Is Nothing Then Exit Sub
            Dim unionpts() As Double = Nothing
            UnionArc(mbrpts, ArcOrg, unionpts)
            If unionpts Is Nothing Then Exit Sub
            For i = 0 To unionpts.Length - 1 Step 2
                If ArcObjs Is Nothing Then ReDim ArcObjs(0) Else ReDim Preserve ArcObjs(ArcObjs.Length)
                ArcObjs(ArcObjs.Length - 1) = LayerObjectClass.ConstructGraphy1(ArcOrg, ArcRading, unionpts(i), unionpts(i + 1))
            Next
        Else
        End If
    End Sub
    ''' <summary>
    ''' Follows ArcOverLayGraphy's union path and adds bpttypes and epttypes, parallel to ArcObjs,
    ''' holding an ObjCode for each result's begin and end. A PolyLineBlock or ArcBlock obj yields
    ''' no arcs. mbrcol1 and Path are not read.
    ''' </summary>
    Public Shared Sub ArcOverLayGraphyInfo(ByVal ArcObj As ArcBlock, ByVal mbr1 As CadLib.MBRDoubleVar, ByVal mbrcol1 As Collection, ByVal obj As GraphicsBlock, ByVal mbr2 As CadLib.MBRDoubleVar, ByVal mbrcol2 As Collection, ByVal Path As System.Drawing.Drawing2D.GraphicsPath, ByVal IsLineOver As Boolean, ByRef ArcObjs() As ArcBlock, ByRef bpttypes() As Integer, ByRef epttypes() As Integer)
        If obj Is Nothing Then Exit Sub
        ArcObjs = Nothing
        If Not IsMbrOver(mbr1, mbr2) Then Exit Sub
        Dim ArcOrg As PointDouble = ComponentMath.GetOriginPtByMbr(ArcObj.DblMbr)
        Dim ArcRading As Double = ComponentMath.GetRadiusByMbr(ArcObj.DblMbr)
        Dim ArcEndAng As Double = 360 - ArcObj.EndAng
        Dim ArcStartAng As Double = 360 - ArcObj.StartAng
        Dim ArcEndPoint, ArcStartPoint As New PointDouble
        ArcEndPoint = ComponentMath.GetExtendPt(ArcOrg, ArcEndAng, ArcRading)
        ArcStartPoint = ComponentMath.GetExtendPt(ArcOrg, ArcStartAng, ArcRading)
        Dim pts(1) As PointDouble
        pts(0) = ArcEndPoint
        pts(1) = ArcStartPoint
        ' This branch is empty, so a polyline obj leaves ArcObjs as Nothing.
        If TypeOf obj Is PolyLineBlock Then
        ElseIf TypeOf obj Is UnionBlock Then
            Dim polypts(1) As PointDouble
            polypts(0) = pts(0)
            polypts(1) = pts(1)
            Dim objtmp As GraphicsBlock = Nothing
            For i = 1 To CType(obj, UnionBlock).data.Count
                If Not IsMbrOver(mbr1, mbrcol2.Item(i)) Then Continue For
                objtmp = CType(obj, UnionBlock).data(i)
                If TypeOf objtmp Is PolyLineBlock Then
                    Dim lns() = CType(objtmp, PolyLineBlock).ps
                    For j = 0 To lns.Length - 2
                        Dim pps() As PointDouble = Nothing
                        ComponentMath.GetArcLineIntersectPt(lns(j), lns(j + 1), ArcOrg, ArcRading, ArcEndAng, ArcStartAng, pps)
                        If pps Is Nothing Then Continue For
                        If pps.Length < 2 Then Continue For
                        For k = 0 To pps.Length - 1
                            If ComponentMath.IsBreakArc(ArcOrg, ArcRading, ArcEndAng, ArcStartAng, pps(k)) = False Then Continue For
                            If ComponentMath.IsBreakLine(lns(j), lns(j + 1), pps(k)) = False Then Continue For
                            If ComponentMath.IsSamePoint(pps(k), polypts(0)) Or ComponentMath.IsSamePoint(pps(k), polypts(1)) Then Continue For
                            ReDim Preserve polypts(polypts.Length)
                            ' Each crossing is tagged with the ObjCode of the member that produced
                            ' it, through flag; the end matching further down reads these tags
                            ' back.
                            Dim pttmp As PointDouble = pps(k)
                            pttmp.flag = objtmp.ObjCode
                            polypts(polypts.Length - 1) = pttmp
                        Next
                    Next
                Else
                    ' Unlike ArcOverLayGraphy, arc members get no IsArcParallel test here;
                    ' crossings always come from full-circle intersection.
                    Dim cent As PointDouble = ComponentMath.GetOriginPtByMbr(objtmp.DblMbr)
                    Dim rading As Double = ComponentMath.GetRadiusByMbr(objtmp.DblMbr)
                    Dim pps() As PointDouble = Nothing
                    ComponentMath.GetTowArcIntersectPt(ArcOrg, ArcRading, cent, rading, pps)
                    If pps Is Nothing Then Continue For
                    If pps.Length < 2 Then Continue For
                    For j = 0 To pps.Length - 1
                        If ComponentMath.IsBreakArc(ArcOrg, ArcRading, ArcEndAng, ArcStartAng, pps(j)) = False Then Continue For
                        If ComponentMath.IsBreakArc(cent, rading, 360 - CType(objtmp, ArcBlock).EndAng, 360 - CType(objtmp, ArcBlock).StartAng, pps(j)) = False Then Continue For
                        If ComponentMath.IsSamePoint(pps(j), polypts(0)) Or ComponentMath.IsSamePoint(pps(j), polypts(1)) Then Continue For
                        ReDim Preserve polypts(polypts.Length)
                        Dim pttmp As PointDouble = pps(j)
                        pttmp.flag = objtmp.ObjCode
                        polypts(polypts.Length - 1) = pttmp
                    Next
                End If
            Next
            OrderArc(polypts, ArcObj)
            If polypts Is Nothing Then Exit Sub
            Dim midpt As New PointDouble
            Dim mbrpts() As PointDouble = Nothing
            For i = 0 To polypts.Length - 2
                midpt = GetMidPt(ArcObj, polypts(i), polypts(i + 1))
                Dim pt As New PointDouble
                If IsOnObjPath(obj, polypts(i), polypts(i + 1), midpt, pt) Then
                    If Not IsLineOver Then Continue For
                Else
                    If Not LayerObjectClass.IsVisible(obj, pt) Then Continue For
                End If
                If mbrpts Is Nothing Then
                    ReDim mbrpts(1)
                Else
                    ReDim Preserve mbrpts(mbrpts.Length + 1)
                End If
                mbrpts(mbrpts.Length - 2) = polypts(i)
                mbrpts(mbrpts.Length - 1) = polypts(i + 1)
            Next
            If mbrpts Is Nothing Then Exit Sub
            Dim unionpts() As Double = Nothing
            UnionArc(mbrpts, ArcOrg, unionpts)
            If unionpts Is Nothing Then Exit Sub
            For i = 0 To unionpts.Length - 1 Step 2
                ' bpttypes and epttypes are rebuilt only when the first arc is produced. If no arc
                ' results, they keep whatever the caller passed in.
                If ArcObjs Is Nothing Then
                    ReDim ArcObjs(0)
                    ReDim bpttypes(0)
                    ReDim epttypes(0)
                Else
                    ReDim Preserve ArcObjs(ArcObjs.Length)
                    ReDim Preserve bpttypes(bpttypes.Length)
                    ReDim Preserve epttypes(epttypes.Length)
                End If
                ' ConstructGraphy is used here, where ArcOverLayGraphy uses ConstructGraphy1.
                ArcObjs(ArcObjs.Length - 1) = LayerObjectClass.ConstructGraphy(ArcOrg, ArcRading, unionpts(i), unionpts(i + 1))
                Dim bept(1) As PointDouble
                ' The new arc's begin and end points are matched against every split point. When
                ' several points match, the last one's flag wins. When none matches, the entry
                ' stays 0, because ReDim fills new Integer slots with 0.
                ComponentMath.GetBegEndPt(ArcObjs(ArcObjs.Length - 1), bept(0), bept(1))
                For k = 0 To polypts.Length - 1
                    If ComponentMath.IsSamePoint(polypts(k), bept(0)) Then bpttypes(bpttypes.Length - 1) = polypts(k).flag
                    If ComponentMath.IsSamePoint(polypts(k), bept(1)) Then epttypes(epttypes.Length - 1) = polypts(k).flag
                Next
            Next
        ElseIf TypeOf obj Is ArcBlock Then
            ' An arc obj yields no arcs in this variant.
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Returns True only when pt1, pt2 and midpt all lie on obj, with polyline segments tested by
    ''' IsOnSect and arcs by IsBreakArc. Each point may lie on a different segment or member. When
    ''' the checks fail, pt3 receives the first of midpt, pt1 and pt2, in that
    ''' order, that was not found on obj.
    ''' </summary>
    Public Shared Function IsOnObjPath(obj As GraphicsBlock, pt1 As PointDouble, pt2 As PointDouble, midpt As PointDouble, ByRef pt3 As PointDouble) As Boolean
        ' On this return and the ones for a polyline with no points or an unsupported type, pt3
        ' keeps the caller's value.
        If obj Is Nothing Then Return False
        ' Each flag latches once its point is found, and the test for that point is skipped on
        ' later segments or members.
        Dim IsoverflagA As Boolean = False
        Dim IsoverflagB As Boolean = False
        Dim IsoverflagM As Boolean = False
        If TypeOf obj Is PolyLineBlock Then
            Dim lns() = CType(obj, PolyLineBlock).ps
            If lns Is Nothing Then Return False
            ' The moment the last flag is set, the function returns True. A polyline with a single
            ' point runs no iterations and falls through, so pt3 becomes midpt.
            For i = 0 To lns.Length - 2
                If IsoverflagA = False Then
                    If ComponentMath.IsOnSect(pt1, lns(i), lns(i + 1)) Then
                        IsoverflagA = True
                        If IsoverflagA AndAlso IsoverflagB AndAlso IsoverflagM Then Return True
                    End If
                End If
                If IsoverflagB = False Then
                    If ComponentMath.IsOnSect(pt2, lns(i), lns(i + 1)) Then
                        IsoverflagB = True
                        If IsoverflagA AndAlso IsoverflagB AndAlso IsoverflagM Then Return True
                    End If
                End If
                If IsoverflagM = False Then
                    If ComponentMath.IsOnSect(midpt, lns(i), lns(i + 1)) Then
                        IsoverflagM = True
                        If IsoverflagA AndAlso IsoverflagB AndAlso IsoverflagM Then Return True
                    End If
                End If
            Next
        ElseIf TypeOf obj Is ArcBlock Then
            ' A single arc gets one IsBreakArc test per point, each against this arc's flipped
            ' angles.
            Dim cent As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
            Dim rading As Double = ComponentMath.GetRadiusByMbr(obj.DblMbr)
            Dim endang As Double = 360 - CType(obj, ArcBlock).EndAng
            Dim startang As Double = 360 - CType(obj, ArcBlock).StartAng
            If IsoverflagA = False Then
                If ComponentMath.IsBreakArc(cent, rading, endang, startang, pt1) Then
                    IsoverflagA = True
                    If IsoverflagA AndAlso IsoverflagB AndAlso IsoverflagM Then Return True
                End If
            End If
            If IsoverflagB = False Then
                If ComponentMath.IsBreakArc(cent, rading, endang, startang, pt2) Then
                    IsoverflagB = True
                    If IsoverflagA AndAlso IsoverflagB AndAlso IsoverflagM Then Return True
                End If
            End If
            If IsoverflagM = False Then
                If ComponentMath.IsBreakArc(cent, rading, endang, startang, midpt) Then
                    IsoverflagM = True
                    If IsoverflagA AndAlso IsoverflagB AndAlso IsoverflagM Then Return True
                End If
            End If
        ElseIf TypeOf obj Is UnionBlock Then
            Dim objtmp As GraphicsBlock = Nothing
            ' Members are scanned in order from 1. Polyline members test each segment, and any
            ' other member is cast to ArcBlock and tested against its span.
            For i = 1 To CType(obj, UnionBlock).data.Count
                objtmp = CType(obj, UnionBlock).data(i)
                If TypeOf objtmp Is PolyLineBlock Then
                    Dim lns() = CType(objtmp, PolyLineBlock).ps
                    For j = 0 To lns.Length - 2
                        If IsoverflagA = False Then
                            If ComponentMath.IsOnSect(pt1, lns(j), lns(j + 1)) Then
                                IsoverflagA = True
                                If IsoverflagA AndAlso IsoverflagB AndAlso IsoverflagM Then Return True
                            End If
                        End If
                        If IsoverflagB = False Then
                            If ComponentMath.IsOnSect(pt2, lns(j), lns(j + 1)) Then
                                IsoverflagB = True
                                If IsoverflagA AndAlso IsoverflagB AndAlso IsoverflagM Then Return True
                            End If
                        End If
                        If IsoverflagM = False Then
                            If ComponentMath.IsOnSect(midpt, lns(j), lns(j + 1)) Then
                                IsoverflagM = True
                                If IsoverflagA AndAlso IsoverflagB AndAlso IsoverflagM Then Return True
                            End If
                        End If
                    Next
                Else
                    Dim cent As PointDouble = ComponentMath.GetOriginPtByMbr(objtmp.DblMbr)
                    Dim rading As Double = ComponentMath.GetRadiusByMbr(objtmp.DblMbr)
                    Dim endang As Double = 360 - CType(objtmp, ArcBlock).EndAng
                    Dim startang As Double = 360 - CType(objtmp, ArcBlock).StartAng
                    If IsoverflagA = False Then
                        If ComponentMath.IsBreakArc(cent, rading, endang, startang, pt1) Then
                            IsoverflagA = True
                            If IsoverflagA AndAlso IsoverflagB AndAlso IsoverflagM Then Return True
                        End If
                    End If
                    If IsoverflagB = False Then
                        If ComponentMath.IsBreakArc(cent, rading, endang, startang, pt2) Then
                            IsoverflagB = True
                            If IsoverflagA AndAlso IsoverflagB AndAlso IsoverflagM Then Return True
                        End If
                    End If
                    If IsoverflagM = False Then
                        If ComponentMath.IsBreakArc(cent, rading, endang, startang, midpt) Then
                            IsoverflagM = True
                            If IsoverflagA AndAlso IsoverflagB AndAlso IsoverflagM Then Return True
                        End If
                    End If
                End If
            Next
        Else
            Return False
        End If
        ' midpt is checked first, so a piece whose midpoint is off obj always reports the midpoint
        ' even when an end point is also off.
        If IsoverflagM = False Then
            pt3 = midpt
            Return False
        End If
        If IsoverflagA = False Then
            pt3 = pt1
            Return False
        End If
        If IsoverflagB = False Then
            pt3 = pt2
            Return False
        End If
        Return False
    End Function

End Class
