' Recognises columns on the active floor of a drawing and returns them as a pole handle.
' GetAllColumn sets the drawing bounds, floor, axis manager and the set of entity ids to skip,
' then calls GetHandle. GetHandle runs fixed stages: parameters, tagged ids, axis and text
' recognition, merging of eages without axes, grouping, and then the mapping of eages to texts.
' The mapping methods share one BasePole.DataClass and a VB Collection of groups. Each of them
' takes matched eages and texts out of a group and drops the group once IsNull is true, so every
' later stage only sees what earlier stages left.
Imports MxDrawXLib
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxGraphic
Imports BelneVia
Imports BelneVia.Geometry
Imports RenraRio
Imports DorroVio
Imports progress = DevControlEx.DoubleProgress

Namespace CxFmLib
Public Class AiRecoColumn
    Inherits AiRecoPointCpt
    ''' <summary>
    ''' Result container that GetHandle returns; poles reach it only at the last step of GetHandle,
    ''' either one by one through GetPoleSizes or directly from pDataClass.mDataList.
    ''' </summary>
    Protected mPoleHandle As PoleHandle

    Public Sub New()
        MyBase.New()
        mPoleHandle = New PoleHandle()
    End Sub

    ''' <summary>
    ''' InitData must come first, because it creates mRecoPointParam and its RuleParam, which every
    ''' later step reads; AxisHandle, mMinPt, mMaxPt and mFloorNum must already be set, as
    ''' GetAllColumn does before calling here.
    ''' </summary>
    Public Overrides Function GetHandle() As CxDrawHandle
        ''识别属于原有的框架，到此为止，后续工作是在其他地方做的
        InitData()
        ''数据聚类
        GetTaggedData()
        ' RecoAllData in the code shown always returns True, so this exit is only taken if that
        ' method is changed to report failure.
        If Not RecoAllData() Then Return Nothing

        Dim tempEageCol As Collection
        ''合并无轴线的空间
        SmallEageInLargeEageWithoutAxis()
        '到此识别到所有的符合条件的空间
        '接下来的工作是进行映射工作
        tempEageCol = GetData(mRecoPointParam.RuleParam.SplitGroupDist)

        '到这里已经将所有的相关的空间做了一个聚类（存在标注线的都已经剔除了，存在文字的都已经进行了剔除了）
        '接下来的工作是空间与数据进行映射，形成最后需要的polelist
        Dim pDataClass As BasePole.DataClass = New BasePole.DataClass()

        ' Symbols of this component type already on the active floor; those not flagged IsRecoNew
        ' are fed to pDataClass by name and geometry, so existing drawing data takes part in the
        ' mapping that follows.
        Dim dwgVisiblePole As List(Of XDbSymble.XSymble) = m_DbM.MxDraw.GetXSymbleOfType(GetComponentType(), mFloorNum)
        For Each pVisibleSym As XDbSymble.XSymble In dwgVisiblePole
            If pVisibleSym.IsRecoNew Then
                Continue For
            Else
                pDataClass.AddSymble(pVisibleSym.Name, pVisibleSym.GetGeometry())
            End If
        Next
        '就单柱而言，保证主体是映射上的（如果识别有点问题，那么除了识别原则上的问题，那就是以数据为驱动：即解释数据：
        '譬如 tc 7kz1 700*400-4c16-08@120 说白了，就是还能识别出来是柱子，能找到空间，还能识别的几何量
        '只是尺寸不对，那么这应该就是一个钢柱，那么应该找到这个空间，然后解释实际的数据，
        '杜绝: tc 700*400的数据然后按周长面积对照建立建立一个实际的钢柱
        ''以数据为驱动，空间为找寻过程
        MappingAllColumn(tempEageCol, pDataClass)
        ' Nameless poles are made only when the project parameter is on. GetSurplusDataPar must
        ' run first because it fills pDataClass.NoNameEages, which RecoNoNamePole then reads.
        If m_DbM.ProjectDefaultDb.Parameter(DB.BuildParameter.RecoNoNamePole).AsBoolean() Then
            GetSurplusDataPar(pDataClass)
            RecoNoNamePole(pDataClass)
        End If
        ' GetPoleSizes adds each mapped pole to mPoleHandle and sizes it; when IsRecoDetails is
        ' off the mapped poles are added without sizing.
        If mRecoPointParam.RuleParam.IsRecoDetails Then GetPoleSizes(pDataClass) Else pDataClass.mDataList.ForEach(AddressOf mPoleHandle.AddPole)
        Return mPoleHandle
    End Function

    ''' <summary>
    ''' 将没有轴线的小空间划入同区域的大空间中
    ''' </summary>
    ''' <remarks>柱子，小空间，无轴线，规则量为框线与外接矩形面积比</remarks>
    Private Sub SmallEageInLargeEageWithoutAxis()
        ' Each eage profile is enlarged with ScalePolyline using 10, and the entities found inside
        ' the enlarged outline are handed to GetloopEdgeWithoutAxis together with the original
        ' profile, so that method can find the neighbouring frame lines.
        For Each item As PoleEage In tempListEage
            Dim epl As MxDrawPolyline = item.Profile
            '扩大封闭空间的范围
            Dim scaleEpl As MxDrawPolyline = MxMath.PolylineUtil.ScalePolyline(epl, 10)
            '在扩大的范围内选择出所有的实体
            Dim scaleEnts As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPl(scaleEpl, "", DorroVio.LibraryConst.LayerKey.Axis, True, False)
            ' An eage with nothing around it has nothing to merge, so it is skipped instead of
            ' calling GetloopEdgeWithoutAxis with an empty list.
            If scaleEnts Is Nothing OrElse scaleEnts.Count = 0 Then Continue For
            '找出符合要求的无轴线的框线，并将其保存到数据集中
            GetloopEdgeWithoutAxis(scaleEnts, mRecoPointParam, epl)
        Next
        '将所有的框线添加到计算框线的集合中，用作后期计算
        For Each item As PoleEage In tempListEage
            ' Registration happens in a second loop, after the whole scan, so every eage in
            ' tempListEage ends up in mRecoPointParam whether or not the scan found frame lines
            ' near it.
            mRecoPointParam.AddClose(item)
        Next
    End Sub

    ''' <summary>
    ''' 柱子识别的几个规则量
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetRecoParam() As BasePole.RecoRuleParam
        ' Most thresholds come from project parameters. IsRecoHatch and IsGetCircle are always set
        ' True for columns, and HasCoreWall is taken from CustomsRecoParam.
        Dim RecoRuleParam = New BasePole.RecoRuleParam()
        RecoRuleParam.SplitGroupDist = m_DbM.ProjectDefaultDb.Parameter(DB.BuildParameter.Column_SplitGroupDist).AsDouble()
        RecoRuleParam.EageLengthWidthRatio = m_DbM.ProjectDefaultDb.Parameter(DB.BuildParameter.Column_EageLengthWidthRatio).AsDouble()
        RecoRuleParam.EageMinPointNum = m_DbM.ProjectDefaultDb.Parameter(DB.BuildParameter.Column_EageMinPointNum).AsInteger()
        RecoRuleParam.EageMaxPointNum = m_DbM.ProjectDefaultDb.Parameter(DB.BuildParameter.Column_EageMaxPointNum).AsInteger()
        RecoRuleParam.DimlineMaxDist = m_DbM.ProjectDefaultDb.Parameter(DB.BuildParameter.Column_DimlineMaxDist).AsDouble()
        RecoRuleParam.IsRecoHatch = True
        RecoRuleParam.IsGetConnectTextDim = m_DbM.ProjectDefaultDb.Parameter(DB.BuildParameter.Column_IsGetConnectTextDim).AsBoolean()
        RecoRuleParam.IsGetNoCloseEage = m_DbM.ProjectDefaultDb.Parameter(DB.BuildParameter.Column_IsGetNoCloseEage).AsBoolean()
        RecoRuleParam.EageMinArea = m_DbM.ProjectDefaultDb.Parameter(DB.BuildParameter.Column_EageMinArea).AsDouble()
        RecoRuleParam.EageMinCircumference = m_DbM.ProjectDefaultDb.Parameter(DB.BuildParameter.Column_EageMinCircumference).AsDouble()
        RecoRuleParam.TextToEageMaxDist = m_DbM.ProjectDefaultDb.Parameter(DB.BuildParameter.TEXT_TO_RECT_MAX_DIST).AsDouble()
        RecoRuleParam.HasCoreWall = CustomsRecoParam.HasCoreWall()
        RecoRuleParam.IsGetCircle = True
        Return RecoRuleParam
    End Function


    ''' <summary>
    ''' 获取已经定位好的数据组
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetTaggedData1() As List(Of MxDrawEntity)

        ' Progress text is updated before the search, and ids already tagged as identified are
        ' eliminated through EliminateTageedData before the visible tagged entities inside
        ' mMinPt..mMaxPt are read.
        progress.SetProgressCPT(Geometry.CxLanguage.GetLanguage(26034), progress.GetCurProgressCPT)
        '识别定位的数据和柱子 跟构造柱在一起进行 加入一个标志位识别 定位  改参数
        Dim Column_Name As String = Geometry.CxLanguage.GetStructureColumn '将这种类型数据一起识别 比如定位的数据和柱子  标注定位到梁、墙上、暂时不考虑
        EliminateTageedData(ETaggedType.TagIdentified)
        Dim data As List(Of MxDrawEntity) = GraphicFilterTagged.GetVisibleTagged(mMinPt, mMaxPt, DorroVio.LibraryConst.ExtendXData.LayerAdapId, ETaggedType.TagIdentified, Nothing, Nothing)

        Return data
    End Function

    ''' <summary>
    ''' 获取所有已有识别数据
    ''' </summary>
    Private Sub GetTaggedData()
        ' Entities tagged as identified go into PoleIdSet, while remark-tagged entities go into
        ' mIdSet, the set of ids that later steps skip (GetCrossCloseEage, for example).
        Dim data As List(Of MxDrawEntity) = GraphicFilterTagged.GetVisibleTagged(mMinPt, mMaxPt, DorroVio.LibraryConst.ExtendXData.LayerAdapId, ETaggedType.TagIdentified, Nothing, Nothing)
        If data IsNot Nothing AndAlso data.Count <> 0 Then
            For Each item As MxDrawEntity In data
                PoleIdSet.Add(item.ObjectID)
            Next
        End If
        data = GraphicFilterTagged.GetVisibleTagged(mMinPt, mMaxPt, DorroVio.LibraryConst.ExtendXData.LayerAdapId, ETaggedType.Remark, Nothing, Nothing)
        If data IsNot Nothing AndAlso data.Count <> 0 Then
            For Each item As MxDrawEntity In data
                mIdSet.Add(item.ObjectID)
            Next
        End If
    End Sub

    ''' <summary>
    ''' 识别所有已打标记的数据 柱子，构造柱
    ''' </summary>
    Private Sub RecoTaggedData()
        ' Tagged entities are split into arcs and lines. Every tagged id is added to mIdSet so
        ' later passes do not recognise it again, and the curves are then closed into minimal
        ' areas to form tagged eages.
        Dim mTaggedlist As List(Of MxDrawEntity) = GetTaggedData1()
        If mTaggedlist Is Nothing OrElse mTaggedlist.Count = 0 Then Return
        ' While this flag is set, mRecoPointParam treats new input as tagged; each eage created
        ' below is also marked IsTagged on its own.
        mRecoPointParam.IsTagged = True
        Dim arcList As New List(Of MxDrawArc)
        Dim lineList As New List(Of MxDrawLine)
        For Each item In mTaggedlist
            '获取所有的辅助线
            GetEageLine(item, arcList, lineList)
            '记录这些标记数据，下次不再重复识别
            mIdSet.Add(item.ObjectID)
        Next
        ' GetMultiMinArea takes one Collection of curves, so the arc and line lists are merged
        ' into it here.
        Dim allCurve As New Collection
        For Each itemAr In arcList
            allCurve.Add(itemAr)
        Next
        For Each itemln In lineList
            allCurve.Add(itemln)
        Next
        If allCurve.Count = 0 Then
            Return
        Else
            '获取所有的最小框线
            Dim listSplitPl As List(Of MxDrawPolyline) = ZenriRen.CloseClass.GetMultiMinArea(allCurve)
            If listSplitPl Is Nothing Then Return
            Dim closeCol As New Collection() '这个是放“框线+方量集合Mode”集合的集合的集合
            Dim mRecoBox As New ArrayPlBox(mMinPt, mMaxPt)
            For Each pl As MxDrawPolyline In listSplitPl
                ' Column outlines are screened by shape. Polylines with more than 20 vertices or a
                ' perimeter (GetLength2) over 15000 are dropped before any ratio test.
                If pl.NumVerts > 20 Then '（柱子的话不大于20）
                    Continue For
                End If
                If pl.GetLength2() > 15000 Then '周长大于15000就不管了
                    Continue For
                End If
                ' For a four-vertex outline the first two sides are compared. Sides of 600 and 400
                ' give a ratio of 1.5 and are kept, while 1000 and 150 give 6.67, which is outside
                ' 0.2..5, so that shape is treated as too elongated for a column and skipped.
                If pl.NumVerts = 4 Then
                    '如果是规则矩形，判断是不是对态的，如果是对态矩形，不管是那个长宽取那个都无所谓，不是计算面积，但是非对态要进行区分
                    Dim distanceTemp As Double = pl.GetPointAt(0).DistanceTo(pl.GetPointAt(1)) '取矩形的长
                    Dim calDistance1 As Double = pl.GetPointAt(1).DistanceTo(pl.GetPointAt(2)) '取矩形的宽
                    Dim calDistance2 As Double = distanceTemp / calDistance1

                    If calDistance2 > 5 OrElse calDistance2 < 0.2 Then
                        Continue For
                    End If
                End If
                mRecoBox.Add(pl)
            Next
            ' The filtered polylines in mRecoBox are grouped into closeCol, and DeleteCoreWall
            ' then removes core-wall outlines, so only the remaining polylines become eages.
            GetPolylineGroup1(mRecoBox, closeCol)
            Dim coreWallCheck = DeleteCoreWall(closeCol)
            For Each pl As MxDrawPolyline In coreWallCheck
                Dim tempEage As New PoleEage(pl, Geometry.CxLanguage.GetLanguage(28962), 123)
                tempEage.IsTagged = True
                mRecoPointParam.AddClose(tempEage)
            Next
        End If
        '标记不再使用
        mRecoPointParam.IsTagged = False
    End Sub

    ''' <summary>
    ''' 先识别所有的数据
    ''' </summary>
    ''' <remarks>先识别所有数据</remarks>
    Private Function RecoAllData() As Boolean
        ' Axis lines are read from the axis manager and used in RecoEdgeLine with the axis layer
        ' key; text and dimension recognition follows in RecoTextDim.
        Dim axisList As List(Of CxLine) = RenraRio.AxisManager.CreateAxisManager(m_DbM.CptCadObj).GetAllAxisLine()
        '识别轴线
        progress.SetProgressCPT(Geometry.CxLanguage.GetLanguage(28974), progress.GetCurProgressCPT)
        RecoEdgeLine(axisList, DorroVio.LibraryConst.LayerKey.Axis)
        '识别符号
        progress.SetProgressCPT(Geometry.CxLanguage.GetLanguage(28996), progress.GetCurProgressCPT)
        RecoTextDim()
        Return True
    End Function

    ''' <summary>
    ''' 识别框线通过图层识别
    ''' </summary>
    ''' <param name="pDataClass">数据聚类</param>
    ''' <remarks></remarks>
    Private Sub RecoEdgeLineByLayer(ByRef pDataClass As BasePole.DataClass)
        '目前只是识别一个图层下的元素
        '识别柱子通过图层的一些限制
        progress.SetProgressCPT(Geometry.CxLanguage.GetLanguage(29020), progress.GetCurProgressCPT)
        Dim strLayer As String = Geometry.CxLanguage.GetLanguage(28826)
        ' Only entities on the layer given by pDataClass.LayerColor.GetLayer() inside the bounds
        ' are read; with none found the method returns before setting IsLayerFuzzyReco.
        Dim listEnts As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfRect(mMinPt, mMaxPt, pDataClass.LayerColor.GetLayer(), strLayer, True, False)
        If listEnts Is Nothing OrElse listEnts.Count = 0 Then Return
        ' This flag is set before GetloopEdge so that the loops found here are recorded as coming
        ' from layer-based (fuzzy) recognition; discrete edge lines are then collected from the
        ' same parameter object.
        mRecoPointParam.IsLayerFuzzyReco = True
        GetloopEdge(listEnts, mRecoPointParam)
        '识别离散的框线
        progress.SetProgressCPT(Geometry.CxLanguage.GetLanguage(29046), progress.GetCurProgressCPT)
        GetDiscreteEdgeLine(mRecoPointParam)
    End Sub
    ''' <summary>
    ''' 初始化所有的参数
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitData()
        '添加已识别过的图元id
        mIdSet.UnionWith(AxisHandle.RecoIds)
        '过滤器
        mFilterClass = RenraRio.FilterClassUtil.GetColumnTypeFilter(False)
        '计算几个条件参数
        mRecoPointParam = New ManagePointParam(mMinPt, mMaxPt)
        ' RuleParam must be assigned here, before any recognition step runs, because the later
        ' thresholds such as SplitGroupDist, IsRecoDetails and TextToEageMaxDist are all read from
        ' it.
        mRecoPointParam.RuleParam = GetRecoParam()
    End Sub

    Protected Sub GetPoleSizes(ByVal pData As BasePole.DataClass)

        progress.SetProgressCPT(CxLanguage.GetLanguage(29064), progress.GetCurProgressCPT)

        If pData Is Nothing Then Return
        ' Rectangle column symbols on this floor are indexed by name. Only the first symbol for
        ' each name is kept, because the Collection key must be unique and duplicates are skipped.
        Dim mPoleRectSymbole As List(Of XDbSymble.XSymble) = m_DbM.MxDraw.GetXSymbleOfType(CxLanguage.GetLanguage(2194), mFloorNum)
        Dim poleNameCol As New Collection() '已遍历过的构件符号列表防止重复遍历,所有属性相等就算同一个矩形，否则就只取第一个
        If mPoleRectSymbole IsNot Nothing Then
            For Each item In mPoleRectSymbole
                If poleNameCol.Contains(item.Name) Then
                    Continue For
                Else
                    poleNameCol.Add(item, item.Name)
                End If
            Next
        End If

        ' Every pole is added to mPoleHandle before its size is worked out, so a pole whose size
        ' cannot be found is still returned.
        For Each pPole As Pole In pData.mDataList
            mPoleHandle.AddPole(pPole)
            '根据框线确定尺寸
            If Not pPole.PoleEage.IsBulgeAt() Then
                '是否可以通过插入矩形主体确定尺寸
                If GetPoleSizeByRect(pPole) Then
                    Continue For
                End If
                '以下是非圆形其他映射关系
                If TypeOf pPole.Geometry Is CxRect = False Then Continue For
                ' When the dimension text carries a size, the rectangle is scaled about its
                ' bounding-box centre by PoleDim.Length / rect.Length. For example, a drawn length
                ' of 500 with a text length of 700 gives a factor of 1.4. Length and Width are
                ' then overwritten with the text values.
                If pPole.PoleDim.IsHasSize Then
                    Dim rect As CxRect = pPole.Geometry
                    Dim pTo As MxDrawPoints = rect.mEntity.GetBoundingBox2()
                    Dim centerPoint As MxDrawPoint = MxMath.GeometryMath.GetCenterPoint(pTo.Item(0), pTo.Item(1))
                    rect.mEntity.ScaleEntity(centerPoint, pPole.PoleDim.Length / rect.Length)
                    rect.Length = pPole.PoleDim.Length
                    rect.Width = pPole.PoleDim.Width
                    pPole.PoleRecoWay.Add(ERecoWay.RectSize)
                Else
                    ' Without a size in the text, the rectangle symbol with the same name supplies
                    ' it, with B taken as the width and H as the length; any other symbol type
                    ' under that name is ignored.
                    If poleNameCol.Contains(pPole.PoleDim.Name) Then
                        Dim pTempObj As Object = poleNameCol.Item(pPole.PoleDim.Name)
                        If TypeOf pTempObj Is XDbSymble.XSymbleColunmRect Then
                            Dim pTemp As XDbSymble.XSymbleColunmRect = poleNameCol.Item(pPole.PoleDim.Name)
                            pPole.PoleDim.Width = pTemp.B
                            pPole.PoleDim.Length = pTemp.H
                            pPole.PoleRecoWay.Add(ERecoWay.BeamNameAppend)
                        End If
                    End If
                End If
            Else
                ' Eages with bulges are sized only when the geometry is a circle; any other bulged
                ' shape keeps the size it has.
                If TypeOf pPole.Geometry Is CxCircle Then
                    GetPoleSizeByCircle(pPole)
                End If
            End If
        Next
    End Sub

    Protected Sub MappingAllColumn(ByVal dataCol As Collection, ByRef pDataClass As BasePole.DataClass)

        progress.SetProgressCPT(Geometry.CxLanguage.GetLanguage(29082), progress.GetCurProgressCPT)

        ' An empty group collection means nothing is left to map, so all stages are skipped.
        If dataCol.Count = 0 Then Return
        '删除所有包含核心筒的闭合近似单原则，应该是看到门才删除的（剔除线还是考虑的）
        If mRecoPointParam.RuleParam.HasCoreWall Then
            ' With a core wall present, eages that contain other eages are removed from each
            ' group. Their ids are collected in DeleteIds, which GetSurplusDataPar later merges
            ' into AddIds.
            For i As Integer = 1 To dataCol.Count
                Dim group As BasePole.Group = dataCol(i)
                Dim ids As List(Of Long) = group.DeleteContainsEage()
                pDataClass.DeleteIds.UnionWith(ids)
            Next
        End If

        '建立1对1的小空间对象(最小单位)
        Get1To1ByGroups(dataCol, pDataClass, True)
        '判断有没有映射过的小空间
        GetMappingReced(dataCol, pDataClass)
        '如果一个空间中有标准标注的话就直接引用顶部构件
        GetDataByHasDimLine(dataCol, pDataClass)
        Get1To1ByGroups(dataCol, pDataClass, False)
        '如果空间大于文字，那么我们要进行空间重组，聚合小空间为大空间，或者提取与最大面积匹配度最高的数据，其他数据都转换为常规量
        GetDataTextMoreThenEage(dataCol, pDataClass)
        '检查空间与数据之间的包含关系文字的优先级不再那么高
        GetLayerPriorityByGroups(dataCol, pDataClass, False)
        '检查小聚类中有没有映射过的，同时删除已经使用过的清空了空间 / 将最相似的数据分配给相应的空间
        GetMappingReced(dataCol, pDataClass)
        Dim index As Integer = 1
        ' Collection indices start at 1, and the index only advances when the group is kept;
        ' removing at index shifts the next group into the same slot.
        Do While (index <= dataCol.Count)
            Dim tempEage As BasePole.Group = dataCol(index)
            '检查空间与数据之间的包含关系文字的优先级不再那么高
            GetLayerPriorityByGroup(tempEage, pDataClass)
            '检查小聚类中靠近的文字空间
            GetCloseTextEage(tempEage, pDataClass)
            If tempEage.IsNull Then
                dataCol.Remove(index)
            Else
                index = index + 1
            End If
        Loop
    End Sub

    Protected Sub GetDataTextMoreThenEage(ByRef dataCol As Collection, ByRef pDataClass As BasePole.DataClass)
        Dim i As Integer = 1
        Do While (i <= dataCol.Count)
            Dim group As BasePole.Group = dataCol(i)
            ' Only groups with at least as many text entries as eage entries are handled here; a
            ' group with fewer is skipped unchanged.
            If group.TextEagesCol.Count < group.EageTextsCol.Count Then
                i = i + 1
                Continue Do
            End If
            Dim j As Integer = 1
            '找到标注比框线多的情况，这可能是一个比较大集合
            Do While (j <= group.EageTextsCol.Count)
                Dim tempEageText As BasePole.EageToText = group.EageTextsCol(j)
                Dim index As Integer = -1
                Dim distance As Double = Double.MaxValue
                Dim pecu As MxDrawCurve = tempEageText.Egae.Profile
                ' For each eage the text whose centre lies nearest its profile wins. With
                ' distances of 300, 120 and 450 the index ends at 1. If the eage has no texts, the
                ' index stays -1 and the eage is left in the group.
                For k As Integer = 0 To tempEageText.ListText.Count - 1

                    Dim pt As MxDrawPoint = tempEageText.ListText(k).GetCenterPt()
                    Dim tempDistance As Double = MxMath.GeometryMath.GetPointToCurveDistance(pecu, pt, False)
                    If distance > tempDistance Then
                        distance = tempDistance
                        index = k
                    End If
                Next
                If index <> -1 Then
                    Dim tempGeometry As PoleEage = tempEageText.Egae
                    Dim pole As New Pole(tempGeometry, tempEageText.ListText(index))
                    pole.AddPoleProRecoWay(tempGeometry.PoleProRecoWay, tempEageText.ListText(index).DimRecoWay, ERecoWay.GetDataTextMoreThenEage)
                    '添加已经映射好的构件
                    pDataClass.AddPole(pole)
                    '删除不需要的数据
                    group.EageTextsCol.Remove(j)
                    group.DeleteTextContainsId(tempGeometry.Id, Nothing)
                Else
                    j = j + 1
                End If
            Loop
            If (group.IsNull) Then
                dataCol.Remove(i)
            Else
                i = i + 1
            End If
        Loop
    End Sub

    Protected Sub GetDataByHasDimLine(ByRef dataCol As Collection, ByRef pDataClass As BasePole.DataClass)

        Dim i As Integer = 1
        Do While (i <= dataCol.Count)
            Dim group As BasePole.Group = dataCol(i)
            '如果组中所有的组最终映射关系都是文字直接进行映射，则只获得一个文字即可，0级，这个时候不要求跨度线和标注线相交，因为柱子只映射一个小空间
            '这也是识别量为柱子的区别
            If group.IsAllHasDimCurve() = False Then
                i = i + 1
                Continue Do
            End If
            Dim j As Integer = 1
            Do While (j <= group.TextEagesCol.Count)
                Dim tempTextEage As BasePole.TextToEage = group.TextEagesCol(j)
                If tempTextEage.PoleDim.DimLine Is Nothing Then
                    j = j + 1
                    Continue Do '当没有标注线的时候不进行映射
                End If
                Dim isFindFlag As Boolean = False
                Dim isFindIndex As Integer = 0
                ' A text is mapped only when its dimension line crosses exactly one eage profile.
                ' Intersection uses no extension, so the line must really touch the outline.
                For k As Integer = 0 To tempTextEage.ListEage.Count - 1
                    '是否被包含至一级符号中，目前只要与一个符号的所属的两条框线相交的就行了
                    Dim curve As MxDrawCurve = tempTextEage.ListEage(k).Profile
                    Dim pts As MxDrawPoints = curve.IntersectWith(tempTextEage.PoleDim.DimLine, MCAD_McExtendOption.mcExtendNone)
                    If pts Is Nothing OrElse pts.Count = 0 Then
                        Continue For
                    End If
                    If isFindFlag = False Then
                        isFindFlag = True
                        isFindIndex = k
                    Else
                        ' A second crossing makes the text ambiguous: j is advanced and the jump
                        ' to L1 skips mapping, so the text stays in the group for later stages.
                        If isFindFlag Then
                            j = j + 1
                            GoTo L1
                        End If
                    End If
                Next
                '映射到文字与框线的包含关系到一个小空间，空间设置为一
                If isFindFlag Then
                    Dim tempGeometry As PoleEage = tempTextEage.ListEage(isFindIndex)
                    Dim pole As New Pole(tempGeometry, tempTextEage.PoleDim)
                    pole.AddPoleProRecoWay(tempGeometry.PoleProRecoWay, tempTextEage.PoleDim.DimRecoWay, ERecoWay.GetDataByHasDimLine)
                    '添加已经映射好的构件
                    pDataClass.AddPole(pole)
                    '删除不需要的数据
                    group.TextEagesCol.Remove(j)
                    group.DeleteEageContainsId(tempGeometry.Id, Nothing)
                Else
                    j = j + 1
                End If
L1:
            Loop
            If (group.IsNull) Then
                dataCol.Remove(i)
            Else
                i = i + 1
            End If
        Loop
    End Sub

    Protected Sub RecoNoNamePole(ByRef pDataClass As BasePole.DataClass)

        progress.SetProgressCPT(CxLanguage.GetLanguage(29100), progress.GetCurProgressCPT)

        ' Only eages on layers returned by GetLayerByMoreThenAsList(0.1), or eages marked as
        ' tagged, become nameless poles.
        Dim layerList As List(Of String) = pDataClass.LayerColor.GetLayerByMoreThenAsList(0.1)
        Dim tempList1 As List(Of PoleEage) = pDataClass.NoNameEages.Where(Function(o) layerList.Contains(o.Layer) OrElse o.IsTagged = True).Select(Function(o) o).ToList
        If tempList1.Count = 0 Then Return
        For i As Integer = 0 To tempList1.Count - 1
            Dim tempEage As PoleEage = tempList1(i)
            ' Each nameless pole gets the language string with its index appended, giving a suffix
            ' of 0, 1, 2 and so on in list order, with NameMode set to Continuous.
            Dim newPoleDim As New PoleDim(CxLanguage.GetLanguage(29122) & i)
            Dim pole As New Pole(tempEage, newPoleDim)
            pole.AddPoleProRecoWay(tempEage.PoleProRecoWay, newPoleDim.DimRecoWay, ERecoWay.NoNamePoleReco)
            pole.PoleDim.NameMode = BeamInfo.ENameMode.Continuous
            pDataClass.AddPole(pole)
        Next
    End Sub

    Protected Sub GetSurplusDataPar(ByRef pDataClass As BasePole.DataClass)
        Dim tempListEage As New List(Of PoleEage)
        Dim tempListTexts As New List(Of PoleDim)
        ' AddIds is widened with DeleteIds before the call, so ids from both sets are passed to
        ' GetSurplusData; the leftover texts it returns are not used here, only the eages.
        pDataClass.AddIds.UnionWith(pDataClass.DeleteIds)
        mRecoPointParam.GetSurplusData(pDataClass.AddIds, tempListEage, tempListTexts)
        For Each item As PoleEage In tempListEage
            pDataClass.NoNameEages.Add(item)
        Next
    End Sub

    Protected Sub RecoFuzzyPole(ByRef pDataClass As BasePole.DataClass)
        progress.SetProgressCPT(CxLanguage.GetLanguage(29136), progress.GetCurProgressCPT)
        Dim tempListEage As New List(Of PoleEage)
        Dim tempListTexts As New List(Of PoleDim)
        pDataClass.AddIds.UnionWith(pDataClass.DeleteIds)
        mRecoPointParam.GetSurplusData(pDataClass.AddIds, tempListEage, tempListTexts)

        Dim i As Integer = 0
        ' For each leftover text a dimension-line match is tried first, and then the nearest eage
        ' within TextToEageMaxDist. Both helpers remove the eage they return, so no eage is given
        ' to two texts.
        Do While (i < tempListTexts.Count)
            Dim tempDim As PoleDim = tempListTexts(i)
            Dim closeEage As PoleEage = Nothing
            '如果标注线存在存在这个空间且只与空间相交一条线，那么我们就认为这是两个应该映射起来的数据
            If tempDim.DimLine IsNot Nothing Then
                closeEage = GetFuzzyPole(tempDim, tempListEage)
            End If
            If closeEage Is Nothing Then
                closeEage = GetFuzzyClosePole(tempDim, tempListEage)
            End If
            If closeEage Is Nothing Then
                i = i + 1
                Continue Do
            End If
            Dim pole As New Pole(closeEage, tempDim)
            pole.AddPoleProRecoWay(closeEage.PoleProRecoWay, tempDim.DimRecoWay, ERecoWay.Default)
            '添加已经映射好的构件
            pDataClass.AddPole(pole)
            i = i + 1
        Loop
        ' Eages that no text claimed replace NoNameEages entirely, so anything already in that
        ' list is discarded.
        pDataClass.NoNameEages = tempListEage
    End Sub

    ''' <summary>
    ''' 删除已被识别的空间，识别一个最近的空间
    ''' </summary>
    ''' <param name="pDim"></param>
    ''' <param name="listEage"></param>
    ''' <remarks></remarks>
    Private Function GetFuzzyClosePole(ByVal pDim As PoleDim, ByRef listEage As List(Of PoleEage)) As PoleEage
        Dim dimPt As MxDrawPoint = pDim.GetCenterPt()
        Dim poleIndex As Integer = -1
        Dim poleDistance As Double = Double.MaxValue
        '遍历每一个数据
        Dim j As Integer = 0
        ' The search looks for the closest point on each profile to the text centre; a profile
        ' with no closest point is skipped.
        Do While (j < listEage.Count)
            Dim tempEage As PoleEage = listEage(j)
            Dim curve As MxDrawPolyline = tempEage.Profile
            '找这个环境最近的点
            Dim clsPt As MxDrawPoint = curve.GetClosestPointTo2(dimPt, False)
            '如果没找到跳过
            If clsPt Is Nothing Then
                j = j + 1
                Continue Do
            End If
            Dim tempLength As Double = clsPt.DistanceTo(dimPt)
            If poleDistance > tempLength Then
                poleDistance = tempLength
                poleIndex = j
            End If
            j = j + 1
        Loop
        ' The nearest eage is accepted only inside TextToEageMaxDist: with a limit of 500, a
        ' nearest distance of 320 is taken and 620 is not. An empty list leaves the distance at
        ' Double.MaxValue, so Nothing is returned.
        If poleDistance < mRecoPointParam.RuleParam.TextToEageMaxDist Then
            Dim tempEage As PoleEage = listEage(poleIndex)
            '删除已经识别的符号文字
            listEage.RemoveAt(poleIndex)
            Return tempEage
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' 获取被标注线几何相交的空间
    ''' </summary>
    ''' <param name="pDim"></param>
    ''' <param name="listEage"></param>
    ''' <returns></returns>
    ''' <remarks>存在多个那么，就只能一个一个匹配了，只需要修改线的长度就行了，这时多个符号是相对好匹配的，相同的
    '''         应该存在第一个空间的id，多个这种情况的时候，记录下所有的下表，跟被挤压的空间进行识别，如果符合条件，那么就是这个空间，
    '''         不符合条件的话，这种情况就是属于匹配不到的数据，应该稍后重新汇总
    ''' </remarks>
    Private Function GetFuzzyPole(pDim As PoleDim, ByRef listEage As List(Of PoleEage)) As PoleEage
        Dim isFindFlag As Boolean = False
        Dim isFindIndex As Integer = 0
        ' The first eage in list order whose profile meets the dimension line is kept; later hits
        ' leave isFindIndex unchanged.
        For k As Integer = 0 To listEage.Count - 1
            '是否被包含至一级符号中，目前只要与一个符号的所属的两条框线相交的就行了
            Dim tempEage = listEage(k)
            Dim curve As MxDrawCurve = tempEage.Profile
            Dim pts As MxDrawPoints = curve.IntersectWith(pDim.DimLine, MCAD_McExtendOption.mcExtendNone)
            If pts Is Nothing OrElse pts.Count = 0 Then
                Continue For
            End If
            If isFindFlag = False Then
                isFindFlag = True
                isFindIndex = k
            Else
                If isFindFlag Then
                    Continue For
                End If
            End If
        Next
        If isFindFlag Then
            Dim tempEage As PoleEage = listEage(isFindIndex)
            listEage.RemoveAt(isFindIndex)
            Return tempEage
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' 识别区域交叉的空间和柱子的情况
    ''' </summary>
    ''' <remarks>搜索所有没有被识别并空间，连线是与中心框线有交点，两个交点中点做垂线，与三个最小面空间求面积，最小的进行剔除。
    ''' 其他两个矩形做大空间内，做一个识别，识别一个矩形区域 会存在空间交叉的问题，重新高效只取最小的，不会出现这个问题
    ''' </remarks>
    Private Sub GetCrossCloseEage()
        Dim tempListEage As List(Of BelneVia.Geometry.ApiObject) = mRecoPointParam.mMgrPoleEage.GetAll(False)
        Dim newEageList As New List(Of PoleEage)
        ' Only eages flagged IsSpecial are split. Each is enlarged with ScalePolyline using 10,
        ' and the entities found inside it that are not in mIdSet are closed together with the
        ' eage's own profile into minimal areas.
        For Each itemO As PoleEage In tempListEage
            '只取包含空间的框线
            If itemO.IsSpecial = False Then Continue For
            Dim pl As MxDrawPolyline = MxMath.PolylineUtil.ScalePolyline(itemO.Profile, 10)
            '取外接矩形获取空间的ids
            Dim listEnt As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPl(pl, "", Geometry.CxLanguage.GetLanguage(29152), False, False)
            Dim listEntobj As New List(Of MxDrawEntity)
            For Each itemEnt As MxDrawEntity In listEnt
                '过滤已选择过的空间
                If mIdSet.Contains(itemEnt.ObjectID) Then
                    Continue For
                Else
                    listEntobj.Add(itemEnt)
                End If
            Next
            '没找到空间则跳过
            If listEntobj.Count = 0 Then
                Continue For
            End If
            '把自己添加到空间的集合中
            listEntobj.Add(itemO.Profile)
            '获取最小矩形（这事限制Pl不考虑弧线）
            Dim listSplitPl As List(Of MxDrawPolyline) = ZenriRen.CloseClass.GetMultiMinArea(listEntobj)
            ' A split is only worth making when at least two minimal areas come out; otherwise the
            ' eage is kept as it is.
            If listSplitPl Is Nothing OrElse listSplitPl.Count < 2 Then Continue For
            Dim plBoxList1 As New PlBox()
            For Each item As MxDrawPolyline In listSplitPl
                plBoxList1.Add(item)
            Next
            Dim newColloc As New Collection
            newColloc.Add(plBoxList1)
            '获取剔除;轴筒的最小空间
            Dim coreWallCheck = DeleteCoreWall(newColloc)
            For Each plTemp As MxDrawPolyline In coreWallCheck
                newEageList.Add(New PoleEage(plTemp, itemO.Layer, itemO.Color))
            Next
            ' The original eage is erased once its split parts exist. The new eages are registered
            ' only after the loop, so they are not split again in the same pass.
            itemO.Erased() '当一个空间有两个识别结果的时候，不管他，把他清除了
        Next
        For Each item As PoleEage In newEageList
            mRecoPointParam.AddClose(item)
        Next
    End Sub
    ''' <summary>
    ''' 获取识别组建类别（函数段）
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetComponentType() As String
        Return CxLanguage.GetLanguage(2194)
    End Function
    ''' <summary>
    ''' 识别所有的符合要求的构造柱
    ''' </summary>
    ''' <param name="listHaveId">需要识别的图元</param>
    ''' <param name="isNeedRecoSame">是否需要重新识别，已识别的会被忽略</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAllColumn(ByVal listHaveId As HashSet(Of Long), ByVal isNeedRecoSame As Boolean) As CxDrawHandle
        ' The drawing bounds become the recognition window, and the active floor and axis manager
        ' set here are needed by GetHandle and InitData.
        Dim pts As MxDrawPoints = MxCustomMethod.GetMxDbBound(m_DbM.CptCadObj)
        mMinPt = pts.Item(0)
        mMaxPt = pts.Item(1)
        mFloorNum = m_UiM.ActivityFloor
        AxisHandle = AxisManager.CreateAxisManager(m_DbM.CptCadObj)
        '是否需要识别上次识别到的，次方法由外部传入
        If isNeedRecoSame = False Then
            Dim listEnt As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfRect(pts.Item(0), pts.Item(1), "", Nothing, True, False)
            Dim listId As New HashSet(Of Long)
            For Each item As MxDrawEntity In listEnt
                If listHaveId.Contains(item.ObjectID) Then
                    Continue For
                Else
                    listId.Add(item.ObjectID)
                End If
            Next
            mIdSet.AddRange(listId)
        Else
            mIdSet.Clear() '清空已识别的图元集合
        End If
        '得到该楼层下所有显示的指定类型图元
        Dim grids As List(Of RenraRio.DrawingRegion) = m_DbM.LayerManage.GetIDGroups(mFloorNum, GetComponentType())
        ' Only the first drawing region of this component type on the floor is handed to
        ' CustomsRecoParam.
        If grids IsNot Nothing Then
            CustomsRecoParam.DrawingRegion = grids(0)

        End If
        Return GetHandle()
    End Function
End Class
End Namespace
