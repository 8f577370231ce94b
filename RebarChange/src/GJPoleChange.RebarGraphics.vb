' Builds per-pole rebar data from drawing graphics. Poles are visited in row/column order, and for
' each pole the arcs, ellipses and polylines in the shared rebarGraphyList field are sorted into
' longitudinal steel and hoop outlines, then typed and numbered. GetRebarGraphyData drives this
' flow and calls GetRebarGraphys once per pole. GetRebarGraphys records steel centres, snaps
' nearby polylines onto those centres and passes the snapped lines to GetCloseGraphy, which forms
' closed hoops. Claimed graphics are removed from rebarGraphyList, so within that flow a graphic
' serves at most one pole, and the visiting order decides which pole gets it. The other functions
' group texts with graphics through UnionGraphyClass or cluster leftover polylines.
Imports CadLib
Imports GraphicsMathLib

Partial Public Class GJPoleChange

    Private Sub GetRebarGraphyData(ByVal poleObjList As List(Of GraphicsBlock), ByVal PoleDataGroupList As List(Of PoleDataGroupClass))
        Dim ltPoleObjs As New Collection
        Dim ltObjs As New Collection
        Dim rowColumnOrder As New RowColumnOrderClass
        For Each ps In poleObjList
            ltPoleObjs.Add(ps)
        Next
        ' OrderRowColumn fills ltObjs in row/column order. GetNextAreaMbr later walks ltObjs one
        ' pole at a time.
        Call rowColumnOrder.OrderRowColumn(ltPoleObjs, ltObjs)
        Dim GGJhoopingList = New List(Of ArcBlock)
        Dim ZGJhoopingList = New List(Of ArcBlock)
        ' The loop runs backwards so that RemoveAt does not shift unvisited items. Every arc
        ' leaves rebarGraphyList and is split by radius: an arc of radius 100 goes to
        ' GGJhoopingList and one of radius 200 goes to ZGJhoopingList. Only the closed shapes
        ' built below come back into the list.
        For i = rebarGraphyList.Count - 1 To 0 Step -1
            Dim obj = rebarGraphyList(i)
            Dim arcObj = TryCast(obj, ArcBlock)
            If arcObj Is Nothing Then Continue For
            Dim r = ComponentMath.GetRadiusByMbr(obj.DblMbr)
            If r < 150.0 Then
                GGJhoopingList.Add(arcObj)
            Else
                ZGJhoopingList.Add(arcObj)
            End If
            rebarGraphyList.RemoveAt(i)
        Next
        If GGJhoopingList.Count > 0 Then
            Dim unionList = New List(Of GraphicsBlock)
            Dim bzGraphyList = New List(Of GraphicsBlock)
            bzGraphyList.AddRange(GGJhoopingList.Select(Function(f) CType(f, GraphicsBlock)))
            ' When GetCloseGraphy builds no closed shape, the arcs of this group are lost from
            ' rebarGraphyList, because they were already removed above.
            unionList = CADCommGraphyClass.GetCloseGraphy(bzGraphyList, True)
            If unionList.Count > 0 Then
                rebarGraphyList.AddRange(unionList)
            End If
        End If
        If ZGJhoopingList.Count > 0 Then
            Dim unionList = New List(Of GraphicsBlock)
            Dim bzGraphyList = New List(Of GraphicsBlock)
            bzGraphyList.AddRange(ZGJhoopingList.Select(Function(f) CType(f, GraphicsBlock)))
            unionList = CADCommGraphyClass.GetCloseGraphy(bzGraphyList, True)
            If unionList.Count > 0 Then
                rebarGraphyList.AddRange(unionList)
            End If
        End If
        ' Each pass handles one pole, taken from rebarTextObj.Obj. The loop ends when
        ' GetNextAreaMbr reports no further area.
        While True
            Dim rebarTextObj As RowColumInfo = Nothing
            Dim objMbr As MBRDoubleVar = Nothing
            Dim suc = rowColumnOrder.GetNextAreaMbr(ltObjs, objMbr, rebarTextObj)            '公共方法。获取下一个Mrb
            If suc = False Then Exit While
            Dim polyObj = rebarTextObj.Obj
            Dim selectRebarGraphyList = New List(Of GraphicsBlock)
            Dim zxsrebarGraphyList = New List(Of GraphicsBlock)
            ' GetRebarGraphys removes the graphics it claims from the rebarGraphyList field. A
            ' pole earlier in the row/column order therefore takes precedence over later poles for
            ' shared graphics.
            Call GetRebarGraphys(polyObj, rebarGraphyList, selectRebarGraphyList, zxsrebarGraphyList)
            Dim PoleDataGroup = New PoleDataGroupClass
            PoleDataGroup.PoleObj = polyObj

            Dim GJDatas = New List(Of GraphyTableClass)
            For Each GJGraphy In selectRebarGraphyList
                Dim GJData = New GraphyTableClass
                GJData.obj = GJGraphy
                GJDatas.Add(GJData)
            Next
            PoleDataGroup.ColumnDetailsData.ColumnDetailsRebarGraphy.HoopingGraphys = GJDatas

            Dim ZJDatas = New List(Of GraphyTableClass)
            For Each GJGraphy In zxsrebarGraphyList
                Dim GJData = New GraphyTableClass
                GJData.obj = GJGraphy
                ZJDatas.Add(GJData)
            Next

            PoleDataGroup.ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys = ZJDatas
            PoleDataGroupList.Add(PoleDataGroup)
        End While

        ' This loop covers every group in PoleDataGroupList, including groups that were in the
        ' list before this call, so those are sorted and renumbered again.
        For Each PoleDataGroup In PoleDataGroupList
            Dim GJs = PoleDataGroup.ColumnDetailsData.ColumnDetailsRebarGraphy.HoopingGraphys
            Dim ZJs = PoleDataGroup.ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys
            Call OrderGraphys(GJs)    '这用于给图元排序
            Dim i = 1
            For Each rebarGraphy In GJs
                rebarGraphy.orderId = i
                If TypeOf rebarGraphy.obj Is UnionBlock Then
                    Dim uobj = CType(rebarGraphy.obj, UnionBlock)
                    ' A UnionBlock with fewer than 4 entries in data becomes a tie piece; one with
                    ' 4 or more becomes a hoop. Objects of other types keep whatever type they
                    ' already had.
                    If uobj.data.Count < 4 Then
                        rebarGraphy.type = DataTypeEnum.Tiepiece
                    Else
                        rebarGraphy.type = DataTypeEnum.Hooping
                    End If

                ElseIf TypeOf rebarGraphy.obj Is EllipseBlock Then
                    rebarGraphy.type = DataTypeEnum.Hooping
                End If
                i = i + 1
            Next
            ' minr ends as the smallest steel radius. With no steel, minr stays at Double.MaxValue
            ' and both loops below do nothing.
            Dim minr = Double.MaxValue
            For Each ZJ In ZJs
                Dim r = ComponentMath.GetRadiusByMbr(ZJ.obj.DblMbr)

                If r < minr Then
                    minr = r
                End If
            Next
            Dim bigZXSteelList = New List(Of GraphyTableClass)
            Dim smallZXSteelList = New List(Of GraphyTableClass)

            For Each ZJ In ZJs
                Dim r = ComponentMath.GetRadiusByMbr(ZJ.obj.DblMbr)
                Dim v = Math.Abs(minr - r)
                ' Bars within 3 of the smallest radius count as small. For example, with radii 10,
                ' 11 and 14 the minimum is 10, so 10 and 11 are small and 14 is big.
                If v < 3 Then
                    smallZXSteelList.Add(ZJ)
                Else
                    bigZXSteelList.Add(ZJ)
                End If
            Next
            ' Types are set and the list is rebuilt small-first only when two sizes exist. With a
            ' single size, the types stay untouched and the original order is kept.
            If bigZXSteelList.Count > 0 Then
                ZJs.Clear()
                For Each obj In smallZXSteelList
                    obj.type = DataTypeEnum.SamllZXSteel
                Next
                For Each obj In bigZXSteelList
                    obj.type = DataTypeEnum.BigZXSteel
                Next
                ZJs.AddRange(smallZXSteelList)
                ZJs.AddRange(bigZXSteelList)

            End If

            ' Steel numbering follows the small-then-big order set above.
            i = 1
            For Each ZJ In ZJs
                ZJ.orderId = i
                i = i + 1
            Next
        Next
    End Sub
    ''' <summary>
    ''' Three passes run whose arguments differ only in the second and sixth flags. Their results
    ''' are concatenated without removing duplicates.
    ''' </summary>
    Private Function GetUnionGroup() As List(Of UnionGraphyClass.GraphicsGroupClass)
        Dim resultgraphyGroupList = UnionGraphyClass.UnionTextAndGraphy(500, False, False, False, True, False, True)
        resultgraphyGroupList.AddRange(UnionGraphyClass.UnionTextAndGraphy(500, True, False, False, True, False, True))
        resultgraphyGroupList.AddRange(UnionGraphyClass.UnionTextAndGraphy(500, False, False, False, True, True, True))
        Return resultgraphyGroupList
    End Function
    Private Function GetUnionGroup2() As List(Of UnionGraphyClass.GraphicsGroupClass)
        ' After this loop, the bzLineList field keeps only graphics shorter than 250. Longer ones
        ' move to backPbLineList, which is the only graphics set that Init gives UnionGraphyClass.
        bzLineList = UnionGraphyClass.GetAllGraphics
        Dim backPbLineList = New List(Of GraphicsBlock)
        For i = bzLineList.Count - 1 To 0 Step -1
            Dim lineObj = bzLineList(i)
            If lineObj.CalcLen < 250 Then Continue For
            backPbLineList.Add(lineObj)
            bzLineList.RemoveAt(i)
        Next
        UnionGraphyClass.Init(Nothing, backPbLineList)
        Dim unionTextList = New List(Of TextObjectBlock)
        Dim graphyList = New List(Of GraphicsBlock)
        Dim resultgraphyGroupList = UnionGraphyClass.UnionTextAndGraphy(500, False, False, False, True, False, True)
        resultgraphyGroupList.AddRange(UnionGraphyClass.UnionTextAndGraphy(500, True, False, False, True, False, True))
        resultgraphyGroupList.AddRange(UnionGraphyClass.UnionTextAndGraphy(500, False, False, False, True, True, True))
        For i = resultgraphyGroupList.Count - 1 To 0 Step -1
            Dim graphyGroup = resultgraphyGroupList(i)
            ' Only the first text of each group is classified, so every group needs at least one
            ' text.
            Dim nameType = RebarCommClass.GetnameType(graphyGroup.TextList(0).TextStr)
            If nameType <> NameTypeEnum.核筋 Then Continue For
            '暂时只处理箍筋
            Dim closeGraphyList = New List(Of GraphicsBlock)
            ' Groups with fewer than 4 graphics are skipped before any closed shapes are computed.
            If graphyGroup.GraphyObjs.Count < 4 Then Continue For
            closeGraphyList = CADCommGraphyClass.GetCloseGraphy(graphyGroup.GraphyObjs, False)
            If closeGraphyList Is Nothing OrElse closeGraphyList.Count = 0 Then Continue For
            Dim bo As Boolean = False
            For Each obj In closeGraphyList
                ' A group qualifies as soon as any one of its closed shapes passes IsJX.
                If SameGraphyClass.IsJX(obj) = False Then Continue For
                bo = True
                Exit For
            Next

            If bo = False Then Continue For
            '这个内容已按符合创建。
            unionTextList.AddRange(graphyGroup.TextList)
            ' For a qualifying group, its graphics go back into UnionGraphyClass, its texts are
            ' held back, and the group is dropped. The backward loop keeps RemoveAt safe.
            UnionGraphyClass.AddGraphys(graphyGroup.GraphyObjs)
            resultgraphyGroupList.RemoveAt(i)
        Next
        ' The second round first runs the three passes over the restored graphics without the held
        ' texts. It then adds the held texts and runs the three passes again, so the order of
        ' these calls shapes the result.
        If unionTextList.Count > 0 Then
            resultgraphyGroupList.AddRange(UnionGraphyClass.UnionTextAndGraphy(500, False, False, False, True, False, True))
            resultgraphyGroupList.AddRange(UnionGraphyClass.UnionTextAndGraphy(500, True, False, False, True, False, True))
            resultgraphyGroupList.AddRange(UnionGraphyClass.UnionTextAndGraphy(500, False, False, False, True, True, True))
            Call UnionGraphyClass.AddTexts(unionTextList)
            resultgraphyGroupList.AddRange(UnionGraphyClass.UnionTextAndGraphy(500, False, False, False, True, False, True))
            resultgraphyGroupList.AddRange(UnionGraphyClass.UnionTextAndGraphy(500, True, False, False, True, False, True))
            resultgraphyGroupList.AddRange(UnionGraphyClass.UnionTextAndGraphy(500, False, False, False, True, True, True))
        End If

        Return resultgraphyGroupList
    End Function
    Private Sub GetUnionTexts(graphicsGroupList As List(Of UnionGraphyClass.GraphicsGroupClass))
        '寻找对应文字，主要目的是，有些箍筋，采用了多个文字的形式。
        '那么，则需要多找几个文字。
        For Each graphyGroup In graphicsGroupList
            ' The first graphic is the search line, so GraphyObjs and TextList must both be
            ' non-empty.
            Dim firstObj = graphyGroup.GraphyObjs(0)
            Dim extenLen = 350
            ' For a construct line, the search line is replaced by a line built from two points.
            ' These points are extended 1200 from the end with the larger Y, at angles 270 and 90.
            If graphyGroup.ConstructLine Then
                Dim bpt, ept As New PointDouble
                firstObj.GetBegEndPoint(bpt, ept)
                Dim bzbpt = ept
                If bpt.Y > ept.Y Then
                    bzbpt = bpt
                End If
                Dim in1 = ComponentMath.GetExtendPt(bzbpt, 270, 1200)
                Dim in2 = ComponentMath.GetExtendPt(bzbpt, 90, 1200)
                firstObj = LayerObjectClass.ConstructGraphy(in1, in2)
            End If
            Dim firstText = graphyGroup.TextList(0)
            ' The first text is removed, and TextAndLineFindTexts' result is appended in its
            ' place. The group therefore ends with its other texts plus whatever that call
            ' returns. firstObj must be a PolyLineBlock for the CType below.
            graphyGroup.TextList.RemoveAt(0)
            Dim textList = New List(Of TextObjectBlock)
            textList = UnionGraphyClass.TextAndLineFindTexts(firstText, CType(firstObj, PolyLineBlock), extenLen)
            graphyGroup.TextList.AddRange(textList)
        Next
    End Sub
    ''' <summary>
    ''' When called from GetRebarGraphyData, rebarObjist is the rebarGraphyList field itself, so
    ''' removals here show there. hoopingList and zxSteelList are only added to, so they must
    ''' already exist. The function returns False only for empty input.
    ''' </summary>
    Private Function GetRebarGraphys(ByVal CurObj As GraphicsBlock, ByVal rebarObjist As List(Of GraphicsBlock), ByRef hoopingList As List(Of GraphicsBlock), ByRef zxSteelList As List(Of GraphicsBlock)) As Boolean
        If rebarObjist Is Nothing OrElse rebarObjist.Count = 0 Then Return False

        Dim alreadyArcOrginPtList As New ArrayList
        Dim alreadyArcRaiuds As New ArrayList

        Dim extenObj As GraphicsBlock = Nothing
        ' extenObj is the catchment area for the second pass. For a UnionBlock it is the outline
        ' from GetExtenGraphy with 20. For an ellipse it is the ellipse itself, and it falls back
        ' to CurObj when nothing was produced.
        If TypeOf CurObj Is UnionBlock Then
            LayerObjectClass.GetExtenGraphy(CurObj, 20, extenObj, False)
        ElseIf TypeOf CurObj Is EllipseBlock Then
            extenObj = CurObj
        End If
        If extenObj Is Nothing Then
            extenObj = CurObj
        End If
        Dim exrefter As Drawing2D.GraphicsPath = Nothing  '最主要的线条外扩一下。
        Dim exrefter2 As Drawing2D.GraphicsPath = Nothing  '最主要的线条外扩一下。,用于分割线定位

        For i = rebarObjist.Count - 1 To 0 Step -1
            Dim obj = rebarObjist(i)
            ' Arcs are removed before they are filtered, so rejected arcs also leave the shared
            ' list.
            If TypeOf obj Is ArcBlock Then '要求1，必须是弧。
                Dim ep = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
                rebarObjist.RemoveAt(i)
                Dim dis = ComponentMath.GetPtToObjMinLen(ep, CurObj)
                Dim r = ComponentMath.GetRadiusByMbr(obj.DblMbr)
                If r < 2 Then Continue For

                ' The difference equals the arc's span from StartAng to EndAng. An arc from 30 to
                ' 250 spans 220 and is kept; one from 0 to 90 spans 90 and is skipped.
                Dim stAng As Double = 360 - CType(obj, ArcBlock).EndAng
                Dim edEng As Double = 360 - CType(obj, ArcBlock).StartAng
                If Math.Abs(edEng - stAng) < 170 Then Continue For '这里要求角度，应该在170度绘画内，
                ' A circle that overlaps an already recorded bar is treated as the same bar.
                If AllPsIndexOf(alreadyArcOrginPtList, alreadyArcRaiuds, ep, r) >= 0 Then Continue For '已存在退出
                alreadyArcOrginPtList.Add(ep)
                alreadyArcRaiuds.Add(r)
                zxSteelList.Add(obj)
            ElseIf TypeOf obj Is EllipseBlock Then
                Dim ep = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
                ' An ellipse counts as steel only when its centre lies in the pole and its radius
                ' is between 2 and 200. Only such ellipses are removed here; the others stay for
                ' the second pass or for later poles.
                If OverlayClass.IsPointInGraphy(CurObj, ep) = False Then Continue For
                Dim dis = ComponentMath.GetPtToObjMinLen(ep, CurObj)
                Dim r = ComponentMath.GetRadiusByMbr(obj.DblMbr)
                If r < 2 Then Continue For
                If r > 200 Then Continue For
                rebarObjist.RemoveAt(i)
                If AllPsIndexOf(alreadyArcOrginPtList, alreadyArcRaiuds, ep, r) >= 0 Then Continue For '已存在退出
                alreadyArcOrginPtList.Add(ep)
                alreadyArcRaiuds.Add(r)
                zxSteelList.Add(obj)
            End If
        Next


        If TypeOf CurObj Is UnionBlock Then
            LayerObjectClass.UnionTransPath(CurObj, exrefter)
        ElseIf TypeOf CurObj Is EllipseBlock Then
            LayerObjectClass.ElliTransPath(CurObj, exrefter)
        End If
        If TypeOf extenObj Is UnionBlock Then
            LayerObjectClass.UnionTransPath(extenObj, exrefter2)
        ElseIf TypeOf extenObj Is EllipseBlock Then
            LayerObjectClass.ElliTransPath(extenObj, exrefter2)
        End If
        If exrefter IsNot Nothing Then exrefter.Dispose()
        If exrefter2 IsNot Nothing Then exrefter2.Dispose()
        ' Lines are sorted, and ends meeting within 1 are joined before snapping.
        OrderClass.LineSort(rebarObjist)
        CADCommGraphyClass.ConnectJoinLineIsSamePoint(rebarObjist, 1)  '连通所有可能连通的所有线。这样可以提高后续的效率,连通又相交的线。

        Dim PolyLineBlockList() As PolyLineBlock = Nothing

        '去除非的框内的东东
        For i = rebarObjist.Count - 1 To 0 Step -1
            Dim rebarObj = rebarObjist(i)
            Dim rebarStPt As New PointDouble
            Dim rebarEndPt As New PointDouble
            Dim op = ComponentMath.GetOriginPtByMbr(rebarObj.DblMbr)
            ' Second pass: any graphic whose MBR centre lies in extenObj is removed, whether or
            ' not it is used below.
            If Not OverlayClass.IsPointInGraphy(extenObj, op) Then Continue For
            rebarObjist.RemoveAt(i)
            If TypeOf rebarObj Is PolyLineBlock Then
                Dim bpt, ept As New PointDouble
                rebarObj.GetBegEndPoint(bpt, ept)
                Dim rePolyLen = ComponentMath.CalcDistance(bpt, ept)
                ' Polylines with endpoints less than 200 apart are dropped, and the begin point
                ' must also lie inside extenObj.
                If rePolyLen < 200 Then Continue For
                Dim minDis = Double.MaxValue
                Dim minDis2 = Double.MaxValue
                Dim bzbpt As New PointDouble, bzept As New PointDouble
                If Not OverlayClass.IsPointInGraphy(extenObj, bpt) Then Continue For
                ' Steel centres within 200 of the line, measured perpendicularly, are candidates.
                ' Each is scored as the distance from its perpendicular foot to the end plus the
                ' perpendicular distance. A centre 50 off the line with its foot 30 from bpt
                ' scores 80 for the begin end. The lowest score wins at each end.
                For j = 0 To alreadyArcOrginPtList.Count - 1
                    Dim pt As PointDouble = CType(alreadyArcOrginPtList(j), PointDouble)
                    Dim np = ComponentMath.NormalLineInterSect(pt, bpt, ept)
                    Dim dis = OrderClass.CalcDistance(pt, np)
                    If dis < 200 Then
                        Dim d = OrderClass.CalcDistance(np, bpt)
                        d = d + dis
                        If d < minDis Then
                            minDis = d
                            bzbpt = pt
                        End If
                        d = OrderClass.CalcDistance(np, ept)
                        d = d + dis
                        If d < minDis2 Then
                            minDis2 = d
                            bzept = pt
                        End If
                    End If
                Next
                ' The snapped segment between the two chosen centres must keep the line's
                ' direction within 3.
                Dim newAngle = ComponentMath.GetLineAngle(bzept, bzbpt)
                Dim rebaAngle = ComponentMath.GetLineAngle(bpt, ept)

                If CADComponentMath.IsSameAngle(newAngle, rebaAngle, 3) = False Then Continue For
                ' Both ends need a matched centre, and the two centres must be more than 2 apart.
                If ComponentMath.IsPtDblNothing(bzbpt) OrElse ComponentMath.IsPtDblNothing(bzept) Then Continue For
                If ComponentMath.IsSamePoint(bzbpt, bzept, 2) Then Continue For
                ' The array grows by one slot per accepted segment.
                If PolyLineBlockList Is Nothing Then
                    ReDim PolyLineBlockList(0)
                Else
                    ReDim Preserve PolyLineBlockList(PolyLineBlockList.Length)
                End If
                PolyLineBlockList(PolyLineBlockList.Length - 1) = LayerObjectClass.ConstructGraphy(bzbpt, bzept)
            ElseIf TypeOf CurObj Is EllipseBlock AndAlso TypeOf rebarObj Is EllipseBlock Then
                Dim rebarObjRaiud = ComponentMath.GetRadiusByMbr(rebarObj.DblMbr)
                Dim rZV = Double.MaxValue
                For j = 0 To alreadyArcOrginPtList.Count - 1
                    Dim pt As PointDouble = CType(alreadyArcOrginPtList(j), PointDouble)
                    Dim dis = OrderClass.CalcDistance(pt, op)
                    If dis > rebarObjRaiud Then Continue For
                    Dim v = Math.Abs(dis - rebarObjRaiud)
                    If v < 200 Then
                        If v < rZV Then
                            rZV = v
                        End If
                    End If
                Next
                ' With no centre in range the ellipse is discarded, since it was already removed
                ' above.
                If rZV = Double.MaxValue Then Continue For
                rebarObjRaiud = rebarObjRaiud - rZV

                Dim newDrawObj = LayerObjectClass.ConstructGraphy(op, rebarObjRaiud)
                hoopingList.Add(newDrawObj)
            End If
        Next
        '->按照各个点联通成为一个graphyObjList
        GetCloseGraphy(hoopingList, PolyLineBlockList, Nothing)

        Return True
    End Function
    ''' <summary>
    ''' MXCloseClass finds closed loops among Lineobjs. Each loop's point collection becomes a
    ''' UnionBlock appended to unionGraphyList, and nothing is added when no loop is found.
    ''' </summary>
    Private Sub GetCloseGraphy(unionGraphyList As List(Of GraphicsBlock), Lineobjs() As PolyLineBlock, arcObjs() As ArcBlock)
        Dim closeclass As New GraphicsMathLib.MXCloseClass(New MXCadDrawClass.MXCadDrawClass)
        closeclass.FindAllLine(Lineobjs, Nothing)
        closeclass.FilterAllLine()
        Dim unionGraphyGjPointList() As Collection = Nothing
        closeclass.GetLGGjPs(unionGraphyGjPointList)
        If Not unionGraphyGjPointList Is Nothing Then
            For i = 0 To unionGraphyGjPointList.Length - 1
                Dim outObj As UnionBlock = Nothing
                LayerObjectClass.PsTransToUnion(unionGraphyGjPointList(i), outObj)
                unionGraphyList.Add(outObj)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns the index of the first recorded centre that lies within the sum of its radius and r
    ''' from pt, or -1 otherwise. For radii 10 and 12, the tolerance passed to IsSamePoint is 22.
    ''' </summary>
    Private Function AllPsIndexOf(AddPs As ArrayList, psRaiuds As ArrayList, pt As PointDouble, r As Double) As Integer
        If AddPs.Count = 0 Then Return -1
        For i = 0 To AddPs.Count - 1
            Dim itemr As Double = CDbl(psRaiuds(i))
            Dim newr = itemr + r
            Dim itemp As PointDouble = CType(AddPs(i), PointDouble)
            If ComponentMath.IsSamePoint(itemp, pt, newr) Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Consumes the rebarGraphyList field until it is empty, so it must be called last. Each
    ''' cluster starts from a polyline at least 100 long and collects the other such polylines near
    ''' it; non-polylines and shorter lines are discarded.
    ''' </summary>
    Private Function GetDetailGraphys(rebarObsList As List(Of GraphicsBlock)) As List(Of List(Of PolyLineBlock))
        Dim resultGraphyList = New List(Of List(Of PolyLineBlock))
        If rebarGraphyList.Count = 0 Then
            Return resultGraphyList
        End If
        While rebarGraphyList.Count > 0
            Dim curGraphy = rebarGraphyList(0)
            rebarGraphyList.RemoveAt(0)
            Dim curLineObj = TryCast(curGraphy, PolyLineBlock)
            If curLineObj Is Nothing Then Continue While
            If curGraphy.CalcLen < 100 Then Continue While
            Dim graphyList = New List(Of PolyLineBlock)
            graphyList.Add(curLineObj)
            ' VB evaluates the For bound once. The list has one item at that point, so only the
            ' seed's box is searched and added lines are not expanded further.
            For i = 0 To graphyList.Count - 1
                Dim currentGraphy = graphyList(i)
                Dim rang = currentGraphy.DblMbr
                ' The seed's MBR is widened by 300 before it is tested for overlap.
                rang = CADCommGraphyClass.ExtenMBR(rang, 300)
                For j = rebarGraphyList.Count - 1 To 0 Step -1
                    Dim obj = rebarGraphyList(j)
                    Dim objTextByLine = TryCast(obj, PolyLineBlock)
                    If objTextByLine Is Nothing Then Continue For
                    If obj.CalcLen < 100 Then Continue For
                    If OverlayClass.IsMbrOver(obj.DblMbr, rang) = False Then Continue For
                    graphyList.Add(objTextByLine)
                    rebarGraphyList.RemoveAt(j)
                Next
            Next
            resultGraphyList.Add(graphyList)
        End While

        Return resultGraphyList
    End Function
End Class
