' Finds floor slabs among a drawing's outlines and assigns an elevation to each slab vertex using
' the numeric elevation texts nearby. InitData must be called first; PavementChangeMain then
' narrows the outlines by pick point or selection box and creates one PavementDataClass per
' outline. Each outline is also indexed in a quad tree, and its list position serves as its id in
' both places. Each text is attached to the nearest slab vertices. Vertices still without a height
' are then filled by linear interpolation, first inside their own slab and then along the edges of
' neighbouring slabs. The text and graphic lists are the caller's own list objects and are pruned
' in place during a run.
Imports CadLib
Imports GraphicsMathLib
Imports GraphicsMathLib.OverlayClass
Imports GraphicsMathLib.SameGraphyClass
'更新记录：为了减少横跨多层的构件，使用全包含
Public Class ComPavementIdentify
    Dim bzLineList As New List(Of GraphicsBlock)
    ''' <summary>
    ''' Elevation texts. Before matching, they are pruned to numeric strings and, under box
    ''' selection, to texts that lie fully inside the box.
    ''' </summary>
    Dim bzTextList As New List(Of TextObjectBlock)
    ''' <summary>
    ''' Candidate outline graphics. Under point selection this list is replaced by the graphics near
    ''' the picked point.
    ''' </summary>
    Dim graphyObjList As List(Of GraphicsBlock) = New List(Of GraphicsBlock)
    Dim floorName As String
    Dim ply As String
    ''' <summary>
    ''' When set, selection works by full containment in this box, and any pick point is then
    ''' ignored for choosing outlines. When Nothing, selection uses the pick point, or every outline
    ''' if there is no pick point.
    ''' </summary>
    Dim pickBoxMbr As MBRDoubleVar
    ''' <summary>
    ''' Stores the references as given, so later Clear and RemoveAt calls inside this class also
    ''' change the caller's lists.
    ''' </summary>
    Public Sub InitData(ByVal floorName As String, ByVal poly As String, ByVal pickBoxMbr As MBRDoubleVar,
ByVal bzLineList As List(Of GraphicsBlock), ByVal bzTextList As List(Of TextObjectBlock), ByVal graphyObjList As List(Of GraphicsBlock))
        Me.floorName = floorName
        Me.ply = poly
        Me.pickBoxMbr = pickBoxMbr
        Me.bzLineList = bzLineList
        Me.bzTextList = bzTextList
        Me.graphyObjList = graphyObjList
    End Sub
    ''' <summary>
    ''' A pickPoint equal to a default-constructed PointDouble means nothing was picked. The result
    ''' has one PavementDataClass per kept outline. It is empty when no outline qualifies, and
    ''' Nothing when a pick point has no graphics near it.
    ''' </summary>
    Public Function PavementChangeMain(Optional pickPoint As PointDouble = Nothing) As List(Of PavementDataClass)
        Dim allResultPavementGraphyList As New List(Of GraphicsBlock)
        Dim pavementObjDic As New Dictionary(Of Integer, PavementDataClass)
        Dim quadTree As QuadTreeClass
        '根据选中点拿到选中轮廓 
        If pickPoint.Equals(New PointDouble) = False Then
            '按点选的时候，先拿到所有跟他相交的轮廓，然后再遍历获得闭合单图元全包含他的轮廓
            Dim selectLen As Double = 15000
            ' Square search window of half-width 15000 around the pick. A pick at (100000, 50000)
            ' queries X 85000..115000 and Y 35000..65000.
            Dim nearMbr As New MBRDoubleVar With {.XMax = pickPoint.X + selectLen, .XMin = pickPoint.X - selectLen, .YMax = pickPoint.Y + selectLen, .YMin = pickPoint.Y - selectLen}
            ' The tree is rebuilt from every graphic on each call, and it serves only this
            ' proximity query.
            Dim nearQuadTree As New QuadTreeClass()
            For Each itemGra In Me.graphyObjList
                nearQuadTree.InsertObj(itemGra)
            Next
            Dim ids As List(Of Integer) = nearQuadTree.GetIdListByMBR(nearMbr)
            If ids Is Nothing OrElse ids.Count = 0 Then
                ' This path returns Nothing rather than an empty list, so callers must test for
                ' both.
                Return Nothing
            End If
            ' Clearing here also clears the list the caller passed to InitData, because the field
            ' holds that same list object.
            Me.graphyObjList.Clear()
            For Each idTmp In ids
                Dim graphyObj As GraphicsBlock = nearQuadTree.GetGraphyById((idTmp))
                If graphyObj Is Nothing Then
                    Continue For
                End If
                Me.graphyObjList.Add(graphyObj)
            Next
        End If
        ' Outlines built from the candidate graphics go into allResultPavementGraphyList.
        ' Everything that follows works only on that list.
        CADCommGraphyClass.GetCloseUnion(Me.graphyObjList, allResultPavementGraphyList, False)

        ' With no outlines the early return happens before the texts are pruned. Otherwise
        ' non-numeric texts are removed next, which the CDbl parses in the interpolation steps
        ' rely on.
        If allResultPavementGraphyList.Count = 0 Then
            Return New List(Of PavementDataClass)
        End If
        '数据初始化
        '先删除没有数字的标高
        DeleteTextByNoNumber(Me.bzTextList)


        If Me.pickBoxMbr Is Nothing Then
            If pickPoint.Equals(New PointDouble) = False Then
                Dim selectedPavementObj As GraphicsBlock = Nothing
                ' The scan runs from the end, so when nested outlines both contain the point, the
                ' one later in the list is chosen.
                For i As Integer = allResultPavementGraphyList.Count - 1 To 0 Step -1
                    Dim noSelectedObj = allResultPavementGraphyList(i)
                    If OverlayClass.IsPointInGraphy(noSelectedObj, pickPoint) = True Then
                        selectedPavementObj = noSelectedObj
                        Exit For
                    End If
                Next
                If selectedPavementObj Is Nothing Then
                    Return New List(Of PavementDataClass)
                End If
                ' Only the picked outline remains, so exactly one slab is created in this case.
                allResultPavementGraphyList.Clear()
                allResultPavementGraphyList.Add(selectedPavementObj)
            End If

        Else
            '需要在第一步把所有跟选择框相交的结果过滤出来
            Dim unionBlock As GraphicsBlock = CADCommGraphyClass.GetUnionGraphyByMbr(Me.pickBoxMbr)
            ' The loop runs backwards so that RemoveAt does not shift indices it has yet to visit.
            ' A text stays only if its graphic is fully inside the box; partial overlap drops it.
            For i = Me.bzTextList.Count - 1 To 0 Step -1
                Dim tmpItem = Me.bzTextList(i)
                Dim tmpGraphy As GraphicsBlock = CADCommTextClass.GetGraphyByText(tmpItem)
                If LayerObjectClass.IsAreaFullContain(unionBlock, tmpGraphy) = True Then
                    Continue For
                End If
                '在文字中的结果
                Me.bzTextList.RemoveAt(i)
            Next
            ' Outlines are likewise kept only when fully contained, so slabs crossing the box edge
            ' are excluded.
            For i = allResultPavementGraphyList.Count - 1 To 0 Step -1
                Dim tmpItem = allResultPavementGraphyList(i)
                If LayerObjectClass.IsAreaFullContain(unionBlock, tmpItem) = True Then
                    Continue For
                End If
                allResultPavementGraphyList.RemoveAt(i)
            Next
        End If

        '第二步初始化 楼板的QuadTree
        quadTree = New GraphicsMathLib.QuadTreeClass()
        quadTree.tem = 5000
        quadTree.MinLen = 10000
        ' Index j is both the dictionary key and the quad-tree id, so ids returned by the tree can
        ' be looked up directly in pavementObjDic.
        For j = 0 To allResultPavementGraphyList.Count - 1
            Dim tmpItem As GraphicsBlock = allResultPavementGraphyList(j)
            Dim tmdOuterObj As UnionBlock = Nothing
            Dim pavementObj As PavementDataClass = New PavementDataClass(j, Me.floorName, ply, tmpItem)
            pavementObjDic.Add(j, pavementObj)
            '将外轮廓插入到四叉树中
            quadTree.InsertObj(j, tmpItem)
        Next
        '第三步给楼板赋值计算楼板顶标高和板平台面标高信息
        GetFloorHeight(pavementObjDic, quadTree)
        '第四步如果找到两边楼板，用两个标高计算出标高中间值
        CalcFloorHeightByLinearInterpolation(pavementObjDic, quadTree)
        ' Heights have now been filled in place in each slab's PointHeightDic.
        Dim pavementList As List(Of PavementDataClass) = pavementObjDic.Values.ToList()
        Return pavementList
    End Function

    '获取每个楼板的标高对象列表
    Private Sub GetFloorHeight(ByVal objsDic As Dictionary(Of Integer, PavementDataClass), ByVal quadTree As QuadTreeClass)
        GetFloorHeightByMinDistance(objsDic, quadTree)
    End Sub

    '通过和封闭区域距离最近的原则
    Private Sub GetFloorHeightByMinDistance(ByVal objsDic As Dictionary(Of Integer, PavementDataClass), ByVal quadTree As QuadTreeClass)
        ' For each text, finds the slabs near it and the vertex of each slab nearest the text's
        ' insertion point. It then assigns the text to every slab whose nearest distance lies
        ' within 2 of the overall nearest. A text is skipped when no vertex lies within 1000 of
        ' it.
        For j = bzTextList.Count - 1 To 0 Step -1
            Dim textObjItem As TextObjectBlock = bzTextList(j)
            Dim textGraphy As GraphicsBlock = CADCommTextClass.GetGraphyByText(textObjItem)
            Dim tmpTextPoint As New PointDouble(textObjItem.X, textObjItem.Y)
            Dim mbr As MBRDoubleVar = textObjItem.DblMbr
            ' Widens the text's bounds by 100 before querying, so slabs whose edges only come
            ' close to the text are still found.
            mbr = CADCommGraphyClass.ExtenMBR(mbr, 100)
            Dim ids As List(Of Integer) = quadTree.GetIdListByMBR(mbr)
            If ids Is Nothing OrElse ids.Count = 0 Then
                Continue For
            End If
            ' The tree can report an id more than once, and without this the same slab would be
            ' weighed twice.
            ids = ids.Distinct().ToList()
            Dim minDistanceDic As New Dictionary(Of Integer, Dictionary(Of PointDouble, Double))
            '累加距离小于1000时，且大于上一个则放到一起
            Dim minDistance As Double = Double.MaxValue
            For Each idTmp In ids
                Dim obj As GraphicsBlock = quadTree.GetGraphyById(idTmp)
                ' Only closed union outlines take part; other graphic types and open-edged unions
                ' cannot carry vertex heights.
                If TryCast(obj, UnionBlock) Is Nothing Then
                    Continue For
                End If
                If GetJMType(obj) = UnionType.OpenEdge Then
                    Continue For
                End If
                Dim pointList() As PointDouble = Nothing
                GraphicsMathLib.LayerObjectClass.UnionTransOrderPs(obj, pointList)
                If pointList Is Nothing OrElse pointList.Length = 0 Then
                    Continue For
                End If
                Dim pointList0 As List(Of PointDouble) = pointList.ToList()
                ' The last ordered point is excluded from the nearest-vertex search.
                pointList0.RemoveAt(pointList0.Count - 1)
                Dim minPoint As New PointDouble
                Dim slabMinDistance As Double = Double.MaxValue
                For Each pointTmp In pointList0
                    Dim distance As Double = ComponentMath.CalcDistance(pointTmp, tmpTextPoint)
                    ' Each entry records this slab's own nearest corner, and minDistance keeps the
                    ' minimum over all slabs seen so far. The check further down then keeps only entries
                    ' within 2 of the final minimum.
                    If distance > slabMinDistance Then
                        Continue For
                    End If
                    slabMinDistance = distance
                    minPoint = pointTmp
                Next
                ' This stays at MaxValue only when no vertex remained after the last point was
                ' dropped.
                If slabMinDistance = Double.MaxValue Then
                    Continue For
                End If
                If slabMinDistance < minDistance Then
                    minDistance = slabMinDistance
                End If
                Dim pointDisDic As New Dictionary(Of PointDouble, Double)
                pointDisDic.Add(minPoint, slabMinDistance)
                minDistanceDic.Add(idTmp, pointDisDic)
            Next
            ' Example: nearest corners at 300, 301.5 and 800 give a minDistance of 300. Had the
            ' nearest been 1200, the text would be left unattached.
            If minDistance > 1000 Then
                Continue For
            End If
            '没有挂到任务楼板,需要继承外面标高
            For m As Integer = minDistanceDic.Count - 1 To 0 Step -1
                Dim tmpPair As KeyValuePair(Of Integer, Dictionary(Of PointDouble, Double)) = minDistanceDic.ElementAt(m)
                Dim minId As Integer = tmpPair.Key
                Dim pointDic As Dictionary(Of PointDouble, Double) = tmpPair.Value
                Dim minPoint As PointDouble = pointDic.First().Key
                Dim distance As Double = pointDic.First().Value
                ' Continuing the example, the slabs at 300 and 301.5 pass the tolerance of 2 and
                ' both receive the text, while the slab at 800 does not.
                If IsSameValue(minDistance, distance, 2) = False Then
                    Continue For
                End If
                Dim pavementData As PavementDataClass = objsDic(minId)
                ' Only vertices already present as keys in PointHeightDic can receive a height;
                ' other points are ignored.
                If pavementData.PointHeightDic.ContainsKey(minPoint) = True Then
                    Dim tmpHeightData As TextObjDataClass = pavementData.PointHeightDic(minPoint)
                    If tmpHeightData IsNot Nothing Then
                        If tmpHeightData.ConfirmHeight = True Then
                            '有最准确的判断在,不能覆盖
                            Continue For
                        End If
                        ' A strictly nearer text wins. At equal distance the text processed later
                        ' overwrites, and because the loop runs backwards that is the text earlier
                        ' in the list.
                        If tmpHeightData.MinLen < distance Then
                            '如果已经有一个更近的
                            Continue For
                        End If
                    End If
                    ' False marks the height as inferred from distance, so a later nearer text may
                    ' replace it.
                    Dim tmpTextObjData = New TextObjDataClass(textObjItem, distance, False)
                    '其他会影响到的
                    For Each otherId In ids
                        If otherId = minId Then
                            Continue For
                        End If
                        Dim otherPavementData As PavementDataClass = objsDic(otherId)
                        If otherPavementData Is Nothing Then
                            Continue For
                        End If
                        Dim otherTextObjData As TextObjDataClass = Nothing
                        If otherPavementData.PointHeightDic Is Nothing OrElse otherPavementData.PointHeightDic.Count = 0 Then
                            Continue For
                        End If
                        For Each otherPointTmp As PointDouble In otherPavementData.PointHeightDic.Keys
                            If CADComponentMath.IsSamePoint(minPoint, otherPointTmp, 2) = False Then
                                Continue For
                            End If
                            otherPavementData.PointHeightDic.TryGetValue(otherPointTmp, otherTextObjData)
                            If otherTextObjData IsNot Nothing Then
                                If otherTextObjData.ConfirmHeight = True Then
                                    '有最准确的判断在,不能覆盖
                                    Continue For
                                End If
                                If otherTextObjData.MinLen < distance Then
                                    Continue For
                                End If
                            End If
                            otherPavementData.PointHeightDic(otherPointTmp) = tmpTextObjData
                            Exit For
                        Next
                    Next
                    ' The owning slab's own vertex is written last, after the shared corners
                    ' elsewhere have been updated.
                    pavementData.PointHeightDic(minPoint) = tmpTextObjData
                End If
            Next
        Next
    End Sub

    '通过标高垂直规则
    Private Sub GetFloorHeightByParall(ByVal objsDic As Dictionary(Of Integer, PavementDataClass), ByVal quadTree As QuadTreeClass)
        ' An alternative attachment rule that only considers polyline edges parallel to the text,
        ' within 3 degrees. It marks the assignment as confirmed and consumes the text.
        For j = bzTextList.Count - 1 To 0 Step -1
            Dim tmpItem = bzTextList(j)
            Dim tmpGraphy As GraphicsBlock = CADCommTextClass.GetGraphyByText(tmpItem)
            Dim tmpTextPoint As New PointDouble(tmpItem.X, tmpItem.Y)
            Dim mbr As MBRDoubleVar = tmpItem.DblMbr
            mbr = CADCommGraphyClass.ExtenMBR(mbr, 100)
            Dim ids As List(Of Integer) = quadTree.GetIdListByMBR(mbr)
            If ids Is Nothing OrElse ids.Count = 0 Then
                Continue For
            End If
            ' This holds at most one slab, because it is cleared whenever a slab yields a
            ' candidate vertex.
            Dim quantemdistanceDic As New Dictionary(Of Integer, Dictionary(Of PointDouble, Double))
            ids = ids.Distinct().ToList()
            '累加距离小于1000时，且大于上一个则放到一起
            Dim quantemDistance As Double = Double.MaxValue
            For Each idTmp In ids
                Dim pavementData As PavementDataClass = objsDic(idTmp)
                If pavementData Is Nothing Then
                    Continue For
                End If
                Dim obj = pavementData.Obj
                If obj Is Nothing OrElse TryCast(obj, UnionBlock) Is Nothing Then
                    Continue For
                End If
                If GetJMType(obj) = UnionType.OpenEdge Then
                    Continue For
                End If
                Dim uObj As UnionBlock = obj
                Dim tmp_pointheight_dic As Dictionary(Of PointDouble, TextObjDataClass) = pavementData.PointHeightDic
                Dim minPoint As New PointDouble
                For Each textObj As GraphicsBlock In uObj.data
                    If TryCast(textObj, PolyLineBlock) Is Nothing Then
                        Continue For
                    End If
                    Dim begPoint As PointDouble
                    Dim endPoint As PointDouble
                    textObj.GetBegEndPoint(begPoint, endPoint)
                    Dim pl As PolyLineBlock = textObj
                    Dim lineAngle As Double = ComponentMath.GetLineAngle(begPoint, endPoint)
                    ' Edges whose direction differs from the text's angle by more than 3 are
                    ' skipped entirely, together with all their vertices.
                    If CADComponentMath.IsSameAngle(lineAngle, tmpItem.Angle, 3) = False Then
                        '角度不一致不做考虑
                        Continue For
                    End If
                    For Each pointTmp In pl.ps
                        Dim distance As Double = ComponentMath.CalcDistance(pointTmp, tmpTextPoint)
                        If distance > quantemDistance Then
                            Continue For
                        End If
                        Dim tmpText As TextObjDataClass = Nothing
                        tmp_pointheight_dic.TryGetValue(pointTmp, tmpText)
                        If tmpText IsNot Nothing Then
                            Dim oldMinLen As Double = tmpText.MinLen
                            ' A vertex whose existing height came from a strictly nearer text is
                            ' left alone and does not become the candidate.
                            If oldMinLen < distance Then
                                Continue For
                            End If
                        End If

                        quantemDistance = distance
                        minPoint = pointTmp
                    Next
                Next
                ' A default-valued minPoint means this slab produced no candidate vertex.
                If minPoint.Equals(New PointDouble) = True Then
                    Continue For
                End If
                Dim pointDisDic As New Dictionary(Of PointDouble, Double)
                pointDisDic.Add(minPoint, quantemDistance)
                quantemdistanceDic.Clear()
                quantemdistanceDic.Add(idTmp, pointDisDic)
            Next
            ' As in the distance rule, a text more than 1000 from its best vertex is not used.
            If quantemDistance > 1000 Then
                Continue For
            End If
            '没有挂到任务楼板,需要继承外面标高
            For m As Integer = quantemdistanceDic.Count - 1 To 0 Step -1
                Dim tmpPair As KeyValuePair(Of Integer, Dictionary(Of PointDouble, Double)) = quantemdistanceDic.ElementAt(m)
                Dim minId As Integer = tmpPair.Key
                Dim pointDic As Dictionary(Of PointDouble, Double) = tmpPair.Value
                Dim minPoint As PointDouble = pointDic.First().Key
                Dim distance As Double = pointDic.First().Value
                If IsSameValue(quantemDistance, distance, 1) = False Then
                    Continue For
                End If
                Dim pavementData As PavementDataClass = objsDic(minId)
                ' Unlike the distance rule, the vertex must already exist in PointHeightDic, or
                ' the text is not applied.
                If pavementData.PointHeightDic.ContainsKey(minPoint) = False Then
                    Continue For
                End If
                Dim tmpHeightData As TextObjDataClass = pavementData.PointHeightDic(minPoint)
                If tmpHeightData IsNot Nothing Then
                    Dim oldMinLen As Double = tmpHeightData.MinLen
                    If oldMinLen < distance Then
                        Continue For
                    End If
                End If
                ' True marks the height as confirmed, which the distance rule will not overwrite.
                Dim tmpTextObjData = New TextObjDataClass(tmpItem, distance, True)
                pavementData.PointHeightDic(minPoint) = tmpTextObjData
                '其他会影响到的
                For Each otherId In ids
                    If otherId = minId Then
                        Continue For
                    End If
                    Dim otherPavementData As PavementDataClass = objsDic(otherId)
                    If otherPavementData Is Nothing Then
                        Continue For
                    End If
                    Dim otherTextObjData As TextObjDataClass = Nothing
                    If otherPavementData.PointHeightDic Is Nothing OrElse otherPavementData.PointHeightDic.Count = 0 Then
                        Continue For
                    End If
                    For Each otherPointTmp As PointDouble In otherPavementData.PointHeightDic.Keys
                        If CADComponentMath.IsSamePoint(minPoint, otherPointTmp, 2) = False Then
                            Continue For
                        End If
                        otherPavementData.PointHeightDic.TryGetValue(otherPointTmp, otherTextObjData)
                        If otherTextObjData IsNot Nothing Then
                            If otherTextObjData.MinLen < distance Then
                                Continue For
                            End If
                            ' A displaced text goes back into bzTextList, so a later pass can
                            ' place it elsewhere.
                            If bzTextList.Contains(otherTextObjData.TextObj) = False Then
                                bzTextList.Add(otherTextObjData.TextObj)
                            End If
                        End If
                        otherPavementData.PointHeightDic(otherPointTmp) = tmpTextObjData
                        Exit For
                    Next
                Next
                ' Removes the consumed text. Appended texts go to the end of the list, so index j
                ' still refers to the current text, and the descending loop never revisits those
                ' appended texts.
                bzTextList.RemoveAt(j)
                Exit For
            Next
        Next
    End Sub

    ''' <summary>
    ''' The tolerance is inclusive: with wc 2, the values 300 and 301.5 match, and so do 300 and
    ''' 302.
    ''' </summary>
    Private Function IsSameValue(ByVal value1 As Double, ByVal value2 As Double, Optional ByVal wc As Double = 1) As Boolean
        If Math.Abs(value1 - value2) <= wc Then
            Return True
        Else
            Return False
        End If
    End Function


    '计算每个楼板的线性插值
    Private Sub CalcFloorHeightByLinearInterpolation(ByVal objsDic As Dictionary(Of Integer, PavementDataClass), ByVal quadTree As QuadTreeClass)
        '先计算每个板内的高差
        CalcHeightOnOneFloor(objsDic)
        '计算板与板之间的高差
        CalcHeightOnMoreFloor(objsDic, quadTree)
    End Sub

    '计算单个板内的高差
    Private Sub CalcHeightOnOneFloor(ByVal objsDic As Dictionary(Of Integer, PavementDataClass))
        ' Fills each vertex that has no height from its two neighbours in PointHeightDic order.
        ' This relies on the dictionary's enumeration order following the outline's vertex order,
        ' wrapping from the last entry back to the first.
        For Each pavementObj In objsDic.Values
            Dim pointHeightDic As Dictionary(Of PointDouble, TextObjDataClass) = pavementObj.PointHeightDic
            For j As Integer = 0 To pointHeightDic.Count - 1
                Dim tmpMess As KeyValuePair(Of PointDouble, TextObjDataClass) = pointHeightDic.ElementAt(j)
                Dim tmpCenterPoint As PointDouble = tmpMess.Key
                Dim tmpTextObjData As TextObjDataClass = tmpMess.Value
                ' Vertices that already have a height are kept as they are; only missing entries
                ' are computed.
                If tmpTextObjData IsNot Nothing Then
                    Continue For
                End If
                Dim lastIndex As Integer = -1
                Dim nextIndex As Integer = -1
                ' The first entry's previous neighbour wraps around to the last entry, and the
                ' last entry's next neighbour wraps to the first, closing the ring.
                If j = 0 Then
                    lastIndex = pointHeightDic.Count - 1
                    nextIndex = j + 1
                ElseIf j = pointHeightDic.Count - 1 Then
                    '如果这是最后一个
                    lastIndex = j - 1
                    nextIndex = 0
                Else
                    lastIndex = j - 1
                    nextIndex = j + 1
                End If
                Dim lastHeightObj As KeyValuePair(Of PointDouble, TextObjDataClass) = pointHeightDic.ElementAt(lastIndex)
                Dim lastPoint As PointDouble = lastHeightObj.Key
                Dim lastTextObjData As TextObjDataClass = lastHeightObj.Value
                Dim nextHeightObj As KeyValuePair(Of PointDouble, TextObjDataClass) = pointHeightDic.ElementAt(nextIndex)
                Dim nextPoint As PointDouble = nextHeightObj.Key
                Dim nextTextObjData As TextObjDataClass = nextHeightObj.Value
                ' Both neighbours need a height. A value written earlier in this same pass counts,
                ' because results are stored immediately.
                If lastTextObjData Is Nothing OrElse nextTextObjData Is Nothing Then
                    '有一个没有则不能判断
                    Continue For
                End If
                '计算线段垂直点
                Dim normalPoint As PointDouble = ComponentMath.NormalLineInterSect(tmpCenterPoint, lastPoint, nextPoint)
                ' The vertex is projected perpendicularly onto the neighbour segment.
                ' Interpolation happens only when the foot of that perpendicular falls on the
                ' segment.
                If ComponentMath.IsOnSect(normalPoint, lastPoint, nextPoint) = False Then
                    Continue For
                End If
                Dim dis0 = ComponentMath.CalcDistance(lastPoint, nextPoint)
                Dim lastHeight As Double = CDbl(nextTextObjData.TextObj.TextStr)
                Dim nextHeight As Double = CDbl(lastTextObjData.TextObj.TextStr)
                ' Despite the names, lastHeight holds the next neighbour's value and nextHeight
                ' holds the previous one's. The result is heightAtPrevious plus the height
                ' difference times the fraction along the segment.
                Dim TmpHeight As Double = lastHeight - nextHeight
                Dim colu = TmpHeight / dis0
                Dim dis1 = ComponentMath.CalcDistance(lastPoint, normalPoint)
                Dim tmpHeight0 = colu * dis1
                Dim text0 As New TextObjectBlock
                ' Example: previous (0,0) at 3.0, next (10000,0) at 3.5, vertex (4000,200). The
                ' foot is (4000,0), the slope 0.5/10000 is multiplied by 4000 to give 0.2, so the
                ' stored value is 3.2, rounded to 3 decimals.
                text0.TextStr = Math.Round(nextHeight + tmpHeight0, 3).ToString()
                text0.X = tmpCenterPoint.X
                text0.Y = tmpCenterPoint.Y
                Dim tmpTextData As New TextObjDataClass(text0, 0, False)
                ' Stored with distance 0 and unconfirmed, so it becomes a valid neighbour for
                ' later vertices in this pass.
                pointHeightDic(tmpCenterPoint) = tmpTextData
            Next
        Next
    End Sub

    '计算板与板之间的高差
    Private Sub CalcHeightOnMoreFloor(ByVal objsDic As Dictionary(Of Integer, PavementDataClass), ByVal quadTree As QuadTreeClass)
        ' Runs after the in-slab pass. A vertex still without a height borrows from an overlapping
        ' closed slab when it lies on one of that slab's edges whose two endpoints both have
        ' heights.
        For Each pavementObj In objsDic.Values
            Dim pointHeightDic As Dictionary(Of PointDouble, TextObjDataClass) = pavementObj.PointHeightDic
            Dim obj As GraphicsBlock = pavementObj.Obj
            For j As Integer = 0 To pointHeightDic.Count - 1
                Dim tmpMess As KeyValuePair(Of PointDouble, TextObjDataClass) = pointHeightDic.ElementAt(j)
                Dim tmpCenterPoint As PointDouble = tmpMess.Key
                Dim tmpTextObjData As TextObjDataClass = tmpMess.Value
                If tmpTextObjData IsNot Nothing Then
                    Continue For
                End If
                '如果没标高,找相邻板的标高计算
                Dim tmpId As List(Of Integer) = quadTree.GetIdListByMBR(obj.DblMbr)
                ' Candidate neighbours are the slabs whose indexed bounds meet this slab's
                ' bounding box.
                If tmpId Is Nothing OrElse tmpId.Count = 0 Then
                    Continue For
                End If
                tmpId = tmpId.Distinct().ToList()
                For Each id0 In tmpId
                    ' The slab itself is skipped, since its own edges were already handled by the
                    ' in-slab pass.
                    If pavementObj.Id = id0 Then
                        Continue For
                    End If
                    Dim pavementObj0 As PavementDataClass = objsDic(id0)
                    Dim pointHeightDic0 As Dictionary(Of PointDouble, TextObjDataClass) = pavementObj0.PointHeightDic
                    Dim obj0 As GraphicsBlock = pavementObj0.Obj
                    If TryCast(obj0, UnionBlock) Is Nothing Then
                        Continue For
                    End If
                    If GetJMType(obj0) = UnionType.OpenEdge Then
                        Continue For
                    End If
                    '判断落在那个界限范围
                    Dim tmp_textobjdata As TextObjDataClass = Nothing
                    ' Walks consecutive entry pairs of the neighbour slab, with the last entry
                    ' paired back to the first to close the ring.
                    For j0 = 0 To pointHeightDic0.Count - 1
                        Dim lastindex As Integer = -1
                        Dim nextindex As Integer = -1
                        '判断相邻 lastindex nextindex
                        If j0 = pointHeightDic0.Count - 1 Then
                            lastindex = j0
                            nextindex = 0
                        Else
                            lastindex = j0
                            nextindex = j0 + 1
                        End If
                        Dim lasttext = pointHeightDic0.ElementAt(lastindex)
                        Dim lastpoint As PointDouble = lasttext.Key
                        Dim lasttextobjdata As TextObjDataClass = lasttext.Value
                        Dim nexttext = pointHeightDic0.ElementAt(nextindex)
                        Dim nextpoint As PointDouble = nexttext.Key
                        Dim nexttextobjdata As TextObjDataClass = nexttext.Value
                        If lasttextobjdata Is Nothing OrElse nexttextobjdata Is Nothing Then
                            Continue For
                        End If
                        '判断是否在这个范围
                        If ComponentMath.IsOnSect(tmpCenterPoint, lastpoint, nextpoint) = False Then
                            Continue For
                        End If
                        Dim dis0 = ComponentMath.CalcDistance(lastpoint, nextpoint)
                        ' As in the in-slab pass, the names are swapped: the result interpolates
                        ' from lastpoint's height toward nextpoint's by the distance along the
                        ' edge.
                        Dim lastheight As Double = CDbl(nexttextobjdata.TextObj.TextStr)
                        Dim nextheight As Double = CDbl(lasttextobjdata.TextObj.TextStr)
                        Dim tmpheight As Double = lastheight - nextheight
                        Dim colu = tmpheight / dis0
                        Dim dis1 = ComponentMath.CalcDistance(lastpoint, tmpCenterPoint)
                        Dim tmpheight0 = colu * dis1
                        Dim text0 = New TextObjectBlock
                        text0.TextStr = Math.Round(nextheight + tmpheight0, 3).ToString()
                        text0.X = tmpCenterPoint.X
                        text0.Y = tmpCenterPoint.Y
                        tmp_textobjdata = New TextObjDataClass(text0, 0, False)
                        ' The first matching edge sets the height, and the inner loop ends.
                        pointHeightDic(tmpCenterPoint) = tmp_textobjdata
                        Exit For
                    Next
                    ' Once a neighbour slab has supplied a height, no further slabs are tried for
                    ' this vertex.
                    If tmp_textobjdata IsNot Nothing Then
                        Exit For
                    End If
                Next
            Next
        Next
    End Sub

    '删除文字里没有数字的字符串
    Private Sub DeleteTextByNoNumber(ByRef bzTextList As List(Of TextObjectBlock))
        ' The parameter is the same list object as the field, so removals here shrink
        ' Me.bzTextList and the caller's list alike.
        For j = bzTextList.Count - 1 To 0 Step -1
            Dim tmpText = bzTextList.Item(j)
            ' Strings that IsNumeric rejects are dropped, so the CDbl calls during interpolation
            ' only see convertible text.
            If IsNumeric(tmpText.TextStr) = True Then
                Continue For
            End If
            bzTextList.RemoveAt(j)
        Next
    End Sub
End Class
