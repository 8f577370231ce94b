' Holds the shared geometry tests a layer object uses to relate CAD shapes: building an offset
' placement region around a beam outline, and deciding whether one line or arc lies on, within or
' alongside another. GetExtenGraphy handles three cases. A two-member line-and-arc or arc-and-arc
' union is offset directly. Any other outline is redrawn as segments and arcs, passed through
' CloseClassNew to find its largest closed area and offset it, and then rebuilt by
' ConstructAreaGraphy. The remaining functions are stateless predicates that dispatch on whether
' both inputs are PolyLineBlock or ArcBlock and delegate to ComponentMath-style helpers. Arc
' angles are always flipped to 360 minus the stored end and start before they are compared.
Imports CADLib
Partial Public Class LayerObjectClass
    ''' <summary>
    ''' 获取梁的可布置区,要么取Dim reCloseGraphy As UnionBlock ,要么取Collision（碰撞）为null时，使用topObj
    ''' </summary>
    ''' <param name="CadObj">用于获取图层的cad</param>
    ''' <param name="graphy">要求取可布置区的梁</param>
    ''' <param name="length">布置区往长或者短边扩1.2米，为了能准确求布置区，此长度不应大于布置区宽度，否则会求错</param>
    ''' <param name="reGraphy">可布置区</param>
    ''' <remarks>这个算法要求graphy的图形，宽小于高，length为布置区到边缘</remarks>
    Public Shared Sub GetExtenGraphy(CadObj As CadLib.CadCore, graphy As CadLib.GraphicsBlock, length As Double, ByRef reGraphy As CadLib.GraphicsBlock, Optional Inside As Boolean = False)
        ' Cleared first so that every early Exit Sub below hands the caller Nothing, meaning no
        ' region could be built.
        reGraphy = Nothing
        ' Collection indices are 1-based, so data(1) and data(2) are the two members. A two-member
        ' union is fully handled inside this block and always exits, so the general path further
        ' down only sees unions of other sizes.
        If TypeOf graphy Is UnionBlock AndAlso CType(graphy, UnionBlock).data.Count = 2 Then '只处理widthValue=2的情况,widthValue=1的，在LayerObjClass.Girder中已处理了
            Dim line As GraphicsBlock, arc As GraphicsBlock
            Dim g1 As GraphicsBlock = CType(graphy, UnionBlock).data(1)
            Dim g2 As GraphicsBlock = CType(graphy, UnionBlock).data(2)
            ' Members may come in either order. Line and arc are normalised into line and arc so
            ' the offset code below does not care which came first.
            If TypeOf g1 Is PolyLineBlock AndAlso TypeOf g2 Is ArcBlock Then
                line = g1
                arc = g2
            ElseIf TypeOf g1 Is ArcBlock AndAlso TypeOf g2 Is PolyLineBlock Then
                line = g2
                arc = g1
            ElseIf TypeOf g1 Is ArcBlock AndAlso TypeOf g2 Is ArcBlock Then
                '圆柱上的两个弧
                Dim origin1 As PointDouble = GetOriginPtByMbr(g1.DblMbr)
                Dim radius1 As Double = GetRadiusByMbr(g1.DblMbr)

                Dim origin2 As PointDouble = GetOriginPtByMbr(g2.DblMbr)
                Dim radius2 As Double = GetRadiusByMbr(g2.DblMbr)
                ' Only a concentric pair of equal radius (within 0.01) is offset. Any other pair
                ' of arcs leaves reGraphy as Nothing.
                If IsSamePoint(origin1, origin2) AndAlso Math.Abs(radius1 - radius2) < 0.01 Then
                    reGraphy = New UnionBlock
                    CType(reGraphy, UnionBlock).data = New Collection
                    Dim newRadius As Double = radius1
                    ' Inside shrinks the radius by length and otherwise grows it. For example,
                    ' radius 3 with length 1.2 gives 1.8 inside or 4.2 outside.
                    If Inside Then
                        newRadius -= length
                    Else
                        newRadius += length
                    End If
                    ' Each arc keeps its own span but with flipped angles: StartAng 30 and EndAng
                    ' 90 become 270 to 330. Both new arcs share origin1, since the two centres
                    ' already matched.
                    CType(reGraphy, UnionBlock).data.Add(ConstructGraphy(origin1, newRadius, 360 - CType(g1, ArcBlock).EndAng, 360 - CType(g1, ArcBlock).StartAng))
                    CType(reGraphy, UnionBlock).data.Add(ConstructGraphy(origin1, newRadius, 360 - CType(g2, ArcBlock).EndAng, 360 - CType(g2, ArcBlock).StartAng))
                    ' Recomputes the union's bounding rectangle from its two new arcs, because
                    ' DblMbr is what later origin and radius lookups read.
                    SetUnionDblMbr(reGraphy)
                End If
                Exit Sub
            Else
                ' Any other pair of members has no line and arc to work from.
                Exit Sub
            End If
            ' From here on the result is a closed shape made of a chord on an offset line and an
            ' arc on the offset circle.
            Dim pb1 As New PointDouble, pe1 As New PointDouble '线的两个端点
            line.GetBegEndPoint(pb1, pe1) '获取线首尾为
            '获取该线往两侧平移length的线的两个端点
            Dim pb1_new As PointDouble = pb1
            Dim pe1_new As PointDouble = pe1
            ' Two candidate offset lines are produced, one shifted by +length and one by -length
            ' across the line. Which of them bounds the region is decided later by the
            ' intersections.
            ComponentMath.MoveByCross(pb1_new, pe1_new, length)
            Dim pb2_new As PointDouble = pb1
            Dim pe2_new As PointDouble = pe1
            ComponentMath.MoveByCross(pb2_new, pe2_new, -length)

            Dim arcYY As PointDouble = GetOriginPtByMbr(arc.DblMbr) '弧的中心点
            Dim arcBj1 As Double = GetRadiusByMbr(arc.DblMbr) '弧的半径1
            ' Flipped angles, as elsewhere: the arc is worked in the 360-minus frame, and start
            ' and end swap places.
            Dim arcSAng1 As Double = 360 - CType(arc, ArcBlock).EndAng
            Dim arcEAng1 As Double = 360 - CType(arc, ArcBlock).StartAng
            Dim arcMidPt1 As New PointDouble '弧上两个交点的中点,为了求数量积用的，求离弧中心最近的点
            Dim LineArcPs2 As PointDouble() = Nothing, LineArcPs3 As PointDouble() = Nothing
            ' The radius follows the same inside/outside rule as the concentric-arc case, so the
            ' offset circle and the offset lines move by the same length.
            If Inside Then
                arcBj1 = arcBj1 - length
            Else
                arcBj1 = arcBj1 + length
            End If
            ' Point on the offset circle at the middle of the arc's angular span. It is the
            ' reference for measuring how far each intersection point lies from the arc's centre
            ' of sweep.
            arcMidPt1 = GetExtendPt(arcYY, (arcSAng1 + arcEAng1) / 2, arcBj1)

            ' Both offset lines are intersected with the whole circle (0 to 360), not just the
            ' arc's span, so an intersection is found even when the new span is wider than the old
            ' one.
            GetArcLineIntersectPt(pb1_new, pe1_new, arcYY, arcBj1, 0.0, 360.0, LineArcPs2)
            GetArcLineIntersectPt(pb2_new, pe2_new, arcYY, arcBj1, 0.0, 360.0, LineArcPs3)
            Dim LineArcPs As PointDouble() = Nothing
            ' Neither offset line meets the offset circle, so no region can be formed and reGraphy
            ' stays Nothing.
            If LineArcPs2 Is Nothing AndAlso LineArcPs3 Is Nothing Then
                Exit Sub
            ElseIf Not LineArcPs2 Is Nothing AndAlso LineArcPs3 Is Nothing Then
                LineArcPs = LineArcPs2
            ElseIf LineArcPs2 Is Nothing AndAlso Not LineArcPs3 Is Nothing Then
                LineArcPs = LineArcPs3
            Else
                ' With hits on both sides, the angle at the centre between the first hit and the
                ' arc midpoint is compared. The side whose hit is angularly farther from the
                ' midpoint wins.
                Dim ang1 As Double = GetConnerAngle(LineArcPs2(0), arcMidPt1, arcYY)
                Dim ang2 As Double = GetConnerAngle(LineArcPs3(0), arcMidPt1, arcYY)
                If ang1 > ang2 Then
                    LineArcPs = LineArcPs2
                Else
                    LineArcPs = LineArcPs3
                End If
            End If

            ' Half the new sweep is the angle from the midpoint to the chosen first intersection.
            ' The arc is then rebuilt symmetrically about the old mid angle; for example, mid 90
            ' and half-sweep 40 gives 50 to 130.
            Dim tmpAngle As Double = GetConnerAngle(LineArcPs(0), arcMidPt1, arcYY)
            Dim ang As Double = (arcSAng1 + arcEAng1) / 2
            arcSAng1 = ang - tmpAngle
            arcEAng1 = ang + tmpAngle
            Dim tempc As New Collection
            ' The chord runs between the first two intersection points, so the chosen line result
            ' is expected to hold at least two points.
            Dim tmpPLY As PolyLineBlock = ConstructGraphy(LineArcPs(0), LineArcPs(1))
            Dim tmpAea As ArcBlock = ConstructGraphy(arcYY, arcBj1, arcSAng1, arcEAng1)
            Dim tmpmbr() As GraphicsBlock = New GraphicsBlock(1) {}
            tmpmbr(0) = tmpPLY
            tmpmbr(1) = tmpAea
            ' tempc holds a single element, a two-item array of chord and arc, which
            ' ConstructGraphy turns into the closed region.
            tempc.Add(tmpmbr)
            reGraphy = ConstructGraphy(tempc)
            Exit Sub
        End If

        ' General path: the outline is redrawn as plain segments and arcs so CloseClassNew can
        ' search it for closed areas.
        Dim bdlistnew As New GraphicsBlockDataClass
        If TypeOf graphy Is PolyLineBlock Then
            Dim ps As PointDouble() = CType(graphy, PolyLineBlock).ps
            If ps Is Nothing Then Exit Sub
            For i = 0 To ps.Length - 2
                bdlistnew.DrawLine(ps(i), ps(i + 1), 0)
            Next
            bdlistnew.DrawLine(ps(ps.Length - 1), ps(0), 0)
        ElseIf TypeOf graphy Is UnionBlock Then
            ' Only line and arc members are drawn; members of any other type are skipped. A
            ' polyline member contributes only its begin-to-end segment.
            For Each m As Object In CType(graphy, UnionBlock).data
                If TypeOf m Is PolyLineBlock Then
                    '画线
                    Dim p0 As New PointDouble
                    Dim p1 As New PointDouble
                    CType(m, PolyLineBlock).GetBegEndPoint(p0, p1)
                    bdlistnew.DrawLine(p0, p1, 0)
                ElseIf TypeOf m Is ArcBlock Then
                    '画弧
                    Dim origin As PointDouble = ComponentMath.GetOriginPtByMbr(CType(m, ArcBlock).DblMbr)
                    Dim r As Double = ComponentMath.GetRadiusByMbr(CType(m, ArcBlock).DblMbr)
                    Dim eAng As Double = 360 - CType(m, ArcBlock).EndAng
                    Dim sAng As Double = 360 - CType(m, ArcBlock).StartAng
                    ' Arc angles are passed already flipped: the flipped end comes first and then
                    ' the flipped start, matching the other DrawArc call.
                    bdlistnew.DrawArc(origin, r, eAng, sAng, 0)
                End If
            Next
        ElseIf TypeOf graphy Is EllipseBlock Then
            ' An ellipse is drawn as a full 0 to 360 circle using the radius taken from its
            ' bounding rectangle.
            Dim origin As PointDouble = ComponentMath.GetOriginPtByMbr(CType(graphy, EllipseBlock).DblMbr)
            Dim r As Double = ComponentMath.GetRadiusByMbr(CType(graphy, EllipseBlock).DblMbr)
            bdlistnew.DrawArc(origin, r, 0, 360, 0)
        Else
            ' Any type not matched above is treated as an ArcBlock; CType throws for a type that
            ' is not one.
            Dim origin As PointDouble = ComponentMath.GetOriginPtByMbr(CType(graphy, ArcBlock).DblMbr)
            Dim r As Double = ComponentMath.GetRadiusByMbr(CType(graphy, ArcBlock).DblMbr)
            Dim eAng As Double = 360 - CType(graphy, ArcBlock).EndAng
            Dim sAng As Double = 360 - CType(graphy, ArcBlock).StartAng
            bdlistnew.DrawArc(origin, r, eAng, sAng, 0)
        End If

        Dim cls As New CloseClassNew
        cls.SetData(bdlistnew.Tkeylist, bdlistnew.BlockInfoDic)
        Dim result As Collection() = Nothing, resultlayer As Collection() = Nothing
        ' Only the first closed area and its matching layer collection are used below.
        cls.GetMaxCloseArea(result, resultlayer)

        Dim reclosePs As Collection = Nothing
        ' Offsets that area by length, inward when Inside is True and outward otherwise. The
        ' result is a collection of pieces that ConstructAreaGraphy reassembles.
        cls.TransformIntOutClose(result(0), resultlayer(0), reclosePs, Inside, length)
        reGraphy = ConstructAreaGraphy(reclosePs)
    End Sub

    ''' <summary>
    ''' 构建一个新的图形，把多段线或者弧加到新的
    ''' </summary>
    ''' <param name="reclosePs"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ConstructAreaGraphy(reclosePs As Collection) As GraphicsBlock
        ' A Nothing or empty input yields Nothing rather than an empty union.
        If reclosePs Is Nothing OrElse reclosePs.Count < 1 Then Return Nothing
        Dim tempc As New Collection
        ' The element type is judged from the first item only, and the whole collection is assumed
        ' to match it.
        If TypeOf reclosePs(1) Is CloseInfo Then
            For i = 1 To reclosePs.Count
                tempc.Add(CType(reclosePs(i), CloseInfo).Obj)
            Next
        ElseIf TypeOf reclosePs(1) Is UserPointNew Then
            For i = 2 To reclosePs.Count
                tempc.Add(CType(reclosePs(i), UserPointNew).Obj)
            Next
        End If
        Dim un As New UnionBlock
        un.data = tempc
        ' Fills in the bounding rectangle from the collected pieces so the union can be measured
        ' like any other block.
        SetUnionDblMbr(un)
        Return un
    End Function
    ''' <summary>
    ''' MCD可以包含QFG，只能后续扩展，只是一种情况
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function MCDContainQFG(MCDObj As GraphicsBlock, AreaQFGObj As GraphicsBlock, LineQFGObj As GraphicsBlock) As Boolean
        ' The region test must pass before any shape test. Because Or is not short-circuiting,
        ' both IsFullContain and LineArea are evaluated. When it fails, Exit Function returns the
        ' default False.
        If (IsFullContain(AreaQFGObj, MCDObj) Or LineArea(MCDObj, AreaQFGObj, Nothing) > 0) Then
            If TypeOf MCDObj Is PolyLineBlock Then
                If TypeOf LineQFGObj Is PolyLineBlock Then '是否另一个线的某端点距边缘是否大于0.5米？还是平行？
                    ' For a line, only the first segment of each polyline is compared, and
                    ' parallelism alone is enough to return True.
                    If IsParallel(CType(MCDObj, PolyLineBlock).ps(0), CType(MCDObj, PolyLineBlock).ps(1), CType(LineQFGObj, PolyLineBlock).ps(0), CType(LineQFGObj, PolyLineBlock).ps(1)) Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                ' For an arc, only the centres are compared. A line QFG against an arc MCD always
                ' gives False.
                If TypeOf LineQFGObj Is ArcBlock Then
                    Dim QFupLeftOri As PointDouble = GetOriginPtByMbr(LineQFGObj.DblMbr)
                    Dim MCDupLeftOri As PointDouble = GetOriginPtByMbr(MCDObj.DblMbr)
                    If IsSamePoint(QFupLeftOri, MCDupLeftOri) Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End If

        Else
            Exit Function
        End If
    End Function
    ''' <summary>
    ''' MCD可以包含QFG，只能后续扩展，只是一种情况
    ''' </summary>
    ''' <param name="MCDObj"></param>
    ''' <param name="QFGObj">QFG为非面</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function MCDContainQFG(MCDObj As GraphicsBlock, QFGObj As GraphicsBlock) As Boolean
        ' Two-argument form: there is no area test. Line pairs use IsLineAtLine on the first
        ' segments, and arc pairs use IsArcOnArc on flipped angles. Mixed pairs give False.
        If TypeOf MCDObj Is PolyLineBlock Then
            If TypeOf QFGObj Is PolyLineBlock Then
                If IsLineAtLine(CType(MCDObj, PolyLineBlock).ps(0), CType(MCDObj, PolyLineBlock).ps(1), CType(QFGObj, PolyLineBlock).ps(0), CType(QFGObj, PolyLineBlock).ps(1)) Then

                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            If TypeOf QFGObj Is ArcBlock Then
                '如果q是弧的话
                Dim MCDupLeftOri As PointDouble = GetOriginPtByMbr(MCDObj.DblMbr)
                Dim MCDradius As Double = GetRadiusByMbr(MCDObj.DblMbr)
                Dim MCDStartAng As Double = 360 - CType(MCDObj, ArcBlock).EndAng
                Dim MCDEndAng As Double = 360 - CType(MCDObj, ArcBlock).StartAng
                Dim QFGupLeftOri As PointDouble = GetOriginPtByMbr(QFGObj.DblMbr)
                Dim QFGradius As Double = GetRadiusByMbr(QFGObj.DblMbr)
                Dim QFGStartAng As Double = 360 - CType(QFGObj, ArcBlock).EndAng
                Dim QFGEndAng As Double = 360 - CType(QFGObj, ArcBlock).StartAng
                If IsArcOnArc(MCDupLeftOri, MCDradius, MCDStartAng, MCDEndAng, QFGupLeftOri, QFGradius, QFGStartAng, QFGEndAng) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' True when srcObj wholly contains destObj: for lines by their first segments, and for arcs by
    ''' flipped angle ranges. Mixed or other types give False.
    ''' </summary>
    Public Shared Function LineArecObjsContain(srcObj As GraphicsBlock, destObj As GraphicsBlock) As Boolean
        If TypeOf srcObj Is PolyLineBlock AndAlso TypeOf destObj Is PolyLineBlock Then
            ' The final False argument is passed through to IsLineFullCantionLine unchanged.
            If IsLineFullCantionLine(CType(srcObj, PolyLineBlock).ps(0), CType(srcObj, PolyLineBlock).ps(1), CType(destObj, PolyLineBlock).ps(0), CType(destObj, PolyLineBlock).ps(1), False) Then
                Return True
            Else
                Return False
            End If
        ElseIf TypeOf srcObj Is ArcBlock AndAlso TypeOf destObj Is ArcBlock Then
            Dim DestOriginPt As PointDouble = GetOriginPtByMbr(destObj.DblMbr)
            Dim SrcOriginPt As PointDouble = GetOriginPtByMbr(srcObj.DblMbr)
            Dim dest As Double = GetRadiusByMbr(destObj.DblMbr)
            Dim src As Double = GetRadiusByMbr(srcObj.DblMbr)
            Dim destSAngle As Double = 360 - CType(destObj, ArcBlock).EndAng
            Dim destEAngle As Double = 360 - CType(destObj, ArcBlock).StartAng
            Dim srcSAngle As Double = 360 - CType(srcObj, ArcBlock).EndAng
            Dim srcEAngle As Double = 360 - CType(srcObj, ArcBlock).StartAng
            ' Arguments go destination first and source second, unlike the other predicates in
            ' this file that pass source first.
            If IsArcFullContainArc(DestOriginPt, dest, destSAngle, destEAngle, SrcOriginPt, src, srcSAngle, srcEAngle) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Wall and door are compared by first segments when parallel, using IsLineOnLine.
    ''' </summary>
    Public Shared Function WallContainDoor(srcObj As GraphicsBlock, destObj As GraphicsBlock) As Boolean
        If TypeOf srcObj Is PolyLineBlock AndAlso TypeOf destObj Is PolyLineBlock Then
            If IsParallel(CType(srcObj, PolyLineBlock).ps(0), CType(srcObj, PolyLineBlock).ps(1), CType(destObj, PolyLineBlock).ps(0), CType(destObj, PolyLineBlock).ps(1)) Then
                If IsLineOnLine(CType(srcObj, PolyLineBlock).ps(0), CType(srcObj, PolyLineBlock).ps(1), CType(destObj, PolyLineBlock).ps(0), CType(destObj, PolyLineBlock).ps(1)) Then
                    Return True
                Else
                    Return False
                End If
            Else
                ' A three-point door that is not parallel on its first segment gets a second
                ' chance with its last segment, ps(2) to ps(1). This covers a door polyline whose
                ' second leg runs along the wall.
                If CType(destObj, PolyLineBlock).ps.Length = 3 Then
                    If IsParallel(CType(srcObj, PolyLineBlock).ps(0), CType(srcObj, PolyLineBlock).ps(1), CType(destObj, PolyLineBlock).ps(2), CType(destObj, PolyLineBlock).ps(1)) Then
                        If IsLineOnLine(CType(srcObj, PolyLineBlock).ps(0), CType(srcObj, PolyLineBlock).ps(1), CType(destObj, PolyLineBlock).ps(2), CType(destObj, PolyLineBlock).ps(1)) Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End If
        ElseIf TypeOf srcObj Is ArcBlock AndAlso TypeOf destObj Is ArcBlock Then
            ' Arc walls and doors must satisfy IsArcOnArc on flipped angles. No separate centre or
            ' radius check is made here.
            Dim srcOriginPt As PointDouble = ComponentMath.GetOriginPtByMbr(srcObj.DblMbr)
            Dim destOriginPt As PointDouble = ComponentMath.GetOriginPtByMbr(destObj.DblMbr)
            Dim srcRadius As Double = ComponentMath.GetRadiusByMbr(srcObj.DblMbr)
            Dim destRadius As Double = ComponentMath.GetRadiusByMbr(destObj.DblMbr)
            Dim srcSAngle As Double = 360 - CType(srcObj, ArcBlock).EndAng
            Dim srcEAngle As Double = 360 - CType(srcObj, ArcBlock).StartAng
            Dim destSAngle As Double = 360 - CType(destObj, ArcBlock).EndAng
            Dim destEAngle As Double = 360 - CType(destObj, ArcBlock).StartAng
            If IsArcOnArc(srcOriginPt, srcRadius, srcSAngle, srcEAngle, destOriginPt, destRadius, destSAngle, destEAngle) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Mirrors WallContainDoor, including the three-point door fallback, but uses the looser
    ''' IsLineAtLine and IsArcAtArc tests.
    ''' </summary>
    Public Shared Function WallPartContainDoor(srcObj As GraphicsBlock, destObj As GraphicsBlock) As Boolean
        If TypeOf srcObj Is PolyLineBlock AndAlso TypeOf destObj Is PolyLineBlock Then
            If IsParallel(CType(srcObj, PolyLineBlock).ps(0), CType(srcObj, PolyLineBlock).ps(1), CType(destObj, PolyLineBlock).ps(0), CType(destObj, PolyLineBlock).ps(1)) Then
                If IsLineAtLine(CType(srcObj, PolyLineBlock).ps(0), CType(srcObj, PolyLineBlock).ps(1), CType(destObj, PolyLineBlock).ps(0), CType(destObj, PolyLineBlock).ps(1)) Then
                    Return True
                Else
                    Return False
                End If
            Else
                If CType(destObj, PolyLineBlock).ps.Length = 3 Then
                    If IsParallel(CType(srcObj, PolyLineBlock).ps(0), CType(srcObj, PolyLineBlock).ps(1), CType(destObj, PolyLineBlock).ps(2), CType(destObj, PolyLineBlock).ps(1)) Then
                        If IsLineAtLine(CType(srcObj, PolyLineBlock).ps(0), CType(srcObj, PolyLineBlock).ps(1), CType(destObj, PolyLineBlock).ps(2), CType(destObj, PolyLineBlock).ps(1)) Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End If
        ElseIf TypeOf srcObj Is ArcBlock AndAlso TypeOf destObj Is ArcBlock Then
            Dim srcOriginPt As PointDouble = ComponentMath.GetOriginPtByMbr(srcObj.DblMbr)
            Dim destOriginPt As PointDouble = ComponentMath.GetOriginPtByMbr(destObj.DblMbr)
            Dim srcRadius As Double = ComponentMath.GetRadiusByMbr(srcObj.DblMbr)
            Dim destRadius As Double = ComponentMath.GetRadiusByMbr(destObj.DblMbr)
            Dim srcSAngle As Double = 360 - CType(srcObj, ArcBlock).EndAng
            Dim srcEAngle As Double = 360 - CType(srcObj, ArcBlock).StartAng
            Dim destSAngle As Double = 360 - CType(destObj, ArcBlock).EndAng
            Dim destEAngle As Double = 360 - CType(destObj, ArcBlock).StartAng
            If IsArcAtArc(srcOriginPt, srcRadius, srcSAngle, srcEAngle, destOriginPt, destRadius, destSAngle, destEAngle) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Lines: parallel first segments that pass IsLineOnLine. Arcs: the same centre and radii
    ''' within 0.1, checked before angles.
    ''' </summary>
    Public Shared Function GirderContainUnGirder(srcObj As GraphicsBlock, destObj As GraphicsBlock) As Boolean
        If TypeOf srcObj Is PolyLineBlock AndAlso TypeOf destObj Is PolyLineBlock Then
            If IsParallel(CType(srcObj, PolyLineBlock).ps(0), CType(srcObj, PolyLineBlock).ps(1), CType(destObj, PolyLineBlock).ps(0), CType(destObj, PolyLineBlock).ps(1)) Then
                If IsLineOnLine(CType(srcObj, PolyLineBlock).ps(0), CType(srcObj, PolyLineBlock).ps(1), CType(destObj, PolyLineBlock).ps(0), CType(destObj, PolyLineBlock).ps(1)) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        ElseIf TypeOf srcObj Is ArcBlock AndAlso TypeOf destObj Is ArcBlock Then
            Dim srcOriginPt As PointDouble = ComponentMath.GetOriginPtByMbr(srcObj.DblMbr)
            Dim destOriginPt As PointDouble = ComponentMath.GetOriginPtByMbr(destObj.DblMbr)
            If IsSamePoint(srcOriginPt, destOriginPt) Then
                Dim srcRadius As Double = ComponentMath.GetRadiusByMbr(srcObj.DblMbr)
                Dim destRadius As Double = ComponentMath.GetRadiusByMbr(destObj.DblMbr)
                If Math.Abs(srcRadius - destRadius) < 0.1 Then
                    ' The raw StartAng and EndAng are compared here, not the flipped values: the
                    ' source range must enclose the destination range. For example, 10 to 80
                    ' encloses 20 to 60.
                    If CType(srcObj, ArcBlock).StartAng <= CType(destObj, ArcBlock).StartAng AndAlso CType(srcObj, ArcBlock).EndAng >= CType(destObj, ArcBlock).EndAng Then
                        Return True
                    End If
                End If
            End If
        Else
            Return False
        End If
        ' Reached when an arc pair fails any of the centre, radius or angle checks.
        Return False
    End Function

    ''' <summary>
    ''' Like GirderContainUnGirder, but partial overlap is enough: IsPartLineAtLine for lines and
    ''' IsPartArcAtArc for arcs.
    ''' </summary>
    Public Shared Function WallContainGL(srcObj As GraphicsBlock, destObj As GraphicsBlock) As Boolean
        If TypeOf srcObj Is PolyLineBlock AndAlso TypeOf destObj Is PolyLineBlock Then
            If IsParallel(CType(srcObj, PolyLineBlock).ps(0), CType(srcObj, PolyLineBlock).ps(1), CType(destObj, PolyLineBlock).ps(0), CType(destObj, PolyLineBlock).ps(1)) Then
                If IsPartLineAtLine(CType(srcObj, PolyLineBlock).ps(0), CType(srcObj, PolyLineBlock).ps(1), CType(destObj, PolyLineBlock).ps(0), CType(destObj, PolyLineBlock).ps(1)) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        ElseIf TypeOf srcObj Is ArcBlock AndAlso TypeOf destObj Is ArcBlock Then
            Dim srcOriginPt As PointDouble = ComponentMath.GetOriginPtByMbr(srcObj.DblMbr)
            Dim destOriginPt As PointDouble = ComponentMath.GetOriginPtByMbr(destObj.DblMbr)
            If IsSamePoint(srcOriginPt, destOriginPt) Then
                Dim srcRadius As Double = ComponentMath.GetRadiusByMbr(srcObj.DblMbr)
                Dim destRadius As Double = ComponentMath.GetRadiusByMbr(destObj.DblMbr)
                If Math.Abs(srcRadius - destRadius) < 0.1 Then
                    ' The origin and radius are recomputed from DblMbr rather than reused, and the
                    ' angles are flipped as elsewhere.
                    If IsPartArcAtArc(ComponentMath.GetOriginPtByMbr(srcObj.DblMbr), ComponentMath.GetRadiusByMbr(srcObj.DblMbr),
                                      360 - CType(srcObj, ArcBlock).EndAng, 360 - CType(srcObj, ArcBlock).StartAng,
                                      ComponentMath.GetOriginPtByMbr(destObj.DblMbr), ComponentMath.GetRadiusByMbr(destObj.DblMbr),
                                      360 - CType(destObj, ArcBlock).EndAng, 360 - CType(destObj, ArcBlock).StartAng) Then
                        Return True
                    End If
                End If
            End If
        Else
            Return False
        End If
        Return False
    End Function


    ''' <summary>
    ''' Decides whether a girder line relative to a wall of thickness wallPly counts as a girder.
    ''' Only parallel line pairs or near-equal arcs are considered; anything else gives False.
    ''' </summary>
    Public Shared Function IsAnGirder(wallobj As GraphicsBlock, wallPly As Integer, girderLineObj As GraphicsBlock, griderWidth As Integer) As Boolean
        If TypeOf girderLineObj Is PolyLineBlock AndAlso TypeOf wallobj Is PolyLineBlock Then
            Dim girderLineS As PointDouble = CType(girderLineObj, PolyLineBlock).ps(0)
            Dim girderLineE As PointDouble = CType(girderLineObj, PolyLineBlock).ps(1)
            Dim wallLineS As PointDouble = CType(wallobj, PolyLineBlock).ps(0)
            Dim wallLineE As PointDouble = CType(wallobj, PolyLineBlock).ps(1)
            If IsParallel(girderLineS, girderLineE, wallLineS, wallLineE) Then
                ' Perpendicular distance from the wall's start point to the girder line, stored as
                ' an Integer, so the fraction is rounded away.
                Dim distance As Integer = GetPtToLine(girderLineS, girderLineE, wallLineS)

                ' A girder no wider than the wall always passes. A wider one passes only when it
                ' sits more than half its width away. For example, wall 200, girder 300, distance
                ' 160 gives 160 > 150, so True.
                If griderWidth > wallPly Then
                    If distance > griderWidth / 2.0 Then

                        Return True
                    Else
                        Return False
                    End If
                Else '可以在墙上返回True
                    Return True
                End If

            Else
                Return False
            End If
        ElseIf TypeOf girderLineObj Is ArcBlock AndAlso TypeOf wallobj Is ArcBlock Then
            If Math.Abs(GetRadiusByMbr(CType(girderLineObj, ArcBlock).DblMbr) - GetRadiusByMbr(CType(wallobj, ArcBlock).DblMbr)) < 0.1 Then
                ' Arc case: radii within 0.1 and centres closer than half the wall thickness, and
                ' then only a girder no wider than the wall gives True.
                If CalcDistance(GetOriginPtByMbr(girderLineObj.DblMbr), GetOriginPtByMbr(wallobj.DblMbr)) < wallPly / 2.0 Then
                    If griderWidth <= wallPly Then
                        Return True '可以在墙上返回True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' 上部是否有墙？暂只考虑直线一种情况
    ''' </summary>
    ''' <param name="wallobj"></param>
    ''' <param name="wallPly"></param>
    ''' <param name="girderLineObj"></param>
    ''' <param name="griderWidth"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function HaveWallUpGirder(wallobj As GraphicsBlock, wallPly As Integer, girderLineObj As GraphicsBlock, griderWidth As Integer) As Boolean
        ' Only parallel line pairs and near-concentric, near-equal arcs are examined; all other
        ' combinations give False.
        If TypeOf girderLineObj Is PolyLineBlock AndAlso TypeOf wallobj Is PolyLineBlock Then
            Dim girderLineS As PointDouble = CType(girderLineObj, PolyLineBlock).ps(0)
            Dim girderLineE As PointDouble = CType(girderLineObj, PolyLineBlock).ps(1)
            Dim wallLineS As PointDouble = CType(wallobj, PolyLineBlock).ps(0)
            Dim wallLineE As PointDouble = CType(wallobj, PolyLineBlock).ps(1)
            If IsParallel(girderLineS, girderLineE, wallLineS, wallLineE) Then
                Dim distance As Integer = GetPtToLine(girderLineS, girderLineE, wallLineS)
                ' If the girder's far edge stays within the wall's half-thickness, no wall lies
                ' above it. For example, wall 240, girder 200, distance 10 gives 10 + 100 = 110 <=
                ' 120, so False.
                If distance + griderWidth / 2.0 <= wallPly / 2.0 Then
                    Return False
                Else

                    ' Otherwise the wall line is shifted by the distance toward the girder's start
                    ' point, and any overlap length along the girder counts as a wall above.
                    Dim newwallobj As GraphicsBlock = GetMoveObj(wallobj, distance, girderLineS)
                    Dim havecrosslen As Integer = GetCrossPartLen(newwallobj, girderLineObj)
                    If havecrosslen = 0 Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            Else
                Return False
            End If
        ElseIf TypeOf girderLineObj Is ArcBlock AndAlso TypeOf wallobj Is ArcBlock Then
            If Math.Abs(GetRadiusByMbr(CType(girderLineObj, ArcBlock).DblMbr) - GetRadiusByMbr(CType(wallobj, ArcBlock).DblMbr)) < 0.1 Then
                If CalcDistance(GetOriginPtByMbr(girderLineObj.DblMbr), GetOriginPtByMbr(wallobj.DblMbr)) < wallPly / 2.0 Then
                    ' A girder no wider than the wall is treated as lying inside it, so False.
                    If griderWidth <= wallPly Then
                        Return False
                    Else
                        Dim wallLineS As PointDouble, wallLineE As PointDouble, girderLineS As PointDouble, girderLineE As PointDouble
                        GetBegEndPt(girderLineObj, girderLineS, girderLineE)
                        GetBegEndPt(wallobj, wallLineS, wallLineE)
                        ' wallSAng and wallEAng are read from girderLineObj, and girderSAng and
                        ' girderEAng from wallobj. The comparisons below use them under these
                        ' names.
                        Dim wallSAng As Double = 360 - CType(girderLineObj, ArcBlock).EndAng
                        Dim wallEAng As Double = 360 - CType(girderLineObj, ArcBlock).StartAng
                        Dim girderSAng As Double = 360 - CType(wallobj, ArcBlock).EndAng
                        Dim girderEAng As Double = 360 - CType(wallobj, ArcBlock).StartAng
                        Dim wallAng As Double = GetArcAngle(wallSAng, wallEAng)
                        Dim girderAng As Double = GetArcAngle(girderSAng, girderEAng)
                        ' The arc with the larger sweep is taken as the container. True only when
                        ' the sweep from its start to each end of the other arc is smaller than
                        ' its own sweep, meaning both ends of the other arc fall inside it.
                        If wallAng > girderAng Then
                            If (wallAng > GetArcAngle(wallSAng, girderSAng) And wallAng > GetArcAngle(wallSAng, girderEAng)) Then
                                Return True
                            Else
                                Return False
                            End If
                        Else
                            If girderAng > GetArcAngle(girderSAng, wallSAng) And girderAng > GetArcAngle(girderSAng, wallEAng) Then
                                Return True
                            Else
                                Return False
                            End If
                        End If
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
End Class
