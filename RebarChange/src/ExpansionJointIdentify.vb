' Finds expansion joints on floor slabs from CAD line graphics. ExpansionJointChangeMain numbers
' each graphic on the layers that have a joint name and indexes them in a quad tree.
' GetExpansionJointData then intersects those graphics with each slab outline and turns the
' crossings into joints with interpolated heights, using AddExpansionJointDataByTowPt and then
' AddExpansionJointDataByTowLine. It finally removes overlapping duplicates. BreakLineByIntersect
' is a separate public pass that splits joints where they cross. InitData must run first, and it
' keeps the caller's own list and dictionary objects, so EJGraphyDataDic and useLineIds fill up in
' the caller's objects.
Imports CadLib
Imports GraphicsMathLib
Imports GraphicsMathLib.ComponentMath
Imports GraphicsMathLib.LayerObjectClass
Imports GraphicsMathLib.OverlayClass
Imports RebarChange.CADCommGraphyClass
Imports RebarChange.CADComponentMath
Imports RebarChange.OrderClass

Public Class ExpansionJointIdentify
    ''' <summary>
    ''' Layers to scan; only those with a non-empty ExpansionJointName contribute graphics.
    ''' </summary>
    Private layerDatas As New List(Of LayerDataClass)
    ''' <summary>
    ''' Slabs whose outline (Obj) is intersected with the joint graphics; their slabShapeDatas edges
    ''' carry point heights in ptDataDic.
    ''' </summary>
    Private floorSlabShapeDatas As New List(Of FloorSlabShapeDataClass)
    ''' <summary>
    ''' Appended to, and never cleared, by DeleteOverLineData and BreakLineByIntersect, so the same
    ''' joint id can appear more than once.
    ''' </summary>
    Private useLineIds As New List(Of Integer)
    ''' <summary>
    ''' Maps the sequential id from ExpansionJointChangeMain, which is also written into each
    ''' graphic's PenCode, to that graphic with its layer, joint name and colour.
    ''' </summary>
    Private EJGraphyDataDic As New Dictionary(Of Integer, ExpansionJointGraphyDataClass)
    ''' <summary>
    ''' Stores references to the caller's objects, not copies, so later additions to EJGraphyDataDic
    ''' and useLineIds are seen by the caller.
    ''' </summary>
    Public Sub InitData(layerDatas As List(Of LayerDataClass), floorSlabShapeDatas As List(Of FloorSlabShapeDataClass), useLineIds As List(Of Integer), EJGraphyDataDic As Dictionary(Of Integer, ExpansionJointGraphyDataClass))
        Me.layerDatas = layerDatas
        Me.floorSlabShapeDatas = floorSlabShapeDatas
        Me.useLineIds = useLineIds
        Me.EJGraphyDataDic = EJGraphyDataDic
    End Sub


    ''' <summary>
    ''' Returns an empty list when there are no slabs or no layers; otherwise returns the
    ''' deduplicated joints found on every slab.
    ''' </summary>
    Public Function ExpansionJointChangeMain() As List(Of ExpansionJointDataClass)
        Dim m_expansionJointDatas As New List(Of ExpansionJointDataClass)
        If floorSlabShapeDatas.Count = 0 OrElse layerDatas.Count = 0 Then
            Return m_expansionJointDatas
        End If
        '创建一个楼板树
        Dim quadTree As New QuadTreeClass
        quadTree.tem = 5000
        quadTree.MinLen = 10000

        ' Ids start at 1 and run across all layers, so each graphic gets a distinct key. The
        ' dictionary must not already hold any of these keys, because Dictionary.Add throws on a
        ' duplicate, for example on a second run with the same dictionary.
        Dim id As Integer = 1
        For Each mLayerData In layerDatas
            If String.IsNullOrEmpty(mLayerData.ExpansionJointName) Then Continue For
            Dim layerName As String = mLayerData.LayerName
            Dim objs As List(Of GraphicsBlock) = mLayerData.objs
            For Each pMode In objs
                ' PenCode carries the id on the graphic itself; every joint id set later in this
                ' class is read back from this value.
                pMode.PenCode = id
                Dim EJGraphyData As New ExpansionJointGraphyDataClass(pMode, layerName, mLayerData.ExpansionJointName, mLayerData.ChangeColor)
                quadTree.InsertObj(id, pMode)
                EJGraphyDataDic.Add(id, EJGraphyData)
                id += 1
            Next
        Next
        m_expansionJointDatas = GetExpansionJointData(floorSlabShapeDatas, quadTree, EJGraphyDataDic)
        Return m_expansionJointDatas
    End Function


    ''' <summary>
    ''' 获取伸缩缝数据
    ''' </summary>
    ''' <param name="floorSlabShapeDatas"></param>
    ''' <param name="quadTree"></param>
    ''' <param name="EJGraphyDataDic"></param>
    ''' <returns></returns>
    Private Function GetExpansionJointData(floorSlabShapeDatas As List(Of FloorSlabShapeDataClass), quadTree As QuadTreeClass, EJGraphyDataDic As Dictionary(Of Integer, ExpansionJointGraphyDataClass)) As List(Of ExpansionJointDataClass)
        ' Slabs are processed from last to first, each inside its own Try, so an exception drops
        ' only that slab's joints; overlaps are then removed across all slabs.
        Dim resultData As New List(Of ExpansionJointDataClass)
        If EJGraphyDataDic.Count = 0 Then
            Return resultData
        End If
        Dim CountSlab As Integer = floorSlabShapeDatas.Count - 1
        For i As Integer = CountSlab To 0 Step -1
            Dim mFloorSlabShapeData As FloorSlabShapeDataClass = floorSlabShapeDatas.Item(i)
            Dim m_obj As GraphicsBlock = mFloorSlabShapeData.Obj
            Try
                Dim m_mbr As MBRDoubleVar = CADCommGraphyClass.GetGraphyMBR(mFloorSlabShapeData.Obj)
                ' Candidates are the ids the quad tree returns for the slab's bounding rectangle;
                ' the exact test is the intersection in GetSlabShapeData.
                Dim ids As List(Of Integer) = quadTree.GetIdListByMBR(m_mbr) '获取所有的id
                If ids Is Nothing OrElse ids.Count = 0 Then Continue For '判断nothing 及 id.coubt为0
                ids = ids.Distinct.ToList '去掉重复项
                Dim expanstoinJointDatas As New List(Of ExpansionJointDataClass)

                Dim mLinePtDatas As New List(Of LinePtDataClass)
                For Each pId As Integer In ids
                    Dim ejGraphyData As ExpansionJointGraphyDataClass = Nothing
                    If EJGraphyDataDic.TryGetValue(pId, ejGraphyData) = False Then Continue For
                    Dim obj As GraphicsBlock = ejGraphyData.Obj '取到管线
                    Dim expansionJointName As String = ejGraphyData.ExpansionJointName '取到管线名称
                    ' Each returned entry holds the distinct points where this joint line crosses
                    ' the slab outline.
                    Dim LinePtData As List(Of LinePtDataClass) = GetSlabShapeData(obj, mFloorSlabShapeData, expansionJointName, ejGraphyData.color)  '获取管线和楼板的相交点
                    If LinePtData Is Nothing OrElse LinePtData.Count = 0 Then Continue For '判断nothing 及 id.coubt为0
                    For Each line In LinePtData
                        Dim newObj As List(Of PointDouble) = line.points
                        ' A line that crosses the outline once is kept without a length check, for
                        ' pairing in AddExpansionJointDataByTowLine.
                        If newObj.Count < 2 Then
                            mLinePtDatas.Add(line)
                            Continue For
                        End If
                        PtOrder(newObj, 2)
                        Dim dis As Double = GraphicsMathLib.ComponentMath.CalcDistance(newObj.First, newObj.Last)
                        ' With two or more crossings, the first and last points after PtOrder must
                        ' be at least 500 apart; for example, crossings 300 apart are discarded.
                        If dis < 500 Then
                            Continue For
                        End If
                        mLinePtDatas.Add(line)
                    Next

                Next
                If mLinePtDatas.Count = 0 Then Continue For
                ' Renumbers the kept entries 0, 1, 2 and so on, so AddExpansionJointDataByTowLine
                ' can tell a line from its partners by id.
                Call Enumerable.Range(0, mLinePtDatas.Count).ToList().ForEach(Sub(j As Integer)
                                                                                  mLinePtDatas.Item(j).id = j
                                                                              End Sub)

                ' Order matters: AddExpansionJointDataByTowPt removes every entry with two or more
                ' points from mLinePtDatas, so AddExpansionJointDataByTowLine only pairs the
                ' single-crossing lines left over.
                expanstoinJointDatas.AddRange(AddExpansionJointDataByTowPt(mFloorSlabShapeData, mLinePtDatas))
                expanstoinJointDatas.AddRange(AddExpansionJointDataByTowLine(mFloorSlabShapeData, mLinePtDatas))
                If expanstoinJointDatas.Count = 0 Then Continue For
                ' Joints reach resultData only after both steps finish, so an exception in the Try
                ' leaves this slab with none.
                resultData.AddRange(expanstoinJointDatas)
            Catch ex As Exception
            End Try
        Next

        ' Overlap removal runs once, over the joints of all slabs together.
        DeleteOverLineData(resultData)
        Return resultData
    End Function


    ''' <summary>
    ''' 使用交点来打断伸缩缝
    ''' </summary>
    ''' <param name="m_expansionJointDatas"></param>
    Public Sub BreakLineByIntersect(ByRef m_expansionJointDatas As List(Of ExpansionJointDataClass))
        ' Each joint is keyed by its index in the list, both in the quad tree and in dic; its
        ' graphic is the obj of its first slab shape data.
        Dim dic As New Dictionary(Of Integer, ExpansionJointDataClass)
        Dim quadTree As New QuadTreeClass
        quadTree.tem = 5000
        quadTree.MinLen = 10000
        Dim i As Integer = 0
        ' After this loop i equals the joint count, which is the first unused key, and it is
        ' passed ByRef to AddPipeDatas for new pieces. For example, with 3 joints the first split
        ' adds keys 3 and 4 and leaves i at 5.
        For i = 0 To m_expansionJointDatas.Count - 1
            Dim pJointData As ExpansionJointDataClass = m_expansionJointDatas(i)
            Dim obj As GraphicsBlock = pJointData.slabShapeDatas.First.obj
            quadTree.InsertObj(i, obj)
            dic.Add(i, pJointData)
            useLineIds.Add(pJointData.id)
        Next
        Dim mkeys As List(Of Integer) = quadTree.GetAllGraphy.Keys.ToList
        Dim dicPipeGraphy As Dictionary(Of Integer, GraphicsBlock) = quadTree.GetAllGraphy
        Dim i1 As Integer = 0
        ' The loop ends when i1 passes the last position of dicPipeGraphy; Count is read again on
        ' every pass.
        While Not i1 > dicPipeGraphy.Count - 1
            Dim id1 As Integer = dicPipeGraphy.ElementAt(i1).Key
            Dim expansionJointData As ExpansionJointDataClass = Nothing
            If dic.TryGetValue(id1, expansionJointData) = False Then
                i1 += 1
                Continue While
            End If
            If expansionJointData Is Nothing Then
                i1 += 1
                Continue While
            End If
            Dim obj1 As GraphicsBlock = expansionJointData.slabShapeDatas.First.obj
            If obj1 Is Nothing Then
                i1 += 1
                Continue While
            End If
            ' Crossing candidates are the keys the quad tree returns for this joint's bounding
            ' rectangle.
            Dim m_mbr As MBRDoubleVar = CADCommGraphyClass.GetGraphyMBR(obj1)
            Dim list1 As List(Of Integer) = quadTree.GetIdListByMBR(m_mbr)
            If list1 Is Nothing OrElse list1.Count = 0 Then
                i1 += 1
                Continue While
            End If

            list1 = list1.Distinct.ToList

            Dim flag As Boolean = False
            For Each id2 In list1
                If id2 = id1 Then Continue For
                Dim expansionJointData2 As ExpansionJointDataClass = Nothing
                If dic.TryGetValue(id2, expansionJointData2) = False Then Continue For
                Dim obj2 As GraphicsBlock = expansionJointData2.slabShapeDatas.First.obj
                If obj2 Is Nothing Then Continue For
                ' Only pairs whose graphics do not lie on each other within 2, are not parallel and
                ' truly intersect can produce a split point.
                If CADComponentMath.IsOverLineGraphy(obj1, obj2, 2) Then Continue For
                If IsParallelObj(obj1, obj2) Then Continue For
                If IsIntersection(obj1, obj2) = False Then Continue For
                Dim pt As PointDouble = GetTowGraphyPt(obj1, obj2)
                If IsPtDblNothing(pt) Then Continue For
                ' With a tolerance of 5, the first joint is split unless the crossing lies at one
                ' of its ends; only then is the second joint tried, and OrElse keeps both from
                ' being split in one step.
                If AddPipeDatas(dic, expansionJointData, quadTree, id1, pt, i, 5) OrElse AddPipeDatas(dic, expansionJointData2, quadTree, id2, pt, i, 5) Then
                    flag = True
                    Exit For '一根管线一次只能打断一次
                End If
            Next
            ' After a split, i1 stays put, so whatever entry now sits at that position is examined
            ' again; i1 advances only when no candidate produced a split.
            If flag Then
                Continue While
            End If
            i1 += 1
        End While
        ' Replaces the caller's list with the remaining joints and pieces, in dic's enumeration
        ' order.
        m_expansionJointDatas = dic.Values.ToList
    End Sub

    Private Function AddPipeDatas(expansionJointDic As Dictionary(Of Integer, ExpansionJointDataClass), m_expansionJointData As ExpansionJointDataClass, quadTree As QuadTreeClass, id1 As Integer, pt As PointDouble, ByRef count As Integer, Optional wcValue As Double = 2) As Boolean
        ' The graphic is taken from the quad tree by id1, while the copied data comes from
        ' m_expansionJointData, so the caller must pass the pair stored under id1.
        Dim obj1 As GraphicsBlock = quadTree.GetGraphyById(id1)
        ' Returns False and changes nothing when pt lies within wcValue of an end, because a split
        ' there would leave a piece of almost no length.
        If IsOnLineEndPoint(pt, obj1, wcValue) Then Return False
        Dim pt1 As PointDouble = Nothing
        Dim pt2 As PointDouble = Nothing
        obj1.GetBegEndPoint(pt1, pt2)
        ' The two pieces run from the original start to pt and from pt to the original end.
        Dim obj1New1 As GraphicsBlock = ConstructGraphy(pt1, pt)
        Dim obj1New2 As GraphicsBlock = ConstructGraphy(pt, pt2)
        ' The original id is removed from both the tree and the dictionary before the pieces are
        ' inserted under the next free ids. count is ByRef so ids stay unique across calls.
        quadTree.DeleteObj(id1)
        expansionJointDic.Remove(id1)
        ' Each piece is a joint of its own, a copy of the original that keeps its id, name,
        ' colour and heights, with its own half as the graphic.
        Dim slabShapeData As SlabShapeDataClass = m_expansionJointData.slabShapeDatas.First
        For Each objNew In {obj1New1, obj1New2}
            quadTree.InsertObj(count, objNew)
            Dim expansionJointMiddData As New ExpansionJointDataClass With {.id = m_expansionJointData.id, .typeName = m_expansionJointData.typeName, .color = m_expansionJointData.color}
            ' The new dictionary holds the same point and height pairs as the unsplit joint, so pt
            ' itself gets no height entry.
            expansionJointMiddData.slabShapeDatas.Add(New SlabShapeDataClass With {.id = slabShapeData.id, .obj = objNew, .ptDataDic = New Dictionary(Of PointDouble, Double)(slabShapeData.ptDataDic)})
            expansionJointDic.Add(count, expansionJointMiddData)
            count += 1
        Next
        Return True
    End Function


    ''' <param name="floorSlabShapeData"></param>
    ''' <param name="LinePtDatas"></param>
    Private Function AddExpansionJointDataByTowLine(floorSlabShapeData As FloorSlabShapeDataClass, LinePtDatas As List(Of LinePtDataClass)) As List(Of ExpansionJointDataClass)
        ' Each pass takes the first remaining line and removes it. Every partner that
        ' IsSamePointOnLines accepts against it yields up to two joints that meet at the end of
        ' the first line's clipped graphic. A line with no partner is dropped.
        Dim floorSlabShapeDatas As List(Of SlabShapeDataClass) = floorSlabShapeData.slabShapeDatas
        Dim m_expansionJointDatas As New List(Of ExpansionJointDataClass)
        ' The loop stops with at most one entry left, since a single line cannot be paired.
        While LinePtDatas.Count > 1
            Dim line As LinePtDataClass = LinePtDatas.Item(0)
            LinePtDatas.RemoveAt(0)
            Dim removeLines As List(Of LinePtDataClass) = LinePtDatas.FindAll(Function(x) x.id <> line.id AndAlso IsSamePointOnLines(x.obj, line.obj))
            If removeLines Is Nothing OrElse removeLines.Count = 0 Then Continue While
            Dim expansionJointName As String = line.ExpansionJointName
            Dim color As System.Drawing.Color = line.color
            Dim overObj1() As GraphicsBlock
            ' obj1 is the first graphic GetOverObj1Graphy returns for this line and slab outline;
            ' nothing is built for this line if it returns Nothing.
            GetOverObj1Graphy(PubModule.CadObj, line.obj, floorSlabShapeData.Obj, overObj1)

            If overObj1 Is Nothing Then Continue While
            Dim obj1 As GraphicsBlock = overObj1.First
            ' AddExpansionJointData takes the joint id from the graphic's PenCode, so the source
            ' line's number is copied onto the clipped graphic.
            obj1.PenCode = line.obj.PenCode
            ' Every entry reaching here has exactly one point: the line's single crossing with the
            ' slab outline.
            Dim pt As PointDouble = line.points.First
            Dim pt1 As PointDouble = Nothing
            Dim pt2 As PointDouble = Nothing
            obj1.GetBegEndPoint(pt1, pt2)
            For Each removeLine As LinePtDataClass In removeLines
                Dim overObj2() As GraphicsBlock = Nothing
                GetOverObj1Graphy(PubModule.CadObj, removeLine.obj, floorSlabShapeData.Obj, overObj2)
                If overObj2 Is Nothing Then Continue For
                Dim obj2 As GraphicsBlock = overObj2.First
                obj2.PenCode = removeLine.obj.PenCode
                Dim pt3 As PointDouble = removeLine.points.First
                Dim pt4 As PointDouble = Nothing
                Dim pt4End As PointDouble = Nothing
                obj2.GetBegEndPoint(pt4, pt4End)
                '直接找到对应的SlabShapeData
                Dim ptList As New List(Of PointDouble) From {pt, pt3}
                ' Looks for one slab edge whose ptDataDic has at least two keys matching pt or
                ' pt3, so that both crossings are recorded points of that edge.
                Dim lineSlabShapeData As SlabShapeDataClass = floorSlabShapeDatas.Find(Function(f) f.ptDataDic.Keys.ToList.FindAll(Function(g) ptList.Exists(Function(x) GraphicsMathLib.ComponentMath.IsSamePoint(g, x))).Count >= 2)
                If lineSlabShapeData IsNot Nothing Then
                    Dim dis As Double = lineSlabShapeData.obj.CalcLen
                    ' pt5 is the end of obj1 other than pt (pt1, unless pt1 coincides with pt). It
                    ' becomes the shared end of both joints, and its height is interpolated over
                    ' the edge length dis.
                    Dim pt5 As PointDouble = IIf(GraphicsMathLib.ComponentMath.IsSamePoint(pt1, pt), pt2, pt1)
                    Dim expansionJointDatas As List(Of ExpansionJointDataClass) = AddExpansionJointData(expansionJointName, obj1, obj2, pt, pt3, pt5, dis, color, lineSlabShapeData)
                    If expansionJointDatas.Count > 0 Then
                        m_expansionJointDatas.AddRange(expansionJointDatas)
                    End If
                    ' The partner is removed whether or not joints were made, so it is not paired
                    ' again.
                    LinePtDatas.Remove(removeLine)
                    Continue For
                End If
                '创建一个假的SlabShapeData
                Dim ptDic1 As SlabShapeDataClass = Nothing
                Dim ptDic2 As SlabShapeDataClass = Nothing
                ' Without a common edge, the height of each crossing is interpolated on whichever
                ' edge it lies within 2 of; the loop stops once both are found.
                For Each lineSlabShapeData In floorSlabShapeDatas
                    If ptDic1 IsNot Nothing AndAlso ptDic2 IsNot Nothing Then Exit For
                    Dim pt6 As PointDouble = line.points.Find(Function(x) IsOnLineOrArc(x, lineSlabShapeData.obj, 2))
                    ' Find returns the default PointDouble when no point matches, which this
                    ' comparison treats as not found. An edge that holds the line's point is not
                    ' checked for the partner's point.
                    If Not pt6.Equals(New PointDouble) Then
                        ptDic1 = New SlabShapeDataClass
                        ptDic1.obj = obj1
                        Dim dis As Double = lineSlabShapeData.obj.CalcLen
                        Dim height As Double = GetHeightByPtOnLine(lineSlabShapeData.ptDataDic, pt6, dis)
                        If ptDic1.ptDataDic.Keys.ToList.Exists(Function(g) GraphicsMathLib.ComponentMath.IsSamePoint(g, pt6)) Then Continue For
                        ptDic1.ptDataDic.Add(pt6, height)
                    Else
                        Dim pt7 As PointDouble = removeLine.points.Find(Function(x) IsOnLineOrArc(x, lineSlabShapeData.obj, 2))
                        If Not pt7.Equals(New PointDouble) Then
                            ptDic2 = New SlabShapeDataClass
                            ptDic2.obj = obj2
                            Dim dis As Double = lineSlabShapeData.obj.CalcLen
                            Dim height As Double = GetHeightByPtOnLine(lineSlabShapeData.ptDataDic, pt7, dis)
                            If ptDic2.ptDataDic.Keys.ToList.Exists(Function(g) GraphicsMathLib.ComponentMath.IsSamePoint(g, pt7)) Then Continue For
                            ptDic2.ptDataDic.Add(pt7, height)
                        End If
                    End If
                Next
                ' When either crossing lies on no edge, the partner is skipped but stays in the
                ' list, so it can still be taken later.
                If ptDic1 Is Nothing OrElse ptDic2 Is Nothing Then Continue For
                Dim pt8 As PointDouble = IIf(GraphicsMathLib.ComponentMath.IsSamePoint(pt1, pt), pt2, pt1)
                ' The combined length of both clipped graphics is the run over which heights are
                ' interpolated between the two edge points.
                Dim len As Double = obj1.CalcLen + obj2.CalcLen
                Dim slabShapeData As New SlabShapeDataClass
                ' Two coinciding edge points give no run to interpolate over, so the partner is
                ' skipped.
                If GraphicsMathLib.ComponentMath.IsSamePoint(ptDic1.ptDataDic.Keys.First, ptDic2.ptDataDic.Keys.First) = False Then
                    slabShapeData.ptDataDic.Add(ptDic1.ptDataDic.Keys.First, ptDic1.ptDataDic.Values.First)
                    slabShapeData.ptDataDic.Add(ptDic2.ptDataDic.Keys.First, ptDic2.ptDataDic.Values.First)
                Else
                    Continue For
                End If
                Dim expansionJointDatas2 As List(Of ExpansionJointDataClass) = AddExpansionJointData(expansionJointName, obj1, obj2, pt, pt3, pt8, len, color, slabShapeData)
                If expansionJointDatas2.Count > 0 Then
                    m_expansionJointDatas.AddRange(expansionJointDatas2)
                End If
                LinePtDatas.Remove(removeLine)
            Next
        End While
        Return m_expansionJointDatas
    End Function

    ''' <summary>
    ''' Turns each line that crosses the slab outline at two or more points into at most one joint;
    ''' single-crossing entries are left in place. The loop runs backwards so that RemoveAt does not
    ''' shift entries not yet visited.
    ''' </summary>
    Private Function AddExpansionJointDataByTowPt(floorSlabShapeData As FloorSlabShapeDataClass, LinePtDatas As List(Of LinePtDataClass)) As List(Of ExpansionJointDataClass)
        Dim floorSlabShapeDatas As List(Of SlabShapeDataClass) = floorSlabShapeData.slabShapeDatas
        Dim m_expansionJointDatas As New List(Of ExpansionJointDataClass)
        Dim num As Integer = LinePtDatas.Count - 1
        For i As Integer = num To 0 Step -1
            Dim line As LinePtDataClass = LinePtDatas(i)
            If line.points.Count < 2 Then Continue For
            ' The line is removed before any test, so a line that yields no joint is also gone for
            ' AddExpansionJointDataByTowLine.
            LinePtDatas.RemoveAt(i)
            Dim expansionJointName As String = line.ExpansionJointName
            Dim color As System.Drawing.Color = line.color

            ' If one slab edge's recorded points match at least two crossings, that edge's own
            ' SlabShapeDataClass object is added as it is. The joint's graphic is then the edge
            ' graphic, and its heights are the edge's heights.
            Dim lineSlabShapeData As SlabShapeDataClass = floorSlabShapeDatas.Find(Function(f) f.ptDataDic.Keys.ToList.FindAll(Function(g) line.points.Exists(Function(x) GraphicsMathLib.ComponentMath.IsSamePoint(g, x))).Count >= 2)
            If lineSlabShapeData IsNot Nothing Then
                Dim expansionJointData As New ExpansionJointDataClass
                ' The id is the PenCode number assigned in ExpansionJointChangeMain.
                expansionJointData.id = line.obj.PenCode
                expansionJointData.slabShapeDatas.Add(lineSlabShapeData)
                expansionJointData.typeName = expansionJointName
                expansionJointData.color = color
                m_expansionJointDatas.Add(expansionJointData)
                Continue For
            End If
            Dim overObj1() As GraphicsBlock = Nothing
            ' Otherwise, the joint graphic is the first part GetOverObj1Graphy returns for this
            ' slab, and the heights come from the edges the crossings lie on.
            GetOverObj1Graphy(PubModule.CadObj, line.obj, floorSlabShapeData.Obj, overObj1)
            If overObj1 Is Nothing Then Continue For

            Dim slabShapeData As New SlabShapeDataClass
            slabShapeData.obj = overObj1.First
            For Each lineSlabShapeData In floorSlabShapeDatas
                ' Takes the first crossing within 2 of this edge and interpolates its height along
                ' the edge; a point already recorded is not added twice.
                Dim pt As PointDouble = line.points.Find(Function(x) IsOnLineOrArc(x, lineSlabShapeData.obj, 2))
                If pt.Equals(New PointDouble) Then Continue For
                Dim dis As Double = lineSlabShapeData.obj.CalcLen
                Dim height As Double = GetHeightByPtOnLine(lineSlabShapeData.ptDataDic, pt, dis)
                If slabShapeData.ptDataDic.Keys.ToList.Exists(Function(g) GraphicsMathLib.ComponentMath.IsSamePoint(g, pt)) Then Continue For
                slabShapeData.ptDataDic.Add(pt, height)
            Next
            ' Fewer than two points with heights cannot define a joint, so the line is dropped.
            If slabShapeData.ptDataDic.Count < 2 Then Continue For
            Dim expansionJointData2 As New ExpansionJointDataClass
            expansionJointData2.id = line.obj.PenCode
            expansionJointData2.slabShapeDatas.Add(slabShapeData)
            expansionJointData2.typeName = expansionJointName
            expansionJointData2.color = color
            m_expansionJointDatas.Add(expansionJointData2)
        Next
        Return m_expansionJointDatas
    End Function
    ''' <summary>
    ''' 添加数据
    ''' </summary>
    ''' <param name="ExpansionJointName"></param>
    ''' <param name="obj1"></param>
    ''' <param name="obj2"></param>
    ''' <param name="m_pt1"></param>
    ''' <param name="m_pt2"></param>
    ''' <param name="m_pt"></param>
    ''' <param name="len"></param>
    ''' <param name="color"></param>
    ''' <param name="slabShapeData"></param>
    ''' <returns></returns>
    Private Function AddExpansionJointData(ExpansionJointName As String, obj1 As GraphicsBlock, obj2 As GraphicsBlock, m_pt1 As PointDouble, m_pt2 As PointDouble, m_pt As PointDouble, len As Double, color As System.Drawing.Color, slabShapeData As SlabShapeDataClass) As List(Of ExpansionJointDataClass)
        ' Builds up to two joints that meet at m_pt: one on obj1 starting from the recorded point
        ' matching m_pt1, and one on obj2 starting from the point matching m_pt2. The height at
        ' m_pt is interpolated from slabShapeData over len.
        Dim expansionJointDatas As New List(Of ExpansionJointDataClass)
        Dim ptHeight As Double = GetHeightByPtOnLine(slabShapeData.ptDataDic, m_pt, len)
        Dim keyValue1 As KeyValuePair(Of PointDouble, Double) = slabShapeData.ptDataDic.FirstOrDefault(Function(x) GraphicsMathLib.ComponentMath.IsSamePoint(x.Key, m_pt1))
        Dim keyValue2 As KeyValuePair(Of PointDouble, Double) = slabShapeData.ptDataDic.FirstOrDefault(Function(x) GraphicsMathLib.ComponentMath.IsSamePoint(x.Key, m_pt2))
        ' FirstOrDefault returns an empty KeyValuePair when no key matches, which this test treats
        ' as not found. A match that coincides with m_pt would give a zero-length joint, so it is
        ' skipped.
        If Not keyValue1.Equals(New KeyValuePair(Of PointDouble, Double)) Then
            If Not GraphicsMathLib.ComponentMath.IsSamePoint(keyValue1.Key, m_pt) Then
                Dim expansionJointData As New ExpansionJointDataClass
                Dim slabShapeData1 As New SlabShapeDataClass
                slabShapeData1.obj = obj1
                slabShapeData1.ptDataDic.Add(keyValue1.Key, keyValue1.Value)
                slabShapeData1.ptDataDic.Add(m_pt, ptHeight)
                expansionJointData.id = obj1.PenCode
                expansionJointData.slabShapeDatas.Add(slabShapeData1)
                expansionJointData.typeName = ExpansionJointName
                expansionJointData.color = color
                expansionJointDatas.Add(expansionJointData)
            End If
        End If
        If Not keyValue2.Equals(New KeyValuePair(Of PointDouble, Double)) Then
            If Not GraphicsMathLib.ComponentMath.IsSamePoint(keyValue2.Key, m_pt) Then
                Dim expansionJointData As New ExpansionJointDataClass
                Dim slabShapeData1 As New SlabShapeDataClass
                slabShapeData1.obj = obj2
                slabShapeData1.ptDataDic.Add(keyValue2.Key, keyValue2.Value)
                slabShapeData1.ptDataDic.Add(m_pt, ptHeight)
                expansionJointData.id = obj2.PenCode
                expansionJointData.slabShapeDatas.Add(slabShapeData1)
                expansionJointData.typeName = ExpansionJointName
                expansionJointData.color = color
                expansionJointDatas.Add(expansionJointData)
            End If
        End If
        Return expansionJointDatas
    End Function

    ''' <summary>
    ''' Interpolates linearly from the first to the last entry of ptDataDic in enumeration order,
    ''' using straight-line distance from the first point; entries between them are ignored. For
    ''' example, heights 3.000 and 3.600 with objLen 6000 give a slope of 0.0001, so a point 2500
    ''' from the first gets 3.000 + 0.25 = 3.25.
    ''' </summary>
    Private Function GetHeightByPtOnLine(ptDataDic As Dictionary(Of PointDouble, Double), pt As PointDouble, objLen As Double) As Double
        '只跟两个点有关 取到第一个点和最后一个点
        If ptDataDic.Count < 2 Then
            Return 0
        End If
        Dim pt1 As PointDouble = ptDataDic.Keys.First
        Dim pt2 As PointDouble = ptDataDic.Keys.Last

        Dim h1 As Double = ptDataDic.Values.First
        Dim h2 As Double = ptDataDic.Values.Last
        ' An objLen of 0 gives a non-finite slope, because Double division does not throw.
        Dim blShip As Double = (h2 - h1) / objLen '比例关系
        Dim dict1 As Double = GraphicsMathLib.ComponentMath.CalcDistance(pt1, pt) '距离
        Dim dict2 As Double = blShip * dict1 '比例关系*距离=所需要的距离
        Dim height As Double = h1 + dict2
        Return Math.Round(height, 3) '保留三位小数
    End Function
    '删除重叠的线 
    Private Sub DeleteOverLineData(ByRef m_expansionJointDatas As List(Of ExpansionJointDataClass))
        ' Indexes the joints by list position. Then, going from last to first, each joint is
        ' compared with the quad-tree neighbours that IsOverLineGraphy finds overlapping within 2,
        ' and the longer graphic is kept.
        Dim dic As New Dictionary(Of Integer, ExpansionJointDataClass)
        Dim quadTree As New QuadTreeClass
        quadTree.tem = 5000
        quadTree.MinLen = 10000

        For i = 0 To m_expansionJointDatas.Count - 1
            Dim pJointData As ExpansionJointDataClass = m_expansionJointDatas(i)
            Dim obj As GraphicsBlock = pJointData.slabShapeDatas.First.obj
            quadTree.InsertObj(i, obj)
            dic.Add(i, pJointData)
            useLineIds.Add(pJointData.id)
        Next
        Dim mkeys As List(Of Integer) = dic.Keys.ToList
        Dim dicPipeGraphy As Integer = mkeys.Count - 1
        For i = dicPipeGraphy To 0 Step -1
            Dim id1 As Integer = mkeys(i)
            Dim pJointData As ExpansionJointDataClass = Nothing
            ' The quad tree is never updated on removal, so these dic lookups are what skip joints
            ' already dropped.
            If dic.TryGetValue(id1, pJointData) = False Then Continue For
            If pJointData Is Nothing Then Continue For
            Dim obj1 As GraphicsBlock = pJointData.slabShapeDatas.First.obj
            Dim m_mbr As MBRDoubleVar = CADCommGraphyClass.GetGraphyMBR(obj1)
            Dim list1 As List(Of Integer) = quadTree.GetIdListByMBR(m_mbr)
            If list1 Is Nothing OrElse list1.Count = 0 Then Continue For
            list1 = list1.Distinct.ToList
            For Each id2 In list1 '判断是否重叠
                If id2 = id1 Then Continue For
                Dim pJointData2 As ExpansionJointDataClass = Nothing
                If dic.TryGetValue(id2, pJointData2) = False Then Continue For
                Dim obj2 As GraphicsBlock = pJointData2.slabShapeDatas.First.obj
                If CADComponentMath.IsOverLineGraphy(obj1, obj2, 2) = False Then Continue For
                Dim dis1 As Double = obj1.CalcLen '距离
                Dim dis2 As Double = obj2.CalcLen
                ' If obj1 is longer, the neighbour is removed and the search continues; if obj1 is
                ' equal or shorter, obj1 itself is removed and its search ends. For example, with
                ' lengths 4000 and 4000, id1 is dropped.
                If dis1 > dis2 Then '取最长的线
                    dic.Remove(id2)
                    Continue For
                End If
                dic.Remove(id1)
                Exit For
            Next
        Next
        m_expansionJointDatas = dic.Values.ToList
    End Sub
    ''' <param name="bzLine"></param>
    ''' <param name="floorSlabShapeData"></param>
    ''' <param name="m_ExpansionJointName"></param>
    ''' <param name="color"></param>
    ''' <returns></returns>
    Private Function GetSlabShapeData(bzLine As GraphicsBlock, floorSlabShapeData As FloorSlabShapeDataClass, m_ExpansionJointName As String, color As System.Drawing.Color) As List(Of LinePtDataClass)
        ' Returns Nothing when the line does not cross the slab outline; otherwise returns a
        ' one-element list holding the line, its distinct crossing points, the joint name and the
        ' colour.
        Dim resultData As New List(Of LinePtDataClass)
        Dim slabshapeData As GraphicsBlock = floorSlabShapeData.Obj
        Dim pts As List(Of PointDouble) = GetTowObjsIntersectPts(bzLine, slabshapeData)
        If pts Is Nothing OrElse pts.Count = 0 Then Return Nothing
        Dim hstPt As New HashSet(Of PointDouble)(pts, New PointComparer) '去重 有时候会出现重复的点 排除精度问题，用默认去重会有问题，只能用比较器
        pts = hstPt.ToList
        Dim lineData As New LinePtDataClass
        lineData.obj = bzLine
        lineData.points = pts '记录点。
        lineData.ExpansionJointName = m_ExpansionJointName
        lineData.color = color
        resultData.Add(lineData)
        Return resultData
    End Function

End Class
