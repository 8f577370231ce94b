' Finds closed regions in a network of line and arc pieces and builds offset outlines around them.
' SetData turns each BlockInfo into a DataNew edge and merges endpoints that IsSamePoint treats as
' equal into AllPs. It also lists, for each point, the edge ends that meet there with their
' angles, in LinkPsAngle. GetAllClose, GetMaxCloseArea and GetCloseAreaByPt walk that graph,
' turning at each junction to the neighbour with the smallest angle in one rotational sense, and
' keep the closed walks in BackPs and ReBackPs. UnionPsToUnion turns a walk into an ordered
' UnionBlock, while TransformIntOutClose and GetBoardIntOutClose offset each loop by half the
' piece widths and, through FilterYGX, rerun a fresh finder to keep one region. Left and Right
' flags on each DataNew mark which side of an edge has been walked, so SetData must run first and
' ReSetData must clear the flags before a walk is repeated.
Imports CadLib
Imports GraphicsMathLib.LayerObjectClass
Imports GraphicsMathLib.ComponentMath

''' <summary>
''' Each instance keeps graph state between calls (points, edges, flags, found loops), so queries on
''' one instance depend on what earlier calls left behind; FilterYGX creates a separate instance for
''' its own search so the caller's graph is not disturbed.
''' </summary>
Public Class CloseClassNew

    '目前找闭合是所有线的端点，所有弧的端点
    '所有点的设置 Tkey 类型 index 连接的弧是由用户数组组成，包括弧的起点和弧相连的角度
    Private AllPs As ArrayList
    ''' <summary>
    ''' One DataNew per accepted piece, in the order SetData adds them; each DataNew.index is its
    ''' position here plus one, so every lookup reads DataPs(index - 1), and flag changes are stored
    ''' back into this list so later reads see them.
    ''' </summary>
    Private DataPs As ArrayList
    ''' <summary>
    ''' Indexed like AllPs: entry k is a Collection of the UserPointNew ends that sit on point k,
    ''' each carrying its element index, Tkey, object and angle; an entry holding a single end marks
    ''' a dead end for IsFindNextPt.
    ''' </summary>
    Private LinkPsAngle() As Collection '记录每个点连接的线或者弧的起止点,还有相应的角度
    '相应的实体保存到某一个图层
    Private BackPs() As Collection, ReBackPs() As Collection
    ''' <summary>
    ''' Keys of the pieces to use, in the order SetData adds them as edges; GetObjsByfid scans the
    ''' same list to find the piece end nearest a picked point.
    ''' </summary>
    Dim Tkeylist As List(Of Integer)
    ''' <summary>
    ''' Piece data by key: object, width and type. Half the width, plus any extension, gives the
    ''' offset distance in the outline builders, and the type filters the chain walks; every key
    ''' read from a walk record must be present here or the lookup throws.
    ''' </summary>
    Dim BlockInfoDic As Dictionary(Of Integer, BlockInfo)

    ''' <summary>
    ''' All collections start as Nothing. GetAllClose and ReSetData tolerate a Nothing DataPs, but
    ''' the other walk methods read DataPs.Count directly, so SetData has to be called before them.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        AllPs = Nothing
        DataPs = Nothing
        LinkPsAngle = Nothing
        BackPs = Nothing
        ReBackPs = Nothing

    End Sub

    '2015.10.7 找面域并绘制积木 重写关于抹口的设置
    '抹口的做法是 自身抹口 和 两边抹口平分
    '先唯 图层对象设置唯一码 
    '高度属性 不再使用改参数 改成 主次
    ' Functions:是否相交、平分角线、获取线的交点、交点组、弧与线段的交点
    Public Function IsPtInArea(ByVal unionObj As CadLib.GraphicsBlock, ByVal graphy1 As GraphicsBlock, ByVal len1 As Double, ByVal graphy2 As GraphicsBlock, ByVal len2 As Double) As Boolean
        ' Probes the corner where graphy1 offset by len1 meets graphy2 offset by len2. When
        ' GetTowGraphyIntOutPt finds no such point, the first point GetPs returns is probed
        ' instead, and a probe lying inside unionObj makes the result True.
        Dim pt As PointDouble
        pt = GetTowGraphyIntOutPt(graphy1, len1, graphy2, len2, Nothing)
        If IsPtDblNothing(pt) = True Then
            Dim pts() As PointDouble = Nothing
            GetPs(graphy1, len1, graphy2, len2, pts)
            pt = pts(0)
        End If
        If IsVisible(unionObj, pt) = True Then Return True

        pt = GetTowGraphyIntOutPt(graphy2, len2, graphy1, len1, Nothing)
        If IsPtDblNothing(pt) = True Then
            Dim pts() As PointDouble = Nothing
            GetPs(graphy2, len2, graphy1, len1, pts)
            pt = pts(0)
        End If
        If IsVisible(unionObj, pt) = True Then Return False

        Return False
    End Function

    ''' <summary>
    ''' Uses a fixed offset of 10 for both neighbours and tests consecutive pieces of the union
    ''' built from Objs, whose data collection is indexed from 1; the first pair whose offset corner
    ''' lies inside the union returns True. GetBoardIntOutClose uses the answer to choose the side
    ''' the outline is offset to.
    ''' </summary>
    Public Function IsInt(ByVal Objs() As GraphicsBlock) As Boolean
        Dim Union As UnionBlock = ConstructGraphy(Objs)
        Dim len1 As Integer = 10
        Dim len2 As Integer = 10
        For i As Integer = 1 To Union.data.Count - 2
            Dim graphy1 As GraphicsBlock = Union.data(i)
            Dim graphy2 As GraphicsBlock = Union.data(i + 1)
            If IsPtInArea(Union, graphy1, len1, graphy2, len2) = True Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Same test over a walk: a record from the second on holds the piece that ends at its point,
    ''' so each such piece is paired with the next record's piece, and UnionPsToUnion supplies the
    ''' region to probe. TransformIntOutClose uses this result, possibly inverted, as its IsS.
    ''' </summary>
    Public Function IsInt(ByVal ps As Collection) As Boolean
        Dim Union As GraphicsBlock = Nothing
        UnionPsToUnion(ps, Union)
        Dim len1 As Integer = 10
        Dim len2 As Integer = 10
        For i As Integer = 2 To ps.Count - 1
            Dim obj1 As GraphicsBlock = CType(ps(i), UserPointNew).Obj
            Dim obj2 As GraphicsBlock = CType(ps(i + 1), UserPointNew).Obj
            If IsPtInArea(Union, obj1, len1, obj2, len2) = True Then Return True
        Next
        Return False
    End Function


    ''' <summary>
    ''' Probes 5 units from pt2 along GetLineAngle(pt1, pt2) turned by half of the angle
    ''' GetTowLinesAngle gives for pt1 and pt3 at pt2, that is along the corner's bisector, and
    ''' reports whether the probe lies inside union.
    ''' </summary>
    Public Function IsPtInArea(ByVal union As CadLib.GraphicsBlock, ByVal pt1 As CadLib.PointDouble, ByVal pt2 As CadLib.PointDouble, ByVal pt3 As CadLib.PointDouble) As Boolean
        '先求连接线的夹角 然后看平分角线 是否落在闭合区域内
        '平分角线的求法 做一条辅助线 求出夹角 在利用已知角度的终边求出平分线 并且已求出的平分线
        '作为线段  其他线段作为另一条 求角度的平分线
        '开始一条线 弯头方向
        Dim CountAnlge As Boolean = False
        Dim Cangle As Double = 0
        Dim maxpt As CadLib.PointDouble
        maxpt = New CadLib.PointDouble
        ' CountAnlge is fixed False just above, so only the second branch runs and the bisector is
        ' always measured from the pt1 to pt2 direction.
        If CountAnlge Then
            '处理线头转角
            Dim BackAngle As Double = GetLineAngle(pt3, pt2)
            Cangle = GetTowLinesAngle(pt3, pt1, pt2)
            BackAngle += Cangle / 2
            maxpt = GetExtendPt(pt2, BackAngle, 5)
        Else
            '处理线尾转角
            Dim BackAngle As Double = GetLineAngle(pt1, pt2)
            Cangle = GetTowLinesAngle(pt1, pt3, pt2)
            BackAngle += Cangle / 2
            maxpt = GetExtendPt(pt2, BackAngle, 5)
        End If
        If IsVisible(union, maxpt) = True Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Reads values 1 to 6 of ps as the x and y of three points in order, first point from 1 and 2,
    ''' second from 3 and 4, third from 5 and 6; ps must hold at least six values convertible to
    ''' Double.
    ''' </summary>
    Public Function IsInt2(ByVal ps As Collection, ByVal Union As UnionBlock) As Boolean
        '最后一条线段带三个点的函数
        Dim pt1 As CadLib.PointDouble = New CadLib.PointDouble(ps(1), ps(2))
        Dim pt2 As CadLib.PointDouble = New CadLib.PointDouble(ps(3), ps(4))
        Dim pt3 As CadLib.PointDouble = New CadLib.PointDouble(ps(5), ps(6))
        Return IsPtInArea(Union, pt1, pt2, pt3)
    End Function


    ''' <summary>
    ''' Takes the first three points UnionTransOrderPs yields for the union and tests that corner
    ''' with IsPtInArea; fewer than three points would fail the indexing.
    ''' </summary>
    Public Function IsInt2(ByVal Union As UnionBlock) As Boolean
        Dim pts() As PointDouble = Nothing
        UnionTransOrderPs(Union, pts)
        Dim pt1 As CadLib.PointDouble = pts(0)
        Dim pt2 As CadLib.PointDouble = pts(1)
        Dim pt3 As CadLib.PointDouble = pts(2)
        Return IsPtInArea(Union, pt1, pt2, pt3)
    End Function

    '获取相交或者相交的动态图元
    Private Function GetIntOutGraphy(ByRef spt As CadLib.PointDouble, _
                                     ByVal obj1 As CadLib.GraphicsBlock, _
                                     ByVal length1 As Double, _
                                     ByVal obj2 As CadLib.GraphicsBlock, _
                                     ByVal length2 As Double, _
                                     ByVal IsS As Boolean, _
                                     ByVal cpt As CadLib.PointDouble) As CadLib.GraphicsBlock
        ' Builds the offset piece for one corner of a loop. spt is the running start point: each
        ' branch ends by moving it to the last point of the piece it returns, so successive calls
        ' chain into a continuous outline. cpt is the loop point shared by the two pieces. When
        ' obj1 and obj2 are the same graphic, the walk turned back at a dead end, so a cap across
        ' the piece's end is built instead of a corner.
        Dim rtnObj As GraphicsBlock = Nothing
        '根据连接生成图像图元
        If LayerObjectClass.IsSameGraphy(obj1, obj2) = True Then
            '同一个图形,弧相交时候,生成两段弧,线相交时候生成俩条线段
            If TypeOf obj1 Is PolyLineBlock Then '直线
                ' Line cap: pt2 becomes the end at cpt and pt1 the far end, whatever order the
                ' polyline stores them in, so the cap is built at the dead end.
                Dim p1 As PointDouble = CType(obj1, PolyLineBlock).ps(0)
                Dim p2 As PointDouble = CType(obj1, PolyLineBlock).ps(1)
                Dim pt1 As PointDouble = New PointDouble
                Dim pt2 As PointDouble = New PointDouble
                If ComponentMath.IsSamePoint(p1, cpt) = True Then
                    pt1 = p2
                    pt2 = p1
                Else
                    pt1 = p1
                    pt2 = p2
                End If
                ' p1 and p2 lie length1 either side of pt2 on the perpendicular to the piece,
                ' giving the two corners of the cap.
                Dim a1 As Double = GetLineAngle(pt1, pt2) + 90 '垂线角度
                p1 = GetExtendPt(pt2, a1, length1)
                p2 = GetExtendPt(pt2, a1, -length1)
                Dim pts(2) As PointDouble
                ' Whichever cap point lies straight ahead of spt in the pt1 to pt2 direction is
                ' visited first, then the other. When spt already equals p1, the test is made
                ' against p2 instead. In every case the three-point path is spt, near cap point,
                ' far cap point, and spt ends on the far one.
                If IsSamePoint(spt, p1) = False Then
                    If LayerObjectClass.IsSameAngle(GetLineAngle(pt1, pt2), GetLineAngle(spt, p1)) = True Then
                        pts(0) = spt
                        pts(1) = p1
                        pts(2) = p2
                        spt = pts(2)
                    Else
                        pts(0) = spt
                        pts(1) = p2
                        pts(2) = p1
                        spt = pts(2)
                    End If
                Else
                    If LayerObjectClass.IsSameAngle(GetLineAngle(pt1, pt2), GetLineAngle(spt, p2)) = True Then
                        pts(0) = spt
                        pts(1) = p2
                        pts(2) = p1
                        spt = pts(2)
                    Else
                        pts(0) = spt
                        pts(1) = p1
                        pts(2) = p2
                        spt = pts(2)
                    End If
                End If
                Return LayerObjectClass.ConstructGraphy(pts)
            Else '弧
                ' Arc cap: the arc's ends are found at 360 minus EndAng and 360 minus StartAng,
                ' the same converted angles SetData uses, and the end matching cpt becomes pt2.
                Dim pt0 As CadLib.PointDouble = GetOriginPtByMbr(obj1.DblMbr)
                Dim r0 As Double = GetRadiusByMbr(obj1.DblMbr)
                Dim sAng As Double = 360 - CType(obj1, ArcBlock).EndAng
                Dim eAng As Double = 360 - CType(obj1, ArcBlock).StartAng
                Dim p1 As CadLib.PointDouble = GetExtendPt(pt0, sAng, r0)
                Dim p2 As CadLib.PointDouble = GetExtendPt(pt0, eAng, r0)
                Dim pt1 As New CadLib.PointDouble
                Dim pt2 As New CadLib.PointDouble
                If IsSamePoint(p1, cpt) = True Then
                    pt1 = p2
                    pt2 = p1
                Else
                    pt1 = p1
                    pt2 = p2
                End If
                ' For an arc, the cap is perpendicular to the chord from pt1 to pt2, not to the
                ' arc's tangent at the end.
                Dim a1 As Double = GetLineAngle(pt1, pt2) + 90  '垂线角度
                p1 = GetExtendPt(pt2, a1, length1)
                p2 = GetExtendPt(pt2, a1, -length1)
                Dim pts(2) As CadLib.PointDouble
                ' The cap point whose distance from the centre is within 2 of spt's distance is
                ' treated as spt's side and visited first, so the outline crosses the cap from the
                ' side it arrived on.
                If Math.Abs(CalcDistance(p1, pt0) - CalcDistance(spt, pt0)) < 2 Then
                    pts(0) = spt
                    pts(1) = p1
                    pts(2) = p2
                    spt = pts(2)
                Else
                    pts(0) = spt
                    pts(1) = p2
                    pts(2) = p1
                    spt = pts(2)
                End If
                Return LayerObjectClass.ConstructGraphy(pts)
            End If
        Else
            ' Different pieces: the corner is where the two offsets meet. When no meeting point is
            ' found, GetPs supplies two points and the corner becomes a three-point path from spt,
            ' its middle and last points ordered by IsS, so ps(0) comes first when IsS is True and
            ' ps(1) otherwise.
            Dim iPt1 As PointDouble = spt
            Dim pt As CadLib.PointDouble = New CadLib.PointDouble
            pt = LayerObjectClass.GetTowGraphyIntOutPt(obj1, length1, obj2, length2, Nothing)
            Dim ps1() As PointDouble = Nothing
            If IsPtDblNothing(pt) = True Then
                Dim ps() As PointDouble = Nothing
                LayerObjectClass.GetPs(obj1, length1, obj2, length2, ps)
                ReDim ps1(2)
                If IsS = True Then
                    ps1(0) = iPt1
                    ps1(1) = ps(0)
                    ps1(2) = ps(1)
                    spt = ps1(2)
                Else
                    ps1(0) = iPt1
                    ps1(1) = ps(1)
                    ps1(2) = ps(0)
                    spt = ps1(2)
                End If
            Else
                ' A single meeting point gives a two-point path, spt to the corner, and spt moves
                ' to the corner.
                ReDim ps1(1)
                ps1(0) = iPt1
                ps1(1) = pt
                spt = ps1(1)
            End If
            '以下绘制密封对象
            If IsS = True Then
                If TypeOf obj1 Is PolyLineBlock Then
                    rtnObj = LayerObjectClass.ConstructGraphy(ps1)
                Else
                    ' For an arc, the radius is the distance from the centre to the path start, so
                    ' the new arc passes through spt. GetBegEndPtAngle fills the angles from
                    ' ps1(0) to ps1(1), and a three-point path adds a straight line from ps1(1) to
                    ' ps1(2), both returned together in a UnionBlock.
                    Dim pt0 As CadLib.PointDouble = GetOriginPtByMbr(obj1.DblMbr)
                    Dim arcr As Double = CalcDistance(ps1(0), pt0)
                    Dim sAng As Double = 0
                    Dim eAng As Double = 0
                    '求小于360 所包含的角度
                    GetBegEndPtAngle(ps1(0), ps1(1), CType(obj1, ArcBlock), sAng, eAng)
                    If ps1 IsNot Nothing AndAlso ps1.Length = 3 Then
                        Dim Objs(1) As CadLib.GraphicsBlock
                        Objs(0) = LayerObjectClass.ConstructGraphy(pt0, arcr, sAng, eAng)
                        Objs(1) = LayerObjectClass.ConstructGraphy(ps1(1), ps1(2))
                        rtnObj = LayerObjectClass.ConstructGraphy(Objs)
                    Else
                        rtnObj = LayerObjectClass.ConstructGraphy(pt0, arcr, sAng, eAng)
                    End If

                End If
            Else
                If TypeOf obj2 Is PolyLineBlock Then
                    rtnObj = LayerObjectClass.ConstructGraphy(ps1)

                Else
                    If ps1 IsNot Nothing AndAlso ps1.Length = 3 Then
                        Dim pt0 As CadLib.PointDouble = GetOriginPtByMbr(obj2.DblMbr)
                        Dim arcr As Double = CalcDistance(ps1(0), pt0)
                        Dim sAng As Double = 0
                        Dim eAng As Double = 0
                        GetBegEndPtAngle(ps1(0), ps1(1), CType(obj2, ArcBlock), sAng, eAng)
                        Dim Objs(1) As CadLib.GraphicsBlock
                        Objs(0) = LayerObjectClass.ConstructGraphy(pt0, arcr, sAng, eAng)
                        Objs(1) = LayerObjectClass.ConstructGraphy(ps1(1), ps1(2))
                        rtnObj = LayerObjectClass.ConstructGraphy(Objs)
                    Else
                        ' Two-point path along an arc: an arc on the same centre through spt and
                        ' the corner, its angles set by GetBegEndPtAngle from those two points.
                        Dim pt0 As CadLib.PointDouble = GetOriginPtByMbr(obj2.DblMbr)
                        Dim arcr As Double = CalcDistance(iPt1, pt0)
                        Dim sAng As Double = GetLineAngle(iPt1, pt0)
                        Dim eAng As Double = GetLineAngle(pt, pt0)
                        GetBegEndPtAngle(iPt1, pt, CType(obj2, ArcBlock), sAng, eAng)
                        rtnObj = LayerObjectClass.ConstructGraphy(pt0, arcr, sAng, eAng)
                    End If
                End If
            End If
            Return rtnObj
        End If
    End Function
    Private Function GetsPt(ByVal Ps As Collection, ByVal RePs As Collection, ByVal IsS As Boolean) As CadLib.PointDouble
        ' Start point with no extra extension, the same as GetsPt1 with extenLen 0.
        Return GetsPt1(Ps, RePs, IsS, 0)
    End Function
    '高度被延伸到extenLen两边各extenLen
    Private Function GetsPt1(ByVal Ps As Collection, ByVal RePs As Collection, ByVal IsS As Boolean, ByVal extenLen As Double) As CadLib.PointDouble
        ' Picks where the offset outline starts: the corner between the walk's closing piece and
        ' its first piece, each offset by half its width plus extenLen. When both objects exist,
        ' GetTwoGraphyByUserPointCollection replaces all four values with those from the last and
        ' first records of RePs, and GetStartPointBySides then computes the corner.
        Dim obj1 As GraphicsBlock = CType(Ps(Ps.Count), UserPointNew).Obj '生成多段线
        Dim obj2 As GraphicsBlock = CType(RePs(1), UserPointNew).Obj
        Dim len1 As Double = BlockInfoDic(CType(Ps(Ps.Count), UserPointNew).Tkey).width / 2 + extenLen
        Dim len2 As Double = BlockInfoDic(CType(Ps(1), UserPointNew).Tkey).width / 2 + extenLen
        If obj1 IsNot Nothing AndAlso obj2 IsNot Nothing Then
            GetTwoGraphyByUserPointCollection(RePs, extenLen, len1, len2, obj1, obj2)
        End If
        Dim rtnPt As CadLib.PointDouble = New CadLib.PointDouble
        rtnPt = GetStartPointBySides(IsS, obj1, len1, obj2, len2)
        Return rtnPt
    End Function
    '处理相交情况获取起点
    Private Function GetsPt1(ByVal Objs() As GraphicsBlock, ByVal widths() As Integer, ByVal IsS As Boolean) As CadLib.PointDouble
        ' Array form used by GetBoardIntOutClose: the corner between the last and first objects,
        ' each offset by half its width, which is also the corner the last loop step of that
        ' method builds.
        Dim rtnPt As CadLib.PointDouble = New CadLib.PointDouble
        Dim rec As GraphyRec = New GraphyRec
        Dim obj1 As GraphicsBlock
        Dim obj2 As GraphicsBlock
        Dim len1 As Double = 0
        Dim len2 As Double = 0
        obj1 = Objs(Objs.Length - 1)
        len1 = widths(widths.Length - 1) / 2
        obj2 = Objs(0)
        len2 = widths(0) / 2
        rtnPt = GetStartPointBySides(IsS, obj1, len1, obj2, len2)
        Return rtnPt
    End Function
    ''' <summary>
    ''' Fills both graphics and offsets from the closing pair of RePs: graphy1 and len1 from the
    ''' last record, graphy2 and len2 from the first, each offset being half the width plus
    ''' extenLen. A key missing from BlockInfoDic throws.
    ''' </summary>
    Private Sub GetTwoGraphyByUserPointCollection(ByVal RePs As Collection, ByVal extenLen As Double, ByRef len1 As Double, ByRef len2 As Double, ByRef graphy1 As GraphicsBlock, ByRef graphy2 As GraphicsBlock)
        graphy1 = CType(RePs(RePs.Count), UserPointNew).Obj '生成多段线
        graphy2 = CType(RePs(1), UserPointNew).Obj
        len1 = BlockInfoDic(CType(RePs(RePs.Count), UserPointNew).Tkey).width / 2 + extenLen
        len2 = BlockInfoDic(CType(RePs(1), UserPointNew).Tkey).width / 2 + extenLen
    End Sub
    ''' <summary>
    ''' With IsInAreaGraphy True the offsets are intersected in the order graphy1, graphy2 and the
    ''' fallback is the second GetPs point; with False the order is swapped and the fallback is the
    ''' first point, matching the order GetIntOutGraphy writes its fallback points for the same
    ''' flag.
    ''' </summary>
    Private Function GetStartPointBySides(ByVal IsInAreaGraphy As Boolean, ByVal graphy1 As GraphicsBlock, ByVal len1 As Double, ByVal graphy2 As GraphicsBlock, ByVal len2 As Double) As PointDouble
        Dim rtnPt As CadLib.PointDouble = New CadLib.PointDouble
        If IsInAreaGraphy = True Then
            rtnPt = LayerObjectClass.GetTowGraphyIntOutPt(graphy1, len1, graphy2, len2, Nothing)
            If IsPtDblNothing(rtnPt) = True Then
                Dim pts() As PointDouble = Nothing
                LayerObjectClass.GetPs(graphy1, len1, graphy2, len2, pts)
                rtnPt = pts(1)
            End If
        Else
            rtnPt = LayerObjectClass.GetTowGraphyIntOutPt(graphy2, len2, graphy1, len1, Nothing)
            If IsPtDblNothing(rtnPt) = True Then
                Dim pts() As PointDouble = Nothing
                LayerObjectClass.GetPs(graphy2, len2, graphy1, len1, pts)
                rtnPt = pts(0)
            End If
        End If

        Return rtnPt
    End Function
    ''' <summary>
    ''' Handles a three-record walk from TransformIntOutClose: records 2 and 3 hold its two pieces.
    ''' Two arcs go to TwoArcInOut and any other mix to LineArcInOut; if either piece is Nothing
    ''' nothing is added. Ps is not read.
    ''' </summary>
    Private Sub GetLineArcIntOut(ByVal Ps As Collection, ByVal RePs As Collection, ByRef tempsObjs As Collection, ByVal Intflag As Boolean, ByVal extendLen As Double)
        Dim Obj1 As CadLib.GraphicsBlock = CType(RePs(2), UserPointNew).Obj
        Dim Obj2 As CadLib.GraphicsBlock = CType(RePs(3), UserPointNew).Obj
        If Obj1 Is Nothing OrElse Obj2 Is Nothing Then Return

        If TypeOf Obj1 Is ArcBlock AndAlso TypeOf Obj2 Is ArcBlock Then
            TwoArcInOut(RePs, Intflag, extendLen, tempsObjs)
        Else
            LineArcInOut(RePs, Intflag, extendLen, tempsObjs)
        End If
    End Sub
    '闭合情况下的 前后两个是弧
    Private Sub TwoArcInOut(ByVal Reps As Collection, ByVal intFlag As Boolean, ByVal extendLen As Double, ByRef tempsObjs As Collection)
        ' Offsets both arcs by half their width plus extendLen, inward to a smaller radius when
        ' intFlag and outward otherwise, and appends a closed record list to tempsObjs, creating
        ' the Collection when it is Nothing.
        If tempsObjs Is Nothing Then tempsObjs = New Collection
        Dim sPt As CadLib.PointDouble = New CadLib.PointDouble
        Dim sRadiu As Double
        Dim sSAng As Double
        Dim sEAng As Double, sWidth As Double = 0
        Dim sUserPt As UserPointNew
        Dim ePt As CadLib.PointDouble = New CadLib.PointDouble
        Dim eRadiu As Double
        Dim eSAng As Double
        Dim eEAng As Double, eWidth As Double = 0
        Dim eUserPt As UserPointNew
        Dim tempCol As Collection = New Collection
        sUserPt = CType(Reps(2), UserPointNew)
        eUserPt = CType(Reps(3), UserPointNew)
        Dim sArc As CadLib.ArcBlock = CType(sUserPt.Obj, CadLib.ArcBlock) '生成多段线
        sWidth = BlockInfoDic(sUserPt.Tkey).width / 2
        sWidth += extendLen
        sPt = GetOriginPtByMbr(sArc.DblMbr)
        sRadiu = GetRadiusByMbr(sArc.DblMbr)
        ' Angles are taken as 360 minus EndAng for the start and 360 minus StartAng for the end,
        ' as everywhere in this class; StartAng 30 and EndAng 120 give a start of 240 and an end
        ' of 330.
        sSAng = 360 - sArc.EndAng
        sEAng = 360 - sArc.StartAng

        Dim eArc As CadLib.ArcBlock = CType(eUserPt.Obj, CadLib.ArcBlock) '生成多段线
        eWidth = BlockInfoDic(eUserPt.Tkey).width / 2
        eWidth += extendLen
        ePt = GetOriginPtByMbr(eArc.DblMbr)
        eRadiu = GetRadiusByMbr(eArc.DblMbr)
        eSAng = 360 - eArc.EndAng
        eEAng = 360 - eArc.StartAng
        '计算半径 后要根据两个弧的大小 端点的角度等生成一个弧
        Dim TempSRadiu As Double
        Dim TempERadiu As Double
        Dim TempSArc As CadLib.ArcBlock
        Dim TempEArc As CadLib.ArcBlock
        ' For a hole the radii shrink by the offset, for an outline they grow; a width larger than
        ' the radius would give a negative radius on the inward side.
        If intFlag Then
            TempSRadiu = sRadiu - sWidth
            TempERadiu = eRadiu - eWidth
            TempSArc = LayerObjectClass.ConstructGraphy(sPt, TempSRadiu, sSAng, sEAng)
            TempEArc = LayerObjectClass.ConstructGraphy(ePt, TempERadiu, eSAng, eEAng)
        Else
            TempSRadiu = sRadiu + sWidth
            TempERadiu = eRadiu + eWidth
            TempSArc = LayerObjectClass.ConstructGraphy(sPt, TempSRadiu, sSAng, sEAng)
            TempEArc = LayerObjectClass.ConstructGraphy(ePt, TempERadiu, eSAng, eEAng)

        End If

        ' pt1 and pt2 are the offset first arc's start and end, pt3 and pt4 the offset second
        ' arc's start and end, all on the offset radii.
        Dim pt1, pt2, pt3, pt4 As CadLib.PointDouble
        pt1 = ComponentMath.GetExtendPt(sPt, sSAng, TempSRadiu)
        pt2 = ComponentMath.GetExtendPt(sPt, sEAng, TempSRadiu)
        pt3 = ComponentMath.GetExtendPt(ePt, eSAng, TempERadiu)
        pt4 = ComponentMath.GetExtendPt(ePt, eEAng, TempERadiu)
        ' When the offset ends pt1 and pt4 no longer meet, straight joins from pt1 to pt4 and from
        ' pt2 to pt3 close the gap and five records result, starting and ending on the first arc
        ' at pt2. Otherwise three records result: first arc, second arc, first arc again.
        If ComponentMath.IsSamePoint(pt1, pt4) = False Then
            Dim TempSLine As CadLib.GraphicsBlock
            Dim TempELine As CadLib.GraphicsBlock
            TempSLine = LayerObjectClass.ConstructGraphy(pt1, pt4)
            TempELine = LayerObjectClass.ConstructGraphy(pt2, pt3)
            Dim PsRrc As New UserPointNew
            PsRrc.Tkey = sUserPt.Tkey
            PsRrc.pt = pt2
            PsRrc.Obj = TempSArc

            Dim PsMid As New UserPointNew
            PsMid.Obj = TempSLine
            PsMid.pt = pt3

            Dim PsDes As New UserPointNew
            PsDes.Tkey = eUserPt.Tkey
            PsDes.pt = pt4
            PsDes.Obj = TempEArc

            Dim PsMid1 As New UserPointNew
            PsMid1.Obj = TempELine
            PsMid1.pt = pt1

            Dim PsDes2 As New UserPointNew
            PsDes2.Tkey = sUserPt.Tkey
            PsDes2.pt = pt2
            PsDes2.Obj = TempSArc

            tempsObjs.Add(PsRrc)
            tempsObjs.Add(PsMid)
            tempsObjs.Add(PsDes)

            tempsObjs.Add(PsMid1)
            tempsObjs.Add(PsDes2)
        Else
            Dim PsRrc As New UserPointNew
            PsRrc.Tkey = sUserPt.Tkey
            PsRrc.pt = pt2
            PsRrc.Obj = TempSArc

            Dim PsDes As New UserPointNew
            PsDes.Tkey = eUserPt.Tkey
            PsDes.pt = pt1
            PsDes.Obj = TempEArc

            Dim PsDes2 As New UserPointNew
            PsDes2.Tkey = sUserPt.Tkey
            PsDes2.pt = pt2
            PsDes2.Obj = TempSArc

            tempsObjs.Add(PsRrc)
            tempsObjs.Add(PsDes)

            tempsObjs.Add(PsDes2)
        End If
    End Sub

    ''' <summary>
    ''' 闭合情况下 第二个第三个是一个弧一个线段
    ''' </summary>
    ''' <param name="Reps"></param>
    ''' <param name="intFlag">是否是挖孔</param>
    ''' <param name="extendLen"></param>
    ''' <param name="tempsObjs"></param>
    ''' <remarks></remarks>
    Private Sub LineArcInOut(ByVal Reps As Collection, ByVal intFlag As Boolean, ByVal extendLen As Double, ByRef tempsObjs As Collection)
        ' Keys of records 2 and 3 must be in BlockInfoDic. Whichever of the two holds a
        ' PolyLineBlock becomes the line and the other is cast to ArcBlock; both offsets are half
        ' the width plus extendLen.
        Dim blockInfo1 As BlockInfo = BlockInfoDic(CType(Reps(2), UserPointNew).Tkey)
        Dim blockInfo2 As BlockInfo = BlockInfoDic(CType(Reps(3), UserPointNew).Tkey)
        '首先判断是线还弧段为了处理弧段抹平
        '1、弧段是直接进行平行复制 
        '2、线段是 设置焊口数据 延长所在两端 然后在相交
        Dim LineBlockInfo As BlockInfo = Nothing
        Dim pline As CadLib.PolyLineBlock = Nothing
        Dim lineWidth As Double = 0
        Dim LineUserPointNew As UserPointNew
        Dim arcBlockInfo As BlockInfo = Nothing
        Dim parc As CadLib.ArcBlock = Nothing
        Dim arcWidth As Double = 0
        Dim arcUserPointNew As UserPointNew
        If TypeOf (blockInfo1.obj) Is PolyLineBlock Then
            LineBlockInfo = blockInfo1
            pline = CType(blockInfo1.obj, PolyLineBlock)
            lineWidth = blockInfo1.width / 2 + extendLen
            LineUserPointNew = CType(Reps(2), UserPointNew)
            arcBlockInfo = blockInfo2
            parc = CType(blockInfo2.obj, ArcBlock)
            arcWidth = blockInfo2.width / 2 + extendLen
            arcUserPointNew = CType(Reps(3), UserPointNew)
        Else
            LineBlockInfo = blockInfo2
            pline = CType(blockInfo2.obj, PolyLineBlock)
            lineWidth = blockInfo2.width / 2 + extendLen
            LineUserPointNew = CType(Reps(3), UserPointNew)
            arcBlockInfo = blockInfo1
            parc = CType(blockInfo1.obj, ArcBlock)
            arcWidth = blockInfo1.width / 2 + extendLen
            arcUserPointNew = CType(Reps(2), UserPointNew)
        End If
        ' tempsObjs is always replaced here, unlike TwoArcInOut, which appends to an existing
        ' Collection.
        tempsObjs = New Collection
        If intFlag Then
            '腰线内缩
            Dim tempSPts() As CadLib.PointDouble = Nothing
            Dim tempEPts() As CadLib.PointDouble = Nothing
            Dim ltdSLine As Double
            Dim ltdELine As Double
            Dim linept, linept2 As CadLib.PointDouble
            Dim arcpt As CadLib.PointDouble
            Dim arcr As Double
            Dim arcsang As Double
            Dim arceang As Double
            linept = New CadLib.PointDouble
            linept2 = New CadLib.PointDouble
            pline.GetBegEndPoint(linept, linept2) '获取线的两个点
            arcpt = ComponentMath.GetOriginPtByMbr(parc.DblMbr)
            arcr = ComponentMath.GetRadiusByMbr(parc.DblMbr)
            arcsang = 360 - parc.EndAng
            arceang = 360 - parc.StartAng

            '用法：线段点 宽度 弧段点 半径 起止角 （原件与线段间距 弧段宽度/2即弧段与原件间距）
            GetLength1AndLength2(linept, linept2, lineWidth, arcpt, arcr, arcsang, arceang, -arcWidth, ltdSLine, ltdELine, tempSPts, tempEPts)
            ' With a positive line offset, the copy nearer the arc's midpoint is kept; a zero or
            ' negative offset reverses the choice. Example: ltdSLine 8 and ltdELine 12 keep
            ' tempSPts when lineWidth is positive and tempEPts otherwise.
            If lineWidth > 0 Then '修改为正宽度可调配
                If ltdSLine < ltdELine Then '线段比双弧段更宽
                    GetSuitLineAndArc(LineUserPointNew, arcUserPointNew, tempSPts, arcpt, arcr, arcsang, arceang, -arcWidth, tempsObjs)
                Else
                    GetSuitLineAndArc(LineUserPointNew, arcUserPointNew, tempEPts, arcpt, arcr, arcsang, arceang, -arcWidth, tempsObjs)
                End If
            Else '大于两边距离的情况
                If ltdSLine < ltdELine Then '线段比双弧段更宽
                    GetSuitLineAndArc(LineUserPointNew, arcUserPointNew, tempEPts, arcpt, arcr, arcsang, arceang, -arcWidth, tempsObjs)
                Else
                    GetSuitLineAndArc(LineUserPointNew, arcUserPointNew, tempSPts, arcpt, arcr, arcsang, arceang, -arcWidth, tempsObjs)
                End If
            End If
        Else
            Dim tempSPts() As CadLib.PointDouble = Nothing
            Dim tempEPts() As CadLib.PointDouble = Nothing
            Dim ltdSLine As Double
            Dim ltdELine As Double
            Dim linept, linept2 As CadLib.PointDouble
            Dim arcpt As CadLib.PointDouble
            Dim arcr As Double
            Dim arcsang As Double
            Dim arceang As Double
            linept = New CadLib.PointDouble
            linept2 = New CadLib.PointDouble
            pline.GetBegEndPoint(linept, linept2) '获取线的两个点
            arcpt = ComponentMath.GetOriginPtByMbr(parc.DblMbr)
            arcr = ComponentMath.GetRadiusByMbr(parc.DblMbr)
            arcsang = 360 - parc.EndAng
            arceang = 360 - parc.StartAng
            ' Outline case: the arc is offset outward and, with a positive line offset, the copy
            ' farther from the arc's midpoint is kept. Example: ltdSLine 12 against ltdELine 8
            ' keeps tempSPts, and the choice reverses when lineWidth is not positive.
            GetLength1AndLength2(linept, linept2, lineWidth, arcpt, arcr, arcsang, arceang, arcWidth, ltdSLine, ltdELine, tempSPts, tempEPts)
            If lineWidth > 0 Then '小于两边距离宽度的情况 平行对象中线  大于平行对象宽度的情况
                If ltdSLine > ltdELine Then '线段比双弧段更宽
                    GetSuitLineAndArc(LineUserPointNew, arcUserPointNew, tempSPts, arcpt, arcr, arcsang, arceang, arcWidth, tempsObjs)
                Else
                    GetSuitLineAndArc(LineUserPointNew, arcUserPointNew, tempEPts, arcpt, arcr, arcsang, arceang, arcWidth, tempsObjs)
                End If
            Else
                If ltdSLine > ltdELine Then '线段比双弧段更宽
                    GetSuitLineAndArc(LineUserPointNew, arcUserPointNew, tempEPts, arcpt, arcr, arcsang, arceang, arcWidth, tempsObjs)
                Else
                    GetSuitLineAndArc(LineUserPointNew, arcUserPointNew, tempSPts, arcpt, arcr, arcsang, arceang, arcWidth, tempsObjs)
                End If
            End If

        End If
    End Sub
    '该方法用于求出符合条件的线段弧段组
    Public Sub GetLength1AndLength2(ByVal linePt As CadLib.PointDouble, ByVal linePt2 As CadLib.PointDouble, ByVal lineDisTance As Double, _
                                    ByVal Orig As CadLib.PointDouble, ByVal radiu As Double, ByVal sAng As Double, ByVal eAng As Double, ByVal arcDistance As Double, _
                                    ByRef len1 As Double, ByRef len2 As Double, ByRef tempPs1() As CadLib.PointDouble, ByRef tempPs2() As CadLib.PointDouble)
        ' orgPt is the arc's midpoint, at the mean of sAng and eAng; sAng 30 and eAng 90 put it at
        ' 60 degrees. The line's end pair is moved by MoveByCross with +lineDisTance, and the pair
        ' tempPoint and tempPoint2, taken before that move, with -lineDisTance. Each moved line is
        ' intersected with the circle of radius radiu plus arcDistance over the arc's angles, and
        ' len1 and len2 are distances from orgPt to each moved line's midpoint.
        Dim orgPt As CadLib.PointDouble = New CadLib.PointDouble
        orgPt = ComponentMath.GetExtendPt(Orig, (sAng + eAng) / 2, radiu)
        Dim tempPoint As CadLib.PointDouble = linePt
        Dim tempPoint2 As CadLib.PointDouble = linePt2
        Call ComponentMath.MoveByCross(linePt, linePt2, lineDisTance)
        tempPs1 = Nothing
        Call ComponentMath.GetArcLineIntersectPt(linePt, linePt2, Orig, radiu + arcDistance, sAng, eAng, tempPs1)
        Dim lineMiddlePoint As New CadLib.PointDouble((linePt.X + linePt2.X) / 2.0, (linePt.Y + linePt2.Y) / 2.0)
        len1 = ComponentMath.CalcDistance(orgPt, lineMiddlePoint)
        Call ComponentMath.MoveByCross(tempPoint, tempPoint2, -lineDisTance)
        tempPs2 = Nothing
        Call ComponentMath.GetArcLineIntersectPt(tempPoint, tempPoint2, Orig, radiu + arcDistance, sAng, eAng, tempPs2)
        lineMiddlePoint = New CadLib.PointDouble((tempPoint.X + tempPoint2.X) / 2.0, (tempPoint.Y + tempPoint2.Y) / 2.0)
        len2 = ComponentMath.CalcDistance(orgPt, lineMiddlePoint)
    End Sub

    Private Sub GetSuitLineAndArc(ByVal lineUserPt As UserPointNew, ByVal arcUserPt As UserPointNew, _
                                  ByVal tempPs() As CadLib.PointDouble, _
                                  ByVal orig As CadLib.PointDouble, ByVal radiu As Double, ByVal sAng As Double, _
                                  ByVal eAng As Double, ByVal arcLen As Double, ByRef objs As Collection)
        ' Needs at least two points in tempPs. Adds three records: the line from tempPs(0) to
        ' tempPs(1) with its point at tempPs(0), an arc on radius radiu plus arcLen whose angles
        ' GetBegEndPtAngle sets to run between the two points, and the same line record again, so
        ' the list starts and ends on the line.
        Dim tempObj As UserPointNew = New UserPointNew
        tempObj.Tkey = lineUserPt.Tkey
        tempObj.pt = tempPs(0)
        ' The line record is added twice, first and last, so the three records describe a closed
        ' two-piece loop in the same shape the walks produce.
        tempObj.Obj = LayerObjectClass.ConstructGraphy(tempPs(0), tempPs(1))
        objs.Add(tempObj)
        Dim tempObj2 As UserPointNew = New UserPointNew
        tempObj2.Tkey = arcUserPt.Tkey
        tempObj2.pt = tempPs(1)
        Dim arc2 As CadLib.GraphicsBlock = LayerObjectClass.ConstructGraphy(orig, radiu + arcLen, sAng, eAng)
        LayerObjectClass.GetBegEndPtAngle(tempPs(0), tempPs(1), CType(arc2, ArcBlock), sAng, eAng)
        tempObj2.Obj = LayerObjectClass.ConstructGraphy(orig, radiu + arcLen, sAng, eAng)
        objs.Add(tempObj2)
        objs.Add(tempObj)
    End Sub

    '相交外移都是用集合来表示  一个连接点两端的数据集合
    Public Sub TransformIntOutClose(ByVal Ps As Collection, _
                                    ByVal RePs As Collection, _
                                    ByRef reObjs As Collection, ByVal Intflag As Boolean, ByVal extendLen As Double)
        ' Ps is the trimmed loop and RePs the walk with any spur. Fewer than two walk records
        ' produce nothing, and exactly three mean a two-piece loop, which GetLineArcIntOut handles
        ' on its own.
        If RePs.Count < 2 Then Return
        If RePs.Count = 3 Then '由闭合角度弯头引起的线段弧段断裂，然后平行线延长生成的
            GetLineArcIntOut(Ps, RePs, reObjs, Intflag, extendLen)
            Return
        End If
        ' IsS says whether the first offset corner lies inside the loop; for an outline (Intflag
        ' False) it is inverted, so IsS ends True exactly when IsInt(Ps) equals Intflag.
        Dim IsS As Boolean = IsInt(Ps)
        If Intflag = False Then
            If IsS = True Then
                IsS = False
            Else
                IsS = True
            End If
        End If
        ' pt is the outline's start corner; each GetIntOutGraphy call below moves it on, so the
        ' pieces chain from this point around the loop.
        Dim pt As PointDouble = GetsPt1(Ps, RePs, IsS, extendLen)
        Dim obj1 As GraphicsBlock = Nothing
        Dim obj2 As GraphicsBlock = Nothing
        Dim len1 As Double = 0
        Dim len2 As Double = 0
        Dim objDest As GraphicsBlock = Nothing
        Dim sPt As CadLib.PointDouble = New CadLib.PointDouble
        '保存引出原件的节点类型的集合
        Dim keyList As New System.Collections.Generic.List(Of Integer)
        '节点的原件
        Dim blockInfoList As System.Collections.Generic.List(Of BlockInfo) = New System.Collections.Generic.List(Of BlockInfo)
        '内扩不需要设置焊口的宽度,外扩考虑加焊口宽度
        For i As Integer = 2 To RePs.Count
            ' Each walk record from the second on is paired with the next, the last wrapping to
            ' the first, so a walk of n records yields n - 1 corners. Offsets are half the width
            ' plus extendLen on both pieces.
            Dim tmep As UserPointNew = CType(RePs(i), UserPointNew)
            sPt = tmep.pt
            Dim tempKey As Integer = tmep.Tkey
            Dim blockInfo1 = BlockInfoDic(tmep.Tkey)
            obj1 = blockInfo1.obj
            len1 = blockInfo1.width / 2
            len1 += extendLen
            If i = RePs.Count Then
                Dim tmep1 As UserPointNew = CType(RePs(1), UserPointNew)
                Dim blockInfo2 = BlockInfoDic(tmep1.Tkey)
                obj2 = blockInfo2.obj
                len2 = blockInfo2.width / 2
                len2 += extendLen
            Else
                Dim tmep2 As UserPointNew = CType(RePs(i + 1), UserPointNew)
                Dim blockInfo2 = BlockInfoDic(tmep2.Tkey)
                obj2 = blockInfo2.obj
                len2 = blockInfo2.width / 2
                len2 += extendLen
            End If
            ' Swapping the pair when IsS is False keeps the current piece as the one
            ' GetIntOutGraphy follows, while the corner is still computed against its neighbour.
            If IsS = True Then
                objDest = GetIntOutGraphy(pt, obj1, len1, obj2, len2, IsS, sPt)
            Else
                objDest = GetIntOutGraphy(pt, obj2, len2, obj1, len1, IsS, sPt)
            End If
            ' Results are split into single pieces: each polyline segment, and each member of a
            ' UnionBlock, becomes its own BlockInfo with the current piece's type and width, and
            ' its key list entry is the current piece's Tkey.
            If TypeOf (objDest) Is PolyLineBlock Then '直线
                Dim pp() As PointDouble = CType(objDest, PolyLineBlock).ps
                For j As Integer = 0 To pp.Length - 2
                    Dim b As BlockInfo = New BlockInfo
                    b.type = blockInfo1.type
                    b.width = blockInfo1.width
                    b.obj = LayerObjectClass.ConstructGraphy(pp(j), pp(j + 1))
                    blockInfoList.Add(b)
                    keyList.Add(tempKey)
                Next
            ElseIf TypeOf (objDest) Is UnionBlock Then
                If CType(objDest, UnionBlock).data IsNot Nothing AndAlso CType(objDest, UnionBlock).data.Count > 0 Then
                    Dim count As Integer = CType(objDest, UnionBlock).data.Count
                    For j As Integer = 1 To count
                        Dim b As BlockInfo = New BlockInfo
                        b.type = blockInfo1.type
                        b.width = blockInfo1.width
                        b.obj = CType(objDest, UnionBlock).data.Item(j)
                        blockInfoList.Add(b)
                        keyList.Add(tempKey)
                    Next
                End If
            Else
                Dim b As BlockInfo = New BlockInfo
                b.type = blockInfo1.type
                b.width = blockInfo1.width
                b.obj = objDest
                Dim p1, p2 As CadLib.PointDouble
                objDest.GetBegEndPoint(p1, p2)
                blockInfoList.Add(b)
                keyList.Add(tempKey)
            End If
        Next

        '现在改成 依赖有些必须使用外移获取点不能暴力获取所有的点
        '以下处理获得最终的面域
        FilterYGX(blockInfoList, keyList, reObjs)
    End Sub

    ''' <summary>
    ''' Offsets a closed ring of objects given in order, each by half its entry in widths, and
    ''' returns the outline as one UnionBlock whose pieces carry, as PatternCode, the idTypes entry
    ''' of the object they follow. Objs, idTypes and widths must have the same length. Unlike
    ''' TransformIntOutClose, IsS comes straight from IsInt with no inversion.
    ''' </summary>
    Public Sub GetBoardIntOutClose(ByVal Objs() As GraphicsBlock, ByVal idTypes() As Integer, ByVal widths() As Integer, ByRef reObj As GraphicsBlock)
        Dim IsS As Boolean = IsInt(Objs)
        Dim pt As PointDouble = GetsPt1(Objs, widths, IsS)
        Dim obj1, obj2 As GraphicsBlock
        Dim len1 As Double = 0
        Dim len2 As Double = 0
        Dim IndexId As Integer = 0
        Dim afterObj As GraphicsBlock = Nothing
        Dim ptGraphy As CadLib.PointDouble = New PointDouble
        Dim Union As New UnionBlock
        ' The last object pairs with the first, so a ring of n objects yields n corners.
        For i As Integer = 0 To Objs.Length - 1
            If i = Objs.Length - 1 Then
                obj1 = Objs(i)
                obj2 = Objs(0)
                len1 = widths(i) / 2
                len2 = widths(0) / 2
            Else
                obj1 = Objs(i)
                obj2 = Objs(i + 1)
                len1 = widths(i) / 2
                len2 = widths(i + 1) / 2
            End If
            Dim p1 As CadLib.PointDouble = New PointDouble
            Dim p2 As CadLib.PointDouble = New PointDouble
            obj1.GetBegEndPoint(p1, p2)
            Dim q1 As CadLib.PointDouble = New PointDouble
            Dim q2 As CadLib.PointDouble = New PointDouble
            obj2.GetBegEndPoint(q1, q2)
            ' ptGraphy is the end of obj1 shared with obj2: p1 when it matches either end of obj2,
            ' otherwise p2. It serves as cpt when the two objects are the same graphic.
            If IsSamePoint(p1, q1) = True OrElse IsSamePoint(p1, q2) = True Then
                ptGraphy = p1
            Else
                ptGraphy = p2
            End If
            If IsS = True Then
                afterObj = GetIntOutGraphy(pt, obj1, len1, obj2, len2, IsS, ptGraphy)
            Else
                afterObj = GetIntOutGraphy(pt, obj2, len2, obj1, len1, IsS, ptGraphy)
            End If
            ' Polylines are split into single segments and unions into their members, each tagged
            ' with the current object's idTypes entry before being added.
            If TypeOf (afterObj) Is PolyLineBlock Then '直线
                Dim pp() As PointDouble = CType(afterObj, PolyLineBlock).ps
                For j As Integer = 0 To pp.Length - 2
                    Dim l As CadLib.GraphicsBlock = LayerObjectClass.ConstructGraphy(pp(j), pp(j + 1))
                    l.PatternCode = idTypes(i)
                    Union.data.Add(l)
                Next
            ElseIf TypeOf (afterObj) Is UnionBlock Then
                If CType(afterObj, UnionBlock).data IsNot Nothing AndAlso CType(afterObj, UnionBlock).data.Count > 0 Then
                    Dim count As Integer = CType(afterObj, UnionBlock).data.Count
                    For j As Integer = 1 To count
                        Dim l As CadLib.GraphicsBlock = CType(afterObj, UnionBlock).data.Item(j)
                        l.PatternCode = idTypes(i)
                        Union.data.Add(l)
                    Next
                End If
            Else
                afterObj.PatternCode = idTypes(i)
                Union.data.Add(afterObj)
            End If
        Next
        reObj = Union
    End Sub

    '加入筛选闭合样式
    Private Sub FilterYGX(ByVal blocklist As System.Collections.Generic.List(Of BlockInfo), ByVal keyList As System.Collections.Generic.List(Of Integer), ByRef reObjs As Collection)
        ' A Nothing or empty list leaves reObjs unchanged. The offset pieces are loaded into a
        ' GraphicsBlockDataClass and searched by a separate CloseClassNew, so this instance's
        ' graph is not touched.
        If blocklist Is Nothing OrElse blocklist.Count = 0 Then Return
        reObjs = New Collection
        '计算数据
        Dim dataClass As New GraphicsBlockDataClass
        Dim Objs() As CadLib.GraphicsBlock = Nothing
        Dim arc As CadLib.GraphicsBlock = Nothing
        ReDim Objs(blocklist.Count - 1)
        For i As Integer = 0 To blocklist.Count - 1
            Dim b = blocklist(i)
            arc = b.obj
            Objs(i) = arc
            If arc Is Nothing Then Continue For '加入为空判断
            ' keyList(i) is passed with each piece so the new finder can map loop records back to
            ' piece types; entries with a Nothing object are skipped here but remain as Nothing in
            ' Objs.
            dataClass.DrawObj(arc, keyList(i))
        Next

        '后面准备获取闭合区
        Dim closeFinder As New CloseClassNew
        Dim AllClose() As Collection = Nothing
        closeFinder.SetData(dataClass.Tkeylist, dataClass.BlockInfoDic)
        ' GetAllClose finds the candidate loops among the offset pieces; when it finds none,
        ' reObjs stays the empty Collection created above.
        closeFinder.GetAllClose(AllClose)
        If AllClose Is Nothing Then Return
        '做筛选，选择最大的闭合区域
        Dim pos As Integer = 0
        Dim tempPs As Collection = Nothing
        Dim tempUnion As CadLib.UnionBlock = Nothing
        Dim tempPt As CadLib.PointDouble
        tempUnion = ConstructGraphy(Objs)
        ' The centre of the bounding rectangle of all offset pieces is the probe point: the first
        ' loop that contains it wins, and if none does, pos stays 0 and the first loop is used.
        tempPt = GetOriginPtByMbr(tempUnion.DblMbr)
        For i As Integer = 0 To AllClose.Length - 1
            tempUnion = Nothing
            UnionPsToUnion(AllClose(i), tempUnion)
            If IsVisible(tempUnion, tempPt) = False Then
                Continue For
            Else
                pos = i
                Exit For
            End If
        Next

        tempPs = AllClose(pos)
        '选择最大的面域的时候 处理为每个原件
        '面域的获得 直接获取UserpointNew的点即可
        reObjs = New Collection
        For i As Integer = 1 To tempPs.Count
            Dim PsFlag As UserPointNew = tempPs(i)
            ' Each record's Tkey, a key of dataClass.BlockInfoDic, is replaced by that entry's
            ' type, so the records handed back carry piece types rather than the finder's internal
            ' keys.
            PsFlag.Tkey = dataClass.BlockInfoDic(PsFlag.Tkey).type
            reObjs.Add(PsFlag)
        Next
    End Sub
    '初始化参数
    Private Sub InitParam()
        ' Fresh point and edge lists; the arrays become Nothing and grow again through ReDim
        ' Preserve as points and loops are added.
        AllPs = New ArrayList
        DataPs = New ArrayList
        LinkPsAngle = Nothing
        BackPs = Nothing
        ReBackPs = Nothing
    End Sub
    '清空所有信息,保留所有点
    Public Sub ClearData()
        '清空所有信息,保持原来的对象
        AllPs.Clear()
        ' Unlike InitParam, keeps the ArrayList objects and empties them; AllPs must already
        ' exist, which means SetData has run at least once.
        DataPs.Clear()
        LinkPsAngle = Nothing
        BackPs = Nothing
    End Sub
    Public Sub ReSetData()
        '重新设置是否处理过
        If DataPs Is Nothing Then Exit Sub
        ' Clears both side flags on every edge so later walks can pass each side again;
        ' GetCloseAreaByPt calls this after each query, and the cleared value is stored back into
        ' DataPs(i).
        For i As Integer = 0 To DataPs.Count - 1
            Dim tempData As DataNew = CType(DataPs.Item(i), DataNew)
            tempData.Left = False
            tempData.Right = False
            DataPs(i) = tempData
        Next

    End Sub
    ''' <summary>
    ''' Linear search using IsSamePoint's tolerance; returns the first match or -1, so a point
    ''' within tolerance of a known one maps to that known point.
    ''' </summary>
    Private Function AllPsIndexOf(ByVal AddPs As ArrayList, ByVal pt As CadLib.PointDouble) As Integer
        If AddPs.Count = 0 Then Return -1
        For i As Integer = 0 To AddPs.Count - 1
            Dim tempPt As CadLib.PointDouble = CType(AddPs.Item(i), CadLib.PointDouble)
            If IsSamePoint(tempPt, pt) = True Then
                Return i
            End If
        Next
        Return -1
    End Function
    '设置线数据
    Private Sub SetLineData(ByVal Tkey As Integer, ByVal pt1 As CadLib.PointDouble, ByVal pt2 As CadLib.PointDouble, ByVal type As Integer, ByVal width As Integer)
        ' Registers a line as a graph edge. Endpoints within IsSamePoint tolerance of a known
        ' point are snapped to it; new points are appended to AllPs while LinkPsAngle grows in
        ' step, keeping both indexed alike.
        Dim Pos1 As Integer = 0
        Dim Pos2 As Integer = 0
        Pos1 = AllPsIndexOf(AllPs, pt1)
        Pos2 = AllPsIndexOf(AllPs, pt2)
        If Pos1 = -1 Then
            ' AllPs.Add returns the new index, so LinkPsAngle gains exactly one slot, holding an
            ' empty Collection, for each new point.
            Pos1 = AllPs.Add(pt1)
            ReDim Preserve LinkPsAngle(Pos1)
            LinkPsAngle(Pos1) = New Collection
        Else
            pt1 = CType(AllPs.Item(Pos1), CadLib.PointDouble)
        End If
        If Pos2 = -1 Then
            Pos2 = AllPs.Add(pt2)
            ReDim Preserve LinkPsAngle(Pos2)
            LinkPsAngle(Pos2) = New Collection
        Else
            pt2 = CType(AllPs.Item(Pos2), CadLib.PointDouble)
        End If
        Dim tempData As DataNew = Nothing
        ' index is one-based: it is the position this DataNew takes in DataPs plus one.
        tempData.index = DataPs.Count + 1
        tempData.Tkey = Tkey
        tempData.Left = False
        tempData.Right = False
        tempData.type = type
        tempData.width = width
        Dim tempPs1 As UserPointNew = Nothing
        ' The pt1 end stores GetLineAngle(pt2, pt1) and the pt2 end GetLineAngle(pt1, pt2); the
        ' walkers compare these values at each junction to choose the next piece.
        tempPs1.Angle = GetLineAngle(pt2, pt1)
        tempPs1.Tkey = tempData.Tkey
        tempPs1.index = tempData.index
        tempPs1.Obj = LayerObjectClass.ConstructGraphy(pt1, pt2)
        tempPs1.pt = pt1
        tempData.pt1 = tempPs1

        Dim tempPs2 As UserPointNew = Nothing
        tempPs2.Angle = GetLineAngle(pt1, pt2)
        tempPs2.Tkey = tempData.Tkey
        tempPs2.index = tempData.index
        tempPs2.Obj = LayerObjectClass.ConstructGraphy(pt1, pt2)
        tempPs2.pt = pt2
        tempData.pt2 = tempPs2

        DataPs.Add(tempData)
        ' Each end is listed at its own point, so a point shared by k pieces ends up with k
        ' entries and one of them is always the way back.
        LinkPsAngle(Pos1).Add(tempPs1)
        LinkPsAngle(Pos2).Add(tempPs2)
    End Sub
    '设置弧线数据
    Private Sub SetArcData(ByVal Tkey As Integer, ByVal Orig As CadLib.PointDouble, ByVal r As Double, ByVal sAng As Double, _
                           ByVal eAng As Double, ByVal type As Integer, ByVal width As Integer)
        ' Arc ends are placed at sAng and eAng on radius r; these are the converted angles SetData
        ' passes, 360 minus EndAng and 360 minus StartAng.
        Dim pt1 As PointDouble = GetExtendPt(Orig, sAng, r)
        Dim pt2 As PointDouble = GetExtendPt(Orig, eAng, r)
        Dim Pos1 As Integer = 0
        Dim Pos2 As Integer = 0
        Pos1 = AllPsIndexOf(AllPs, pt1)
        Pos2 = AllPsIndexOf(AllPs, pt2)
        If Pos1 = -1 Then
            Pos1 = AllPs.Add(pt1)
            ReDim Preserve LinkPsAngle(Pos1)
            LinkPsAngle(Pos1) = New Collection
        Else
            pt1 = CType(AllPs.Item(Pos1), CadLib.PointDouble)
        End If
        If Pos2 = -1 Then
            Pos2 = AllPs.Add(pt2)
            ReDim Preserve LinkPsAngle(Pos2)
            LinkPsAngle(Pos2) = New Collection
        Else
            pt2 = CType(AllPs.Item(Pos2), CadLib.PointDouble)
        End If
        Dim tempData As DataNew = Nothing
        tempData.Tkey = Tkey
        tempData.index = DataPs.Count + 1
        tempData.Left = False
        tempData.Right = False
        tempData.type = type
        tempData.width = width
        Dim tempPs1 = New UserPointNew
        ' Arc ends use the tangent slope at that end, shifted by +0.5 at the start and -0.5 at the
        ' end, so the stored value is never within the walkers' 0.00001 equal-angle tolerance of a
        ' value exactly equal to that tangent slope.
        tempPs1.Angle = LayerObjectClass.GetTangentSlope(pt1, Orig, r, sAng, eAng, (sAng + eAng) / 2) + 0.5
        tempPs1.Tkey = tempData.Tkey
        tempPs1.index = tempData.index
        tempPs1.Obj = LayerObjectClass.ConstructGraphy(Orig, r, sAng, eAng)
        tempPs1.pt = pt1
        tempData.pt1 = tempPs1

        Dim tempPs2 As UserPointNew = Nothing
        tempPs2.Angle = LayerObjectClass.GetTangentSlope(pt2, Orig, r, sAng, eAng, (sAng + eAng) / 2) - 0.5
        tempPs2.Tkey = tempData.Tkey
        tempPs2.index = tempData.index
        tempPs2.Obj = LayerObjectClass.ConstructGraphy(Orig, r, sAng, eAng)
        tempPs2.pt = pt2
        tempData.pt2 = tempPs2

        DataPs.Add(tempData)
        LinkPsAngle(Pos1).Add(tempPs1)
        LinkPsAngle(Pos2).Add(tempPs2)
    End Sub

    ''' <summary>
    ''' Builds the graph: stores the list and dictionary, resets all state, then adds one edge for
    ''' each key that is present in BlockInfoDic with a non-Nothing object. A PolyLineBlock
    ''' contributes only its two end points; any other object is cast to ArcBlock.
    ''' </summary>
    Public Sub SetData(ByVal Tkeylist As List(Of Integer), ByVal BlockInfoDic As Dictionary(Of Integer, BlockInfo))
        Me.Tkeylist = Tkeylist
        Me.BlockInfoDic = BlockInfoDic
        '初始数据
        InitParam()
        '判断节点数据为空
        If Tkeylist Is Nothing OrElse Tkeylist.Count = 0 Then Return

        Dim obj As CadLib.GraphicsBlock = Nothing
        For i As Integer = 0 To Tkeylist.Count - 1
            Dim tempKey As Integer = Tkeylist(i)
            If BlockInfoDic.ContainsKey(tempKey) = False Then
                Continue For
            End If
            Dim tempInfo As BlockInfo = BlockInfoDic(tempKey)
            obj = tempInfo.obj
            If obj Is Nothing Then Continue For
            If TypeOf obj Is CadLib.PolyLineBlock Then
                Dim pt1 As CadLib.PointDouble = New CadLib.PointDouble
                Dim pt2 As CadLib.PointDouble = New CadLib.PointDouble
                obj.GetBegEndPoint(pt1, pt2) '获取线的两个点
                SetLineData(tempKey, pt1, pt2, tempInfo.type, tempInfo.width)
            Else
                Dim arc As CadLib.ArcBlock = New CadLib.ArcBlock
                Dim pt0 As CadLib.PointDouble = GetOriginPtByMbr(obj.DblMbr)
                Dim r0 As Double = GetRadiusByMbr(obj.DblMbr)
                ' Arc angles are converted to 360 minus EndAng and 360 minus StartAng before
                ' SetArcData; StartAng 30 and EndAng 120 give 240 to 330.
                Dim sAng As Double = 360 - CType(obj, CadLib.ArcBlock).EndAng
                Dim eAng As Double = 360 - CType(obj, CadLib.ArcBlock).StartAng
                Dim pt1, pt2 As CadLib.PointDouble
                obj.GetBegEndPoint(pt1, pt2)
                SetArcData(tempKey, pt0, r0, sAng, eAng, tempInfo.type, tempInfo.width)
            End If
        Next
    End Sub
    '删除相同的实体数据
    Private Sub DelSameObj()
        ' Keeps the first of any lines that IsSameLine matches, or arcs that IsSameArc matches, in
        ' dictionary key order, and removes the later duplicates' keys from BlockInfoDic. Keys
        ' already marked are not compared again.
        Dim ObjsList As List(Of Integer) = New List(Of Integer)

        If BlockInfoDic Is Nothing OrElse BlockInfoDic.Count = 0 Then Exit Sub
        Dim KeysList = BlockInfoDic.Keys.ToList()
        For i As Integer = 0 To KeysList.Count - 2
            Dim KeyTemp1 As Integer = KeysList.Item(i)
            If ObjsList.Contains(KeyTemp1) = False AndAlso BlockInfoDic.ContainsKey(KeyTemp1) = True Then
                Dim tempBlock = BlockInfoDic.Item(KeyTemp1)
                For j As Integer = i + 1 To KeysList.Count - 1
                    Dim KeyTemp2 As Integer = KeysList.Item(j)
                    If ObjsList.Contains(KeyTemp2) = False AndAlso BlockInfoDic.ContainsKey(KeyTemp2) = True Then
                        Dim tempBlock2 As BlockInfo = BlockInfoDic.Item(KeyTemp2)
                        If TypeOf tempBlock.obj Is PolyLineBlock AndAlso TypeOf tempBlock2.obj Is PolyLineBlock Then
                            Dim pt1, pt2, pt3, pt4 As PointDouble
                            tempBlock.obj.GetBegEndPoint(pt1, pt2)
                            tempBlock2.obj.GetBegEndPoint(pt3, pt4)
                            If IsSameLine(pt1, pt2, pt3, pt4) = True Then
                                ObjsList.Add(KeyTemp2)
                            End If
                        ElseIf TypeOf tempBlock.obj Is ArcBlock AndAlso TypeOf tempBlock2.obj Is ArcBlock Then
                            Dim cenPt1, cenPt2 As PointDouble
                            Dim r1, r2 As Double
                            Dim sAng1, sAng2, eAng1, eAng2 As Double
                            Dim arc1, arc2 As ArcBlock
                            arc1 = tempBlock.obj
                            arc2 = tempBlock2.obj
                            cenPt1 = GetOriginPtByMbr(arc1.DblMbr)
                            r1 = GetRadiusByMbr(arc1.DblMbr)
                            sAng1 = arc1.StartAng
                            eAng1 = arc1.EndAng
                            cenPt2 = GetOriginPtByMbr(arc2.DblMbr)
                            r2 = GetRadiusByMbr(arc2.DblMbr)
                            sAng2 = arc2.StartAng
                            eAng2 = arc2.EndAng
                            If IsSameArc(cenPt1, r1, sAng1, eAng1, cenPt2, r2, sAng2, eAng2) = True Then
                                ObjsList.Add(KeyTemp2)
                            End If
                        End If
                    End If
                Next
            End If
        Next

        ' Removal waits until the scan is over so that KeysList and the lookups inside the loop
        ' stay consistent.
        For Each tkey As Integer In ObjsList
            BlockInfoDic.Remove(tkey)
        Next
    End Sub

    '获取最大的面域的
    Public Sub GetMaxCloseArea(ByRef Ps() As Collection, ByRef RePs() As Collection)
        ' Outline counterpart of GetAllClose: walks every edge side not yet flagged with
        ' IsIntClose False, and returns loops of at least three records in Ps, with the matching
        ' full walks in RePs at the same positions. Loops already in BackPs from earlier calls are
        ' included, since BackPs is not reset here. Fewer than two edges leave Ps and RePs
        ' unchanged.
        If DataPs.Count < 2 Then Exit Sub
        '寻找封闭环
        Dim tempData As DataNew = Nothing
        For i As Integer = 0 To DataPs.Count - 1
            tempData = CType(DataPs.Item(i), DataNew)
            ' An edge with both sides flagged already lies on a found or abandoned walk and starts
            ' no new one; flags set while walking earlier edges thus prune later starts.
            If tempData.Left = True AndAlso tempData.Right = True Then Continue For
            GetOutCloseBackPs(tempData)
        Next
        Ps = Nothing
        If BackPs IsNot Nothing Then
            For i As Integer = 0 To BackPs.Length - 1
                ' Walks with fewer than three records are too short to enclose anything and are
                ' skipped; Ps and RePs grow together by one slot per kept loop.
                If BackPs(i).Count < 3 Then
                    Continue For
                End If
                If Ps Is Nothing Then
                    ReDim Ps(0), RePs(0)
                    Ps(0) = New Collection
                    RePs(0) = New Collection
                Else
                    ReDim Preserve Ps(Ps.Length), RePs(RePs.Length)
                    Ps(Ps.Length - 1) = New Collection
                    RePs(RePs.Length - 1) = New Collection
                End If
                For j As Integer = 1 To BackPs(i).Count
                    Ps(Ps.Length - 1).Add(BackPs(i)(j))
                Next
                For j As Integer = 1 To ReBackPs(i).Count
                    RePs(RePs.Length - 1).Add(ReBackPs(i)(j))
                Next
            Next
        End If
    End Sub

    '获取闭合区域(所有可能形成的闭合区域  )

    Public Sub GetAllClose(ByRef Ps() As Collection)
        ' Same walk with IsIntClose True, returning only the trimmed loops; Ps becomes Nothing
        ' when no loop has three or more records, and stays untouched when DataPs is Nothing or
        ' has fewer than two edges.
        If DataPs Is Nothing Then Exit Sub
        If DataPs.Count < 2 Then Exit Sub
        '寻找封闭环
        Dim tempData As DataNew = Nothing
        For i As Integer = 0 To DataPs.Count - 1
            tempData = CType(DataPs.Item(i), DataNew)
            If tempData.Left = True AndAlso tempData.Right = True Then Continue For
            GetIntCloseBackPs(tempData)
        Next
        Ps = Nothing
        If BackPs IsNot Nothing Then
            For i As Integer = 0 To BackPs.Length - 1
                If BackPs(i).Count < 3 Then
                    Continue For
                End If
                If Ps Is Nothing Then
                    ReDim Ps(0)
                    Ps(0) = New Collection
                Else
                    ReDim Preserve Ps(Ps.Length)
                    Ps(Ps.Length - 1) = New Collection
                End If
                For j As Integer = 1 To BackPs(i).Count
                    Ps(Ps.Length - 1).Add(BackPs(i)(j))
                Next
            Next
        End If
    End Sub
    '获取最大闭合区域
    Public Sub GetCloseAreaByPt(ByVal tkey As Integer, ByVal pt As CadLib.PointDouble, ByRef Ps As Collection)
        GetCloseAreaByPt(tkey, pt, Ps, Nothing)
    End Sub
    '获取小闭合区域
    Public Sub GetCloseAreaByPt(ByVal tkey As Integer, ByVal pt As CadLib.PointDouble, ByRef Ps As Collection, ByRef rePs As Collection)
        ' Starts with no loops: only edges with the given key start walks, loops whose union does
        ' not contain pt are emptied, and the loop with the fewest records, at least three, is
        ' returned together with its full walk.
        BackPs = Nothing
        If DataPs.Count < 2 Then Exit Sub
        Dim tempData As DataNew = Nothing
        For i As Integer = 0 To DataPs.Count - 1
            tempData = CType(DataPs.Item(i), DataNew)
            If tempData.Tkey = tkey Then
                GetIntCloseBackPs(tempData)
            Else
                Continue For
            End If
        Next
        '时间所属的闭合区域设置
        FilterCloseAreaByPt(pt, BackPs)
        Ps = Nothing
        ' Ties keep the earlier loop: loops of 5, 4 and 4 records give minPos at the first of the
        ' two with 4.
        Dim minLen As Integer = Integer.MaxValue '获取最小的闭合区域
        Dim minPos As Integer = 0
        If BackPs IsNot Nothing Then
            For i As Integer = 0 To BackPs.Length - 1
                If BackPs(i).Count < 3 Then
                    Continue For
                End If
                If BackPs(i).Count < minLen Then
                    minPos = i
                    minLen = BackPs(i).Count
                End If
            Next
            If minLen < Integer.MaxValue Then
                Ps = New Collection
                rePs = New Collection
                For i As Integer = 1 To BackPs(minPos).Count
                    Ps.Add(BackPs(minPos)(i))
                Next
                For i As Integer = 1 To ReBackPs(minPos).Count
                    rePs.Add(ReBackPs(minPos)(i))
                Next
            End If
        End If
        '重新设置单元是否处理数据
        ReSetData()
    End Sub
    '获取最外面的线提取出来
    Public Sub GetEndLinesByPt(ByVal spt As CadLib.PointDouble, ByVal type As Integer, ByRef Ps As Collection)
        ' Finds the first edge with an end at spt and the given type, flags its Left side, and
        ' follows the chain from that end into Ps; Ps is left unchanged when no edge matches.
        Dim tempData As DataNew = Nothing
        For i As Integer = 0 To DataPs.Count - 1
            tempData = CType(DataPs.Item(i), DataNew)
            If IsSamePoint(tempData.pt1.pt, spt) = True OrElse IsSamePoint(tempData.pt2.pt, spt) = True Then
                Dim sp As UserPointNew
                Dim ep As UserPointNew
                If IsSamePoint(tempData.pt1.pt, spt) = True Then
                    If tempData.type <> type Then
                        Continue For
                    Else
                        sp = tempData.pt1
                        ep = tempData.pt2
                    End If
                Else
                    If tempData.type <> type Then
                        Continue For
                    Else
                        sp = tempData.pt2
                        ep = tempData.pt1
                    End If
                End If
                tempData.Left = True
                DataPs(i) = tempData
                GetEndLinesByPt(sp, ep, Ps)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Follows the chain with FindEndSThirdPt, which ignores neighbours at the same angle and
    ''' refuses any piece with a side already flagged. The walk stops at a dead end, at a refused
    ''' piece, or when the step returns along the previous piece.
    ''' </summary>
    Private Sub GetEndLinesByPt(ByVal spt As UserPointNew, ByVal ept As UserPointNew, ByRef tempBackPs As Collection)
        tempBackPs = New Collection
        tempBackPs.Add(spt)
        tempBackPs.Add(ept)
        Dim Angle As Double = 0
        Dim Pos As Integer = 0
        Do While True
            Dim tempPt As UserPointNew = CType(tempBackPs(tempBackPs.Count), UserPointNew)
            Angle = tempPt.Angle
            Pos = AllPsIndexOf(AllPs, tempPt.pt)
            If IsFindNextPt(Pos) = False Then Exit Do '断裂（打断)跳出
            Dim tempPt1 As UserPointNew = Nothing
            If FindEndSThirdPt(Pos, CType(tempBackPs(tempBackPs.Count - 1), UserPointNew), CType(tempBackPs(tempBackPs.Count), UserPointNew), Angle, tempPt1) = False Then
                Exit Do
            End If

            ' When FindEndSThirdPt finds no other piece it hands back the previous record itself,
            ' so matching indexes here mean the chain bounced at a dead end and ends.
            If CType(tempBackPs(tempBackPs.Count - 1), UserPointNew).index = tempPt1.index Then Exit Do

            tempBackPs.Add(tempPt1)
        Loop
    End Sub
    '获取相交的闭合区域 相同原件获取最靠近的 不相同原件获取转角方向角度最小的
    Private Sub GetIntCloseBackPs(ByVal data As DataNew)
        ' Walks both sides of data with IsIntClose True, skipping a side already flagged, and
        ' appends each loop found to BackPs with its walk at the same position in ReBackPs.
        Dim BackPs1 As Collection = Nothing
        Dim reBackPs1 As Collection = Nothing
        Dim BackPs2 As Collection = Nothing
        Dim rebackPs2 As Collection = Nothing
        If data.Left = False Then FindSCloseArea(data, BackPs1, reBackPs1, True)
        If data.Right = False Then FindNCloseArea(data, BackPs2, rebackPs2, True)
        If BackPs1 Is Nothing AndAlso BackPs2 Is Nothing Then Exit Sub
        If BackPs1 Is Nothing Then
            If BackPs Is Nothing Then
                ReDim BackPs(0), ReBackPs(0)
            Else
                ReDim Preserve BackPs(BackPs.Length), ReBackPs(ReBackPs.Length)
            End If
            BackPs(BackPs.Length - 1) = BackPs2
            ReBackPs(ReBackPs.Length - 1) = rebackPs2
        ElseIf BackPs2 Is Nothing Then
            If BackPs Is Nothing Then
                ReDim BackPs(0), ReBackPs(0)
            Else
                ReDim Preserve BackPs(BackPs.Length), ReBackPs(ReBackPs.Length)
            End If
            BackPs(BackPs.Length - 1) = BackPs1
            ReBackPs(ReBackPs.Length - 1) = reBackPs1
        Else
            ' Both sides found loops, so both arrays grow by two and the Left-side loop is stored
            ' before the Right-side one.
            If BackPs Is Nothing Then
                ReDim BackPs(1), ReBackPs(1)
            Else
                ReDim Preserve BackPs(BackPs.Length + 1), ReBackPs(ReBackPs.Length + 1)
            End If
            BackPs(BackPs.Length - 2) = BackPs1
            BackPs(BackPs.Length - 1) = BackPs2
            ReBackPs(ReBackPs.Length - 2) = reBackPs1
            ReBackPs(ReBackPs.Length - 1) = rebackPs2
        End If
    End Sub
    '获取轮廊方向的闭合区域
    Private Sub GetOutCloseBackPs(ByVal data As DataNew)
        ' Same as GetIntCloseBackPs but with IsIntClose False, so GetColsePs keeps the loops of
        ' the opposite turning sense; used by GetMaxCloseArea.
        Dim BackPs1 As Collection = Nothing
        Dim reBackPs1 As Collection = Nothing
        Dim BackPs2 As Collection = Nothing
        Dim rebackPs2 As Collection = Nothing
        If data.Left = False Then FindSCloseArea(data, BackPs1, reBackPs1, False)
        If data.Right = False Then FindNCloseArea(data, BackPs2, rebackPs2, False)
        If BackPs1 Is Nothing AndAlso BackPs2 Is Nothing Then Exit Sub
        If BackPs1 Is Nothing Then
            If BackPs Is Nothing Then
                ReDim BackPs(0), ReBackPs(0)
            Else
                ReDim Preserve BackPs(BackPs.Length), ReBackPs(ReBackPs.Length)
            End If
            BackPs(BackPs.Length - 1) = BackPs2
            ReBackPs(ReBackPs.Length - 1) = rebackPs2
        ElseIf BackPs2 Is Nothing Then
            If BackPs Is Nothing Then
                ReDim BackPs(0), ReBackPs(0)
            Else
                ReDim Preserve BackPs(BackPs.Length), ReBackPs(ReBackPs.Length)
            End If
            BackPs(BackPs.Length - 1) = BackPs1
            ReBackPs(ReBackPs.Length - 1) = reBackPs1
        Else
            If BackPs Is Nothing Then
                ReDim BackPs(1), ReBackPs(1)
            Else
                ReDim Preserve BackPs(BackPs.Length + 1), ReBackPs(ReBackPs.Length + 1)
            End If
            BackPs(BackPs.Length - 2) = BackPs1
            BackPs(BackPs.Length - 1) = BackPs2
            ReBackPs(ReBackPs.Length - 2) = reBackPs1
            ReBackPs(ReBackPs.Length - 1) = rebackPs2
        End If
    End Sub


    '过滤掉不符合条件内的池域
    Private Sub FilterCloseAreaByPt(ByVal pt As CadLib.PointDouble, ByRef BackPs() As Collection)
        ' Loops whose union does not contain pt are replaced by empty Collections rather than
        ' removed, so positions in BackPs still match those in ReBackPs.
        If BackPs Is Nothing Then Exit Sub
        For i As Integer = 0 To BackPs.Length - 1
            If IsCloseAreaByPt(BackPs(i), pt) = False Then
                BackPs(i) = New Collection
                Continue For
            Else

                Continue For
            End If
        Next
    End Sub

    Private Function IsCloseAreaByPt(ByVal Ps As Collection, ByVal Pt As CadLib.PointDouble) As Boolean
        ' A list that yields no union, that is one with fewer than two records, counts as not
        ' containing the point.
        Dim Union As GraphicsBlock = Nothing
        UnionPsToUnion(Ps, Union)
        If Union Is Nothing Then Return False
        Return IsVisible(Union, Pt)
    End Function
    '1、点的方向 2、最新的方向的角度点到下一个未被处理的点 3、
    '点的方向 最后面的一个点或者前面的点的连接
    '第二个点的 最外面的线所有点的指向不能有点对象存在，抹平断裂线段，最接近的点
    '从数据开始处理 数据组 【线1 位置 线2 位置 线1位置 +1】

    Private Sub FindSCloseArea(ByVal data As DataNew, ByRef tempBackPs As Collection, ByRef tempReBackPs As Collection, ByVal IsIntClose As Boolean)
        '处理data 的 Pt1 Pt2
        Dim tempPts1 As ArrayList = New ArrayList
        ' Walks from data's pt2, turning by FindSThirdPt at each junction. tempPts2 records every
        ' step, including trips back along dead-end pieces; tempPts1 keeps the net path, dropping
        ' a step that only retraces the previous piece. The walk ends when the next side is
        ' already flagged; data's Left side is flagged first, so arriving back at data closes the
        ' loop.
        Dim tempPts2 As ArrayList = New ArrayList
        tempPts1.Clear()
        tempPts2.Clear()
        tempPts1.Add(data.pt1)
        tempPts1.Add(data.pt2)
        tempPts2.Add(data.pt1)
        tempPts2.Add(data.pt2)
        Dim tempData As DataNew = data
        ' Flagging data before the walk is what stops it on returning to pt1, and it also keeps
        ' other starts from repeating this side.
        tempData.Left = True
        DataPs(tempData.index - 1) = tempData
        Dim Angle As Double = 0
        Dim Pos As Integer = 0
        Dim IsEnd As Boolean = False
        Do While True
            Dim tempPt As UserPointNew = CType(tempPts2(tempPts2.Count - 1), UserPointNew)
            Angle = tempPt.Angle
            Pos = AllPsIndexOf(AllPs, tempPt.pt)
            ' At a dead end, if tempPts1 is already closed the walk ends; otherwise the last net
            ' point is dropped and the walk turns back along the same piece, appending that
            ' piece's end at the previous point and flagging the side at the dead end. Meeting a
            ' side already flagged abandons the search with no loop.
            If IsFindNextPt(Pos) = False Then '----断裂（跳转线）
                If IsSamePoint(CType(tempPts1(tempPts1.Count - 1), UserPointNew).pt, CType(tempPts1(0), UserPointNew).pt) = True Then
                    '--------最外面有个转角断裂区
                    IsEnd = True
                    Exit Do
                End If
                '断裂处沿原线返回
                tempPts1.RemoveAt(tempPts1.Count - 1)
                tempData = CType(DataPs(tempPt.index - 1), DataNew)
                If IsSamePoint(tempData.pt1.pt, CType(tempPts2(tempPts2.Count - 2), UserPointNew).pt) = True Then
                    tempPts2.Add(tempData.pt1)
                Else
                    tempPts2.Add(tempData.pt2)
                End If
                If IsSamePoint(tempData.pt1.pt, tempPt.pt) = True Then
                    If tempData.Left = True Then Return
                    tempData.Left = True
                    DataPs(tempPt.index - 1) = tempData
                Else
                    If tempData.Right = True Then Return
                    tempData.Right = True
                    DataPs(tempPt.index - 1) = tempData
                End If
                Continue Do
            End If
            Dim tempPt1 As UserPointNew = Nothing
            ' A False return means the chosen side was already walked, which is the normal way the
            ' walk ends once the loop comes back to data.
            If FindSThirdPt(Pos, CType(tempPts2(tempPts2.Count - 2), UserPointNew), CType(tempPts2(tempPts2.Count - 1), UserPointNew), Angle, tempPt1) = False Then
                Exit Do
            End If
            If tempPts1.Count < 2 Then
                tempPts1.Add(tempPt1)
            Else
                ' Example: net path A, B, C and next point B on the same piece as C; the step only
                ' reverses the last one, so C is dropped to leave A, B.
                If IsSamePoint(tempPt1.pt, CType(tempPts1(tempPts1.Count - 2), UserPointNew).pt) AndAlso tempPt1.index = CType(tempPts1(tempPts1.Count - 1), UserPointNew).index Then
                    tempPts1.RemoveAt(tempPts1.Count - 1)
                Else
                    tempPts1.Add(tempPt1)
                End If
            End If
            tempPts2.Add(tempPt1)
        Loop
        ' A net path of more than three points that ends where it began is a loop; GetColsePs then
        ' checks whether its turning sense matches IsIntClose before it is kept.
        If tempPts1.Count > 3 Then
            If IsSamePoint(CType(tempPts1(tempPts1.Count - 1), UserPointNew).pt, CType(tempPts1(0), UserPointNew).pt) = True Then
                Dim reClosePs As ArrayList = Nothing
                If GetColsePs(tempPts1, reClosePs, IsIntClose, True) = False Then Return
                If reClosePs Is Nothing Then Return
                tempBackPs = New Collection
                For j As Integer = 0 To reClosePs.Count - 1
                    tempBackPs.Add(reClosePs(j))
                Next
                tempReBackPs = New Collection
                For j As Integer = 0 To tempPts2.Count - 1
                    tempReBackPs.Add(tempPts2(j))
                Next
            End If
        ElseIf tempPts1.Count = 3 Then
            If IsSamePoint(CType(tempPts1(tempPts1.Count - 1), UserPointNew).pt, CType(tempPts1(0), UserPointNew).pt) = True Then
                Dim thirdObj As GraphicsBlock = CType(tempPts1(2), UserPointNew).Obj
                Dim secondObj As GraphicsBlock = CType(tempPts1(1), UserPointNew).Obj
                If TypeOf secondObj Is ArcBlock OrElse TypeOf thirdObj Is ArcBlock Then
                    Dim reClosePs As ArrayList = Nothing
                    If GetColsePs(tempPts1, reClosePs, IsIntClose, True) = False Then Return
                    If reClosePs Is Nothing Then Return
                    tempBackPs = New Collection
                    For j As Integer = 0 To reClosePs.Count - 1
                        tempBackPs.Add(reClosePs(j))
                    Next
                    tempReBackPs = New Collection
                    For j As Integer = 0 To tempPts2.Count - 1
                        tempReBackPs.Add(tempPts2(j))
                    Next
                End If
            Else
                Return
            End If
        End If
    End Sub
    '最外面的“异形”线出现在pt1,pt3,pt2成钝角时
    Private Sub FindNCloseArea(ByVal data As DataNew, ByRef tempBackPs As Collection, ByRef tempReBackPs As Collection, ByVal IsIntClose As Boolean)
        ' Mirror of FindSCloseArea turning the other way with FindNThirdPt; data's Right side is
        ' flagged first, and the sides flagged at dead ends are swapped accordingly.
        Dim tempPts1 As ArrayList = New ArrayList
        Dim tempPts2 As ArrayList = New ArrayList
        tempPts1.Clear()
        tempPts1.Add(data.pt1)
        tempPts1.Add(data.pt2)
        tempPts2.Clear()
        tempPts2.Add(data.pt1)
        tempPts2.Add(data.pt2)
        Dim tempData As DataNew = data
        tempData.Right = True
        DataPs(tempData.index - 1) = tempData
        Dim Angle As Double = 0
        Dim Pos As Integer = 0
        Dim IsEnd As Boolean = False
        Do While True
            Dim tempPt As UserPointNew = CType(tempPts2(tempPts2.Count - 1), UserPointNew)
            Angle = tempPt.Angle
            Pos = AllPsIndexOf(AllPs, tempPt.pt)
            If IsFindNextPt(Pos) = False Then '断裂跳转线
                If IsSamePoint(CType(tempPts1(tempPts1.Count - 1), UserPointNew).pt, CType(tempPts1(0), UserPointNew).pt) = True Then
                    '----------最外面有个转角断裂区
                    IsEnd = True
                    Exit Do
                End If
                '断裂处沿原线返回
                tempPts1.RemoveAt(tempPts1.Count - 1)
                tempData = CType(DataPs(tempPt.index - 1), DataNew)
                If IsSamePoint(tempData.pt1.pt, CType(tempPts2(tempPts2.Count - 2), UserPointNew).pt) = True Then
                    tempPts2.Add(tempData.pt1)
                Else
                    tempPts2.Add(tempData.pt2)
                End If
                If IsSamePoint(tempData.pt1.pt, tempPt.pt) = True Then
                    If tempData.Right = True Then Return
                    tempData.Right = True
                    DataPs(tempPt.index - 1) = tempData
                Else
                    If tempData.Left = True Then Return
                    tempData.Left = True
                    DataPs(tempPt.index - 1) = tempData
                End If
                Continue Do
            End If
            Dim tempPt1 As UserPointNew = Nothing
            If FindNThirdPt(Pos, CType(tempPts2(tempPts2.Count - 2), UserPointNew), CType(tempPts2(tempPts2.Count - 1), UserPointNew), Angle, tempPt1) = False Then
                Exit Do
            End If
            If tempPts1.Count < 2 Then
                tempPts1.Add(tempPt1)
            Else
                If IsSamePoint(tempPt1.pt, CType(tempPts1(tempPts1.Count - 2), UserPointNew).pt) AndAlso tempPt1.index = CType(tempPts1(tempPts1.Count - 1), UserPointNew).index Then
                    tempPts1.RemoveAt(tempPts1.Count - 1)
                Else
                    tempPts1.Add(tempPt1)
                End If
            End If
            tempPts2.Add(tempPt1)
        Loop
        If tempPts1.Count > 3 Then
            If IsSamePoint(CType(tempPts1(tempPts1.Count - 1), UserPointNew).pt, CType(tempPts1(0), UserPointNew).pt) = True Then
                Dim reClosePs As ArrayList = Nothing
                If GetColsePs(tempPts1, reClosePs, IsIntClose, False) = False Then Return
                If reClosePs Is Nothing Then Return
                tempBackPs = New Collection
                For j As Integer = 0 To reClosePs.Count - 1
                    tempBackPs.Add(reClosePs(j))
                Next
                tempReBackPs = New Collection
                For j As Integer = 0 To tempPts2.Count - 1
                    tempReBackPs.Add(tempPts2(j))
                Next
            End If
        ElseIf tempPts1.Count = 3 Then
            If IsSamePoint(CType(tempPts1(tempPts1.Count - 1), UserPointNew).pt, CType(tempPts1(0), UserPointNew).pt) = True Then
                Dim thirdObj As GraphicsBlock = CType(tempPts1(2), UserPointNew).Obj
                Dim secondObj As GraphicsBlock = CType(tempPts1(1), UserPointNew).Obj
                If TypeOf secondObj Is ArcBlock OrElse TypeOf thirdObj Is ArcBlock Then
                    Dim reClosePs As ArrayList = Nothing
                    If GetColsePs(tempPts1, reClosePs, IsIntClose, False) = False Then Return
                    If reClosePs Is Nothing Then Return
                    tempBackPs = New Collection
                    For j As Integer = 0 To reClosePs.Count - 1
                        tempBackPs.Add(reClosePs(j))
                    Next
                    tempReBackPs = New Collection
                    For j As Integer = 0 To tempPts2.Count - 1
                        tempReBackPs.Add(tempPts2(j))
                    Next
                End If
            Else
                Return
            End If
        End If
    End Sub

    ''' <summary>
    ''' At junction pos, arriving on Pt's piece with angle Angle, picks among the other pieces the
    ''' one with the smallest Angle minus its angle, wrapped into 0 to 360. Example: Angle 90 with
    ''' candidates 30 and 200 gives 60 and 250, so 30 wins. RePt is the far end of the chosen piece.
    ''' A candidate at the same angle counts as 0.01, but only if IsMinThirdPt accepts it.
    ''' </summary>
    Private Function FindSThirdPt(ByVal pos As Integer, ByVal spt As UserPointNew, ByVal Pt As UserPointNew, ByVal Angle As Double, ByRef RePt As UserPointNew) As Boolean
        '获取最小角度的线作为线回来,并且两个角的差最小
        'Angle是Pt至spt的连线的角度
        Dim tempAngle As Double = Double.MaxValue
        Dim tempa As Double = 0
        Dim IsEnd As Boolean = True '假如连接的点没有闭合则 查找Pt所在串是否是转角将进行转弯处理
        Dim Index As Integer = 1
        Dim ldis As Double = CalcDistance(spt.pt, Pt.pt)
        Dim lineIndex As Integer = 1 '获取线段的位置
        Dim tempPt As UserPointNew = Nothing
        Dim lineData As DataNew
        Dim tempData As DataNew
        For i As Integer = 1 To LinkPsAngle(pos).Count
            tempPt = CType(LinkPsAngle(pos).Item(i), UserPointNew)
            If tempPt.index = Pt.index Then
                Continue For
            End If
            If Math.Abs(Angle - tempPt.Angle) < 0.00001 Then
                If IsMinThirdPt(tempPt, Pt, True) = True Then
                    tempa = 0.01
                Else
                    Continue For
                End If
            Else
                tempa = Angle - tempPt.Angle
                If tempa < 0 Then tempa = tempa + 360
            End If
            IsEnd = False
            If tempa < tempAngle Then
                tempAngle = tempa
                Index = tempPt.index
                ' RePt is the other end of the chosen DataNew: pt2 when its pt1 sits at this
                ' junction, pt1 otherwise.
                tempData = CType(DataPs(Index - 1), DataNew)
                If IsSamePoint(tempData.pt1.pt, Pt.pt) = True Then
                    RePt = tempData.pt2
                Else
                    RePt = tempData.pt1
                End If
            End If
        Next
        ' With no candidate the walk turns back and RePt becomes spt. Either way the side of the
        ' piece used at this junction is flagged, Left if its pt1 sits here and Right otherwise,
        ' and False is returned if that side was already flagged, which ends the walk.
        If IsEnd = True Then
            '标记原来的点已经处理
            RePt = spt
            lineIndex = Pt.index
            lineData = CType(DataPs(lineIndex - 1), DataNew)
            If IsSamePoint(lineData.pt1.pt, Pt.pt) = True Then
                If lineData.Left = True Then
                    Return False
                Else
                    lineData.Left = True
                    DataPs(lineIndex - 1) = lineData
                    Return True
                End If
            Else
                If lineData.Right = True Then
                    Return False
                Else
                    lineData.Right = True
                    DataPs(lineIndex - 1) = lineData
                    Return True
                End If
            End If
        Else
            tempData = CType(DataPs(Index - 1), DataNew)
            If IsSamePoint(tempData.pt1.pt, Pt.pt) = True Then
                If tempData.Left = True Then
                    Return False
                Else
                    tempData.Left = True
                    DataPs(Index - 1) = tempData
                    Return True
                End If
            Else
                If tempData.Right = True Then
                    Return False
                Else
                    tempData.Right = True
                    DataPs(Index - 1) = tempData
                    Return True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Same selection turning the other way: the difference is taken as candidate minus Angle.
    ''' Example: Angle 90 with candidates 30 and 200 gives 300 and 110, so 200 wins. Flags are
    ''' swapped: Right when the piece's pt1 sits here, Left otherwise, and an already flagged side
    ''' returns False.
    ''' </summary>
    Public Function FindNThirdPt(ByVal pos As Integer, ByVal spt As UserPointNew, ByVal Pt As UserPointNew, ByVal Angle As Double, ByRef RePt As UserPointNew) As Boolean
        '获取最小角度的线作为线回来,并且两个角的差最小


        Dim tempAngle As Double = Double.MaxValue
        Dim tempa As Double = 0
        Dim IsEnd As Boolean = True '假如连接的点没有闭合则 查找Pt所在串是否是转角将进行转弯处理
        Dim Index As Integer = 1
        Dim ldis As Double = CalcDistance(spt.pt, Pt.pt)
        Dim tempPt As UserPointNew = Nothing
        Dim lineData As DataNew
        Dim tempData As DataNew
        For i As Integer = 1 To LinkPsAngle(pos).Count
            tempPt = CType(LinkPsAngle(pos).Item(i), UserPointNew)
            If tempPt.index = Pt.index Then
                Continue For
            End If
            If Math.Abs(Angle - tempPt.Angle) < 0.00001 Then
                If IsMinThirdPt(tempPt, Pt, False) = True Then
                    tempa = 0.01
                Else
                    Continue For
                End If
            Else
                tempa = tempPt.Angle - Angle
                If tempa < 0 Then tempa = tempa + 360
            End If

            IsEnd = False
            If tempa < tempAngle Then
                tempAngle = tempa
                Index = tempPt.index
                tempData = CType(DataPs(Index - 1), DataNew)
                If IsSamePoint(tempData.pt1.pt, Pt.pt) = True Then
                    RePt = tempData.pt2
                Else
                    RePt = tempData.pt1
                End If
            End If
        Next
        If IsEnd = True Then
            RePt = spt
            '标记原来的点已经处理
            Dim num As Integer
            num = Pt.index
            lineData = CType(DataPs(num - 1), DataNew)
            If IsSamePoint(lineData.pt1.pt, Pt.pt) = True Then
                If lineData.Right = True Then
                    Return False
                Else
                    lineData.Right = True
                    DataPs(num - 1) = lineData
                    Return True
                End If
            Else
                If lineData.Left = True Then
                    Return False
                Else
                    lineData.Left = True
                    DataPs(num - 1) = lineData
                    Return True
                End If
            End If
        Else
            tempData = CType(DataPs(Index - 1), DataNew)
            If IsSamePoint(tempData.pt1.pt, Pt.pt) = True Then
                If tempData.Right = True Then
                    Return False
                Else
                    tempData.Right = True
                    DataPs(Index - 1) = tempData
                    Return True
                End If
            Else
                If tempData.Left = True Then
                    Return False
                Else
                    tempData.Left = True
                    DataPs(Index - 1) = tempData
                    Return True
                End If
            End If
        End If

    End Function
    '是否是最合适的线段 有些点的角度不一样接的角度也不一样
    Private Function IsMinThirdPt(ByVal pt As UserPointNew, ByVal userPt As UserPointNew, ByVal IsS As Boolean) As Boolean
        ' Tie-break for two piece ends at the same angle at a junction; unequal angles give False
        ' and two lines always give False. Otherwise which end of each piece sits at the junction,
        ' and for two arcs whose centres are closer than both radii their radii, decide the
        ' answer, with IsS reversing most outcomes.
        If Math.Abs(pt.Angle - userPt.Angle) > 0.00001 Then Return False
        If TypeOf userPt.Obj Is CadLib.PolyLineBlock AndAlso TypeOf pt.Obj Is CadLib.PolyLineBlock Then
            Return False

        ElseIf TypeOf userPt.Obj Is CadLib.ArcBlock Then
            Dim spt As CadLib.PointDouble = New CadLib.PointDouble
            Dim ept As CadLib.PointDouble = New CadLib.PointDouble
            Dim tempeAng As Double = 360 - CType(userPt.Obj, ArcBlock).EndAng '弧的起止点角度
            Dim tempsAng As Double = 360 - CType(userPt.Obj, ArcBlock).StartAng
            Dim tempRadiu As Double = GetRadiusByMbr(userPt.Obj.DblMbr)
            Dim tempOrig As CadLib.PointDouble = GetOriginPtByMbr(userPt.Obj.DblMbr)
            ' Flag records whether userPt.pt matches the point computed from the converted start
            ' angle, 360 minus EndAng, and the arc's radius and centre.
            spt = GetExtendPt(tempeAng, tempRadiu, tempOrig)
            ept = GetExtendPt(tempsAng, tempRadiu, tempOrig)
            Dim Flag As Boolean = False

            If IsSamePoint(spt, userPt.pt) = True Then
                Flag = True
            Else
                Flag = False
            End If
            If Flag = True Then
                If TypeOf pt.Obj Is CadLib.PolyLineBlock Then
                    If IsS = True Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Dim sptOne As CadLib.PointDouble = New CadLib.PointDouble
                    Dim ptpOne As CadLib.PointDouble = New CadLib.PointDouble
                    Dim tempeAngOne As Double = 360 - CType(pt.Obj, ArcBlock).EndAng '弧的起止点角度
                    Dim tempsAngOne As Double = 360 - CType(pt.Obj, ArcBlock).StartAng
                    Dim tempRadiuOne As Double = GetRadiusByMbr(pt.Obj.DblMbr)
                    Dim tempOrigOne As CadLib.PointDouble = GetOriginPtByMbr(pt.Obj.DblMbr)
                    sptOne = GetExtendPt(tempeAngOne, tempRadiuOne, tempOrigOne)
                    ptpOne = GetExtendPt(tempsAngOne, tempRadiuOne, tempOrigOne)
                    Dim flagOne As Boolean = False

                    If IsSamePoint(sptOne, pt.pt) = True Then
                        flagOne = True
                    Else
                        flagOne = False
                    End If
                    Dim dis As Double
                    dis = CalcDistance(tempOrig, tempOrigOne)

                    ' Centres closer than both radii: with pt also at its converted start, IsS
                    ' True accepts pt when userPt's radius is not larger than pt's, and IsS False
                    ' when it is larger.
                    If dis < tempRadiu AndAlso dis < tempRadiuOne Then
                        If flagOne = True Then
                            If IsS = True Then
                                If tempRadiu > tempRadiuOne Then
                                    Return False
                                Else
                                    Return True
                                End If
                            Else
                                If tempRadiu > tempRadiuOne Then
                                    Return True
                                Else
                                    Return False
                                End If
                            End If
                        Else
                            Return False
                        End If
                    Else
                        If flagOne = False AndAlso IsS = True Then
                            Return True
                        Else
                            Return False
                        End If
                    End If
                End If
            Else
                If TypeOf pt.Obj Is CadLib.PolyLineBlock Then
                    If IsS = True Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    Dim sptOne As CadLib.PointDouble = New CadLib.PointDouble
                    Dim ptpOne As CadLib.PointDouble = New CadLib.PointDouble
                    Dim tempeAngOne As Double = 360 - CType(pt.Obj, ArcBlock).EndAng '弧的起止点角度
                    Dim tempsAngOne As Double = 360 - CType(pt.Obj, ArcBlock).StartAng
                    Dim tempRadiuOne As Double = GetRadiusByMbr(pt.Obj.DblMbr)
                    Dim tempOrigOne As CadLib.PointDouble = GetOriginPtByMbr(pt.Obj.DblMbr)
                    sptOne = GetExtendPt(tempeAngOne, tempRadiuOne, tempOrigOne)
                    ptpOne = GetExtendPt(tempsAngOne, tempRadiuOne, tempOrigOne)
                    Dim flagOne As Boolean = False

                    If IsSamePoint(sptOne, pt.pt) = True Then
                        flagOne = True
                    Else
                        flagOne = False
                    End If
                    Dim dis As Double
                    dis = CalcDistance(tempOrig, tempOrigOne)

                    If dis < tempRadiu AndAlso dis < tempRadiuOne Then
                        If flagOne = False Then
                            If IsS = True Then
                                If tempRadiu > tempRadiuOne Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                If tempRadiu > tempRadiuOne Then
                                    Return False
                                Else
                                    Return True
                                End If
                            End If
                        Else
                            Return False
                        End If
                    Else
                        If flagOne = True Then
                            If IsS = True Then
                                Return False
                            Else
                                Return True
                            End If
                        Else
                            Return False
                        End If
                    End If
                End If
            End If

        Else
            ' userPt is a line and pt an arc: True when pt.pt equals the arc's first end from
            ' GetBegEndPoint and IsS is True, or when it does not and IsS is False.
            Dim p1 As CadLib.PointDouble = New CadLib.PointDouble
            Dim p2 As CadLib.PointDouble = New CadLib.PointDouble
            pt.Obj.GetBegEndPoint(p1, p2)
            Dim Flag As Boolean = False
            If IsSamePoint(p1, pt.pt) = True Then
                Flag = True
            Else
                Flag = False
            End If
            If Flag = True Then
                If IsS = True Then
                    Return True
                Else
                    Return False
                End If
            Else
                If IsS = True Then
                    Return False
                Else
                    Return True
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' False for an unknown point (-1) or a point with a single piece end, which is a dead end; the
    ''' walkers then turn back or stop.
    ''' </summary>
    Private Function IsFindNextPt(ByVal Pos As Integer) As Boolean
        '交点到可选或断裂时
        If Pos = -1 Or Pos > LinkPsAngle.Length Then Return False
        If LinkPsAngle(Pos).Count = 1 Then Return False
        Return True
    End Function
  
    ''' <summary>
    ''' Decides whether a closed walk is kept. It finds a corner, takes the bisector side of that
    ''' corner, probes 5 units out, and compares the probe's inside or outside result with the
    ''' corner's turn and IsIntClose. reClosePs returns the loop with any leading spur cut off.
    ''' </summary>
    Private Function GetColsePs(ByVal closePs As ArrayList, ByRef reClosePs As ArrayList, ByVal IsIntClose As Boolean, ByVal IsS As Boolean) As Boolean
        Dim GetP1 As CadLib.PointDouble = New CadLib.PointDouble
        Dim GetP2 As CadLib.PointDouble = New CadLib.PointDouble
        Dim GetP3 As CadLib.PointDouble = New CadLib.PointDouble
        Dim tempUnion As CadLib.UnionBlock = Nothing
        Dim Index As Integer = 0
        Dim tempPs As ArrayList = New ArrayList
        ' Three-point loop: the list is used as is, and the first arc's midpoint is inserted after
        ' the first point when the arc is record 0, otherwise after the second, and the first
        ' three of the resulting four points become GetP1 to GetP3, passing through PointF and so
        ' through single precision.
        If closePs.Count = 3 Then  '只有三个点闭合的时候 第二个点和第三各点表示弧 那么就找岀弧 哪个点就是同一个点 闭合区域是起点坐标在连出来的弧上
            reClosePs = closePs
            Dim tempArraySin() As System.Drawing.PointF = Nothing
            For Index = 0 To reClosePs.Count - 1   '根据弧段找到点上的点
                Dim Objtemp As CadLib.GraphicsBlock = CType(reClosePs(Index), UserPointNew).Obj
                If TypeOf Objtemp Is CadLib.ArcBlock Then
                    Dim duanDian As CadLib.PointDouble
                    duanDian = New CadLib.PointDouble
                    Dim duanAorg As CadLib.PointDouble = ComponentMath.GetOriginPtByMbr(Objtemp.DblMbr)
                    Dim duanAradiu As Double = ComponentMath.GetRadiusByMbr(Objtemp.DblMbr)
                    Dim duanAseang As Double = 360 - CType(Objtemp, ArcBlock).EndAng
                    Dim duanAeeang As Double = 360 - CType(Objtemp, ArcBlock).StartAng
                    Dim danAlastAng As Double = (duanAseang + duanAeeang) / 2
                    duanDian = ComponentMath.GetExtendPt(duanAorg, danAlastAng, duanAradiu)
                    ReDim tempArraySin(3)
                    If Index = 0 Then
                        tempArraySin(0) = ComponentMath.PointDblToPointF(CType(reClosePs(0), UserPointNew).pt)
                        tempArraySin(1) = ComponentMath.PointDblToPointF(duanDian)
                        tempArraySin(2) = ComponentMath.PointDblToPointF(CType(reClosePs(1), UserPointNew).pt)
                        tempArraySin(3) = ComponentMath.PointDblToPointF(CType(reClosePs(2), UserPointNew).pt)
                    ElseIf Index = 1 OrElse Index = 2 Then

                        tempArraySin(0) = ComponentMath.PointDblToPointF(CType(reClosePs(0), UserPointNew).pt)
                        tempArraySin(1) = ComponentMath.PointDblToPointF(CType(reClosePs(1), UserPointNew).pt)
                        tempArraySin(2) = ComponentMath.PointDblToPointF(duanDian)
                        tempArraySin(3) = ComponentMath.PointDblToPointF(CType(reClosePs(2), UserPointNew).pt)
                    End If
                    Exit For
                End If

            Next

            Call UnionPsToUnion(reClosePs, tempUnion)
            GetP1.X = tempArraySin(0).X
            GetP1.Y = tempArraySin(0).Y
            GetP2.X = tempArraySin(1).X
            GetP2.Y = tempArraySin(1).Y
            GetP3.X = tempArraySin(2).X
            GetP3.Y = tempArraySin(2).Y
        Else

            ' Longer loops: a walk that went out along a spur and came back starts and ends with
            ' the spur mirrored. The first index whose point differs from its mirror marks where
            ' the loop proper begins. Example: points A, B, C, D, E, B, A give index 2, and the
            ' kept list is a new record at B, then C, D, E, B.
            For Index = 0 To closePs.Count - 1
                '第一个判断当前index与对称位置超过的index是否相同
                If IsSamePoint(CType(closePs(Index), UserPointNew).pt, CType(closePs(closePs.Count - Index - 1), UserPointNew).pt) = False Then '有一个不一样的点
                    If Index = 1 Then
                        reClosePs = closePs '假如是相同的直接赋值
                    Else  '不相同点之前的点
                        reClosePs = New ArrayList
                        reClosePs.Clear()
                        If Index - 1 < closePs.Count - Index Then
                            Dim sdian As New UserPointNew
                            sdian.Obj = CType(closePs(Index), UserPointNew).Obj
                            sdian.index = CType(closePs(Index), UserPointNew).index
                            ' The new first record copies record Index with its angle turned by
                            ' 180 and brought back under 360, and sits at the spur's last point.
                            sdian.Angle = CType(closePs(Index), UserPointNew).Angle + 180
                            If sdian.Angle > 360 Then sdian.Angle -= 360
                            sdian.pt = CType(closePs(Index - 1), UserPointNew).pt
                            sdian.Tkey = CType(closePs(Index), UserPointNew).Tkey
                            reClosePs.Add(sdian)
                        End If
                        For tempIndex As Integer = Index To closePs.Count - Index
                            reClosePs.Add(closePs.Item(tempIndex))
                        Next
                    End If
                    Exit For
                End If

            Next

            ' A spur-free check that never finds a differing point leaves reClosePs Nothing, so no
            ' union is built and the loop is rejected.
            Call UnionPsToUnion(reClosePs, tempUnion)
            If tempUnion Is Nothing Then
                Return False
            End If

            '一开始就是有三个不同的点才可以 第一个点和第二个点 第一个点和第三个点
            For j As Integer = 1 To reClosePs.Count - 2
                GetP2 = CType(reClosePs.Item(j), UserPointNew).pt
                If TypeOf CType(reClosePs.Item(j), UserPointNew).Obj Is CadLib.ArcBlock Then
                    Dim xhPtOrig As CadLib.PointDouble = GetOriginPtByMbr(CType(reClosePs.Item(j), UserPointNew).Obj.DblMbr)
                    Dim xhPtR As Double = GetRadiusByMbr(CType(reClosePs.Item(j), UserPointNew).Obj.DblMbr)
                    Dim xhSang As Double = 360 - CType(CType(reClosePs.Item(j), UserPointNew).Obj, ArcBlock).EndAng '弧的起止点角度
                    Dim xhEang As Double = 360 - CType(CType(reClosePs.Item(j), UserPointNew).Obj, ArcBlock).StartAng
                    Dim xhAng As Double = LayerObjectClass.GetTangentSlope(GetP2, xhPtOrig, xhPtR, xhSang, xhEang, (xhSang + xhEang) / 2)
                    GetP1 = GetExtendPt(CType(reClosePs(j - 1), UserPointNew).pt, xhAng, 1000)
                Else
                    GetP1 = CType(reClosePs(j - 1), UserPointNew).pt
                End If
                If TypeOf CType(reClosePs.Item(j + 1), UserPointNew).Obj Is CadLib.ArcBlock Then
                    Dim xhPtOrig As CadLib.PointDouble = GetOriginPtByMbr(CType(reClosePs.Item(j + 1), UserPointNew).Obj.DblMbr)
                    Dim xhPtR As Double = GetRadiusByMbr(CType(reClosePs.Item(j + 1), UserPointNew).Obj.DblMbr)
                    Dim xhSang As Double = 360 - CType(CType(reClosePs.Item(j + 1), UserPointNew).Obj, ArcBlock).EndAng '弧的起止点角度
                    Dim xhEang As Double = 360 - CType(CType(reClosePs.Item(j + 1), UserPointNew).Obj, ArcBlock).StartAng
                    Dim xhAng As Double = LayerObjectClass.GetTangentSlope(GetP2, xhPtOrig, xhPtR, xhSang, xhEang, (xhSang + xhEang) / 2)

                    GetP3 = GetExtendPt(CType(reClosePs(j + 1), UserPointNew).pt, xhAng, 1000)
                Else
                    GetP3 = CType(reClosePs(j + 1), UserPointNew).pt
                End If

                Dim tempZJ As Double = 0
                tempZJ = ComponentMath.GetTowLinesAngle(GetP1, GetP3, GetP2)
                If ComponentMath.IsParallel(GetP1, GetP2, GetP3, GetP2) Then '共线的点不做处理 不在插入覆盖灰度的点
                    Continue For
                End If
                Dim tempRadiu As Double = ComponentMath.GetLineAngle(GetP1, GetP2)
                tempRadiu += tempZJ / 2
                Dim pt As CadLib.PointDouble = ComponentMath.GetExtendPt(GetP2, tempRadiu, 5)
                If LayerObjectClass.IsVisible(tempUnion, pt) = True Then
                    Exit For
                Else
                    pt = ComponentMath.GetExtendPt(GetP2, tempRadiu + 180, 5)
                End If
                If LayerObjectClass.IsVisible(tempUnion, pt) = True Then
                    Exit For
                Else
                    Continue For
                End If

            Next
        End If

        ' D123 is True when GetTowLinesAngle gives under 180 for the corner taken in the order set
        ' by IsS; the probe then goes 5 units along the bisector, measured from the arm that IsS
        ' and D123 select.
        Dim D123 As Boolean = False
        Dim ABC As Double = 0
        If IsS = True Then
            ABC = ComponentMath.GetTowLinesAngle(GetP3, GetP1, GetP2)
            If ABC < 180 Then D123 = True Else D123 = False
        Else
            ABC = ComponentMath.GetTowLinesAngle(GetP1, GetP3, GetP2)
            If ABC < 180 Then D123 = True Else D123 = False
        End If
        Dim tempa As Double = 0
        Dim tempPt As New CadLib.PointDouble
        If IsS = True Then
            If D123 = True Then
                Dim tempRadiu As Double = ComponentMath.GetLineAngle(GetP1, GetP2)
                tempa = ComponentMath.GetTowLinesAngle(GetP1, GetP3, GetP2)
                tempRadiu += tempa / 2
                tempPt = ComponentMath.GetExtendPt(GetP2, tempRadiu, 5)
            Else
                Dim tempRadiu As Double = ComponentMath.GetLineAngle(GetP3, GetP2)
                tempa = ComponentMath.GetTowLinesAngle(GetP3, GetP1, GetP2)
                tempRadiu += tempa / 2
                tempPt = ComponentMath.GetExtendPt(GetP2, tempRadiu, 5)
            End If

        Else
            If D123 = True Then
                Dim tempRadiu As Double = ComponentMath.GetLineAngle(GetP3, GetP2)
                tempa = ComponentMath.GetTowLinesAngle(GetP3, GetP1, GetP2)
                tempRadiu += tempa / 2
                tempPt = ComponentMath.GetExtendPt(GetP2, tempRadiu, 5)
            Else
                Dim tempRadiu As Double = ComponentMath.GetLineAngle(GetP1, GetP2)
                tempa = ComponentMath.GetTowLinesAngle(GetP1, GetP3, GetP2)
                tempRadiu += tempa / 2
                tempPt = ComponentMath.GetExtendPt(GetP2, tempRadiu, 5)
            End If
        End If

        ' With D123 True a probe inside keeps the loop only for outlines (IsIntClose False) and a
        ' probe outside only for holes; with D123 False the reverse. Example: IsIntClose True,
        ' D123 False and the probe inside returns True.
        If D123 = True Then
            If LayerObjectClass.IsVisible(tempUnion, tempPt) = True Then

                If IsIntClose = True Then
                    Return False
                Else
                    Return True
                End If
            Else    '存在该角度总在闭合区域之外 继续找角度，分123 和132  直到获取到合适的角度的点
                If IsIntClose = True Then
                    Return True
                Else
                    Return False
                End If
            End If
        Else
            If LayerObjectClass.IsVisible(tempUnion, tempPt) = True Then
                If IsIntClose = True Then
                    Return True
                Else
                    Return False
                End If

            Else
                If IsIntClose = True Then
                    Return False
                Else
                    Return True
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Snaps spt to the nearest piece end among Tkeylist within a distance of 1000, then walks from
    ''' the first edge whose end is there and whose type matches type, through FindLine. At least
    ''' one edge must exist, since DataPs(0) is read first.
    ''' </summary>
    Public Sub GetObjsByfid(ByVal spt As CadLib.PointDouble, ByVal IsS As Boolean, ByVal type As Integer, ByRef Ps As Collection, ByRef PrePt As UserPointNew, ByRef EndPt As UserPointNew, ByRef TowPs() As UserPointNew)
        Dim tdata As DataNew = CType(DataPs(0), DataNew)
        Dim freelist() As Integer = Nothing
        Dim minlen As Double = 1000
        Dim minPt As PointDouble
        For i As Integer = 0 To Tkeylist.Count - 1
            Dim tkey As Integer = Tkeylist(i)
            If BlockInfoDic.ContainsKey(tkey) = False Then
                Continue For
            End If
            Dim tempInfo As BlockInfo = BlockInfoDic(tkey)
            Dim gpObj As GraphicsBlock = tempInfo.obj

            Dim p1 As PointDouble = New PointDouble
            Dim p2 As PointDouble = New PointDouble
            gpObj.GetBegEndPoint(p1, p2)
            Dim tmpLen As Double = CalcDistance(p1, spt)
            ' minlen starts at 1000, so piece ends farther than that from spt are never chosen.
            If tmpLen < minlen Then
                minPt = p1
                minlen = tmpLen
            End If
            tmpLen = CalcDistance(p2, spt)
            If tmpLen < minlen Then
                minPt = p2
                minlen = tmpLen
            End If
        Next
        For i As Integer = 0 To DataPs.Count - 1
            tdata = CType(DataPs(i), DataNew)
            If ComponentMath.IsSamePoint(tdata.pt1.pt, minPt) OrElse ComponentMath.IsSamePoint(tdata.pt2.pt, minPt) Then
                Dim initPt As UserPointNew
                Dim EndingPt As UserPointNew
                If ComponentMath.IsSamePoint(tdata.pt1.pt, minPt) Then

                    ' The type is read from BlockInfoDic by the end's Tkey rather than from the
                    ' DataNew.
                    Dim tempInfo As BlockInfo = BlockInfoDic(tdata.pt1.Tkey)
                    If tempInfo.type <> type Then
                        Continue For
                    Else
                        initPt = tdata.pt1
                        EndingPt = tdata.pt2
                    End If
                Else

                    Dim tempInfo As BlockInfo = BlockInfoDic(tdata.pt2.Tkey)
                    If tempInfo.type <> type Then
                        Continue For
                    Else
                        initPt = tdata.pt2
                        EndingPt = tdata.pt1
                    End If
                End If
                FindLine(initPt, EndingPt, type, IsS, Ps, PrePt, EndPt, TowPs)
                Exit For
            End If
        Next

    End Sub
    '通过用户的两个点获取线的数据
    Public Sub GetObjsByfid(ByVal towPs() As UserPointNew, ByVal IsS As Boolean, ByRef Ps As Collection)
        ' Walks from the first user point towards the second with FindLine1; Ps is Nothing when
        ' fewer than two points are given.
        Ps = Nothing
        If towPs Is Nothing OrElse towPs.Length < 2 Then Exit Sub
        Dim spt As UserPointNew = towPs(0)
        Dim ept As UserPointNew = towPs(1)
        FindLine1(spt, ept, IsS, Ps)
    End Sub

    ''' <summary>
    ''' Collects a chain from spt through ept, turning by FindSThirdPt when IsS and by FindNThirdPt
    ''' otherwise. Pieces of type 0 or of the requested type are added, and the first two type-0
    ''' pieces met go into towps. A piece of another type stops the chain with PrePt the last added
    ''' end and EndPt the rejected one; other stops leave EndPt as the last added end.
    ''' </summary>
    Private Sub FindLine(ByVal spt As UserPointNew, ByVal ept As UserPointNew, ByVal type As Integer, ByVal IsS As Boolean, ByRef tempBackPs As Collection, ByRef PrePt As UserPointNew, ByRef EndPt As UserPointNew, ByRef towps() As UserPointNew)
        towps = Nothing
        PrePt = New UserPointNew
        tempBackPs = New Collection
        tempBackPs.Add(spt)
        tempBackPs.Add(ept)
        '根据起点终点找assize点的连接点 然后根据连接点查找上一个点的角度 至角度最小 Second 1 2 3
        Dim initObj As CadLib.GraphicsBlock = ept.Obj
        Dim Angle As Double = ept.Angle
        Dim curAngle As Double = 0
        Dim Pos As Integer = 0
        If IsS = True Then 'iS为true时是 从右击获取左起点线段
            Do While True
                Dim tempPt As UserPointNew = CType(tempBackPs(tempBackPs.Count), UserPointNew)
                curAngle = tempPt.Angle
                Pos = AllPsIndexOf(AllPs, tempPt.pt)
                If IsFindNextPt(Pos) = False Then '----断裂（跳转线）
                    Exit Do
                End If
                Dim tempPt1 As UserPointNew = Nothing
                '添加了点的方向处理
                If FindSThirdPt(Pos, CType(tempBackPs(tempBackPs.Count - 1), UserPointNew), CType(tempBackPs(tempBackPs.Count), UserPointNew), curAngle, tempPt1) = False Then
                    Exit Do '------没有可连接的线 如果是可选也是到该处
                End If

                '判断是否是新加点是连接线
                Dim newObj As CadLib.GraphicsBlock = tempPt1.Obj

                ' Stops when a line continues straight on from the start line: its ends lie on the
                ' start line and the step points the same way as ept's angle, so the chain does
                ' not run back along its own start.
                If TypeOf initObj Is CadLib.PolyLineBlock AndAlso TypeOf newObj Is CadLib.PolyLineBlock Then
                    '获取连接线的端点
                    Dim p1 As CadLib.PointDouble
                    Dim p2 As CadLib.PointDouble
                    newObj.GetBegEndPoint(p1, p2)
                    If ComponentMath.IsOnSameLine(p1, p2, spt.pt, ept.pt) = True Then
                        '是同一条线 排除线连接线
                        Dim p3 As UserPointNew = CType(tempBackPs(tempBackPs.Count), UserPointNew)
                        Dim tempAngle As Double = ComponentMath.GetLineAngle(p3.pt, tempPt1.pt)
                        If ComponentMath.IsSameAngle2(Angle, tempAngle) = True Then
                            Exit Do
                        End If
                    End If
                End If

                Dim blockInfo2 As BlockInfo = BlockInfoDic(tempPt1.Tkey)
                ' Type 0 pieces always pass and are remembered in towps; only the first two are
                ' kept.
                If blockInfo2.type = 0 Or blockInfo2.type = type Then
                    If blockInfo2.type = 0 Then
                        If towps Is Nothing Then
                            ReDim towps(0)
                            towps(0) = tempPt1
                        ElseIf towps.Length < 2 Then
                            ReDim Preserve towps(1)
                            towps(1) = tempPt1
                        End If
                    End If
                    tempBackPs.Add(tempPt1)
                Else
                    PrePt = CType(tempBackPs(tempBackPs.Count), UserPointNew)
                    EndPt = tempPt1
                    Exit Sub
                End If
            Loop
            ' Reached on a dead end, a flagged side or the straight-on stop, so EndPt is the last
            ' end actually added.
            EndPt = CType(tempBackPs(tempBackPs.Count), UserPointNew)
        Else
            Do While True
                Dim tempPt As UserPointNew = CType(tempBackPs(tempBackPs.Count), UserPointNew)
                curAngle = tempPt.Angle
                Pos = AllPsIndexOf(AllPs, tempPt.pt)
                If IsFindNextPt(Pos) = False Then '--------------断裂（跳转线）
                    Exit Do
                End If
                Dim tempPt1 As UserPointNew = Nothing
                If FindNThirdPt(Pos, CType(tempBackPs(tempBackPs.Count - 1), UserPointNew), CType(tempBackPs(tempBackPs.Count), UserPointNew), curAngle, tempPt1) = False Then
                    Exit Do
                End If
                Dim blockInfo1 As BlockInfo = BlockInfoDic(tempPt1.Tkey)
                Dim newObj As CadLib.GraphicsBlock = tempPt1.Obj

                If TypeOf initObj Is CadLib.PolyLineBlock AndAlso TypeOf newObj Is CadLib.PolyLineBlock Then
                    '获取连接线的端点
                    Dim p1 As CadLib.PointDouble
                    Dim p2 As CadLib.PointDouble
                    newObj.GetBegEndPoint(p1, p2)
                    If ComponentMath.IsOnSameLine(p1, p2, spt.pt, ept.pt) = True Then

                        Dim p3 As UserPointNew = CType(tempBackPs(tempBackPs.Count), UserPointNew)
                        Dim tempAngle As Double = ComponentMath.GetLineAngle(p3.pt, tempPt1.pt)
                        If ComponentMath.IsSameAngle2(Angle, tempAngle) = True Then
                            Exit Do
                        End If
                    End If
                End If
                If blockInfo1.type = 0 Or blockInfo1.type = type Then
                    tempBackPs.Add(tempPt1)
                    If blockInfo1.type = 0 Then
                        If towps Is Nothing Then
                            ReDim towps(0)
                            towps(0) = tempPt1
                        ElseIf towps.Length < 2 Then
                            ReDim Preserve towps(1)
                            towps(1) = tempPt1
                        End If
                    End If
                Else
                    PrePt = CType(tempBackPs(tempBackPs.Count), UserPointNew)
                    EndPt = tempPt1
                    Exit Sub
                End If
            Loop
            EndPt = CType(tempBackPs(tempBackPs.Count), UserPointNew)
        End If

    End Sub
    '左击获取元件
    Private Sub FindLine1(ByVal spt As UserPointNew, ByVal ept As UserPointNew, ByVal IsS As Boolean, ByRef tempBackPs As Collection)
        ' Like FindLine without type checks: the chain continues only while the start piece and
        ' each new piece are straight, returning as soon as either is not, and it also stops when
        ' a piece continues collinear in the start direction.
        tempBackPs = New Collection
        tempBackPs.Add(spt)
        tempBackPs.Add(ept)
        '根据起点终点找assize点的连接点 然后根据连接点查找上一个点的角度 至角度最小 Second 1 2 3
        Dim initObj As CadLib.GraphicsBlock = ept.Obj
        Dim Angle As Double = ept.Angle
        Dim curAngle As Double = 0
        Dim Pos As Integer = 0
        If IsS = True Then
            Do While True
                Dim tempPt As UserPointNew = CType(tempBackPs(tempBackPs.Count), UserPointNew)
                curAngle = tempPt.Angle
                Pos = AllPsIndexOf(AllPs, tempPt.pt)
                If IsFindNextPt(Pos) = False Then
                    Exit Do
                End If
                Dim tempPt1 As UserPointNew = Nothing

                If FindSThirdPt(Pos, CType(tempBackPs(tempBackPs.Count - 1), UserPointNew), CType(tempBackPs(tempBackPs.Count), UserPointNew), curAngle, tempPt1) = False Then
                    Exit Do
                End If

                '判断是否是新加点是连接线
                Dim newObj As CadLib.GraphicsBlock = tempPt1.Obj

                If TypeOf initObj Is CadLib.PolyLineBlock AndAlso TypeOf newObj Is CadLib.PolyLineBlock Then
                    '获取连接线的端点
                    Dim p1 As CadLib.PointDouble
                    Dim p2 As CadLib.PointDouble
                    newObj.GetBegEndPoint(p1, p2)
                    If ComponentMath.IsOnSameLine(p1, p2, spt.pt, ept.pt) = True Then
                        '是同一条线
                        Dim p3 As UserPointNew = CType(tempBackPs(tempBackPs.Count), UserPointNew)
                        Dim tempAngle As Double = ComponentMath.GetLineAngle(p3.pt, tempPt1.pt)
                        If ComponentMath.IsSameAngle2(Angle, tempAngle) = True Then
                            Exit Do
                        End If
                    End If
                Else
                    '不存在该点
                    Return
                End If

                tempBackPs.Add(tempPt1)
            Loop
        Else
            Do While True
                Dim tempPt As UserPointNew = CType(tempBackPs(tempBackPs.Count), UserPointNew)
                curAngle = tempPt.Angle
                Pos = AllPsIndexOf(AllPs, tempPt.pt)
                If IsFindNextPt(Pos) = False Then
                    Exit Do
                End If
                Dim tempPt1 As UserPointNew = Nothing
                If FindNThirdPt(Pos, CType(tempBackPs(tempBackPs.Count - 1), UserPointNew), CType(tempBackPs(tempBackPs.Count), UserPointNew), curAngle, tempPt1) = False Then
                    Exit Do
                End If
                Dim blockInfo1 As BlockInfo = BlockInfoDic(tempPt1.Tkey)
                Dim newObj As CadLib.GraphicsBlock = tempPt1.Obj
                If TypeOf initObj Is CadLib.PolyLineBlock AndAlso TypeOf newObj Is CadLib.PolyLineBlock Then
                    '获取连接线的端点
                    Dim p1 As CadLib.PointDouble
                    Dim p2 As CadLib.PointDouble
                    newObj.GetBegEndPoint(p1, p2)
                    If ComponentMath.IsOnSameLine(p1, p2, spt.pt, ept.pt) = True Then
                        '是同一条线
                        Dim p3 As UserPointNew = CType(tempBackPs(tempBackPs.Count), UserPointNew)
                        Dim tempAngle As Double = ComponentMath.GetLineAngle(p3.pt, tempPt1.pt)
                        If ComponentMath.IsSameAngle2(Angle, tempAngle) = True Then
                            Exit Do
                        End If
                    End If
                Else
                    '不存在该点
                    Return
                End If

                tempBackPs.Add(tempPt1)

            Loop
        End If
    End Sub

    ''' <summary>
    ''' Variant of FindSThirdPt for GetEndLinesByPt: neighbours at the same angle are skipped rather
    ''' than tie-broken, and the chosen piece is refused when either of its sides is flagged, so
    ''' each piece joins the chain at most once.
    ''' </summary>
    Private Function FindEndSThirdPt(ByVal pos As Integer, ByVal spt As UserPointNew, ByVal Pt As UserPointNew, ByVal Angle As Double, ByRef RePt As UserPointNew) As Boolean
        '获取最小角度的线作为线回来,并且两个角的差最小
        Dim tempAngle As Double = Double.MaxValue
        Dim tempa As Double = 0
        Dim IsEnd As Boolean = True '假如连接的点没有闭合则 查找Pt所在串是否是转角将进行转弯处理
        Dim Index As Integer = 1
        Dim ldis As Double = CalcDistance(spt.pt, Pt.pt)
        Dim lineIndex As Integer = 1 '获取线段的位置
        Dim tempPt As UserPointNew = Nothing
        Dim lineData As DataNew
        Dim tempData As DataNew
        For i As Integer = 1 To LinkPsAngle(pos).Count
            tempPt = CType(LinkPsAngle(pos).Item(i), UserPointNew)
            If tempPt.index = Pt.index Then
                Continue For
            End If

            If Math.Abs(Angle - tempPt.Angle) < 0.00001 Then
                Continue For
            End If
            IsEnd = False
            tempa = Angle - tempPt.Angle
            If tempa < 0 Then tempa = tempa + 360
            If tempa < tempAngle Then
                tempAngle = tempa
                Index = tempPt.index
                tempData = CType(DataPs(Index - 1), DataNew)
                If IsSamePoint(tempData.pt1.pt, Pt.pt) = True Then
                    RePt = tempData.pt2
                Else
                    RePt = tempData.pt1
                End If
            End If
        Next
        If IsEnd = True Then
            '标记原来的点已经处理
            RePt = spt
            lineIndex = Pt.index
            lineData = CType(DataPs(lineIndex - 1), DataNew)
            If IsSamePoint(lineData.pt1.pt, Pt.pt) = True Then
                If lineData.Left = True OrElse lineData.Right = True Then
                    Return False
                Else
                    lineData.Left = True
                    DataPs(lineIndex - 1) = lineData
                    Return True
                End If
            Else
                If lineData.Left = True OrElse lineData.Right = True Then
                    Return False
                Else
                    lineData.Right = True
                    DataPs(lineIndex - 1) = lineData
                    Return True
                End If
            End If
        Else
            tempData = CType(DataPs(Index - 1), DataNew)
            If IsSamePoint(tempData.pt1.pt, Pt.pt) = True Then
                If tempData.Left = True OrElse tempData.Right = True Then
                    Return False
                Else
                    tempData.Left = True
                    DataPs(Index - 1) = tempData
                    Return True
                End If
            Else
                If tempData.Left = True OrElse tempData.Right = True Then
                    Return False
                Else
                    tempData.Right = True
                    DataPs(Index - 1) = tempData
                    Return True
                End If
            End If
        End If
    End Function

    '其中一个修改就是删除极小线段
    '假如是抹平断裂点的数据集合
    Public Sub UnionPsToUnion(ByVal Ps As Collection, ByRef Union As UnionBlock)
        ' Turns a walk into a UnionBlock of ordered pieces. Record 1 gives only the start point;
        ' each later record holds the piece ending at its point. Consecutive pieces that
        ' UnionTowObj joins at their shared point are merged first, and curPt tracks the end
        ' reached so each line is emitted running along the walk. Fewer than two records leave
        ' Union unchanged.
        If Ps Is Nothing OrElse Ps.Count < 2 Then Exit Sub
        Union = New UnionBlock
        Dim firstPts() As CadLib.PointDouble = Nothing
        Dim Obj1 As CadLib.GraphicsBlock = Nothing
        Dim Obj2 As CadLib.GraphicsBlock = Nothing
        Dim SPro As CadLib.GraphicsBlock = Nothing
        Dim firstEmitted As CadLib.GraphicsBlock = Nothing
        Dim tempEndObj As CadLib.GraphicsBlock = Nothing
        tempEndObj = CType(Ps.Item(2), UserPointNew).Obj
        Dim curPt As CadLib.PointDouble = New CadLib.PointDouble
        '获取第一个对象第二个点的数据 为了比较而已
        Dim tempsPt As CadLib.PointDouble = New CadLib.PointDouble
        Dim tempePt As CadLib.PointDouble = New CadLib.PointDouble
        tempEndObj.GetBegEndPoint(tempsPt, tempePt)
        ' curPt starts at the end of the first piece away from record 2's point, which is the
        ' walk's starting point.
        If IsSamePoint(tempsPt, CType(Ps.Item(2), UserPointNew).pt) = True Then
            curPt = tempePt
        Else
            curPt = tempsPt
        End If
        Dim i As Integer = 0
        '添加到数据作为基准
        For i = 3 To Ps.Count
            Obj1 = CType(Ps.Item(i), UserPointNew).Obj
            Obj2 = Nothing
            ' Merged pieces keep growing in tempEndObj; only when a merge fails is the accumulated
            ' piece emitted and the new piece taken up.
            If UnionTowObj(tempEndObj, Obj1, CType(Ps(i - 1), UserPointNew).pt, Obj2) = True Then
                '抹平 两条一样的线只要前面一条线 一条弧段的末尾和起点一样 不能使用UnionTowObj
                tempEndObj = Obj2 '接头有交点的处理
            Else
                ' firstEmitted remembers the first piece emitted, for the closing merge below.
                If firstEmitted Is Nothing Then
                    '假如是第一个图元记录下来，第一条线
                    firstEmitted = tempEndObj
                End If
                If TypeOf tempEndObj Is CadLib.PolyLineBlock Then
                    Dim sPt As CadLib.PointDouble = New CadLib.PointDouble
                    Dim ePt As CadLib.PointDouble = New CadLib.PointDouble
                    tempEndObj.GetBegEndPoint(sPt, ePt)
                    ' A line is emitted from curPt to its other end, reversing the stored order
                    ' when needed, and curPt moves to that other end.
                    If IsSamePoint(curPt, sPt) = True Then
                        '第一个对象结束点是上一个的商权点
                        Union.data.Add(LayerObjectClass.ConstructGraphy(sPt, ePt))
                        curPt = ePt
                    Else
                        Union.data.Add(LayerObjectClass.ConstructGraphy(ePt, sPt))
                        curPt = sPt
                    End If
                Else '弧
                    Dim ArcPt As CadLib.PointDouble = GetOriginPtByMbr(tempEndObj.DblMbr)
                    Dim ArcR As Double = GetRadiusByMbr(tempEndObj.DblMbr)
                    Dim ArcSAng As Double = 360 - CType(tempEndObj, ArcBlock).EndAng
                    Dim ArcEAng As Double = 360 - CType(tempEndObj, ArcBlock).StartAng
                    Dim sPt As CadLib.PointDouble = New CadLib.PointDouble
                    Dim ePt As CadLib.PointDouble = New CadLib.PointDouble
                    '进行处理 弧和线的数据集合
                    tempEndObj.GetBegEndPoint(sPt, ePt)
                    '加条件 是在弧上的终点 否则就是
                    Dim tempArc_aP As CadLib.PointDouble = ComponentMath.GetLineArcMiddlePoint(tempEndObj)  '获取弧线的中间点
                    ' An arc whose midpoint lies on its chord is emitted as a straight line; other
                    ' arcs keep their own angular direction and only curPt is advanced to the end
                    ' not yet reached.
                    If IsOnLine(tempArc_aP, sPt, ePt) = True Then
                        '同一个对象
                        If IsSamePoint(curPt, sPt) = True Then
                            Union.data.Add(LayerObjectClass.ConstructGraphy(sPt, ePt))
                            curPt = ePt
                        Else
                            Union.data.Add(LayerObjectClass.ConstructGraphy(ePt, sPt))
                            curPt = sPt
                        End If
                    Else
                        Union.data.Add(LayerObjectClass.ConstructGraphy(ArcPt, ArcR, ArcSAng, ArcEAng))
                        If IsSamePoint(curPt, sPt) = True Then curPt = ePt Else curPt = sPt
                    End If
                End If
                tempEndObj = Obj1
            End If
        Next
        '处理第二个元件
        If firstEmitted Is Nothing Then
            ' Everything merged into one piece: it is emitted as is, and an arc whose ends
            ' coincide stays an arc.
            If TypeOf tempEndObj Is CadLib.PolyLineBlock Then
                Dim lineSPt As New CadLib.PointDouble
                Dim lineEPt As New CadLib.PointDouble
                tempEndObj.GetBegEndPoint(lineSPt, lineEPt)
                '直接添加
                Union.data.Add(LayerObjectClass.ConstructGraphy(lineSPt, lineEPt))
            Else
                Dim ArcPt As CadLib.PointDouble = GetOriginPtByMbr(tempEndObj.DblMbr)
                Dim ArcR As Double = GetRadiusByMbr(tempEndObj.DblMbr)
                Dim ArcSAng As Double = 360 - CType(tempEndObj, ArcBlock).EndAng
                Dim ArcEAng As Double = 360 - CType(tempEndObj, ArcBlock).StartAng
                Dim sPt As CadLib.PointDouble = New CadLib.PointDouble
                Dim ePt As CadLib.PointDouble = New CadLib.PointDouble
                tempEndObj.GetBegEndPoint(sPt, ePt)
                Dim tempArc_aP As CadLib.PointDouble = ComponentMath.GetLineArcMiddlePoint(tempEndObj)
                If IsSamePoint(sPt, ePt) = True Then
                    Union.data.Add(LayerObjectClass.ConstructGraphy(ArcPt, ArcR, ArcSAng, ArcEAng))
                Else '假如是混合线 弧 的终点在线弧上相交，否则每个部分分割
                    If IsOnLine(tempArc_aP, sPt, ePt) = True Then
                        '是同一个对象
                        Union.data.Add(LayerObjectClass.ConstructGraphy(sPt, ePt))
                    Else
                        Union.data.Add(LayerObjectClass.ConstructGraphy(ArcPt, ArcR, ArcSAng, ArcEAng))
                    End If
                End If
            End If
        Else
            '自由处理，假如自由处理是第一个数据和第二个数据，可以被整合
            Dim boardObjs As GraphicsBlock = Nothing
            ' The last piece may also join the first across the start point; if so, the joined
            ' piece is appended and the separate first piece, at position 1, is removed.
            If UnionTowObj(tempEndObj, firstEmitted, CType(Ps(1), UserPointNew).pt, boardObjs) = True Then
                tempEndObj = boardObjs
                If TypeOf tempEndObj Is CadLib.PolyLineBlock Then
                    Dim lineSPt As New CadLib.PointDouble
                    Dim lineEPt As New CadLib.PointDouble
                    tempEndObj.GetBegEndPoint(lineSPt, lineEPt)
                    '直接添加
                    Union.data.Add(LayerObjectClass.ConstructGraphy(lineSPt, lineEPt))
                Else
                    Dim ArcPt As CadLib.PointDouble = GetOriginPtByMbr(tempEndObj.DblMbr)
                    Dim ArcR As Double = GetRadiusByMbr(tempEndObj.DblMbr)
                    Dim ArcSAng As Double = 360 - CType(tempEndObj, ArcBlock).EndAng
                    Dim ArcEAng As Double = 360 - CType(tempEndObj, ArcBlock).StartAng
                    Dim sPt As CadLib.PointDouble = New CadLib.PointDouble
                    Dim ePt As CadLib.PointDouble = New CadLib.PointDouble
                    tempEndObj.GetBegEndPoint(sPt, ePt)
                    Dim tempArc_aP As CadLib.PointDouble = ComponentMath.GetLineArcMiddlePoint(tempEndObj)
                    If IsOnLine(tempArc_aP, sPt, ePt) = True Then
                        '是同一个对象
                        Union.data.Add(LayerObjectClass.ConstructGraphy(sPt, ePt))
                    Else
                        Union.data.Add(LayerObjectClass.ConstructGraphy(ArcPt, ArcR, ArcSAng, ArcEAng))
                    End If
                End If
                Union.data.Remove(1) 'Union 包括 2 3  正解的时候正确 偏解的时候有问题 --------还会存在闭合问题 ------- 一个弧线相接的也可以抹口
            Else
                If TypeOf tempEndObj Is CadLib.PolyLineBlock Then
                    Dim lineSPt As New CadLib.PointDouble
                    Dim lineEPt As New CadLib.PointDouble
                    tempEndObj.GetBegEndPoint(lineSPt, lineEPt)
                    If IsSamePoint(curPt, lineSPt) = True Then
                        Union.data.Add(LayerObjectClass.ConstructGraphy(lineSPt, lineEPt))
                    Else
                        Union.data.Add(LayerObjectClass.ConstructGraphy(lineEPt, lineSPt))
                    End If
                Else
                    Dim ArcPt As CadLib.PointDouble = GetOriginPtByMbr(tempEndObj.DblMbr)
                    Dim ArcR As Double = GetRadiusByMbr(tempEndObj.DblMbr)
                    Dim ArcSAng As Double = 360 - CType(tempEndObj, ArcBlock).EndAng
                    Dim ArcEAng As Double = 360 - CType(tempEndObj, ArcBlock).StartAng
                    Dim sPt As CadLib.PointDouble = New CadLib.PointDouble
                    Dim ePt As CadLib.PointDouble = New CadLib.PointDouble
                    tempEndObj.GetBegEndPoint(sPt, ePt)
                    Dim tempArc_aP As CadLib.PointDouble = ComponentMath.GetLineArcMiddlePoint(tempEndObj)
                    If IsOnLine(tempArc_aP, sPt, ePt) = True Then
                        '是同一个对象
                        If IsSamePoint(curPt, sPt) = True Then
                            Union.data.Add(LayerObjectClass.ConstructGraphy(sPt, ePt))
                        Else
                            Union.data.Add(LayerObjectClass.ConstructGraphy(ePt, sPt))
                        End If
                    Else
                        Union.data.Add(LayerObjectClass.ConstructGraphy(ArcPt, ArcR, ArcSAng, ArcEAng))
                    End If
                End If
            End If
        End If
        ' A single arc spanning about 360 or about 0 degrees, within 0.5, is a full circle; it is
        ' replaced by two half arcs, 0 to 180 and 180 to 360, on the same centre and radius.
        If Union.data.Count = 1 Then
            '解决解第一个线段和最后一个线段合并过来的数据是一个弧段直接是封闭圆的问题
            Dim tempBlock As CadLib.GraphicsBlock = CType(Union.data.Item(1), CadLib.GraphicsBlock)
            If TypeOf tempBlock Is CadLib.ArcBlock Then
                Dim sang As Double = 360 - CType(tempBlock, CadLib.ArcBlock).EndAng
                Dim eang As Double = 360 - CType(tempBlock, CadLib.ArcBlock).StartAng
                If Math.Abs(Math.Abs(eang - sang) - 360) < 0.5 OrElse Math.Abs(eang - sang) < 0.5 Then
                    '封圆
                    Union.data.Clear()
                    Dim tempPt1 As CadLib.PointDouble = GetOriginPtByMbr(tempBlock.DblMbr)
                    Dim tempR As Double = GetRadiusByMbr(tempBlock.DblMbr)
                    Dim BkArc1 As CadLib.ArcBlock = LayerObjectClass.ConstructGraphy(tempPt1, tempR, 0, 180)
                    Dim BkArc2 As CadLib.ArcBlock = LayerObjectClass.ConstructGraphy(tempPt1, tempR, 180, 360)
                    Union.data.Add(BkArc1)
                    Union.data.Add(BkArc2)
                End If
            End If
        End If
        LayerObjectClass.SetUnionDblMbr(Union)
    End Sub
    '***是否有数据需要注意 添加数据的判断是否能扩展弧是可变直径式的
    'Ps是用户数据集合，Union是返回的面域，Dic是图层单元和键值
    Public Sub UnionPsToUnionWithData(ByVal Ps As Collection, ByRef Union As UnionBlock)
        ' Builds the union without merging, starting at record 1's point and orienting each line
        ' from curPt; each piece gets ObjCode from its type's last digit and PatternCode from the
        ' remaining tens. A key missing from BlockInfoDic stops the build, leaving the pieces
        ' added so far.
        If Ps Is Nothing OrElse Ps.Count < 2 Then Exit Sub
        Union = New UnionBlock
        Dim curPt As CadLib.PointDouble = CType(Ps.Item(1), UserPointNew).pt
        Dim i As Integer = 0
        Dim obj As CadLib.GraphicsBlock
        Dim tempInfo As BlockInfo
        For i = 2 To Ps.Count
            obj = CType(Ps.Item(i), UserPointNew).Obj
            If BlockInfoDic.ContainsKey(CType(Ps.Item(i), UserPointNew).Tkey) = False Then
                Return
            End If
            tempInfo = BlockInfoDic(CType(Ps.Item(i), UserPointNew).Tkey)
            Dim tmpObj As CadLib.GraphicsBlock = Nothing
            '直接使用补全数据
            If TypeOf obj Is CadLib.PolyLineBlock Then
                Dim sPt As CadLib.PointDouble = New CadLib.PointDouble
                Dim ePt As CadLib.PointDouble = New CadLib.PointDouble
                obj.GetBegEndPoint(sPt, ePt)
                If IsSamePoint(sPt, curPt) = True Then
                    tmpObj = ConstructGraphy(sPt, ePt)
                    curPt = ePt
                Else
                    tmpObj = ConstructGraphy(ePt, sPt)
                    curPt = sPt
                End If
            Else
                Dim ArcPt As CadLib.PointDouble = GetOriginPtByMbr(obj.DblMbr)
                Dim ArcR As Double = GetRadiusByMbr(obj.DblMbr)
                Dim ArcSAng As Double = 360 - CType(obj, ArcBlock).EndAng
                Dim ArcEAng As Double = 360 - CType(obj, ArcBlock).StartAng
                Dim sPt As CadLib.PointDouble = New CadLib.PointDouble
                Dim ePt As CadLib.PointDouble = New CadLib.PointDouble
                obj.GetBegEndPoint(sPt, ePt)
                Dim tempArc_aP As CadLib.PointDouble = ComponentMath.GetLineArcMiddlePoint(obj)
                If IsOnLine(tempArc_aP, sPt, ePt) = True Then
                    '是同一个对象
                    If IsSamePoint(sPt, curPt) = True Then tmpObj = ConstructGraphy(sPt, ePt) Else tmpObj = ConstructGraphy(ePt, sPt)
                Else
                    tmpObj = ConstructGraphy(ArcPt, ArcR, ArcSAng, ArcEAng)
                End If
                If IsSamePoint(sPt, curPt) = True Then curPt = ePt Else curPt = sPt
            End If
            ' Example: type 37 gives ObjCode 7 and PatternCode (37 - 7) / 10 = 3.
            tmpObj.ObjCode = tempInfo.type Mod 10
            tmpObj.PatternCode = CInt(Math.Abs((tempInfo.type - tmpObj.ObjCode) / 10))
            Union.data.Add(tmpObj)
        Next
        LayerObjectClass.SetUnionDblMbr(Union)
    End Sub

    '抹平断裂线段,假如是除了首尾之外的抹平最近的
    Public Sub UnionPsToUnion(ByVal Ps As ArrayList, ByRef Union As UnionBlock)
        '抹平最外面的线和第二个线，抹平线和弧段，最靠近的线
        If Ps Is Nothing Then Exit Sub
        ' Copies the ArrayList into a Collection in the same order and hands it to the Collection
        ' form; Nothing leaves Union unchanged.
        Dim tempPs As Collection = New Collection
        Dim tempPs1 As UserPointNew = Nothing
        For Each tempPs1 In Ps
            tempPs.Add(tempPs1)
        Next
        UnionPsToUnion(tempPs, Union)
    End Sub

    '判断两个是否抹口
    Public Shared Function UnionTowObj(ByVal Obj1 As CadLib.GraphicsBlock, ByVal Obj2 As CadLib.GraphicsBlock, _
                                       ByVal cpt As CadLib.PointDouble, ByRef UnionObj As CadLib.GraphicsBlock) As Boolean

        '假如是弧段的情况下
        If TypeOf Obj1 Is CadLib.ArcBlock AndAlso TypeOf Obj2 Is CadLib.ArcBlock Then
            '中心点相同半径相同的情况下 是弧
            Dim opt1 As CadLib.PointDouble
            ' Two arcs can join only if they lie on the same circle; IsSameArc is given the same 0
            ' to 90 range for both, so only centre and radius can differ. When they differ, no
            ' Return is reached and the function gives its default False, as it does for a line
            ' paired with an arc.
            Dim r1 As Double
            Dim sang1 As Double
            Dim eang1 As Double
            opt1 = ComponentMath.GetOriginPtByMbr(Obj1.DblMbr)
            r1 = ComponentMath.GetRadiusByMbr(Obj1.DblMbr)
            sang1 = 360 - CType(Obj1, CadLib.ArcBlock).EndAng
            eang1 = 360 - CType(Obj1, CadLib.ArcBlock).StartAng

            Dim opt2 As CadLib.PointDouble
            Dim r2 As Double
            Dim sang2 As Double
            Dim eang2 As Double
            opt2 = ComponentMath.GetOriginPtByMbr(Obj2.DblMbr)
            r2 = ComponentMath.GetRadiusByMbr(Obj2.DblMbr)
            sang2 = 360 - CType(Obj2, CadLib.ArcBlock).EndAng
            eang2 = 360 - CType(Obj2, CadLib.ArcBlock).StartAng
            '判断是否是在一起的弧段
            If ComponentMath.IsSameArc(opt1, r1, 0, 90, opt2, r2, 0, 90) = True Then
                '转为同一个弧段之后 断开的点是共同点
                If Math.Abs(sang1 - eang2) < 0.1 OrElse Math.Abs(Math.Abs(sang1 - eang2) - 360) < 0.1 Then
                    Dim tPt1 As CadLib.PointDouble
                    Dim tPt2 As CadLib.PointDouble
                    tPt1 = ComponentMath.GetExtendPt(opt1, sang1, r1)
                    tPt2 = ComponentMath.GetExtendPt(opt2, eang2, r2)

                    If IsSamePoint(tPt1, tPt2) = True Then
                        UnionObj = LayerObjectClass.ConstructGraphy(opt1, r1, sang2, eang1)
                        Return True
                    Else '可能存在共斜率的情况
                        Return False
                    End If
                ElseIf Math.Abs(eang1 - sang2) < 0.1 OrElse Math.Abs(Math.Abs(eang1 - sang2) - 360) < 0.1 Then
                    Dim tPt1 As CadLib.PointDouble
                    Dim tPt2 As CadLib.PointDouble
                    tPt1 = ComponentMath.GetExtendPt(opt1, eang1, r1)
                    tPt2 = ComponentMath.GetExtendPt(opt2, sang2, r2)
                    If ComponentMath.IsSamePoint(tPt1, tPt2) = True Then
                        UnionObj = LayerObjectClass.ConstructGraphy(opt1, r1, sang1, eang2)
                        Return True
                    Else '可能存在共斜率的情况
                        Return False
                    End If
                Else
                    Return False
                End If
            End If
        ElseIf TypeOf Obj1 Is CadLib.PolyLineBlock AndAlso TypeOf Obj2 Is CadLib.PolyLineBlock Then
            ' Lines: each line's direction is taken from its far end to cpt, the far end being the
            ' end that does not match cpt, or the first end if neither matches. When IsSameAngle
            ' holds and IsSameAngle1 does not, the two lines are joined into one running from far
            ' end to far end.
            Dim fPt1, fPt2 As CadLib.PointDouble
            Dim sPt1, sPt2 As CadLib.PointDouble
            fPt1 = New CadLib.PointDouble
            fPt2 = New CadLib.PointDouble
            Obj1.GetBegEndPoint(fPt1, fPt2)
            sPt1 = New CadLib.PointDouble
            sPt2 = New CadLib.PointDouble
            Obj2.GetBegEndPoint(sPt1, sPt2)
            Dim tempASA As Double = 0
            Dim tempDF1 As CadLib.PointDouble
            Dim tempDF2A As CadLib.PointDouble
            tempDF1 = New CadLib.PointDouble
            tempDF2A = New CadLib.PointDouble
            '获取第一个对象和交点相同的点 为了使用两个线的角度不在一条直线上找最短的线段
            If ComponentMath.IsSamePoint(fPt1, cpt) = True Then
                tempASA = ComponentMath.GetLineAngle(fPt2, cpt)
                tempDF1 = fPt2
            Else
                tempASA = ComponentMath.GetLineAngle(fPt1, cpt)
                tempDF1 = fPt1
            End If

            '获取第二个对象和交点相同的点
            Dim tempBSB As Double = 0
            If ComponentMath.IsSamePoint(sPt1, cpt) = True Then
                tempBSB = ComponentMath.GetLineAngle(sPt2, cpt)
                tempDF2A = sPt2
            Else
                tempBSB = ComponentMath.GetLineAngle(sPt1, cpt)
                tempDF2A = sPt1
            End If
            '此处如果结果是相同的意味着想要存在一条线段，在一条线段上没有包含另外一条线段，
            '假如直接合并过来可能造成贴面的效果，没有将线段的一部分包括起来，这边表示忽略掉
            If ComponentMath.IsSameAngle(tempASA, tempBSB) = True AndAlso ComponentMath.IsSameAngle1(tempASA, tempBSB) = False Then
                UnionObj = LayerObjectClass.ConstructGraphy(tempDF1, tempDF2A)
                Return True
            Else
                Return False
            End If
        Else

            Return False
        End If
    End Function


End Class
