' Builds offset outlines of CAD geometry made of lines and arcs: single elements, chains of them
' held in a UnionBlock, and rectangles. GetExtenGraphy is the main entry point. It handles a
' two-element line-and-arc union or a two-arc union directly. For any other union or polyline, it
' first calls UnionTransOrderUnion to fix the element order, then offsets each element and joins
' neighbours at corner points, wrapping from the last element back to the first. Before any arc is
' rebuilt, its stored angles are mirrored as 360 minus the angle, with start and end swapped. The
' other routines rotate chains to a consistent direction or rebuild a rectangle around its centre.
Imports CadLib
Imports MxDrawXLib

Partial Public Class LayerObjectClass
    ''' <summary>
    ''' 获取延长线和圆弧
    ''' </summary>
    ''' <remarks>直线或者圆弧</remarks>
    Public Shared Function GetExtendLineArc(lineOrArcObj As CadLib.GraphicsBlock,
                                      len As Double) As CadLib.GraphicsBlock
        ' A missing input gives no result. Moves of one unit or less return the same object
        ' reference, not a copy.
        If lineOrArcObj Is Nothing Then Return Nothing
        If Math.Abs(len) <= 1 Then Return lineOrArcObj
        ' A polyline is treated as a straight line between its begin and end points, so any inner
        ' vertices are dropped from the result.
        If TypeOf lineOrArcObj Is CadLib.PolyLineBlock Then
            Dim dblP0 As New PointDouble, dlbP1 As New PointDouble
            Call lineOrArcObj.GetBegEndPoint(dblP0, dlbP1)
            ' The two ends use opposite angles, so both ends move by len along the line
            ' symmetrically. GetLineAngle(a, b) points from b to a, so each end moves away from
            ' the other and a positive len lengthens the line.
            Dim dblAng = GetLineAngle(dblP0, dlbP1)
            Dim dblp2 = GetExtendPt(dblP0, dblAng, len)
            dblAng = GetLineAngle(dlbP1, dblP0)
            Dim dblp3 = GetExtendPt(dlbP1, dblAng, len)
            Return ConstructGraphy(dblp2, dblp3)
        ElseIf TypeOf lineOrArcObj Is CadLib.ArcBlock Then
            Dim dblC = GetOriginPtByMbr(lineOrArcObj.DblMbr)
            Dim dblR = GetRadiusByMbr(lineOrArcObj.DblMbr)
            ' Stored arc angles are mirrored (360 minus the angle) and start and end are swapped.
            ' Every arc construction in this file applies this same conversion.
            Dim dblStAng = 360 - CType(lineOrArcObj, CadLib.ArcBlock).EndAng
            Dim dblEndAng = 360 - CType(lineOrArcObj, CadLib.ArcBlock).StartAng
            ' Converts the arc-length extension into degrees as len / R in radians times 180/π.
            ' For R = 100 and len = 10 this is about 5.73°, applied at both ends, so the arc grows
            ' by 10 at each end.
            Dim dblAng = len / dblR * 180 / Math.PI
            dblStAng -= dblAng
            dblEndAng += dblAng
            ' Shifts both angles by 360 so the span is kept. For example, start -5 and end 80
            ' become 355 and 440, which means the end angle may legitimately exceed 360.
            If dblStAng < 0 Then
                dblStAng += 360
                dblEndAng += 360
            End If
            ' A negative len large enough to shrink the span past zero gives no result, as does an
            ' end angle pushed past 720.
            If dblStAng > dblEndAng Then Return Nothing
            If dblEndAng > 720 Then Return Nothing
            Return ConstructGraphy1(dblC, dblR, dblStAng, dblEndAng)
        End If
        ' Any type other than a polyline or an arc gives no result.
        Return Nothing
    End Function
    ''' <summary>
    ''' 顺时针转逆时针
    ''' </summary>
    Public Shared Function UnionTransOrderUnion1(union As CadLib.UnionBlock) As CadLib.UnionBlock
        ' An empty union gives no result. A union with one or two elements is returned untouched,
        ' without checking or changing its orientation.
        If union Is Nothing Then Return Nothing
        If union.data.Count = 0 Then Return Nothing
        If union.data.Count <= 2 Then Return union
        ' The chain is flattened to points so IsClockWise can judge the winding of the whole
        ' outline.
        Dim Ps() = UnionTransToPs(union)
        Dim unionR As CadLib.UnionBlock = Nothing
        Select Case (IsClockWise(Ps))
            Case True
                '顺时针变逆时针
                Dim iCnt = union.data.Count
                Dim newData() As CadLib.GraphicsBlock = Nothing
                ' Copies the elements in reverse order from the 1-based Collection. Only the order
                ' changes here, not each element's own direction. UnionTransToCounterClockwise
                ' realigns those directions afterwards.
                For index = iCnt To 1 Step -1
                    If newData Is Nothing Then
                        ReDim newData(0)
                    Else
                        ReDim Preserve newData(newData.Length)
                    End If
                    newData(newData.Length - 1) = union.data.Item(index)
                Next
                unionR = ConstructGraphy(newData)
            Case False
                unionR = union
        End Select
        ' Both branches go through the direction pass, so even an already counter-clockwise union
        ' comes back as a newly built union.
        Return UnionTransToCounterClockwise(unionR)
    End Function
    ''' <summary>
    ''' 整个封闭获取第1，2条线的头尾快，不顺时针，顺时针旋转，转完是逆时针。
    ''' </summary>
    Public Shared Function UnionTransToCounterClockwise(union As CadLib.UnionBlock) As CadLib.UnionBlock
        ' Precondition: the union has at least two elements, because items 1 and 2 are read
        ' directly.
        Dim g1 = union.data.Item(1)
        Dim g2 = union.data.Item(2)
        '起始点和终点怎么计算
        Dim StartPoint As New PointDouble '起点
        Dim firstPt As PointDouble
        Dim firstPt1 As PointDouble
        ' Seeds StartPoint from the first two elements. The loop below keeps an element as it is
        ' only when that element begins at the current chain point.
        Call GetTwoLinePointsInOrder(g1, g2, StartPoint, firstPt, firstPt1)
        Dim newdata() As CadLib.GraphicsBlock = Nothing
        Dim bPt As New PointDouble
        Dim ePt As New PointDouble
        Dim EndGr As CadLib.GraphicsBlock '最后单独对象
        For I = 1 To union.data.Count
            Dim g = union.data.Item(I)
            Dim midPt1 As New PointDouble '弧的中间位置
            Dim newgr As CadLib.GraphicsBlock '新对象
            If TypeOf g Is CadLib.PolyLineBlock Then '直线
                g.GetBegEndPoint(bPt, ePt)
            Else '圆弧
                Dim arc = CType(g, CadLib.ArcBlock)
                Dim c0 = GetOriginPtByMbr(arc.DblMbr) '圆心
                Dim R = GetRadiusByMbr(arc.DblMbr) '半径
                Dim endAng = arc.EndAng
                Dim StartAng = arc.StartAng
                ' If either angle is negative, both are raised by 360 so the pair stays ordered,
                ' for example -30 and 60 become 330 and 420.
                If endAng < 0 OrElse StartAng < 0 Then
                    endAng = 360 + endAng
                    StartAng = 360 + StartAng
                End If
                endAng = 360 - endAng
                StartAng = 360 - StartAng
                ' After mirroring, the begin point lies at the mirrored end angle and the end
                ' point at the mirrored start angle. This matches the swap used elsewhere in this
                ' file.
                bPt = GetExtendPt(c0, endAng, R)
                ePt = GetExtendPt(c0, StartAng, R)
                ' The mid-angle point is a third point on the arc, so the arc can be rebuilt
                ' reversed from three points on the same curve.
                Dim midAng As Double = (StartAng + endAng) / 2
                midPt1 = GetExtendPt(c0, midAng, R)
            End If
            newgr = Nothing
            ' An element that starts where the chain currently stands is kept, and the chain moves
            ' on to its end. Otherwise a reversed copy (end to begin) is built, and the chain
            ' moves on to the original begin point.
            If IsSamePoint(bPt, StartPoint) Then
                newgr = g
                StartPoint = ePt
            Else
                If TypeOf g Is CadLib.PolyLineBlock Then '直线
                    newgr = ConstructGraphy(ePt, bPt)
                ElseIf TypeOf g Is CadLib.ArcBlock Then '圆弧
                    newgr = ConstructGraphy(ePt, bPt, midPt1)
                End If
                StartPoint = bPt
            End If
            ' Elements that are neither polylines nor arcs are dropped from the new chain.
            If newgr Is Nothing Then Continue For
            If newdata Is Nothing Then
                ReDim newdata(0)
            Else
                ReDim Preserve newdata(newdata.Length)
            End If
            newdata(newdata.Length - 1) = newgr
        Next
        EndGr = ConstructGraphy(newdata)
        Return EndGr
    End Function
    ''' <summary>
    ''' 获取union
    ''' </summary>
    Public Shared Sub UnionTransOrderUnion(Union As CadLib.UnionBlock, ByRef reUnion As CadLib.UnionBlock)
        Dim firstGraphy As CadLib.GraphicsBlock = Nothing
        Dim eleGraphy As CadLib.GraphicsBlock, eleFirstPt As New PointDouble, eleFirstPt1 As New PointDouble
        Dim Pt1 As New PointDouble, Pt2 As New PointDouble, newBizPt As New PointDouble
        ' Precondition: at least two elements. Only the first two are examined to decide the
        ' orientation of the whole union.
        firstGraphy = Union.data.Item(1)
        firstGraphy.GetBegEndPoint(eleFirstPt, eleFirstPt1)
        eleGraphy = Union.data.Item(2)
        eleGraphy.GetBegEndPoint(Pt1, Pt2)
        Dim newPt1 As PointDouble, newPt11 As PointDouble, newBizPt1 As PointDouble
        ' Finds the vertex shared by elements 1 and 2. newBizPt is that corner; newPt1 and newPt11
        ' are the far ends of element 1 and element 2. If element 1's begin point does not touch
        ' element 2, its end point is assumed to be the corner.
        If IsSamePoint(eleFirstPt, Pt1) Or IsSamePoint(eleFirstPt, Pt2) Then
            newBizPt1 = eleFirstPt
            newPt1 = eleFirstPt1
            If IsSamePoint(eleFirstPt, Pt1) Then
                newPt11 = Pt2
            Else
                newPt11 = Pt1
            End If
            newBizPt = newBizPt1
        Else
            newBizPt1 = eleFirstPt1
            newPt1 = eleFirstPt
            If IsSamePoint(eleFirstPt1, Pt1) Then
                newPt11 = Pt2
            Else
                newPt11 = Pt1
            End If
            newBizPt = newBizPt1
        End If
        Dim beginGraphyAndEleGraphynewBizPt As New PointDouble
        Dim newgr() As CadLib.GraphicsBlock
        ' The branch is chosen by the pair of element types. Each branch passes both elements with
        ' a fixed distance of 20 and the corner point, and receives a test point. Arcs are passed
        ' with the usual mirrored, swapped angles.
        If TypeOf firstGraphy Is CadLib.PolyLineBlock AndAlso TypeOf eleGraphy Is CadLib.PolyLineBlock Then
            Call GetLineLineIntOutPt(newPt1, 20, newPt11, 20, newBizPt, beginGraphyAndEleGraphynewBizPt)
        ElseIf TypeOf firstGraphy Is CadLib.PolyLineBlock AndAlso TypeOf eleGraphy Is CadLib.ArcBlock Then
            Dim c11 = GetOriginPtByMbr(eleGraphy.DblMbr)
            Dim r11 = GetRadiusByMbr(eleGraphy.DblMbr)
            Dim endangle11 = 360 - CType(eleGraphy, CadLib.ArcBlock).EndAng
            Dim startangle11 = 360 - CType(eleGraphy, CadLib.ArcBlock).StartAng
            Call GetLineArcIntOutPt(newPt1, 20, c11, r11, endangle11, startangle11, 20, newBizPt, beginGraphyAndEleGraphynewBizPt)
        ElseIf TypeOf firstGraphy Is CadLib.ArcBlock AndAlso TypeOf eleGraphy Is CadLib.PolyLineBlock Then
            Dim c10 = GetOriginPtByMbr(firstGraphy.DblMbr)
            Dim r10 = GetRadiusByMbr(firstGraphy.DblMbr)
            Dim endangle00 = 360 - CType(firstGraphy, CadLib.ArcBlock).EndAng
            Dim startangle00 = 360 - CType(firstGraphy, CadLib.ArcBlock).StartAng
            Call GetArcLineIntOutPt(c10, r10, endangle00, startangle00, 20, newPt11, 20, newBizPt, beginGraphyAndEleGraphynewBizPt)

        ElseIf TypeOf firstGraphy Is CadLib.ArcBlock AndAlso TypeOf eleGraphy Is CadLib.ArcBlock Then
            Dim c10 = GetOriginPtByMbr(firstGraphy.DblMbr)
            Dim r10 = GetRadiusByMbr(firstGraphy.DblMbr)
            Dim endangle00 = 360 - CType(firstGraphy, CadLib.ArcBlock).EndAng
            Dim startangle00 = 360 - CType(firstGraphy, CadLib.ArcBlock).StartAng
            Dim c11 = GetOriginPtByMbr(eleGraphy.DblMbr)
            Dim r11 = GetRadiusByMbr(eleGraphy.DblMbr)
            Dim endangle11 = 360 - CType(eleGraphy, CadLib.ArcBlock).EndAng
            Dim startangle11 = 360 - CType(eleGraphy, CadLib.ArcBlock).StartAng
            Call GetArcArcIntOutPt(c10, r10, endangle00, startangle00, 20, c11, r11, endangle11, startangle11, 20, newBizPt, beginGraphyAndEleGraphynewBizPt)

        End If
        newgr = Nothing
        ' If IsVisible accepts the test point against the union, the element order is reversed.
        ' Otherwise the union is returned as is. In both cases each element's own direction is
        ' left unchanged.
        If IsVisible(Union, beginGraphyAndEleGraphynewBizPt) Then
            For I1 = Union.data.Count To 1 Step -1
                If newgr Is Nothing Then
                    ReDim newgr(0)
                Else
                    ReDim Preserve newgr(newgr.Length)
                End If
                newgr(newgr.Length - 1) = Union.data.Item(I1)
            Next
            reUnion = ConstructGraphy(newgr)
        Else
            reUnion = Union
        End If
    End Sub
    ''' <summary>
    ''' 获取向外偏移实体
    ''' </summary>
    ''' <param name="graphy">原始对象</param>
    ''' <param name="length">偏移长度</param>
    ''' <param name="reGraphy">偏移后图形</param>
    ''' <param name="Inside">向内偏移,默认向外偏移</param>
    Public Shared Sub GetExtenGraphy(graphy As CadLib.GraphicsBlock, length As Double, ByRef reGraphy As CadLib.GraphicsBlock, Optional Inside As Boolean = False)
        ' With no input, reGraphy is left exactly as the caller passed it.
        If graphy Is Nothing Then Return
        If TypeOf graphy Is CadLib.UnionBlock AndAlso CType(graphy, CadLib.UnionBlock).data.Count = 2 Then
            Dim polyline As CadLib.GraphicsBlock = Nothing, arc As CadLib.GraphicsBlock = Nothing
            Dim g1 As CadLib.GraphicsBlock = CType(graphy, CadLib.UnionBlock).data.Item(1)
            Dim g2 As CadLib.GraphicsBlock = CType(graphy, CadLib.UnionBlock).data.Item(2)
            If TypeOf g1 Is CadLib.PolyLineBlock AndAlso TypeOf g2 Is CadLib.ArcBlock Then
                polyline = g1
                arc = g2
            ElseIf TypeOf g1 Is CadLib.ArcBlock AndAlso TypeOf g2 Is CadLib.PolyLineBlock Then
                polyline = g2
                arc = g1
            ElseIf TypeOf g1 Is CadLib.ArcBlock AndAlso TypeOf g2 Is CadLib.ArcBlock Then
                Dim arc_c1 = GetOriginPtByMbr(g1.DblMbr), arc_r1 = GetRadiusByMbr(g1.DblMbr), arc_c2 = GetOriginPtByMbr(g2.DblMbr), arc_r2 = GetRadiusByMbr(g2.DblMbr) '弧1、弧2圆心、半径
                ' Two arcs count as concentric when their centres match and their radii differ by
                ' less than 0.01. Both arcs are then rebuilt on one new radius, for example r = 50
                ' and length 5 give 45 inside or 55 outside.
                If IsSamePoint(arc_c1, arc_c2) AndAlso Math.Abs(arc_r1 - arc_r2) < 0.01 Then '同心
                    reGraphy = New CadLib.UnionBlock
                    CType(reGraphy, CadLib.UnionBlock).data = New Collection
                    Dim r As Double = arc_r1
                    If Inside Then
                        r -= length
                    Else
                        r += length
                    End If
                    CType(reGraphy, CadLib.UnionBlock).data.Add(ConstructGraphy(arc_c1, r, 360 - CType(g1, CadLib.ArcBlock).EndAng, 360 - CType(g1, CadLib.ArcBlock).StartAng))
                    CType(reGraphy, CadLib.UnionBlock).data.Add(ConstructGraphy(arc_c1, r, 360 - CType(g2, CadLib.ArcBlock).EndAng, 360 - CType(g2, CadLib.ArcBlock).StartAng))
                    Call SetUnionDblMbr(reGraphy)
                End If
                ' Every two-arc union returns here. A non-concentric pair leaves reGraphy
                ' unchanged.
                Return
            End If
            ' A union of two lines has no arc, so it returns without a result.
            If polyline Is Nothing OrElse arc Is Nothing Then Return
            Dim beginGraphyBeg As New PointDouble, beginGraphyEnd As New PointDouble
            polyline.GetBegEndPoint(beginGraphyBeg, beginGraphyEnd)
            '生成第一个元素向上偏移基本实体点，三个点
            Dim beg10 As PointDouble = beginGraphyBeg, end10 As PointDouble = beginGraphyEnd
            ' The line is shifted by length to both sides because the code does not yet know which
            ' side faces outward. The choice is made later from the circle intersections.
            Call MoveByCross(beg10, end10, length)
            '生成第一个元素向下偏移基本实体点，三个点
            Dim beg11 As PointDouble = beginGraphyBeg, end11 As PointDouble = beginGraphyEnd
            Call MoveByCross(beg11, end11, -length)
            '第二个元素偏移基本实体点，三个点
            Dim c20 As PointDouble = GetOriginPtByMbr(arc.DblMbr), r20 As Double = GetRadiusByMbr(arc.DblMbr)
            Dim endangle20 As Double = 360 - CType(arc, CadLib.ArcBlock).EndAng, startangle20 As Double = 360 - CType(arc, CadLib.ArcBlock).StartAng
            Dim newBizPt As New PointDouble,
                beginGraphyAndEleGraphynewBizPt As CadLib.PointDouble() = Nothing
            Dim ptCro11 As CadLib.PointDouble() = Nothing
            Dim ptCro12 As CadLib.PointDouble() = Nothing
            If Inside Then
                r20 = r20 - length
            Else
                r20 = r20 + length
            End If
            ' The mid-angle point of the offset arc serves as the reference for choosing between
            ' the two shifted lines.
            newBizPt = GetExtendPt(c20, (endangle20 + startangle20) / 2, r20)
            ' Each shifted line is intersected with the full offset circle (0 to 360), not just
            ' the arc's own span.
            Call GetArcLineIntersectPt(beg10, end10, c20, r20, 0, 360, ptCro11)
            Call GetArcLineIntersectPt(beg11, end11, c20, r20, 0, 360, ptCro12)
            If ptCro11 Is Nothing AndAlso ptCro12 Is Nothing Then Return
            If (Not ptCro11 Is Nothing) AndAlso ptCro12 Is Nothing Then
                beginGraphyAndEleGraphynewBizPt = ptCro11
            ElseIf ptCro11 Is Nothing AndAlso Not ptCro12 Is Nothing Then
                beginGraphyAndEleGraphynewBizPt = ptCro12
            ElseIf (Not ptCro11 Is Nothing) AndAlso (Not ptCro12 Is Nothing) Then
                ' For each candidate, takes the angle at the centre between its first intersection
                ' and the arc midpoint. Inside offsets take the smaller angle, outside offsets the
                ' larger.
                Dim dist11 = GetConnerAngle(ptCro11(0), newBizPt, c20), dist12 As Double = GetConnerAngle(ptCro12(0), newBizPt, c20)
                If Inside Then
                    If dist11 < dist12 Then
                        beginGraphyAndEleGraphynewBizPt = ptCro11
                    Else
                        beginGraphyAndEleGraphynewBizPt = ptCro12
                    End If
                Else
                    If dist11 > dist12 Then
                        beginGraphyAndEleGraphynewBizPt = ptCro11
                    Else
                        beginGraphyAndEleGraphynewBizPt = ptCro12
                    End If
                End If
            End If
            ' The new arc is centred on the original mid angle and reaches bulAng to each side, so
            ' it ends at the chosen intersections. For example, mid angle 90 and bulAng 30 give 60
            ' to 120.
            Dim bulAng As Double = GetConnerAngle(beginGraphyAndEleGraphynewBizPt(0), newBizPt, c20),
                bulAng1 As Double = (endangle20 + startangle20) / 2
            endangle20 = bulAng1 - bulAng
            startangle20 = bulAng1 + bulAng
            Dim collEnts As New Collection
            ' The offset line is the chord between the two intersection points, so the chosen
            ' intersection result must hold at least two points.
            Dim line10 As CadLib.PolyLineBlock = ConstructGraphy(beginGraphyAndEleGraphynewBizPt(0), beginGraphyAndEleGraphynewBizPt(1))
            Dim arc10 As CadLib.ArcBlock = ConstructGraphy(c20, r20, endangle20, startangle20)
            Dim arr(1) As CadLib.GraphicsBlock
            arr(0) = line10
            arr(1) = arc10
            ' The collection holds a single entry: a two-element array with the line first, then
            ' the arc.
            collEnts.Add(arr)
            reGraphy = ConstructGraphy(collEnts)
            Return
        End If
        Dim g As CadLib.UnionBlock = Nothing
        If TypeOf graphy Is CadLib.UnionBlock Then
            UnionTransOrderUnion(graphy, g)
        ElseIf TypeOf graphy Is CadLib.PolyLineBlock Then '线框只需要非闭合的情况处理
            Dim pts = CType(graphy, CadLib.PolyLineBlock).ps
            Dim collUnion(pts.Length - 2) As CadLib.PolyLineBlock
            For I = 0 To pts.Length - 2
                collUnion(I) = ConstructGraphy(pts(I), pts(I + 1))
            Next
            Dim unionx = ConstructGraphy(collUnion, Nothing)
            UnionTransOrderUnion(unionx, g)
        End If
        ' Other input types, or an ordering that yields nothing, return without a result.
        If g Is Nothing Then Return
        If Inside Then
            ' Negating length for inside offsets lets one code path serve both directions.
            length = -length
        End If
        ' isAllArc ends true only if every element is an arc. An empty chain leaves it false.
        Dim newgr() As CadLib.GraphicsBlock = Nothing, isAllArc As Boolean = False
        For Each ele As CadLib.GraphicsBlock In g.data
            If TypeOf ele Is CadLib.ArcBlock Then
                isAllArc = True
            Else
                isAllArc = False
                Exit For
            End If
        Next
        If isAllArc Then '全部圆弧的情况处理
            For Each ele As CadLib.ArcBlock In g.data
                ' With only arcs, each one is offset by changing its radius alone. No corner
                ' joining is done, and the angles keep the usual mirrored, swapped form.
                Dim c0 = GetOriginPtByMbr(ele.DblMbr), R = GetRadiusByMbr(ele.DblMbr) + length, endAng = 360 - CType(ele, CadLib.ArcBlock).EndAng, StartAng = 360 - CType(ele, CadLib.ArcBlock).StartAng
                Dim arc12 As CadLib.ArcBlock = ConstructGraphy(c0, R, endAng, StartAng)
                If newgr Is Nothing Then
                    ReDim newgr(0)
                Else
                    ReDim Preserve newgr(newgr.Length)
                End If
                newgr(newgr.Length - 1) = arc12
            Next
            reGraphy = ConstructGraphy(newgr)
            Return
        Else
            '直线和直线，直线和弧 
            '直线延长线求交
            Dim Pt As PointDouble = GetTowGraphyIntOutPt(g.data.Item(g.data.Count), length, g.data.Item(1), length, Nothing)
            For I = 1 To g.data.Count
                Dim Ele As CadLib.GraphicsBlock = g.data.Item(I)
                Dim ele1 As CadLib.GraphicsBlock = Nothing
                ' The neighbour wraps to element 1 for the last element, which treats the chain as
                ' closed.
                If I = g.data.Count Then
                    ele1 = g.data.Item(1)
                Else
                    ele1 = g.data.Item(I + 1)
                End If
                Dim BizPt As PointDouble = GetTowGraphyIntOutPt(Ele, length, ele1, length, Nothing)
                Dim PtS() As PointDouble = Nothing
                ' When the offset pair has no single corner point, GetPs supplies two points. If
                ' they coincide, one corner is used. Otherwise a straight bridge joins them,
                ' giving three points.
                If IsPtDblNothing(BizPt) Then
                    Dim pts5 As PointDouble() = Nothing
                    Call GetPs(Ele, length, ele1, length, pts5)
                    If IsSamePoint(pts5(0), pts5(1)) Then
                        ReDim PtS(1)
                        PtS(0) = Pt
                        PtS(1) = pts5(0)
                        ' Pt carries the last point forward as the start of the next element's
                        ' piece. This keeps consecutive pieces joined end to end.
                        Pt = PtS(1)
                    Else
                        ReDim PtS(2)
                        PtS(0) = Pt
                        PtS(1) = pts5(0)
                        PtS(2) = pts5(1)
                        Pt = PtS(2)
                    End If
                Else
                    ReDim PtS(1)
                    PtS(0) = Pt
                    PtS(1) = BizPt
                    Pt = PtS(1)
                End If
                If TypeOf Ele Is CadLib.PolyLineBlock Then '直线
                    ' A line element emits one segment per consecutive point pair. With three
                    ' points this gives the offset line plus the bridge segment.
                    For J = 0 To PtS.Length - 2
                        Dim segment As CadLib.GraphicsBlock = ConstructGraphy(PtS(J), PtS(J + 1))
                        If newgr Is Nothing Then
                            ReDim newgr(0)
                        Else
                            ReDim Preserve newgr(newgr.Length)
                        End If
                        newgr(newgr.Length - 1) = segment
                    Next
                Else '圆弧
                    Dim c0 = GetOriginPtByMbr(Ele.DblMbr), R = GetRadiusByMbr(Ele.DblMbr)
                    Dim StartAng As Double = 0, endAng As Double = 0
                    GetBegEndPtAngle(PtS(0), PtS(1), Ele, StartAng, endAng)
                    ' The arc radius comes from the centre to the first corner point, not from R
                    ' plus length. The rebuilt arc therefore passes through the shared corner.
                    Dim r0 = CalcDistance(c0, PtS(0))
                    ' With three points, the arc is followed by the straight bridge from PtS(1) to
                    ' PtS(2), keeping the chain continuous.
                    If Not PtS Is Nothing AndAlso PtS.Length = 3 Then
                        Dim grx20 = ConstructGraphy(c0, r0, StartAng, endAng)
                        If newgr Is Nothing Then
                            ReDim newgr(0)
                        Else
                            ReDim Preserve newgr(newgr.Length)
                        End If
                        newgr(newgr.Length - 1) = grx20
                        If newgr Is Nothing Then
                            ReDim newgr(0)
                        Else
                            ReDim Preserve newgr(newgr.Length)
                        End If
                        newgr(newgr.Length - 1) = ConstructGraphy(PtS(1), PtS(2))
                    Else
                        Dim grx21 = ConstructGraphy(c0, r0, StartAng, endAng)
                        If newgr Is Nothing Then
                            ReDim newgr(0)
                        Else
                            ReDim Preserve newgr(newgr.Length)
                        End If
                        newgr(newgr.Length - 1) = grx21
                    End If
                End If
            Next
            Dim colls As New Collection
            If Not newgr Is Nothing AndAlso newgr.Count > 0 Then
                For Each it In newgr
                    colls.Add(it)
                Next
            End If
            ' All pieces are gathered into one Collection, and GetMaxAreaGraphy's return value
            ' becomes the offset result.
            reGraphy = GetMaxAreaGraphy(Nothing, colls)
            Return
        End If
    End Sub

    ''' <summary>
    ''' 向外偏移一个矩形
    ''' </summary>
    Public Shared Sub GetRectExtenGraphy(graphy As CadLib.GraphicsBlock, length As Double, ByRef reGraphy As CadLib.GraphicsBlock, Optional Inside As Boolean = False)
        ' Clears the result first, so a caller never sees a stale value from an earlier call.
        reGraphy = Nothing
        Dim c0 As PointDouble = GetOriginPtByMbr(graphy.DblMbr)
        Dim ps0() As PointDouble = Nothing
        If TypeOf graphy Is CadLib.UnionBlock Then
            ' At least four ordered points are needed, because the first four are read directly
            ' below.
            UnionTransOrderPs(CType(graphy, CadLib.UnionBlock), ps0)
        ElseIf TypeOf graphy Is CadLib.PolyLineBlock Then
            ps0 = CType(graphy, CadLib.PolyLineBlock).ps
        End If
        '顺序是：左上、左下、右上、右下
        Dim pt00 = ps0(0), pt10 = ps0(1), pt20 = ps0(2), pt30 = ps0(3)
        Dim R0, r1 As Double, dblTan0, dblTan1 As Double
        ' The half side lengths are measured from the input corners. A 100 by 40 shape with length
        ' 5 gives halves 50 and 20, which become 55 and 25 outside (110 by 50) or 45 and 15
        ' inside.
        R0 = CalcDistance(pt00, pt10) / 2
        r1 = CalcDistance(pt10, pt20) / 2
        If Inside Then
            dblTan0 = R0 - length
            dblTan1 = r1 - length
        Else
            dblTan0 = R0 + length
            dblTan1 = r1 + length
        End If
        Dim ptsx1(3) As CadLib.PolyLineBlock
        ' The two edge directions come from the input corners, so a rotated rectangle keeps its
        ' rotation in the result.
        Dim LnAng0 As Double = GetLineAngle(pt00, pt10)
        Dim LnAng1 As Double = GetLineAngle(pt10, pt20)
        '上边
        Dim tmpPt0 As PointDouble = GetExtendPt(c0, LnAng1, dblTan1)
        Dim pt01 = GetExtendPt(tmpPt0, LnAng0, dblTan0)
        Dim pt11 = GetExtendPt(tmpPt0, LnAng0, -dblTan0)
        ptsx1(0) = ConstructGraphy(pt01, pt11)
        '下边
        tmpPt0 = GetExtendPt(c0, LnAng1, -dblTan1)
        pt01 = GetExtendPt(tmpPt0, LnAng0, dblTan0)
        pt11 = GetExtendPt(tmpPt0, LnAng0, -dblTan0)
        ptsx1(1) = ConstructGraphy(pt01, pt11)
        '左边
        tmpPt0 = GetExtendPt(c0, LnAng0, dblTan0)
        pt01 = GetExtendPt(tmpPt0, LnAng1, dblTan1)
        pt11 = GetExtendPt(tmpPt0, LnAng1, -dblTan1)
        ptsx1(2) = ConstructGraphy(pt01, pt11)
        '右边
        tmpPt0 = GetExtendPt(c0, LnAng0, -dblTan0)
        pt01 = GetExtendPt(tmpPt0, LnAng1, dblTan1)
        pt11 = GetExtendPt(tmpPt0, LnAng1, -dblTan1)
        ptsx1(3) = ConstructGraphy(pt01, pt11)
        ' The four separate edges are combined into a single union, with no corner joining needed
        ' because their endpoints already meet.
        Dim gr As CadLib.GraphicsBlock = ConstructGraphy(ptsx1, Nothing)
        '组成union
        reGraphy = gr
    End Sub
End Class
