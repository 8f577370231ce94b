' Builds offset outlines for beam boards. GetBoard registers each curve with DrawCurve and records
' its board width in order, then finds the closed loops among the registered segments. It counts
' how often each segment key appears across all loops to split keys into outer and shared sets.
' Then, for each loop, CreateOutMidBoard1 walks consecutive segment pairs and offsets each by half
' its board width. The pieces are joined at offset intersections or bridge points into polylines.
' GetBoard must fill mGridBreak, mListWidth, mIsExpend and both key sets before the outline code
' reads them through GetGraphyData and GetWidthById.
Imports System.Drawing
Imports CadLib
Imports BelneVia
Imports GraphicsMathLib
Imports MxDrawXLib

''' <summary>
''' 出梁或中梁
''' </summary>
Partial Public Class BoardClass
    Inherits BaseClose

    ''' <summary>
    ''' Board widths in the order curves were accepted by DrawCurve; GetWidthById and GetGirderWidth
    ''' index it with a block's type value.
    ''' </summary>
    Private mListWidth As New List(Of Double)

    ''' <summary>
    ''' Copy of GetBoard's isOut; decides which segment keys receive a width and whether the offset
    ''' is positive or negative.
    ''' </summary>
    Private mIsExpend As Boolean

    ''' <summary>
    ''' Keys counted exactly once over all loops (outer edges); mHashSetIn holds keys counted more
    ''' than once. Both are only added to, so they accumulate across GetBoard calls on one instance.
    ''' </summary>
    Private mHashSetOut As New HashSet(Of Long)
    Private mHashSetIn As New HashSet(Of Long)

    Sub New()
        ' GetBoard later reads this store's Tkeylist and BlockInfoDic to find loops and to look up
        ' segment entities by key.
        mGridBreak = New GraphicsMathLib.GraphicsBlockDataClass()


    End Sub
    ''' 获取梁板
    Function GetBoard(ByRef curveCol As Collection, Optional ByVal isOut As Boolean = True) As List(Of MxDrawPolyline)
        ' Must be set before outlines are built, because GetWidthById reads it while each loop is
        ' walked.
        mIsExpend = isOut
        Dim index As Integer = 0

        For Each pcurve As MxDrawCurve In curveCol
            ' index advances only for accepted curves, so a width's list position equals the index
            ' DrawCurve received; if the second curve is rejected, the third gets index 1 and its
            ' width sits at position 1.
            If Not DrawCurve(pcurve, index) Then Continue For
            index += 1
            ' A curve without board-width data records 0, so its segments end up with a zero
            ' offset.
            Dim width = pcurve.GetxDataDouble2(JigsawBlockCode.board_width, 0)
            mListWidth.Add(width)
        Next

        Dim allclose() As Collection = Nothing
        Dim closeFinder As New CloseClassNew
        closeFinder.SetData(mGridBreak.Tkeylist, mGridBreak.BlockInfoDic)
        ' allclose is filled by reference with one 1-based point collection per closed loop.
        closeFinder.GetAllClose(allclose)


        ' With no loop, the block store is cleared so the next call starts empty; widths and key
        ' sets are left as they are.
        If allclose Is Nothing OrElse allclose.Length = 0 Then
            mGridBreak.Tkeylist.Clear()
            mGridBreak.BlockInfoDic.Clear()
            Return Nothing
        End If
        ' Runs before any outline is built, since GetWidthById decides offsets from these two
        ' sets.
        GetInOutfid(allclose, mHashSetIn, mHashSetOut)

        '创建出梁
        Dim listend As New List(Of MxDrawPolyline)
        For index2 = 0 To allclose.Length - 1
            Dim ClosePsOut As Collection = GetDefualtClosePs(allclose(index2))
            '创建外轮廓线.
            Dim closeout1 As CadLib.GraphicsBlock = CreateOutMidBoard1(allclose(index2), isOut)
            If closeout1 Is Nothing Then Continue For
            Dim p2 = GraphicsBlocktoPl(closeout1)
            If p2 Is Nothing Then Continue For
            ' A polyline with fewer than three vertices encloses no area, so it is dropped instead
            ' of returned.
            If p2.NumVerts < 3 Then Continue For
            listend.Add(p2)
        Next
        Return listend


    End Function

    ''' 获取分段的几何信息
    Private Sub GetGraphyData(fno As Integer, infid As Long, upt1 As UserPointNew, upt2 As UserPointNew, ByRef graphy1 As GraphicsBlock, ByRef len As Double)
        ' Key -1 means the segment has no source entity: it becomes a plain chord between the two
        ' points with zero offset.
        Dim infid2 As Integer = CInt(infid)
        If infid2 = -1 Then
            graphy1 = LayerObjectClass.ConstructGraphy(upt1.pt, upt2.pt)
            len = 0
        Else
            graphy1 = mGridBreak.BlockInfoDic(infid2).obj
            ' For a polyline entity only the straight piece between the two loop points is used,
            ' not the whole polyline.
            If TypeOf graphy1 Is CadLib.PolyLineBlock Then
                graphy1 = LayerObjectClass.ConstructGraphy(upt1.pt, upt2.pt)
            Else
                Dim spt = upt1.pt
                Dim ept = upt2.pt
                ' For an arc, centre and radius come from its bounding rectangle and the angles
                ' from the two loop points, so only the sub-arc between them is rebuilt.
                Dim opt As PointDouble = ComponentMath.GetOriginPtByMbr(graphy1.DblMbr)
                Dim i = ComponentMath.GetRadiusByMbr(graphy1.DblMbr)
                Dim sa1 As Double = 0
                Dim ea1 As Double = 0
                LayerObjectClass.GetBegEndPtAngle(spt, ept, DirectCast(graphy1, ArcBlock), sa1, ea1)
                graphy1 = LayerObjectClass.ConstructGraphy(opt, i, sa1, ea1)
            End If

            ' A key that GetWidthById rejects is not offset at all.
            If Not GetWidthById(fno, infid2, len) Then
                len = 0
            End If
        End If
    End Sub
    Private Function CreateOutMidBoard1(BoardPS As Collection, Optional ByVal isOut As Boolean = True) As GraphicsBlock


#Region "1"
        Dim mPath As New Drawing2D.GraphicsPath()

        Dim mClose As New CloseClassNew

        ' mIsInt fixes the argument order of every intersection call below; the seed corner and
        ' the loop must use the same order or the outline would not close.
        Dim mIsInt As Boolean = mClose.IsInt(BoardPS)

        Dim mWidth1 As Integer = 0
        Dim mWidth2 As Integer = 0
        Dim Fno As Integer = 0
        Dim mGraphyRec As New CadLib.GraphyRec()
        Dim mGraphy1 As GraphicsBlock = Nothing
        Dim mGraphy2 As GraphicsBlock = Nothing

        Dim IntPt As PointDouble = Nothing
        '"起点()末点1和末点2的两个点，1是偏差小的那个点，
        Dim uPointNew1 As UserPointNew = CType(BoardPS(BoardPS.Count - 1), UserPointNew)
        Dim uPointNew2 As UserPointNew = CType(BoardPS(BoardPS.Count), UserPointNew)
        GetGraphyData(Fno, uPointNew2.Tkey, uPointNew1, uPointNew2, mGraphy1, mWidth1)
        uPointNew1 = CType(BoardPS(1), UserPointNew)
        uPointNew2 = CType(BoardPS(2), UserPointNew)
        GetGraphyData(Fno, uPointNew2.Tkey, uPointNew1, uPointNew2, mGraphy2, mWidth2)
        Dim ArcBlock2 As CadLib.ArcBlock = Nothing

        If mIsInt = False Then

            IntPt = LayerObjectClass.GetTowGraphyIntOutPt(mGraphy1, mWidth1, mGraphy2, mWidth2, Nothing)
            If ComponentMath.IsPtDblNothing(IntPt) Then
                Dim tpt() As CadLib.PointDouble = Nothing
                '无交点：创建轮廓线
                LayerObjectClass.GetPs(mGraphy1, mWidth1, mGraphy2, mWidth2, tpt)
                ' tpt(1) is where the loop's final line step ends in the IsS branch (pt(2) =
                ' tpt(1)), so the walk finishes on its starting corner.
                IntPt = tpt(1)
            End If
        Else
            IntPt = LayerObjectClass.GetTowGraphyIntOutPt(mGraphy2, mWidth2, mGraphy1, mWidth1, Nothing)
            If ComponentMath.IsPtDblNothing(IntPt) Then
                Dim tpt() As CadLib.PointDouble = Nothing
                '无交点：创建轮廓线
                LayerObjectClass.GetPs(mGraphy2, mWidth2, mGraphy1, mWidth1, tpt)
                ' Mirrors the line above: in the IsS = False branch the final line step ends on
                ' tpt(0).
                IntPt = tpt(0)
            End If
        End If

        Dim PolyLineBlock() As CadLib.PolyLineBlock = Nothing
        Dim ArcBlock1() As CadLib.ArcBlock = Nothing
        ' Each pass pairs the segment ending at point index1 with the next segment; at Count it
        ' wraps to the first segment, repeating the seed pair. IntPt is passed by reference and
        ' moves forward to the next corner each time.
        For index1 = 2 To BoardPS.Count
            If index1 = BoardPS.Count Then
                uPointNew1 = CType(BoardPS(index1 - 1), UserPointNew)
                uPointNew2 = CType(BoardPS(index1), UserPointNew)
                GetGraphyData(Fno, uPointNew2.Tkey, uPointNew1, uPointNew2, mGraphy1, mWidth1)
                uPointNew1 = CType(BoardPS(1), UserPointNew)
                uPointNew2 = CType(BoardPS(2), UserPointNew)
                GetGraphyData(Fno, uPointNew2.Tkey, uPointNew1, uPointNew2, mGraphy2, mWidth2)
            Else
                uPointNew1 = CType(BoardPS(index1 - 1), UserPointNew)
                uPointNew2 = CType(BoardPS(index1), UserPointNew)
                GetGraphyData(Fno, uPointNew2.Tkey, uPointNew1, uPointNew2, mGraphy1, mWidth1)
                uPointNew1 = CType(BoardPS(index1), UserPointNew)
                uPointNew2 = CType(BoardPS(index1 + 1), UserPointNew)
                GetGraphyData(Fno, uPointNew2.Tkey, uPointNew1, uPointNew2, mGraphy2, mWidth2)
            End If

            Dim LinePs() As CadLib.PointDouble = Nothing
            Dim Arcshape As New ArcShape
            ' The current segment is always mGraphy1; IsS tells GetBoradPartGraphy whether it
            ' arrives as the first or the second argument.
            If mIsInt = False Then
                GetBoradPartGraphy(IntPt, mGraphy1, mWidth1, mGraphy2, mWidth2, LinePs, Arcshape, True)
            Else
                GetBoradPartGraphy(IntPt, mGraphy2, mWidth2, mGraphy1, mWidth1, LinePs, Arcshape, False)
            End If

            If LinePs IsNot Nothing Then
                ' Three points mean a bridged corner with no intersection: corner to bridge start
                ' and bridge start to bridge end become two lines.
                If LinePs.Length > 2 Then
                    If PolyLineBlock Is Nothing Then
                        ReDim PolyLineBlock(1 - 1 + (2 - 1))
                        PolyLineBlock(0) = LayerObjectClass.ConstructGraphy(LinePs(0), LinePs(1))
                        PolyLineBlock(1) = LayerObjectClass.ConstructGraphy(LinePs(1), LinePs(2))
                    Else
                        ReDim Preserve PolyLineBlock(PolyLineBlock.Length - 1 + 2)
                        PolyLineBlock(PolyLineBlock.Length - 2) = LayerObjectClass.ConstructGraphy(LinePs(0), LinePs(1))
                        PolyLineBlock(PolyLineBlock.Length - 1) = LayerObjectClass.ConstructGraphy(LinePs(1), LinePs(2))
                    End If
                Else
                    If PolyLineBlock Is Nothing Then
                        ReDim PolyLineBlock(1 - 1)
                        PolyLineBlock(0) = LayerObjectClass.ConstructGraphy(LinePs(0), LinePs(1))
                    Else
                        ' A new piece that continues the last one in nearly the same direction
                        ' extends it: (0,0)-(100,0) followed by (100,0)-(200,0) becomes
                        ' (0,0)-(200,0).
                        If ComponentMath.IsSamePoint(PolyLineBlock(PolyLineBlock.Length - 1).ps(1), LinePs(0)) Then
                            Dim Angle1 As Double = ComponentMath.GetLineAngle(PolyLineBlock(PolyLineBlock.Length - 1).ps(0), PolyLineBlock(PolyLineBlock.Length - 1).ps(1))
                            Dim Angle2 As Double = ComponentMath.GetLineAngle(LinePs(0), LinePs(1))
                            ' The 0.1 tolerance is in the units GetLineAngle returns.
                            If Math.Abs(Angle1 - Angle2) < 0.1 Then
                                PolyLineBlock(PolyLineBlock.Length - 1) = LayerObjectClass.ConstructGraphy(PolyLineBlock(PolyLineBlock.Length - 1).ps(0), LinePs(1))
                            Else
                                ReDim Preserve PolyLineBlock(PolyLineBlock.Length - 1 + 1)
                                PolyLineBlock(PolyLineBlock.Length - 1) = LayerObjectClass.ConstructGraphy(LinePs(0), LinePs(1))
                            End If
                        Else
                            ReDim Preserve PolyLineBlock(PolyLineBlock.Length - 1 + 1)
                            PolyLineBlock(PolyLineBlock.Length - 1) = LayerObjectClass.ConstructGraphy(LinePs(0), LinePs(1))
                        End If
                    End If

                End If
            End If
            ' An arc was produced only when OriginPt is not empty.
            If Not ComponentMath.IsPtDblNothing(Arcshape.OriginPt) Then
                If ArcBlock1 Is Nothing Then
                    ReDim ArcBlock1(1 - 1)
                    ArcBlock1(0) = LayerObjectClass.ConstructGraphy(Arcshape.OriginPt, Arcshape.Radius, Arcshape.StartAngle, Arcshape.EndAngle)
                Else
                    ReDim Preserve ArcBlock1(ArcBlock1.Length - 1 + 1)
                    ArcBlock1(ArcBlock1.Length - 1) = LayerObjectClass.ConstructGraphy(Arcshape.OriginPt, Arcshape.Radius, Arcshape.StartAngle, Arcshape.EndAngle)
                End If
            End If
        Next


        ' Straight pieces and arcs are combined into one outline block, which GetBoard converts to
        ' a polyline.
        Return LayerObjectClass.ConstructGraphy(PolyLineBlock, ArcBlock1)


#End Region

    End Function

    ''' <summary>
    ''' 转成首尾相接
    ''' </summary>
    ''' <param name="closeps"></param>
    ''' <returns></returns>
    Private Function GetDefualtClosePs(closeps As Collection) As Collection
        ' The new first point keeps the position and index of point 1 but takes the key, entity
        ' and angle of point 2, so it carries the key of the segment leaving it; points 2..Count
        ' are copied unchanged.
        Dim newClosePs As New Collection

        '新增首节点.
        Dim newpt As New UserPointNew With {
            .Tkey = CType(closeps(2), UserPointNew).Tkey,        '外轮廓点.
            .Obj = CType(closeps(2), UserPointNew).Obj,
            .Angle = CType(closeps(2), UserPointNew).Angle,
            .pt = CType(closeps(1), UserPointNew).pt,
            .index = CType(closeps(1), UserPointNew).index
        }
        newClosePs.Add(newpt)
        For j = 2 To closeps.Count
            newClosePs.Add(closeps(j))
        Next
        Return newClosePs

    End Function

    ''' <summary>
    ''' 移除相近的点
    ''' </summary>
    ''' <param name="reclosePs"></param>
    Private Sub RemoveClosePt(reclosePs As Collection)

        ' Each entry holds a start and end index for a run of points to thin out.
        Dim Removelist As New List(Of List(Of Integer))

        For index1 = 1 To reclosePs.Count
            Dim pt1 = CType(reclosePs(index1), UserPointNew)

            '按顺序选取相同点.
            Dim onePaireList As New List(Of Integer)
            For Index2 = index1 + 1 To reclosePs.Count
                Dim pt2 = CType(reclosePs(Index2), UserPointNew)
                ' Coincident points are skipped here; only distinct points that are near each
                ' other are paired.
                If ComponentMath.IsSamePoint(pt1.pt, pt2.pt) Then Continue For
                ' Squared distance, so the test below means closer than about 31.6 units: points
                ' 20 apart give 400 and pair up, points 40 apart give 1600 and do not.
                Dim dis = (Math.Abs(pt1.pt.X - pt2.pt.X)) ^ 2 + (Math.Abs(pt1.pt.Y - pt2.pt.Y)) ^ 2
                If dis < 1000 Then
                    onePaireList.Add(index1)
                    onePaireList.Add(Index2)
                    ' Assigning index1 moves the outer loop past the matched point. The inner loop
                    ' keeps running with the same pt1 and may add more indices, but only the first
                    ' two are used.
                    index1 = Index2
                End If
            Next
            If onePaireList.Count > 0 Then
                Removelist.Add(onePaireList)
            End If
        Next
        For Each onePaireList In Removelist
            ' For a pair (3,5), j runs over 3 only and Remove(4) drops the single point between
            ' them.
            For j = onePaireList(0) To onePaireList(1) - 2
                reclosePs.Remove(j + 1)
            Next
        Next

    End Sub
    ''' 中梁：获取内外轮廓线的关键字
    Private Sub GetInOutfid(closePs() As Collection, ByRef pHasIn As HashSet(Of Long), ByRef pHasOut As HashSet(Of Long))
        ' Counts, per segment key, how many times it occurs over all loops.
        Dim pDicCount As New Dictionary(Of Long, Integer)




        Dim onelist As New List(Of Integer)
        '累加外轮廓线关键字

        For index2 = 2 To closePs(0).Count
            Dim onept = CType(closePs(0)(index2), UserPointNew)
            Dim fid = onept.Tkey
            If Not pDicCount.ContainsKey(fid) Then
                pDicCount.Add(fid, 1)
            Else
                pDicCount(fid) += 1
            End If

        Next


        For index1 = 1 To closePs.Length - 1
            For Index2 = 2 To closePs(index1).Count
                Dim onept = CType(closePs(index1)(Index2), UserPointNew)
                Dim fid = onept.Tkey
                If Not pDicCount.ContainsKey(fid) Then
                    pDicCount.Add(fid, 1)
                Else
                    pDicCount(fid) += 1
                End If

            Next
        Next
        'pDicCount中存的是fid出现的个数
        For Each kv In pDicCount
            '在外轮廓中仅出现一次的,是板外的
            If (kv.Value = 1) Then
                pHasOut.Add(kv.Key)
            Else '就是在中间的轮廓线.
                pHasIn.Add(kv.Key)
            End If
        Next

    End Sub
    ''' <summary>
    ''' 获取得图元板交线信息
    ''' </summary>
    ''' <param name="spt">起始点</param>
    ''' <param name="obj1">起始点所在实体1</param>
    ''' <param name="length1">起始点所在线到板边的距离1,</param>
    ''' <param name="obj2">起始点所在实体2</param>
    ''' <param name="length2">起始点所在线到板边的距离2</param>
    ''' <param name="LinePs">如果所得的板为直线段,记录交线端点</param>
    ''' <param name="Arc">如果所得的板为圆弧段,记录圆弧信息</param>
    ''' <param name="IsS">
    ''' IsS值为真则输入的第一个为线或曲线,为假则输入的第二个为线或曲线
    ''' </param>
    ''' <remarks>
    ''' g得到输入的起始点spt在偏移后的交点,如果有交点则写入交线信息到LinePs或Arc
    ''' </remarks>
    Private Sub GetBoradPartGraphy(ByRef spt As PointDouble, obj1 As GraphicsBlock, length1 As Integer, obj2 As GraphicsBlock, length2 As Integer, ByRef LinePs() As PointDouble, ByRef Arc As ArcShape, IsS As Boolean)
        ' Both outputs are reset, so the caller can tell from them whether this corner produced a
        ' line or an arc.
        LinePs = Nothing
        Arc = Nothing
        Dim opt1 As PointDouble = spt
        Dim IntPt As PointDouble = Nothing
        ' Intersection of the two segments after each is offset by its width; an empty point means
        ' they do not meet and bridge points from GetPs are used.
        IntPt = LayerObjectClass.GetTowGraphyIntOutPt(obj1, length1, obj2, length2, Nothing)
        ' IsS tells which argument is the segment being traced: obj1 when True, obj2 when False.
        If IsS Then
            If TypeOf obj1 Is CadLib.PolyLineBlock Then

                Dim pt() As PointDouble = Nothing
                If ComponentMath.IsPtDblNothing(IntPt) Then
                    Dim tpt() As CadLib.PointDouble = Nothing
                    '无交点：创建轮廓线
                    LayerObjectClass.GetPs(obj1, length1, obj2, length2, tpt)

                    ' Path is current corner, then bridge start, then bridge end, and the next
                    ' corner becomes the bridge end.
                    ReDim pt(2)
                    pt(0) = opt1
                    If (IsS) Then
                        pt(1) = tpt(0)
                        pt(2) = tpt(1)
                    Else
                        pt(1) = tpt(1)
                        pt(2) = tpt(0)
                    End If
                    spt = pt(2)
                Else
                    ReDim pt(1)
                    pt(0) = opt1
                    pt(1) = IntPt
                    ' With an intersection the piece is a single line to it, and the walk
                    ' continues from there.
                    spt = pt(1)
                End If
                LinePs = pt
                Arc = Nothing

            Else
                ' Arc segment without an intersection: an arc to the first bridge point plus a
                ' line across the bridge.
                Dim IntPt2() As PointDouble = Nothing

                If ComponentMath.IsPtDblNothing(IntPt) Then
                    Dim tpt() As CadLib.PointDouble = Nothing
                    '无交点：创建轮廓线
                    LayerObjectClass.GetPs(obj1, length1, obj2, length2, tpt)

                    ' The bridge points are stored in GetPs order. The arc runs from spt to IntPt2(0),
                    ' and the walk continues from IntPt2(1).
                    ReDim IntPt2(1)
                    IntPt2(0) = tpt(0)
                    IntPt2(1) = tpt(1)
                    '从弧的起始点作为直线段的起始点
                    LinePs = IntPt2
                    spt = IntPt2(1)
                    Dim opt As PointDouble = ComponentMath.GetOriginPtByMbr(obj1.DblMbr)
                    ' Radius is measured from the current corner, so the arc lies on the offset
                    ' circle through that corner rather than the original one.
                    Dim r = ComponentMath.CalcDistance(opt1.X, opt1.Y, opt.X, opt.Y)
                    Dim sa1 As Double = 0
                    Dim ea1 As Double = 0
                    LayerObjectClass.GetBegEndPtAngle(opt1, IntPt2(0), obj1, sa1, ea1)
                    Arc.OriginPt = opt
                    Arc.Radius = r
                    Arc.StartAngle = sa1
                    Arc.EndAngle = ea1

                Else
                    '如果得到的交点为圆弧的起始点
                    Dim opt As PointDouble = ComponentMath.GetOriginPtByMbr(obj1.DblMbr)
                    ' Same radius rule; the arc sweeps from the current corner to the
                    ' intersection, which becomes the next corner.
                    Dim r = ComponentMath.CalcDistance(opt1.X, opt1.Y, opt.X, opt.Y)
                    Dim sa1 As Double = ComponentMath.GetLineAngle(opt1, opt)
                    Dim ea1 As Double = ComponentMath.GetLineAngle(IntPt, opt)

                    LayerObjectClass.GetBegEndPtAngle(opt1, IntPt, obj1, sa1, ea1)
                    Arc.OriginPt = opt
                    Arc.Radius = r
                    Arc.StartAngle = sa1
                    Arc.EndAngle = ea1
                    spt = IntPt
                End If


            End If
        Else
            ' Same cases as above, with obj2 as the traced segment.
            If TypeOf obj2 Is CadLib.PolyLineBlock Then
                Dim pt() As PointDouble = Nothing
                If ComponentMath.IsPtDblNothing(IntPt) Then
                    Dim tpt() As CadLib.PointDouble = Nothing
                    '无交点：创建轮廓线
                    LayerObjectClass.GetPs(obj1, length1, obj2, length2, tpt)

                    ReDim pt(2)
                    pt(0) = opt1
                    If IsS Then
                        pt(1) = tpt(0)
                        pt(2) = tpt(1)
                    Else
                        pt(1) = tpt(1)
                        pt(2) = tpt(0)
                    End If
                    spt = pt(2)
                Else
                    ReDim pt(1)
                    pt(0) = opt1
                    pt(1) = IntPt
                    spt = pt(1)
                End If
                LinePs = pt
                Arc = Nothing

            Else
                Dim IntPt2() As PointDouble = Nothing
                If ComponentMath.IsPtDblNothing(IntPt) Then
                    Dim tpt() As CadLib.PointDouble = Nothing
                    '无交点：创建轮廓线
                    LayerObjectClass.GetPs(obj1, length1, obj2, length2, tpt)

                    ' Bridge points are taken in reverse order, matching the argument order
                    ' swapped by the caller, so the walk still moves forward along the loop.
                    ReDim IntPt2(1)
                    IntPt2(0) = tpt(1)
                    IntPt2(1) = tpt(0)
                    '从弧的起始点作为直线段的起始点
                    LinePs = IntPt2
                    spt = IntPt2(1)
                    Dim opt As PointDouble = ComponentMath.GetOriginPtByMbr(obj2.DblMbr)
                    Dim r = ComponentMath.CalcDistance(opt1.X, opt1.Y, opt.X, opt.Y)
                    Dim sa1 As Double = 0
                    Dim ea1 As Double = 0
                    LayerObjectClass.GetBegEndPtAngle(opt1, IntPt2(0), obj2, sa1, ea1)
                    Arc.OriginPt = opt
                    Arc.Radius = r
                    Arc.StartAngle = sa1
                    Arc.EndAngle = ea1

                Else
                    '如果得到的交点为圆弧的起始点
                    Dim opt As PointDouble = ComponentMath.GetOriginPtByMbr(obj2.DblMbr)
                    Dim r = ComponentMath.CalcDistance(opt1.X, opt1.Y, opt.X, opt.Y)
                    Dim sa1 As Double = 0
                    Dim ea1 As Double = 0
                    LayerObjectClass.GetBegEndPtAngle(opt1, IntPt, obj2, sa1, ea1)
                    Arc.OriginPt = opt
                    Arc.Radius = r
                    Arc.StartAngle = sa1
                    Arc.EndAngle = ea1
                    spt = IntPt
                End If
            End If
        End If


    End Sub
    ''' <summary>
    ''' 是否有宽度
    ''' </summary>
    ''' <param name="fno"></param>
    ''' <param name="fid"></param>
    ''' <param name="reWith"></param>
    ''' <returns></returns>
    Private Function GetWidthById(fno As Integer, fid As Integer, ByRef reWith As Double) As Boolean
        ' When expanding, only outer keys get a width; otherwise both outer and shared keys do.
        If (mIsExpend) Then
            If Not (mHashSetOut.Contains(fid)) Then
                Return False
            End If
        Else
            If Not (mHashSetOut.Contains(fid)) AndAlso Not (mHashSetIn.Contains(fid)) Then
                Return False
            End If
        End If


        Dim blockInfo As New BlockInfo
        blockInfo = mGridBreak.BlockInfoDic(fid)
        '板的类型.
        Dim index = blockInfo.type

        If mListWidth.Count < index Then
            Return False
        End If

        ' Half the board width is the offset: width 240 gives 120 when expanding and -120
        ' otherwise. The result is copied back into the caller's Integer variable, so it is
        ' rounded to a whole number.
        reWith = mListWidth(index) / 2
        If (mIsExpend = False) Then
            reWith = -reWith
        End If

        Return True
    End Function
    ''' <summary>
    ''' 是否为外轮廓线的fid.
    ''' </summary>
    ''' <param name="fid"></param>
    ''' <returns></returns>
    Private Function IsContainfid(fid As Integer) As Boolean
        ' True when the key was counted once over all loops.
        Return mHashSetOut.Contains(fid)
    End Function
    ''' <summary>
    ''' 获取操作梁的宽度.
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    Private Function GetGirderWidth(index As Integer) As Integer

        ' Returns 0 when the guard rejects the index; otherwise the recorded width is rounded to
        ' Integer.
        If mListWidth.Count < index Then
            Return 0
        End If

        Return CInt(mListWidth(index))
    End Function

End Class
