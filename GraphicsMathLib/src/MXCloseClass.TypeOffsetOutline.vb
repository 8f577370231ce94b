' Builds an offset outline around a closed chain of points: for each pair of neighbouring edges in
' RePs it rebuilds both edges as straight segments or arcs, taking arcs from the drawing by entity
' id, asks GetIntOutGraphy for the outer piece joining them, and groups the pieces by vertex
' index. The running start point is passed ByRef into GetIntOutGraphy and moved to the end of each
' piece, so the pieces chain end to end around the loop. FilterYGX then redraws all pieces into a
' scratch drawing, lets a new MXCloseClass find the closed loops in it, and keeps the first loop
' from which the centre of the pieces' bounding box is visible. InitParam resets the shared point
' collections used by the class.
Imports MxDrawXLib

Imports CadLib

Partial Public Class MXCloseClass


    ''' <summary>
    ''' 回退的点集合，只处理1，2从没有，和0，end的情况
    ''' </summary>
    ' Private BackPs() As Collection

    ' Private ReBackPs() As Collection

    ''' <summary>
    ''' 将已知线按给定点延长(距离 = 延长值，相交之后，长的线会无限延长)，形成的点不确定，因此),，并将征集延长
    ''' </summary>
    ''' <param name="Ps">已知线(Int型线集合)</param>
    ''' <param name="RePs">点向量(顺序集合)集合</param>
    ''' <param name="Objs">返回的点信息（第一个点，不动；第二个点，在线上，要保证与第一个点存在点向量线</param>
    ''' <param name="extendLen">延长的值，如果线短，会出现有延长线相交不出来，因此存在此模板, 长度值</param>
    Public Sub TransformIntOdutCloseByTypeValue(ByVal Ps As Collection, ByVal RePs As Collection, ByRef Objs As Collection, ByVal extendLen As Double)
        ' Objs stays Nothing when RePs has fewer than two points, because the early exit below
        ' happens before the collection is created, so callers must check for Nothing.
        Objs = Nothing
        Dim IsInPs As Boolean = IsInt(Ps)
        ' IsInPs is the negation of IsInt(Ps). It decides which of the two edges goes first into
        ' GetIntOutGraphy and is also passed as its IsS flag.
        IsInPs = Not IsInPs
        ' cpt is the moving start of the outline. GetIntOutGraphy takes it ByRef and leaves it at
        ' the end of the piece it built, so each iteration continues where the previous one
        ' stopped.
        Dim cpt As PointDouble = GetsPtByTypeValue(Ps, RePs, IsInPs, extendLen) '扩展后的不动点
        Dim objIn2 As GraphicsBlock, objIn1 As GraphicsBlock
        Dim Pt2Length As Double = 0, Pt1Length As Double = 0
        Dim Pt1type As Long = 0, Pt2type As Long = 0
        Dim objOut As GraphicsBlock = Nothing
        Dim cpt2 As New PointDouble

        If RePs.Count < 2 Then Exit Sub
        Objs = New Collection
        Dim reOutPs As Collection
        Dim FFClose As CloseInfo
        ' Step i pairs the edge ending at point i (objIn2) with the edge starting at point i
        ' (objIn1), so point i is the shared vertex. At the last step objIn1 wraps to the edge
        ' from point 1 to point 2, closing the loop; with 4 points the pairs are (1-2, 2-3), (2-3,
        ' 3-4) and (3-4, 1-2).
        For i = 2 To RePs.Count
            cpt2 = DirectCast(RePs.Item(i), UserPoint).Pt
            If i = RePs.Count Then
                ' At the last point the incoming edge is the final segment, and the outgoing edge
                ' is taken from the start of the chain.
                Pt2type = DirectCast(RePs.Item(i), UserPoint).fid
                '判断是否
                If Pt2type = -1 Then
                    '属于线的延长线
                    objIn2 = LayerObjectClass.ConstructGraphy(DirectCast(RePs.Item(RePs.Count - 1), UserPoint).Pt, DirectCast(RePs.Item(RePs.Count), UserPoint).Pt)
                    ' A fid of -1 means no drawing entity lies behind the point, so the edge is
                    ' the straight segment between the two points and its extension is extendLen
                    ' alone.
                    Pt2Length = 0 : Pt2Length += extendLen
                Else
                    objIn2 = MxCadObj.GetGraphyByid(Pt2type)
                    ' The extension is the entity type code divided by 10 and rounded by CInt,
                    ' plus extendLen. CInt rounds halves to even, so a code of 35 gives 4, a code
                    ' of 25 gives 2, and with extendLen 2 these become 6 and 4.
                    Pt2Length = CInt(MxCadObj.GetEntityType(Pt2type) / 10)
                    Pt2Length += extendLen
                    ' A polyline entity is replaced by the straight piece between the two points,
                    ' so only the part of the polyline used by this edge is offset.
                    If TypeOf objIn2 Is PolyLineBlock Then
                        objIn2 = LayerObjectClass.ConstructGraphy(DirectCast(RePs.Item(RePs.Count - 1), UserPoint).Pt, DirectCast(RePs.Item(RePs.Count), UserPoint).Pt)
                    Else
                        Dim cpt11 As PointDouble = DirectCast(RePs.Item(RePs.Count - 1), UserPoint).Pt
                        Dim cpt12 As PointDouble = DirectCast(RePs.Item(RePs.Count), UserPoint).Pt
                        ' Arcs keep the centre and radius read from the entity's bounding box, but
                        ' their angles are cut down to the span between the two points.
                        Dim cpt13 As PointDouble = ComponentMath.GetOriginPtByMbr(objIn2.DblMbr)
                        Dim arcRadius As Double = ComponentMath.GetRadiusByMbr(objIn2.DblMbr)
                        Dim ds1 As Double = 0, de1 As Double = 0
                        LayerObjectClass.GetBegEndPtAngle(cpt11, cpt12, DirectCast(objIn2, ArcBlock), ds1, de1)
                        objIn2 = LayerObjectClass.ConstructGraphy(cpt13, arcRadius, ds1, de1)
                    End If
                End If
                ' The outgoing edge of the closing step is the first segment, from point 1 to
                ' point 2.
                Pt1type = DirectCast(RePs.Item(1), UserPoint).fid
                If Pt1type = -1 Then
                    objIn1 = LayerObjectClass.ConstructGraphy(DirectCast(RePs.Item(1), UserPoint).Pt, DirectCast(RePs.Item(2), UserPoint).Pt)
                    '获得指定长度的线
                    Pt1Length = 0 : Pt1Length += extendLen
                Else
                    objIn1 = MxCadObj.GetGraphyByid(Pt1type)
                    Pt1Length = CInt(MxCadObj.GetEntityType(Pt1type) / 10)
                    Pt1Length += extendLen
                    If TypeOf objIn1 Is PolyLineBlock Then
                        objIn1 = LayerObjectClass.ConstructGraphy(DirectCast(RePs.Item(1), UserPoint).Pt, DirectCast(RePs.Item(2), UserPoint).Pt)
                    Else
                        Dim cpt11 As PointDouble = DirectCast(RePs.Item(1), UserPoint).Pt
                        Dim cpt12 As PointDouble = DirectCast(RePs.Item(2), UserPoint).Pt
                        Dim cpt13 As PointDouble = ComponentMath.GetOriginPtByMbr(objIn1.DblMbr)
                        Dim arcRadius As Double = ComponentMath.GetRadiusByMbr(objIn1.DblMbr)
                        Dim ds1 As Double = 0, de1 As Double = 0
                        LayerObjectClass.GetBegEndPtAngle(cpt11, cpt12, DirectCast(objIn1, ArcBlock), ds1, de1)
                        objIn1 = LayerObjectClass.ConstructGraphy(cpt13, arcRadius, ds1, de1)
                    End If
                End If
            Else
                ' General step: the incoming edge runs from point i-1 to point i.
                Pt2type = DirectCast(RePs.Item(i), UserPoint).fid
                If Pt2type = -1 Then

                    '属于线的延长线
                    objIn2 = LayerObjectClass.ConstructGraphy(DirectCast(RePs.Item(i - 1), UserPoint).Pt, DirectCast(RePs.Item(i), UserPoint).Pt)
                    Pt2Length = 0 : Pt2Length += extendLen
                Else
                    objIn2 = MxCadObj.GetGraphyByid(Pt2type)
                    Pt2Length = CInt(MxCadObj.GetEntityType(Pt2type) / 10)
                    Pt2Length += extendLen
                    If TypeOf objIn2 Is PolyLineBlock Then
                        objIn2 = LayerObjectClass.ConstructGraphy(DirectCast(RePs.Item(i - 1), UserPoint).Pt, DirectCast(RePs.Item(i), UserPoint).Pt)
                    Else
                        Dim cpt11 As PointDouble = DirectCast(RePs.Item(i - 1), UserPoint).Pt
                        Dim cpt12 As PointDouble = DirectCast(RePs.Item(i), UserPoint).Pt
                        Dim ds1 As Double = 0, de1 As Double = 0
                        Dim cpt13 As PointDouble = ComponentMath.GetOriginPtByMbr(objIn2.DblMbr)
                        Dim arcRadius As Double = ComponentMath.GetRadiusByMbr(objIn2.DblMbr)
                        LayerObjectClass.GetBegEndPtAngle(cpt11, cpt12, DirectCast(objIn2, ArcBlock), ds1, de1)
                        objIn2 = LayerObjectClass.ConstructGraphy(cpt13, arcRadius, ds1, de1)
                    End If
                End If
                ' Point i+1 always exists here, because this branch runs only while i is below
                ' RePs.Count.
                Pt1type = DirectCast(RePs.Item(i + 1), UserPoint).fid
                If Pt1type = -1 Then
                    '属于线的延长线
                    objIn1 = LayerObjectClass.ConstructGraphy(DirectCast(RePs.Item(i), UserPoint).Pt, DirectCast(RePs.Item(i + 1), UserPoint).Pt)
                    '获得指定长度的线
                    Pt1Length = 0 : Pt1Length += extendLen
                Else
                    objIn1 = MxCadObj.GetGraphyByid(Pt1type)
                    Pt1Length = CInt(MxCadObj.GetEntityType(Pt1type) / 10)
                    Pt1Length += extendLen
                    If TypeOf objIn1 Is PolyLineBlock Then
                        objIn1 = LayerObjectClass.ConstructGraphy(DirectCast(RePs.Item(i), UserPoint).Pt, DirectCast(RePs.Item(i + 1), UserPoint).Pt)
                    Else
                        Dim cpt11 As PointDouble = DirectCast(RePs.Item(i), UserPoint).Pt
                        Dim cpt12 As PointDouble = DirectCast(RePs.Item(i + 1), UserPoint).Pt
                        Dim cpt13 As PointDouble = ComponentMath.GetOriginPtByMbr(objIn1.DblMbr)
                        Dim arcRadius As Double = ComponentMath.GetRadiusByMbr(objIn1.DblMbr)
                        Dim ds1 As Double = 0, de1 As Double = 0
                        LayerObjectClass.GetBegEndPtAngle(cpt11, cpt12, DirectCast(objIn1, ArcBlock), ds1, de1)
                        objIn1 = LayerObjectClass.ConstructGraphy(cpt13, arcRadius, ds1, de1)
                    End If
                End If
            End If
            '获得外部测点而不相交的对象
            If IsInPs Then
                ' With IsInPs the incoming edge goes first and IsS is True; otherwise the outgoing
                ' edge goes first and IsS is False. When the two edges are different entities,
                ' GetIntOutGraphy shapes the result after objIn2 in both orders.
                objOut = GetIntOutGraphy(cpt, objIn2, Pt2Length, objIn1, Pt1Length, IsInPs, cpt2)
            Else
                objOut = GetIntOutGraphy(cpt, objIn1, Pt1Length, objIn2, Pt2Length, IsInPs, cpt2)
            End If
            ' Pieces are grouped under the vertex index as text and tagged with the entity id of
            ' point i, or -1.
            FFClose.fid = DirectCast(RePs.Item(i), UserPoint).fid
            If TypeOf objOut Is PolyLineBlock Then
                ' A polyline result is split into two-point segments, because FilterYGX redraws
                ' each piece with DrawLine and reads only ps(0) and ps(1).
                Dim pos() As PointDouble = DirectCast(objOut, PolyLineBlock).ps
                For j = 0 To pos.Length - 2 Step 1
                    '应该是点方式
                    FFClose.Obj = LayerObjectClass.ConstructGraphy(pos(j), pos(j + 1))
                    If Not Objs.Contains(CStr(i)) Then Objs.Add(New Collection, CStr(i))
                    DirectCast(Objs.Item(CStr(i)), Collection).Add(FFClose)
                Next
            ElseIf TypeOf objOut Is UnionBlock Then
                ' A union adds each of its members as a separate piece. A union with no data adds
                ' nothing, so that vertex has no key in Objs.
                If Not DirectCast(objOut, UnionBlock).data Is Nothing Then
                    If DirectCast(objOut, UnionBlock).data.Count > 0 Then
                        Dim nt As Integer = DirectCast(objOut, UnionBlock).data.Count
                        For j = 1 To nt Step 1
                            FFClose.Obj = DirectCast(DirectCast(objOut, UnionBlock).data.Item(j), GraphicsBlock)
                            If Not Objs.Contains(CStr(i)) Then Objs.Add(New Collection, CStr(i))
                            DirectCast(Objs.Item(CStr(i)), Collection).Add(FFClose)
                        Next
                    End If
                End If
            Else
                ' Any other result, including Nothing, is stored as a single piece; FilterYGX
                ' skips Nothing when drawing.
                FFClose.Obj = objOut
                If Not Objs.Contains(CStr(i)) Then Objs.Add(New Collection, CStr(i))
                DirectCast(Objs.Item(CStr(i)), Collection).Add(FFClose)
            End If
        Next
        '去掉部分元素
        reOutPs = Nothing
        ' Objs is replaced by the flat list returned by FilterYGX, so the per-vertex grouping is
        ' lost.
        FilterYGX(Objs, reOutPs)
        Objs = reOutPs
    End Sub

    ''' <summary>
    ''' 只过滤YGX的部分
    ''' </summary>
    Private Sub FilterYGX(objs As Collection, ByRef reObjs As Collection)
        '已知线集合
        Dim Iobjs As Collection
        Dim j As Integer
        Dim c As Integer
        '元素 
        Dim obj As CloseInfo
        ' reObjs is created empty first, so when no closed loop is found the caller gets an empty
        ' collection rather than Nothing.
        reObjs = New Collection
        Dim gb As New MXGirderBreakClass

        Dim lay As String = Nothing
        Dim objNode() As GraphicsBlock = Nothing
        Dim Gra1 As GraphicsBlock = Nothing

        ' objNode has one slot per group. It ends up holding the last piece of each group and is
        ' used only to find a reference point.
        ReDim objNode(objs.Count - 1)

        For c = 1 To objs.Count
            Iobjs = DirectCast(objs.Item(c), Collection)
            For j = 1 To Iobjs.Count
                obj = DirectCast(Iobjs.Item(j), CloseInfo)
                Gra1 = obj.Obj
                ' The slot is set before the Nothing check, so a group whose last piece is Nothing
                ' leaves that slot Nothing.
                objNode(c - 1) = Gra1
                If Gra1 Is Nothing Then Continue For
                If TypeOf Gra1 Is PolyLineBlock Then
                    ' Only the first two points are drawn, which matches the two-point segments
                    ' made by the caller.
                    gb.DrawLine(DirectCast(obj.Obj, PolyLineBlock).ps(0), DirectCast(obj.Obj, PolyLineBlock).ps(1), CInt(obj.fid))
                Else
                    Dim stang As Double = 0, endang As Double = 0
                    Dim cpg As PointDouble = ComponentMath.GetOriginPtByMbr(Gra1.DblMbr)
                    Dim Rd As Double = ComponentMath.GetRadiusByMbr(Gra1.DblMbr)
                    ' The angles are mirrored as 360 minus the stored value and then swapped, so
                    ' StartAng 30 and EndAng 120 draw from 240 to 330.
                    endang = 360 - DirectCast(Gra1, ArcBlock).EndAng
                    stang = 360 - DirectCast(Gra1, ArcBlock).StartAng
                    gb.DrawArc(cpg, Rd, endang, stang, CInt(obj.fid))
                End If
            Next
        Next
        ' A second MXCloseClass works on the scratch drawing gb, so the loop search sees only the
        ' redrawn pieces.
        Dim ins As New MXCloseClass(gb.MxCadObj)
        Dim aps() As Collection = Nothing
        ins.CalParamNotCheck()

        Dim ress() As Collection = Nothing
        ins.GetAllClose(aps)
        ' No closed loop found: reObjs stays empty.
        If aps Is Nothing Then Exit Sub

        Dim RId As Integer = 0
        Dim col As Collection = Nothing
        Dim fno As Integer = 0
        Dim eid As Long = 0
        Dim etype As Integer = 0

        Dim Union As UnionBlock = Nothing
        Union = DirectCast(LayerObjectClass.ConstructGraphy(objNode), UnionBlock)
        ' PtOri, the centre of the bounding box of the groups' last pieces, is the reference point
        ' for choosing a loop.
        Dim PtOri As PointDouble = ComponentMath.GetOriginPtByMbr(Union.DblMbr)

        Dim nt2 As Integer
        '第一根是线1
        Dim tmpUnion As UnionBlock = Nothing
        ' Takes the first loop for which IsVisible reports PtOri visible. If none passes, RId
        ' stays 0 and the first loop is used anyway.
        For nt2 = 0 To aps.Length - 1
            '外部边上的点，不能是内部的边
            tmpUnion = Nothing
            LayerObjectClass.PsTransToUnion(MxCadObj, aps(nt2), tmpUnion)
            '判断全部点有没有
            If Not LayerObjectClass.IsVisible(tmpUnion, PtOri) Then Continue For
            RId = nt2
            Exit For
        Next

        '找出此值，置入一下
        col = aps(RId)
        eid = 0
        etype = 0
        ' Starts at 2 because each piece is the edge from point j-1 to point j.
        For j = 2 To col.Count
            Dim resInfo As CloseInfo
            eid = DirectCast(col.Item(j), UserPoint).fid
            If eid = -1 Then
                Gra1 = LayerObjectClass.ConstructGraphy(DirectCast(col.Item(j - 1), UserPoint).Pt, DirectCast(col.Item(j), UserPoint).Pt)
                etype = 0
            Else
                ' As in the main method, polylines are cut to the straight piece between the two
                ' points and arcs to the span between them.
                Gra1 = MxCadObj.GetGraphyByid(eid)
                etype = MxCadObj.GetEntityType(eid)
                If TypeOf Gra1 Is PolyLineBlock Then
                    Gra1 = LayerObjectClass.ConstructGraphy(DirectCast(col.Item(j - 1), UserPoint).Pt, DirectCast(col.Item(j), UserPoint).Pt)
                Else
                    Dim cpt11 As PointDouble = DirectCast(col.Item(j - 1), UserPoint).Pt
                    Dim cpt12 As PointDouble = DirectCast(col.Item(j), UserPoint).Pt

                    Dim cpt13 As PointDouble = ComponentMath.GetOriginPtByMbr(Gra1.DblMbr)
                    Dim arcRadius As Double = ComponentMath.GetRadiusByMbr(Gra1.DblMbr)
                    Dim ds1 As Double = 0, de1 As Double = 0
                    LayerObjectClass.GetBegEndPtAngle(cpt11, cpt12, DirectCast(Gra1, ArcBlock), ds1, de1)
                    Gra1 = LayerObjectClass.ConstructGraphy(cpt13, arcRadius, ds1, de1)
                End If
            End If
            '赋值
            resInfo.fno = fno
            resInfo.fid = etype
            resInfo.Obj = Gra1
            reObjs.Add(resInfo)
        Next
    End Sub

    ''' <summary>
    ''' 获取相交的部分图形
    ''' </summary>
    ''' <param name="spt">不动的点</param>
    ''' <param name="obj1">第一个图形</param>
    ''' <param name="length1">第一个延长线长度</param>
    ''' <param name="obj2">第二个图形</param>
    ''' <param name="length2">第二个延长线长度</param>
    ''' <param name="IsS">是否是开始图形</param>
    ''' <param name="cpt">上一个图形和当前图形的交点</param>
    Private Function GetIntOutGraphy(ByRef spt As PointDouble, ByVal obj1 As GraphicsBlock, ByVal length1 As Double, ByVal obj2 As GraphicsBlock, ByVal length2 As Double, ByVal IsS As Boolean, ByVal cpt As PointDouble) As GraphicsBlock
        Dim nobj As GraphicsBlock = Nothing
        ' When both edges are the same entity there is no corner to intersect, so the outline
        ' turns at the shared end with a cap perpendicular to the edge, length1 to each side. Only
        ' length1 is used here.
        If LayerObjectClass.IsSameGraphy(obj1, obj2) Then
            '如果是同一对象，不能相交,按照开合线处理
            If TypeOf obj1 Is PolyLineBlock Then
                Dim pls As PointDouble = DirectCast(obj1, PolyLineBlock).ps(0), ple As PointDouble = DirectCast(obj1, PolyLineBlock).ps(1)
                Dim spt1 As New PointDouble, spt2 As New PointDouble
                ' spt2 is the end lying on the shared vertex cpt and spt1 is the other end.
                If ComponentMath.IsSamePoint(pls, cpt) Then
                    spt1 = ple : spt2 = pls
                Else
                    spt1 = pls : spt2 = ple
                End If
                ' Adding 90 to the edge angle gives the perpendicular. pls and ple lie length1 on
                ' either side of spt2, so the cap is 2 × length1 long, e.g. 6 for length1 3.
                Dim langle As Double = ComponentMath.GetLineAngle(spt1, spt2) + 90
                pls = ComponentMath.GetExtendPt(spt2, langle, length1)
                ple = ComponentMath.GetExtendPt(spt2, langle, -length1)

                Dim pos(2) As PointDouble
                ' The cap end pointing the same way as the edge, seen from spt, is visited first,
                ' and spt moves to the far end of the cap. When spt already equals pls, the test
                ' is made against ple instead.
                If Not ComponentMath.IsSamePoint(spt, pls) Then
                    If ComponentMath.IsSameAngle(ComponentMath.GetLineAngle(spt1, spt2), ComponentMath.GetLineAngle(spt, pls)) Then
                        pos(0) = spt : pos(1) = pls : pos(2) = ple : spt = pos(2)
                    Else
                        pos(0) = spt : pos(1) = ple : pos(2) = pls : spt = pos(2)
                    End If
                Else
                    If ComponentMath.IsSameAngle(ComponentMath.GetLineAngle(spt1, spt2), ComponentMath.GetLineAngle(spt, ple)) Then
                        pos(0) = spt : pos(1) = ple : pos(2) = pls : spt = pos(2)
                    Else
                        pos(0) = spt : pos(1) = pls : pos(2) = ple : spt = pos(2)
                    End If
                End If
                Return LayerObjectClass.ConstructGraphy(pos)
            Else
                ' For an arc the ends come from the centre and radius, with the same 360-minus
                ' mirroring of the angles as FilterYGX. The cap is perpendicular to the chord at
                ' the end that matches cpt.
                Dim cpt1 As PointDouble = ComponentMath.GetOriginPtByMbr(obj1.DblMbr)
                Dim los As Double = ComponentMath.GetRadiusByMbr(obj1.DblMbr)
                Dim ds1 As Double = 360 - DirectCast(obj1, ArcBlock).EndAng
                Dim de1 As Double = 360 - DirectCast(obj1, ArcBlock).StartAng
                Dim cpt11 As PointDouble = ComponentMath.GetExtendPt(cpt1, ds1, los)
                Dim cpt12 As PointDouble = ComponentMath.GetExtendPt(cpt1, de1, los)
                Dim cpt21 As New PointDouble, cpt22 As New PointDouble
                If ComponentMath.IsSamePoint(cpt11, cpt) Then
                    cpt21 = cpt12 : cpt22 = cpt11
                Else
                    cpt21 = cpt11 : cpt22 = cpt12
                End If
                Dim langle As Double = ComponentMath.GetLineAngle(cpt21, cpt22) + 90
                cpt11 = ComponentMath.GetExtendPt(cpt22, langle, length1)
                cpt12 = ComponentMath.GetExtendPt(cpt22, langle, -length1)
                Dim pos(2) As PointDouble
                ' The cap end whose distance from the centre is within 2 units of spt's distance
                ' comes first. With spt 12 from the centre and cpt11 at 13, the order is spt,
                ' cpt11, cpt12.
                If Math.Abs(ComponentMath.CalcDistance(cpt11, cpt1) - ComponentMath.CalcDistance(spt, cpt1)) < 2 Then
                    pos(0) = spt : pos(1) = cpt11 : pos(2) = cpt12 : spt = pos(2)
                Else
                    pos(0) = spt : pos(1) = cpt12 : pos(2) = cpt11 : spt = pos(2)
                End If
                Return LayerObjectClass.ConstructGraphy(pos)
            End If
        Else
            Dim spt1 As PointDouble, cpt1 As PointDouble
            spt1 = spt : cpt1 = New PointDouble
            ' Different entities: find where the two edges meet once each is extended by its own
            ' length.
            cpt1 = LayerObjectClass.GetTowGraphyIntOutPt(obj1, length1, obj2, length2, Nothing)
            '获得一个内插点
            Dim Pos() As PointDouble = Nothing
            ' No meeting point: GetPs supplies two linking points, and the piece gets three points
            ' whose middle pair is ordered by IsS.
            If ComponentMath.IsPtDblNothing(cpt1) Then
                '计算连接点之间的点
                Dim spts() As PointDouble = Nothing
                LayerObjectClass.GetPs(obj1, length1, obj2, length2, spts)
                '不相交
                ReDim Pos(2)
                If IsS Then
                    Pos(0) = spt1 : Pos(1) = spts(0) : Pos(2) = spts(1)
                    spt = Pos(2)
                Else
                    Pos(0) = spt1 : Pos(1) = spts(1) : Pos(2) = spts(0)
                    spt = Pos(2)
                End If
            Else
                ' With a meeting point the piece runs only from spt to that point, and spt moves
                ' there.
                ReDim Pos(1)
                Pos(0) = spt1 : Pos(1) = cpt1
                spt = Pos(1)
            End If
            '只保留一段
            If IsS Then
                If TypeOf obj1 Is PolyLineBlock Then
                    nobj = LayerObjectClass.ConstructGraphy(Pos)
                Else
                    Dim cpy As PointDouble = ComponentMath.GetOriginPtByMbr(obj1.DblMbr)
                    Dim rd As Double = ComponentMath.CalcDistance(spt1, cpy)
                    Dim ds As Double = 0, de As Double = 0
                    LayerObjectClass.GetBegEndPtAngle(spt1, Pos(1), DirectCast(obj1, ArcBlock), ds, de)
                    nobj = LayerObjectClass.ConstructGraphy(cpy, rd, ds, de)
                End If
            Else
                If TypeOf obj2 Is PolyLineBlock Then
                    nobj = LayerObjectClass.ConstructGraphy(Pos)
                Else
                    Dim cpy As PointDouble = ComponentMath.GetOriginPtByMbr(obj2.DblMbr)
                    Dim rd As Double = ComponentMath.CalcDistance(spt1, cpy)
                    Dim ds As Double = ComponentMath.GetLineAngle(spt1, cpy), de As Double = ComponentMath.GetLineAngle(cpt1, cpy)
                    '2019-09-19，须注意顺序
                    LayerObjectClass.GetBegEndPtAngle(spt1, Pos(1), DirectCast(obj2, ArcBlock), ds, de)
                    nobj = LayerObjectClass.ConstructGraphy(cpy, rd, ds, de)
                End If
            End If
            Return nobj
        End If
    End Function

    ''' <summary>
    ''' Resets the shared point list, point collection and index before a new calculation.
    ''' LinkPsAngle, BackPs and ReBackPs are set to Nothing, not to empty collections, so code using
    ''' them must create them first.
    ''' </summary>
    Private Sub InitParam()
        AllPs = New ArrayList
        DataPsCol = New Collection
        LinkPsAngle = Nothing
        BackPs = Nothing
        ReBackPs = Nothing
        MaxIndex = 0
    End Sub


End Class
