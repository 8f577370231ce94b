' Splits polyline outlines into elementary edges at their crossings, stores them as a
' point-and-edge graph, and walks that graph to trace closed areas. SaveData fills three shared
' structures: AllPs holds each distinct point, LinkPsAngle is a parallel array holding a
' Collection of Angle records per point, and DataPsCol holds one Data record per edge keyed by its
' index string. FGGraphy builds the graph, then asks GetAllClose for closed areas and turns each
' into a graphics block with PsToGraphy. FindNCloseArea and FindNCloseAreaGJ start from one edge
' and repeatedly call FindNThirdPt or FindNThirdPtGJ to choose the next edge. Each Data record's
' Left/Right flags mark which side of the edge has already been traced, so a walk stops when it
' reaches a side that is already used.
Imports CadLib
Partial Public Class MXCloseClass

    ''' <summary>
    ''' Traces one closed area starting along data's edge from LinePs1 toward LinePs2. On success
    ''' tempBackPs receives the boundary produced by GetColsePs and tempReBackPs receives the full
    ''' walked path. On every other exit both ByRef arguments keep the values the caller passed in.
    ''' </summary>
    Private Sub FindNCloseArea(ByVal data As Data, ByRef tempBackPs As Collection, ByRef tempReBackPs As Collection, ByVal IsIntClose As Boolean)
        '本算法用于 对岛的 起始端点 进行闭合区域计算
        Dim ReBackPs As New ArrayList '保存返回的闭合区域的点
        ' BackPs records every step, including steps back along dead ends, and drives the heading.
        ' ReBackPs is the candidate boundary, which loses points whenever the walk reverses.
        Dim BackPs As New ArrayList '只保存返回的闭合区域的点
        ReBackPs.Clear()
        ReBackPs.Add(data.LinePs1)
        ReBackPs.Add(data.LinePs2)
        BackPs.Clear()
        BackPs.Add(data.LinePs1)
        BackPs.Add(data.LinePs2)
        ' Marking the start edge's Right side first means a later walk that arrives at this same
        ' side gets False from FindNThirdPt and stops. The record is stored back under its own key
        ' so that DataPsCol holds the changed flag.
        With data
            .Right = True
            DataPsCol.Remove(.Index.ToString)
            DataPsCol.Add(data, .Index.ToString)
        End With

        Dim aglng As Double = 0
        Dim index As Integer = 0 'BackPs的index
        Dim IsExit As Boolean = False
        Dim newUserPoint As UserPoint
        Do While True
            Do While True
                ' aglng is the heading of the last step. FindNThirdPt compares it with the angles
                ' stored at the current point.
                aglng = GetLineAngle(CType(BackPs(BackPs.Count - 2), UserPoint).Pt, CType(BackPs(BackPs.Count - 1), UserPoint).Pt)

                index = AllPsIndexOf(AllPs, CType(BackPs(BackPs.Count - 1), UserPoint).Pt)
                ' When IsFindNextPt is false there are two cases. If ReBackPs already ends on its
                ' first point, the area is closed and both loops end; otherwise the walk turns
                ' back along the edge it arrived on.
                If Not IsFindNextPt(index) Then
                    If IsSamePoint(CType(ReBackPs(ReBackPs.Count - 1), UserPoint).Pt, CType(ReBackPs(0), UserPoint).Pt) Then
                        IsExit = True
                        Exit Do
                    End If
                    ' The end point is dropped from the boundary. BackPs gains a point at the
                    ' previous position that carries the current end's fid and fno, so the next
                    ' heading is reversed.
                    ReBackPs.RemoveAt(ReBackPs.Count - 1)
                    Dim pt1 As PointDouble = CType(BackPs(BackPs.Count - 1), UserPoint).Pt
                    Dim pt2 As UserPoint
                    pt2.fno = CType(BackPs(BackPs.Count - 1), UserPoint).fno '与下一个点相关联的边
                    pt2.fid = CType(BackPs(BackPs.Count - 1), UserPoint).fid '与下一个点相关联的边

                    pt2.Pt = CType(BackPs(BackPs.Count - 2), UserPoint).Pt
                    BackPs.Add(pt2)
                    ' The edge used is the first Angle stored at this point, since a Collection is
                    ' 1-based. Its Right side is marked when its LinePs1 is the dead-end point and
                    ' its Left side otherwise. If that side is already marked, the method returns
                    ' with no result.
                    Dim linkData As Data = CType(DataPsCol(CType(LinkPsAngle(index)(1), Angle).Index.ToString), Data)
                    With linkData
                        If IsSamePoint(.LinePs1.Pt, pt1) Then
                            If .Right Then Exit Sub '该分支已经闭合
                            .Right = True
                            DataPsCol.Remove(.Index.ToString)
                            DataPsCol.Add(linkData, .Index.ToString)
                        Else
                            If .Left Then Exit Sub '该分支已经闭合
                            .Left = True
                            DataPsCol.Remove(.Index.ToString)
                            DataPsCol.Add(linkData, .Index.ToString)
                        End If
                    End With
                Else
                    Exit Do
                End If

            Loop
            If IsExit Then Exit Do
            '没有预存的交点了
            newUserPoint = New UserPoint
            ' FindNThirdPt picks the next point and marks the side of the edge used to reach it.
            ' False means that side was already traced, which ends the walk.
            If Not Me.FindNThirdPt(index, BackPs(BackPs.Count - 2), BackPs(BackPs.Count - 1), aglng, newUserPoint) Then
                Exit Do
            Else
                If ReBackPs.Count >= 2 Then
                    ' Example: ReBackPs ends with A,B and the new point is A on the same fid. The
                    ' walk is going back along AB, so B is removed and A becomes the end, instead
                    ' of the boundary growing to A,B,A.
                    If IsSamePoint(newUserPoint.Pt, CType(ReBackPs(ReBackPs.Count - 2), UserPoint).Pt) Then
                        If newUserPoint.fid = CType(ReBackPs(ReBackPs.Count - 2), UserPoint).fid Then
                            '对于三个顶点两根线条情况,程序会不中断 应为没有新曲线 所以找不到新的交点了
                            ReBackPs.RemoveAt(ReBackPs.Count - 1)
                        Else
                            ReBackPs.Add(newUserPoint)
                        End If
                    Else
                        ReBackPs.Add(newUserPoint)
                    End If
                Else
                    ReBackPs.Add(newUserPoint)
                End If

                ' BackPs always grows, so it keeps the whole route even where ReBackPs shrank.
                BackPs.Add(newUserPoint)
            End If
        Loop

        '对结果处理(将引出的死边剔弃)
        ReBackPs = GetBegEndConiPs(ReBackPs)
        ' Only a result of more than three points whose last point equals its first becomes an
        ' area. A three-point result such as A,B,A is dropped.
        If ReBackPs.Count > 3 Then
            If IsSamePoint(CType(ReBackPs(ReBackPs.Count - 1), UserPoint).Pt, CType(ReBackPs(0), UserPoint).Pt) Then

                Dim resultps As New ArrayList
                If GetColsePs(ReBackPs, resultps, IsIntClose, False) Then

                    tempBackPs = New Collection
                    For i As Integer = 0 To resultps.Count - 1
                        tempBackPs.Add(resultps(i))
                    Next
                    tempReBackPs = New Collection
                    For i As Integer = 0 To BackPs.Count - 1
                        tempReBackPs.Add(BackPs(i))
                    Next

                End If
            Else
                '公报岛处理 岛不闭合
                Exit Sub
            End If

        ElseIf ReBackPs.Count = 3 Then
            '岛 退化成天眼
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Chooses the edge leaving point pos after arriving from spt at Pt with heading Angle.
    ''' SaveData stores each edge at a point as GetLineAngle(far end, this point), the same argument
    ''' order as the heading, so the edge just arrived on has m equal to Angle. Among the remaining
    ''' edges, the one with the smallest wrapped value of m minus Angle wins. The side of the chosen
    ''' edge is then marked, and the function returns False if that side was already set.
    ''' </summary>
    Public Function FindNThirdPt(ByVal pos As Integer, ByVal spt As UserPoint, ByVal Pt As UserPoint, ByVal Angle As Double, ByRef RePt As UserPoint) As Boolean
        'pos On/PtAngle中存于数据pt 的位置
        Dim ptNav As New PointDouble(100, 6900)
        Dim cAngle As Angle
        cAngle = New Angle
        Dim minAngle As Double = Double.MaxValue
        Dim tempv As Double = 0
        Dim ifind As Boolean = True
        Dim idata As Integer = 1
        Dim dist As Double = CalcDistance(spt.Pt, Pt.Pt)
        Dim idistdata As Integer = 1
        Dim i As Integer
        Dim dists As Double
        For i = 1 To LinkPsAngle(pos).Count
            cAngle = LinkPsAngle(pos)(i)

            ' For an edge from the same source segment, anything within 90 degrees of the heading
            ' is skipped. This excludes the arriving piece with a wide tolerance, while the
            ' continuing piece of that segment, about 180 degrees away, stays a candidate.
            If cAngle.LinePs1.fid = Pt.fid Then
                If Math.Abs(Angle - cAngle.m) < 90 Then
                    '比较长度
                    dists = CalcDistance(cAngle.LinePs1.Pt, cAngle.LinePs2.Pt)
                    ' A skipped edge whose length matches the arriving step within 0.1 is
                    ' remembered as the fallback edge for the case where no candidate exists.
                    If Math.Abs(dists - dist) < 0.1 Then
                        idistdata = cAngle.Index

                    End If
                    Continue For
                End If
            Else
                ' Edges from other source segments are skipped only when their angle equals the
                ' heading within 0.00001 degrees.
                If Math.Abs(Angle - cAngle.m) < 0.00001 Then

                    '比较长度
                    dists = CalcDistance(cAngle.LinePs1.Pt, cAngle.LinePs2.Pt)
                    If Math.Abs(dists - dist) < 0.1 Then
                        idistdata = cAngle.Index

                    End If
                    '平行情况,一个起点,多个终点, 必须考虑 终点到起点的距离 才对
                    Continue For
                End If
            End If
            ' ifind stays True only if every edge at the point was skipped.
            ifind = False
            ' Example: heading 350 and m 10 give -340, which wraps to 20. Heading 10 and m 350
            ' give 340. The 20-degree edge would be preferred over the 340-degree one.
            tempv = cAngle.m - Angle
            If tempv < 0 Then
                tempv = tempv + 360
            End If
            If tempv < minAngle Then
                minAngle = tempv
                ' RePt is whichever end of the chosen edge is not the current point.
                If IsSamePoint(cAngle.LinePs1.Pt, Pt.Pt) Then
                    RePt = cAngle.LinePs2
                Else
                    RePt = cAngle.LinePs1
                End If
                idata = cAngle.Index
            End If
        Next
        Dim Adata As Data
        ' With no candidate, the walk goes back to spt along the fallback edge. idistdata starts
        ' at 1, so when no length matched, the edge keyed "1", the first one FGGraphy saves, is
        ' used.
        If ifind Then
            RePt = spt
            Adata = CType(DataPsCol(idistdata.ToString.ToString), Data)
            ' The Right side is used when the edge's LinePs1 is the current point and the Left
            ' side otherwise. An already-set side returns False, so each side of an edge is traced
            ' at most once.
            If IsSamePoint(Adata.LinePs1.Pt, Pt.Pt) Then
                If Adata.Right Then Return False
                Adata.Right = True
                DataPsCol.Remove(Adata.Index.ToString)
                DataPsCol.Add(Adata, Adata.Index.ToString)
                Return True
            Else
                If Adata.Left Then Return False
                Adata.Left = True
                DataPsCol.Remove(Adata.Index.ToString)
                DataPsCol.Add(Adata, Adata.Index.ToString)
                Return True
            End If
        End If
        Adata = CType(DataPsCol(idata.ToString.ToString), Data)
        If IsSamePoint(Adata.LinePs1.Pt, Pt.Pt) Then
            If Adata.Right Then Return False
            Adata.Right = True
            DataPsCol.Remove(Adata.Index.ToString)
            DataPsCol.Add(Adata, Adata.Index.ToString)
            Return True
        Else
            If Adata.Left Then Return False
            Adata.Left = True
            DataPsCol.Remove(Adata.Index.ToString)
            DataPsCol.Add(Adata, Adata.Index.ToString)
            Return True
        End If

    End Function
    ''' <summary>
    ''' Same walk as FindNCloseArea, but it uses FindNThirdPtGJ and adds a stop when the path comes
    ''' back to its start. A result that is not closed, or has three points, simply falls through,
    ''' leaving the ByRef arguments untouched.
    ''' </summary>
    Private Sub FindNCloseAreaGJ(ByVal data As Data, ByRef tempBackPs As Collection, ByRef tempReBackPs As Collection, ByVal IsIntClose As Boolean)
        '本算法用于 对公报的 起始端点 进行闭合区域计算
        Dim ReBackPs As New ArrayList '保存返回的闭合区域的点
        Dim BackPs As New ArrayList '只保存返回的闭合区域的点
        ReBackPs.Clear()
        ReBackPs.Add(data.LinePs1)
        ReBackPs.Add(data.LinePs2)
        BackPs.Clear()
        BackPs.Add(data.LinePs1)
        BackPs.Add(data.LinePs2)
        With data
            .Right = True
            DataPsCol.Remove(.Index.ToString)
            DataPsCol.Add(data, .Index.ToString)
        End With

        Dim aglng As Double = 0
        Dim index As Integer = 0 'BackPs的index
        Dim IsExit As Boolean = False
        Dim newUserPoint As UserPoint
        Do While True
            Do While True
                aglng = GetLineAngle(CType(BackPs(BackPs.Count - 2), UserPoint).Pt, CType(BackPs(BackPs.Count - 1), UserPoint).Pt)

                index = AllPsIndexOf(AllPs, CType(BackPs(BackPs.Count - 1), UserPoint).Pt)
                If Not IsFindNextPt(index) Then
                    If IsSamePoint(CType(ReBackPs(ReBackPs.Count - 1), UserPoint).Pt, CType(ReBackPs(0), UserPoint).Pt) Then
                        IsExit = True
                        '可能是长面
                        Exit Do
                    End If
                    ReBackPs.RemoveAt(ReBackPs.Count - 1)
                    Dim pt1 As PointDouble = CType(BackPs(BackPs.Count - 1), UserPoint).Pt
                    Dim pt2 As UserPoint
                    pt2.fno = CType(BackPs(BackPs.Count - 1), UserPoint).fno '与下一个点相关联的边
                    pt2.fid = CType(BackPs(BackPs.Count - 1), UserPoint).fid '与下一个点相关联的边

                    pt2.Pt = CType(BackPs(BackPs.Count - 2), UserPoint).Pt
                    BackPs.Add(pt2)
                    '下一个点
                    Dim linkData As Data = CType(DataPsCol(CType(LinkPsAngle(index)(1), Angle).Index.ToString), Data)
                    With linkData
                        If IsSamePoint(.LinePs1.Pt, pt1) Then
                            If .Right Then Exit Sub '该分支已经闭合
                            .Right = True
                            DataPsCol.Remove(.Index.ToString)
                            DataPsCol.Add(linkData, .Index.ToString)
                        Else
                            If .Left Then Exit Sub '该分支已经闭合
                            .Left = True
                            DataPsCol.Remove(.Index.ToString)
                            DataPsCol.Add(linkData, .Index.ToString)
                        End If
                    End With
                Else
                    '由于dxf镶嵌面误差造成的交点,必须处理
                    If ReBackPs.Count > 2 AndAlso IsSamePoint(CType(BackPs(0), UserPoint).Pt, CType(BackPs(BackPs.Count - 1), UserPoint).Pt) Then
                        IsExit = True
                    End If
                    Exit Do
                End If

            Loop
            If IsExit Then Exit Do
            '没有预存的交点了
            newUserPoint = New UserPoint
            ' The False return and the ReBackPs trimming below follow the same rules as in
            ' FindNCloseArea.
            If Not Me.FindNThirdPtGJ(index, BackPs(BackPs.Count - 2), BackPs(BackPs.Count - 1), aglng, newUserPoint) Then
                Exit Do
            Else
                If ReBackPs.Count >= 2 Then
                    If IsSamePoint(newUserPoint.Pt, CType(ReBackPs(ReBackPs.Count - 2), UserPoint).Pt) Then
                        If newUserPoint.fid = CType(ReBackPs(ReBackPs.Count - 2), UserPoint).fid Then
                            '对于三个顶点两根线条情况,程序会不中断 应为没有新曲线 所以找不到新的交点了
                            ReBackPs.RemoveAt(ReBackPs.Count - 1)
                        Else
                            ReBackPs.Add(newUserPoint)
                        End If
                    Else
                        ReBackPs.Add(newUserPoint)
                    End If
                Else
                    ReBackPs.Add(newUserPoint)
                End If

                BackPs.Add(newUserPoint)
            End If
        Loop

        '对结果处理(将引出的死边剔弃)
        ReBackPs = GetBegEndConiPs(ReBackPs)
        If ReBackPs.Count > 3 Then
            If IsSamePoint(CType(ReBackPs(ReBackPs.Count - 1), UserPoint).Pt, CType(ReBackPs(0), UserPoint).Pt) Then

                Dim resultps As New ArrayList
                If GetColsePs(ReBackPs, resultps, IsIntClose, False) Then

                    tempBackPs = New Collection
                    For i As Integer = 0 To resultps.Count - 1
                        tempBackPs.Add(resultps(i))
                    Next
                    tempReBackPs = New Collection
                    For i As Integer = 0 To BackPs.Count - 1
                        tempReBackPs.Add(BackPs(i))
                    Next

                End If
            End If

        ElseIf ReBackPs.Count = 3 Then
            '岛 退化成天眼

        End If

    End Sub
    ''' <summary>
    ''' Same selection as FindNThirdPt, except that every edge within 1 degree of the heading is
    ''' skipped, whichever segment it came from. Example: with heading 45, an edge at 45.5 from
    ''' another segment is skipped here but would be a candidate in FindNThirdPt.
    ''' </summary>
    Public Function FindNThirdPtGJ(ByVal pos As Integer, ByVal spt As UserPoint, ByVal Pt As UserPoint, ByVal Angle As Double, ByRef RePt As UserPoint) As Boolean
        'pos On/PtAngle中存于数据pt 的位置
        Dim cAngle As Angle
        cAngle = New Angle
        Dim minAngle As Double = Double.MaxValue
        Dim tempv As Double = 0
        Dim ifind As Boolean = True
        Dim idata As Integer = 1
        Dim dist As Double = CalcDistance(spt.Pt, Pt.Pt)
        Dim idistdata As Integer = 1
        Dim i As Integer
        Dim dists As Double
        For i = 1 To LinkPsAngle(pos).Count
            cAngle = LinkPsAngle(pos)(i)

            If Math.Abs(Angle - cAngle.m) < 1 Then

                '比较长度
                dists = CalcDistance(cAngle.LinePs1.Pt, cAngle.LinePs2.Pt)
                If Math.Abs(dists - dist) < 0.1 Then
                    idistdata = cAngle.Index

                End If
                '平行情况,一个起点,多个终点, 必须考虑 终点到起点的距离 才对
            Else
                ifind = False
                tempv = cAngle.m - Angle
                If tempv < 0 Then
                    tempv = tempv + 360
                End If
                If tempv < minAngle Then
                    minAngle = tempv
                    If IsSamePoint(cAngle.LinePs1.Pt, Pt.Pt) Then
                        RePt = cAngle.LinePs2
                    Else
                        RePt = cAngle.LinePs1
                    End If
                    idata = cAngle.Index
                End If
            End If
        Next
        Dim Adata As Data
        If ifind Then
            RePt = spt
            Adata = CType(DataPsCol(idistdata.ToString.ToString), Data)
            If IsSamePoint(Adata.LinePs1.Pt, Pt.Pt) Then
                If Adata.Right Then Return False
                Adata.Right = True
                DataPsCol.Remove(Adata.Index.ToString)
                DataPsCol.Add(Adata, Adata.Index.ToString)
                Return True
            Else
                If Adata.Left Then Return False
                Adata.Left = True
                DataPsCol.Remove(Adata.Index.ToString)
                DataPsCol.Add(Adata, Adata.Index.ToString)
                Return True
            End If
        End If
        Adata = CType(DataPsCol(idata.ToString.ToString), Data)
        If IsSamePoint(Adata.LinePs1.Pt, Pt.Pt) Then
            If Adata.Right Then Return False
            Adata.Right = True
            DataPsCol.Remove(Adata.Index.ToString)
            DataPsCol.Add(Adata, Adata.Index.ToString)
            Return True
        Else
            If Adata.Left Then Return False
            Adata.Left = True
            DataPsCol.Remove(Adata.Index.ToString)
            DataPsCol.Add(Adata, Adata.Index.ToString)
            Return True
        End If

    End Function
    ''' <summary>
    ''' Builds the edge graph from graphy and collects the closed areas found in it. Each area found
    ''' is appended to gfgraphys as a new block. The fallback cases instead set gfgraphys to a
    ''' single element holding graphy.
    ''' </summary>
    Public Sub FGGraphy(ByVal graphy As GraphicsBlock, ByRef gfgraphys() As GraphicsBlock)
        '函数功能:根据曲线轮廓数据建立几何拓扑关系[包含内外碎部分离函数]
        '函数思路:
        '1.赋予轮廓数据0线为自组数据,每一个折点一个图层数据
        '2.计算图形是否自相交,将相交部分打断并加入0图层数据
        '3.重复执行2
        '4.根据筛选不同属性碎部

        '0.0初始化 实体参数
        InitParam()

        ' A Nothing input leaves gfgraphys untouched, after InitParam has already run.
        If graphy Is Nothing Then Exit Sub
        Dim fid As Integer = 1
        '0.1赋予轮廓数据到0线
        If TypeOf (graphy) Is PolyLineBlock Then '简单图形处理
            '赋予0图层数据
            With CType(graphy, PolyLineBlock)
                Dim ps() As PointDouble = .ps
                ' Each segment i is intersected with every other segment J of the same polyline.
                For i As Integer = 0 To ps.Length - 2
                    Dim LPs As PointDouble = ps(i)
                    Dim RPs As PointDouble = ps(i + 1)
                    Dim IPs() As PointDouble = {LPs, RPs}
                    For J As Integer = 0 To ps.Length - 2
                        If i = J Then Continue For
                        Dim LPs1 As PointDouble = ps(J)
                        Dim RPs1 As PointDouble = ps(J + 1)
                        Dim rePts As PointDouble = GetTowLineIntersecPt(LPs, RPs, LPs1, RPs1)
                        If IsPtDblNothing(rePts) Then Continue For '不存在交点
                        ' An intersection is kept only when IsBreakLine holds for at least one of
                        ' the two segments. It is also dropped when it equals an end of segment i
                        ' or a point already in IPs, which rules out the vertex shared with an
                        ' adjacent segment.
                        If IsBreakLine(LPs, RPs, rePts) OrElse IsBreakLine(LPs1, RPs1, rePts) Then
                            '一条线打断了
                            If Not IsSamePoint(LPs, rePts) AndAlso Not IsSamePoint(RPs, rePts) AndAlso Not Array.Exists(IPs, Function(p As PointDouble) IsSamePoint(p, rePts)) Then
                                ' ReDim Preserve with the old length adds exactly one slot for the
                                ' new point.
                                ReDim Preserve IPs(IPs.Length)
                                IPs(IPs.Length - 1) = rePts
                            End If
                        Else
                            '互相打断
                        End If
                    Next
                    ' IPs passes through OrderLineArc, and then each consecutive pair is saved as
                    ' one edge. Example: (0,0)-(10,0) crossed at (5,0) gives three points and two
                    ' edges with consecutive fid values, both recorded with source number i.
                    OrderLineArc(IPs, New PolyLineBlock)
                    '加入数据
                    For j As Integer = 0 To IPs.Length - 2
                        ' The fid counter becomes the edge's DataPsCol key. It starts at 1 and is
                        ' unique across all segments, while i is stored only as the source segment
                        ' number.
                        SaveData(IPs(j), IPs(j + 1), i, fid)
                        fid += 1
                    Next
                Next
            End With
        ElseIf TypeOf (graphy) Is UnionBlock Then '复杂图形处理

            '赋予0图层数据
            With CType(graphy, UnionBlock)
                ' Only the first two points of each child are used. Any child that is not a
                ' PolyLineBlock ends the method with graphy as the only result, although edges
                ' saved for earlier children stay in the graph.
                For i As Integer = 1 To .data.Count
                    Dim gf As GraphicsBlock = CType(graphy, UnionBlock).data(i)
                    If Not TypeOf (gf) Is PolyLineBlock Then
                        ReDim gfgraphys(0)
                        gfgraphys(0) = graphy
                        Exit Sub
                    End If
                    With CType(gf, PolyLineBlock)
                        Dim LPs As PointDouble = .ps(0)
                        Dim RPs As PointDouble = .ps(1)
                        Dim IPs() As PointDouble = {LPs, RPs}
                        For j As Integer = 1 To CType(graphy, UnionBlock).data.Count
                            If i = j Then Continue For
                            Dim gf1 As GraphicsBlock = CType(graphy, UnionBlock).data(j)
                            If Not TypeOf (gf1) Is PolyLineBlock Then
                                ReDim gfgraphys(0)
                                gfgraphys(0) = graphy
                                Exit Sub
                            End If
                            Dim LPs1 As PointDouble = CType(gf1, PolyLineBlock).ps(0)
                            Dim RPs1 As PointDouble = CType(gf1, PolyLineBlock).ps(1)
                            Dim rePts As PointDouble = GetTowLineIntersecPt(LPs, RPs, LPs1, RPs1)
                            If IsPtDblNothing(rePts) Then Continue For '不存在交点
                            If IsBreakLine(LPs, RPs, rePts) OrElse IsBreakLine(LPs1, RPs1, rePts) Then
                                '一条线打断了
                                If Not IsSamePoint(LPs, rePts) AndAlso Not IsSamePoint(RPs, rePts) AndAlso Not Array.Exists(IPs, Function(p As PointDouble) IsSamePoint(p, rePts)) Then
                                    ReDim Preserve IPs(IPs.Length)
                                    IPs(IPs.Length - 1) = rePts
                                End If
                            Else
                                '互相打断

                            End If

                        Next

                        OrderLineArc(IPs, New PolyLineBlock)

                        '加入数据
                        For k As Integer = 0 To IPs.Length - 2
                            SaveData(IPs(k), IPs(k + 1), i, fid)
                            fid += 1
                        Next

                    End With
                Next
            End With
        Else '已处理过的图形
            ' Here gfgraphys is set to graphy, but execution still continues to GetAllClose, so
            ' any areas found are appended after it.
            ReDim gfgraphys(0)
            gfgraphys(0) = graphy
        End If

        '0.2环境建立完成,开始筛选生成碎部
        Dim alls() As Collection = Nothing
        GetAllClose(0, alls)
        ' When no closed area is found, the result is graphy alone.
        If alls Is Nothing Then
            ReDim gfgraphys(0)
            gfgraphys(0) = graphy
            Exit Sub
        End If
        '分部存储
        Dim index As Double = 0

        For i As Integer = 0 To alls.Length - 1

            Dim gf As GraphicsBlock = Nothing
            PsToGraphy(alls(i), gf)
            ' An array that is still Nothing starts with one slot; otherwise it grows by one for
            ' each area.
            If gfgraphys Is Nothing Then
                ReDim gfgraphys(0)
            Else
                ReDim Preserve gfgraphys(gfgraphys.Length)
            End If
            gfgraphys(gfgraphys.Length - 1) = gf
        Next

    End Sub
    ''' <summary>
    ''' Adds one edge to the shared graph. Each end point is registered in AllPs, with a matching
    ''' Collection in LinkPsAngle, and the Data record is stored under the index key.
    ''' </summary>
    Private Sub SaveData(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal i As Integer, ByVal index As Integer) 'i:0线编号(但标段数据有差异) index:当前标段 混合操作线条 编号
        '2.0.1先判断该线条是否有相关线 
        '2.0.2创建 数据
        Dim tempData As New Data
        Dim tempAngle As New Angle
        Dim pos As Integer = AllPsIndexOf(AllPs, pt1)
        Dim pos2 As Integer = AllPsIndexOf(AllPs, pt2)
        If pos = -1 Then
            '点 pt
            '相关线 0
            ' ArrayList.Add returns the new position, and LinkPsAngle is resized to match it.
            pos = AllPs.Add(pt1)
            ReDim Preserve LinkPsAngle(pos)
            LinkPsAngle(pos) = New Collection
        Else
            ' An existing point is replaced by the stored copy, so every edge meeting at a vertex
            ' carries identical coordinates.
            pt1 = CType(AllPs(pos), PointDouble)
        End If
        If pos2 = -1 Then
            '相关线 ..
            pos2 = AllPs.Add(pt2)
            ReDim Preserve LinkPsAngle(pos2)
            LinkPsAngle(pos2) = New Collection
        Else
            pt2 = CType(AllPs(pos2), PointDouble)
        End If

        tempData.Index = index
        tempData.Left = False
        tempData.Right = False
        tempData.LinePs1.Pt = pt1
        tempData.LinePs1.fid = i
        tempData.LinePs1.Index = tempData.Index
        tempData.LinePs2.Pt = pt2
        tempData.LinePs2.fid = i
        tempData.LinePs2.Index = tempData.Index
        ' Collection.Add raises an error for an existing key, so each index must be new.
        ' FGGraphy's running counter supplies distinct values.
        DataPsCol.Add(tempData, tempData.Index.ToString)
        tempAngle.Index = tempData.Index
        ' The Angle stored at pt1 uses GetLineAngle(pt2, pt1), and the one stored at pt2 swaps the
        ' arguments. Each end therefore holds the direction from the far end toward itself,
        ' matching the heading order the walks use.
        tempAngle.m = GetLineAngle(tempData.LinePs2.Pt, tempData.LinePs1.Pt)
        tempAngle.LinePs1.Pt = pt1
        tempAngle.LinePs1.fid = i
        tempAngle.LinePs1.Index = tempAngle.Index
        tempAngle.LinePs2.Pt = pt2
        tempAngle.LinePs2.fid = i
        tempAngle.LinePs2.Index = tempAngle.Index
        LinkPsAngle(pos).Add(tempAngle)

        tempAngle.m = GetLineAngle(tempData.LinePs1.Pt, tempData.LinePs2.Pt)
        LinkPsAngle(pos2).Add(tempAngle)

    End Sub

End Class
