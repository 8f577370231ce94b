' Recognizes labelled closed outlines inside a drawing window, pairs each label text with an
' outline, and hands the resulting poles to a DLJCHandle. GetHandle runs a fixed order: InitData
' creates the rule parameters and point manager, RecoTaggedData and RecoAllData feed tagged marks,
' edge lines and text dimensions into it, and GetData returns groups of texts and edges.
' MappingAllIF consumes those groups through a cascade of matching passes, each removing the
' groups it resolves from the shared collection and adding poles to a shared DataClass. Leftover
' edges can optionally become unnamed poles. GetIFSteps then copies thickness and type from
' same-named independent-foundation symbols of the current floor.
Imports RaldaZa.MxBase.CxExtension
Imports RaldaZa.MxBase.MxMath
Imports BelneVia
Imports BelneVia.Geometry
Imports RenraRio
Imports DorroVio
Imports MxDrawXLib

Namespace CxFmLib
    Public Class AiRecoIF
        Inherits AiRecoPointCpt

        ''' <summary>
        ''' Created once in the constructor and returned by GetHandle, so repeated GetHandle calls
        ''' add their poles to this same instance rather than to a fresh one.
        ''' </summary>
        Protected mDLJCHandle As DLJCHandle

        Sub New()
            mDLJCHandle = New DLJCHandle

        End Sub
        ''' <summary>
        ''' InitData must run first because RecoTaggedData and RecoAllData both work through
        ''' mRecoPointParam, which InitData creates; GetData afterwards reads what those two steps
        ''' collected.
        ''' </summary>
        Public Overrides Function GetHandle() As CxDrawHandle

            '初始化数据
            InitData()
            '处理标记线数据
            RecoTaggedData()

            '处理范围内所有数据
            If RecoAllData() = False Then
                Return Nothing
            End If

            '所有数据（包括已识别的）
            Dim dataCol As Collection = GetData(800)

            Dim pDataClass As New BasePole.DataClass

            MappingAllIF(dataCol, pDataClass)

            ' Leftover pairing runs only when the project flag PARAMNAME_OcrToEage is set;
            ' otherwise unmatched edges are dropped and only label-matched poles reach GetIFSteps.
            If PubModule.m_DbM.ProjectDefaultDb.Parameter(ParameterName.PARAMNAME_OcrToEage).AsBoolean Then

                '处理未识别的字符串和边长的匹配
                GetSurplusDataPar(pDataClass)
                RecoNoNamePole(pDataClass)
            End If

            '创建构件，说明其识别完成
            GetIFSteps(pDataClass)


            Return mDLJCHandle

        End Function

        '处理标记线数据
        Private Sub RecoTaggedData()
            '更新进度条
            DevControlEx.DoubleProgress.SetProgressCPT(STRCLASSNAME_IF, DevControlEx.DoubleProgress.GetCurProgressCPT)

            ' str holds STRCLASSNAME_DENGHOU and is passed as the last filter argument of
            ' GetVisibleTagged.
            Dim str As String = STRCLASSNAME_DENGHOU

            EliminateTageedData(BelneVia.ETaggedType.Post)

            Dim lst As List(Of MxDrawEntity) = GraphicFilterTagged.GetVisibleTagged(mMinPt,
                                                                                    mMaxPt,
                                                                                    LAYER_BIAOJI_X,
                                                                                    ETaggedType.Post,
                                                                                    Nothing, str)
            ' With no tagged entities in the window there is nothing to process, and IsTagged is
            ' never raised.
            If lst Is Nothing OrElse lst.Count = 0 Then
                Exit Sub
            End If
            ' IsTagged is raised only for the duration of GetloopEdge and lowered again, so the
            ' later RecoEdgeLine pass in RecoAllData runs with the untagged state.
            mRecoPointParam.IsTagged = True
            GetloopEdge(lst, mRecoPointParam)
            mRecoPointParam.IsTagged = False
        End Sub

        '处理范围内所有数据
        Private Function RecoAllData() As Boolean
            ' Repeats the union done in InitData; since UnionWith has set semantics, the second
            ' call adds no new ids.
            mIdSet.UnionWith(AxisHandle.RecoIds)

            ' The axis lines of the current CAD object are handed to RecoEdgeLine together with
            ' the class name string.
            Dim axisCol As List(Of CxLine) = AxisManager.CreateAxisManager(m_DbM.CptCadObj).GetAllAxisLine

            '更新进度条
            DevControlEx.DoubleProgress.SetProgressCPT(STRCLASSNAME_IF, DevControlEx.DoubleProgress.GetCurProgressCPT)

            Dim str As String = STRCLASSNAME_DENGHOU

            RecoEdgeLine(axisCol, str)

            '更新进度条
            DevControlEx.DoubleProgress.SetProgressCPT(STRCLASSNAME_DIMTEXT, DevControlEx.DoubleProgress.GetCurProgressCPT)

            RecoTextDim()

            ' The result is True once both recognition steps have finished; nothing in this method
            ' produces False.
            Return True
        End Function

        '创建构件，说明其识别完成
        Private Sub GetIFSteps(pDataClass As BasePole.DataClass)

            ' Symbols are keyed by name, so a pole receives thickness and type only when its
            ' PoleDim.Name exactly equals a symbol name.
            Dim dbSymbleCol As Collection = GetDbIndependentFoundationSymbolCol()

            For Each pPole In pDataClass.mDataList

                ' Poles whose geometry entity is a circle are skipped entirely and never added to
                ' mDLJCHandle.
                If TypeOf pPole.Geometry.mEntity Is MxDrawCircle Then
                Else

                    If dbSymbleCol.Contains(pPole.PoleDim.Name) Then
                        Dim pDbSymbleCap As XDbSymble.XSymbleIndependentFoundation = dbSymbleCol(pPole.PoleDim.Name)
                        pPole.PoleDim.Thick = pDbSymbleCap.H1
                        pPole.PoleDim.Type = pDbSymbleCap.IFType
                    Else
                        ' Without a matching symbol the pole keeps its current thickness and only
                        ' gets the default type.
                        pPole.PoleDim.Type = STRTYPE_IF_DEF
                    End If

                    mDLJCHandle.AddDLJC(pPole)
                End If

            Next

        End Sub

        Private Sub InitData()

            mIdSet.UnionWith(AxisHandle.RecoIds)

            mFilterClass = FilterClassUtil.GetIFTypeFilter(False)

            ' The point manager is bounded by the window mMinPt to mMaxPt, and every later
            ' recognition step and GetSurplusData call goes through this instance.
            mRecoPointParam = New ManagePointParam(mMinPt, mMaxPt)

            mRecoPointParam.RuleParam = GetRecoParam()


        End Sub

        Private Function GetRecoParam() As RecoRuleParam
            ' All limits are read from the project's default database parameters; only IsGetCircle
            ' is fixed here, to False.
            Dim NewRecoParam As New RecoRuleParam

            Dim SplitGroupDist As Double
            '获取分组的距离
            SplitGroupDist = m_DbM.ProjectDefaultDb.Parameter(ParameterName.PARAMNAME_BASEPOLE_SPLITGROUP_DIST).AsDouble

            Dim EageLengthWidthRatio As Double
            '获取边长宽的最大比例
            EageLengthWidthRatio = m_DbM.ProjectDefaultDb.Parameter(ParameterName.PARAMNAME_BASEPOLE_EAGE_LENGHTWIDTH_RATIO).AsDouble

            Dim EageMinPointNum As Integer
            '获取边多段线的最小点
            EageMinPointNum = m_DbM.ProjectDefaultDb.Parameter(ParameterName.PARAMNAME_BASEPOLE_EAGE_MIN_POINTNUM).AsInteger

            Dim EageMaxPointNum As Integer
            '获取边多段线的最大点
            EageMaxPointNum = m_DbM.ProjectDefaultDb.Parameter(ParameterName.PARAMNAME_BASEPOLE_EAGE_MAX_POINTNUM).AsInteger

            Dim DimlineMaxDist As Double
            'dimline到多段边的最大距离
            DimlineMaxDist = m_DbM.ProjectDefaultDb.Parameter(ParameterName.PARAMNAME_BASEPOLE_EAGE_DimlineMaxDist).AsDouble

            Dim EageMinArea As Double
            '边的最小面积
            EageMinArea = m_DbM.ProjectDefaultDb.Parameter(ParameterName.PARAMNAME_IF_EAGE_MIN_AREA_LEN).AsDouble

            Dim EageMinCircumference As Double
            '周长
            EageMinCircumference = m_DbM.ProjectDefaultDb.Parameter(ParameterName.PARAMNAME_IF_EAGE_MIN_CIRCUMFERENCE_LEN).AsDouble

            Dim TextToEageMaxDist As Double
            '文字到边的最大距离
            TextToEageMaxDist = m_DbM.ProjectDefaultDb.Parameter(ParameterName.PARAMNAME_BASEPOLE_TEXT_EAGE_MAXDIST).AsDouble

            Dim EageMaxArea As Double
            '边的面积
            EageMaxArea = m_DbM.ProjectDefaultDb.Parameter(ParameterName.PARAMNAME_BASEPOLE_EAGE_MAXAREA_LEN).AsDouble


            With NewRecoParam
                .SplitGroupDist = SplitGroupDist
                .EageLengthWidthRatio = EageLengthWidthRatio
                .EageMinPointNum = EageMinPointNum
                .EageMaxPointNum = EageMaxPointNum
                .DimlineMaxDist = DimlineMaxDist
                .EageMinArea = EageMinArea
                .EageMinCircumference = EageMinCircumference
                .TextToEageMaxDist = TextToEageMaxDist
                .EageMaxArea = EageMaxArea
                .IsGetCircle = False

            End With

            Return NewRecoParam
        End Function

        Protected Function GetDbIndependentFoundationSymbolCol() As Collection
            ' Only symbols of this class's component type on the current floor mFloorNum are
            ' loaded.
            Dim dbSymbleCol As List(Of XDbSymble.XSymble) = m_DbM.MxDraw.GetXSymbleOfType(GetComponentType, mFloorNum)
            Dim pPoleCol As New Collection
            ' A Nothing list yields an empty collection, so callers need no null check before
            ' calling Contains.
            If dbSymbleCol IsNot Nothing Then
                For Each pSymble In dbSymbleCol
                    ' When two symbols share a name only the first is kept, because Collection.Add
                    ' raises an error on a duplicate key.
                    If pPoleCol.Contains(pSymble.Name) Then
                    Else
                        pPoleCol.Add(pSymble, pSymble.Name)
                    End If
                Next
            End If

            Return pPoleCol
        End Function

        '根据文字说明到底是几对几
        '默认，第一种一对一，第二种方式一对多，方式二，取最大，方式三，图元重叠
        '取最大的面
        '是按图层，按优先级，取优先级大的图层

        '第一个，按文字对应，按文字对应最里面，
        '按文字对应，1个，
        '按文字对应，3个， 建立字符串对边长的树结构，递归
        '按文字对应，2个，

        '匹配的时候从数量最少的开始匹配

        Protected Sub MappingAllIF(dataCol As Collection, pDataClass As BasePole.DataClass)
            '删除知道被包含的边长
            Call RemoveMaxClosed(dataCol)


            '技术的一个描述中，里面的字符串的数量和边长的数量一致
            Call GetDataOneToOne(dataCol, pDataClass)

            '技术的一个描述中，技术的边长有标注线
            Call GetDataByHasDimLine(dataCol, pDataClass)


            ' The Collection is 1-based, and index advances only when a group is kept, because
            ' Remove shifts the following groups down into the current index.
            Dim index As Integer = 1
            While index <= dataCol.Count
                Dim pGroup As BasePole.Group = dataCol(index)

                ' Groups with unequal edge and text counts are first pruned by DeleteContainedEage
                ' and DeleteInserctAall; the ids they return are gathered in DeleteIds so
                ' GetSurplusDataPar can offer them again later.
                If pGroup.EageTextsCol.Count <> pGroup.TextEagesCol.Count Then
                    '字符串和边的个数不一致，并且一个描述的文字在这个描述的多段边内部  删除这些描述   3
                    Dim dataIdSet As List(Of Long) = pGroup.DeleteContainedEage()
                    pDataClass.DeleteIds.UnionWith(dataIdSet)


                    Call pDataClass.DeleteIds.UnionWith(pGroup.DeleteInserctAall)

                    ' If pruning still leaves the counts unequal, the group stays for the later
                    ' passes; otherwise it falls through to the one-to-one match. Groups that
                    ' already had equal counts go straight to Get1To1ByGroup.
                    If pGroup.EageTextsCol.Count <> pGroup.TextEagesCol.Count Then
                        index += 1
                        Continue While

                    End If

                End If


                Call Get1To1ByGroup(pGroup, pDataClass)

                dataCol.Remove(index)
            End While

            ' Layer priority across all groups runs only when a layer has been derived for this
            ' data.
            If pDataClass.LayerColor.GetLayer IsNot Nothing Then
                Call GetLayerPriorityByGroups(dataCol, pDataClass, True)
            End If

            '字符串一个对应一片区域， 差距大于
            Call GetData1TextToMEage(dataCol, pDataClass)

            ' In the final pass each remaining group is narrowed by layer priority and then paired
            ' greedily by distance; a group is removed only when IsNull reports it empty, so
            ' unresolved groups stay in dataCol.
            index = 1
            While index <= dataCol.Count
                Dim pGroup As BasePole.Group = dataCol(index)


                Call GetLayerPriorityByGroup(pGroup, pDataClass)

                Call GetCloseTextEage(pGroup, pDataClass)


                If pGroup.IsNull Then
                    dataCol.Remove(index)
                Else
                    index += 1
                End If

            End While

        End Sub

        Protected Sub GetSurplusDataPar(ByRef pDataClass As BasePole.DataClass)
            Dim nameEageCol As New List(Of PoleEage)
            Dim nameTextCol As New List(Of PoleDim)
            ' Ids deleted during mapping are merged into AddIds before the surplus query, so edges
            ' pruned from groups can return as unnamed candidates.
            pDataClass.AddIds.UnionWith(pDataClass.DeleteIds)
            mRecoPointParam.GetSurplusData(pDataClass.AddIds, nameEageCol, nameTextCol)

            ' Only the unmatched edges are kept; the surplus texts collected alongside them are
            ' not used here.
            For Each pEage As PoleEage In nameEageCol
                pDataClass.NoNameEages.Add(pEage)
            Next
        End Sub

        Protected Sub RecoNoNamePole(ByRef pDataClass As BasePole.DataClass)
            Dim layerColor As List(Of String) = pDataClass.LayerColor.GetLayerByMoreThenAsList(0.1)
            Dim nameEageCol As List(Of PoleEage) = pDataClass.NoNameEages
            If nameEageCol.Count = 0 Then
                Exit Sub
            End If
            '将有包含关系的边长去掉
            Dim delIndex As Integer = 0
            ' This is pairwise containment removal. Any later outline inside element delIndex is
            ' removed in place, and indIf stays put because the next outline shifts into that
            ' slot. If element delIndex lies inside a later outline, it is removed itself and
            ' delIndex stays. Example: for [A, B, C] where A contains B and C contains A, B is
            ' removed while scanning A, then A is removed on meeting C, leaving [C].
            While delIndex < nameEageCol.Count
                Dim IsDeleIndex As Boolean = False
                Dim indIf As Integer = delIndex + 1
                Dim pDeleEage As PoleEage = nameEageCol(delIndex)
                While indIf < nameEageCol.Count
                    Dim pEage As PoleEage = nameEageCol(indIf)
                    If PolylineUtil.IsContains(pDeleEage.Profile, pEage.Profile) Then
                        nameEageCol.Remove(pEage)
                        Continue While
                    End If
                    If PolylineUtil.IsContains(pEage.Profile, pDeleEage.Profile) Then
                        IsDeleIndex = True
                        Exit While
                    End If
                    indIf += 1
                End While
                If IsDeleIndex Then
                    nameEageCol.Remove(pDeleEage)
                Else
                    delIndex += 1
                End If
            End While

            ' Each surviving outline becomes a pole with an empty-name dimension marked NAMEMODE3.
            For index As Integer = 0 To nameEageCol.Count - 1
                Dim pEage As PoleEage = nameEageCol(index)
                Dim pDim As New PoleDim("")
                Dim pPole As New Pole(pEage, pDim)
                pPole.PoleDim.NameMode = BeamInfo.ENameMode.NAMEMODE3
                pDataClass.AddPole(pPole)
            Next

        End Sub

        ''' <summary>
        ''' Each unmatched text is paired with the unmatched edge whose outline lies nearest to the
        ''' text centre, but only when that distance is under 1500. The chosen edge is removed, so
        ''' no edge serves two texts and earlier texts get first pick.
        ''' </summary>
        Protected Sub MappingFuzzyIF(ByRef pDataClass As BasePole.DataClass)
            '没有匹配的字符串
            Dim nameEageCol As New List(Of PoleEage)
            Dim nameTextCol As New List(Of PoleDim)
            pDataClass.AddIds.UnionWith(pDataClass.DeleteIds)
            mRecoPointParam.GetSurplusData(pDataClass.AddIds, nameEageCol, nameTextCol)

            '没有匹配的边长

            For Each pDim As PoleDim In nameTextCol
                Dim pDimPt As MxDrawPoint = pDim.GetCenterPt
                ' With no candidate edges, or when every closest point is Nothing, minDist stays
                ' Double.MaxValue. The 1500 test then skips the text, so best = -1 is never used
                ' as an index.
                Dim best As Integer = -1
                Dim minDist As Double = Double.MaxValue
                For bIndex As Integer = 0 To nameEageCol.Count - 1
                    Dim pLine As MxDrawPolyline = nameEageCol(bIndex).Profile
                    Dim pClostePt As MxDrawPoint = pLine.GetClosestPointTo2(pDimPt, False)
                    If pClostePt Is Nothing Then
                        Continue For
                    End If
                    Dim dist As Double = pClostePt.DistanceTo(pDimPt)
                    If minDist > dist Then
                        minDist = dist
                        best = bIndex
                    End If
                Next

                If minDist < 1500 Then
                    Dim pEage As PoleEage = nameEageCol(best)
                    nameEageCol.RemoveAt(best)
                    Dim pPole As New Pole(pEage, pDim)
                    pDataClass.AddPole(pPole)
                End If
            Next
            ' The edges left over replace NoNameEages entirely.
            pDataClass.NoNameEages = nameEageCol
        End Sub

        '技术的一个描述中，技术的边长有标注线
        Protected Sub GetDataByHasDimLine(ByRef dataCol As Collection, ByRef pDataClass As BasePole.DataClass)

            Dim index As Integer = 1
            While index <= dataCol.Count
                Dim pGroup As BasePole.Group = dataCol(index)
                ' Only groups in which every element has a dimension curve are handled by this
                ' pass.
                If pGroup.IsAllHasDimCurve = False Then
                    index += 1
                    Continue While

                End If

                Dim textIndex As Integer = 1
                While textIndex <= pGroup.TextEagesCol.Count
                    Dim pTextEage As BasePole.TextToEage = pGroup.TextEagesCol(textIndex)


                    ' Texts without a dimension line are left in the group for later passes.
                    If pTextEage.PoleDim.DimLine Is Nothing Then
                        textIndex += 1
                        Continue While
                    End If

                    Dim IsOK As Boolean = False
                    Dim best As Integer = 0
                    ' The dimension line must cross exactly one candidate outline, tested without
                    ' extending either curve. A second crossing makes the match ambiguous, so the
                    ' text is skipped through TextIndexLabel and left in the group.
                    For index2 As Integer = 0 To pTextEage.ListEage.Count - 1
                        Dim pCurve As MxDrawCurve = pTextEage.ListEage(index2).Profile
                        Dim pArrayPts As MxDrawPoints = pCurve.IntersectWith(pTextEage.PoleDim.DimLine, MCAD_McExtendOption.mcExtendNone)
                        If pArrayPts Is Nothing OrElse pArrayPts.Count = 0 Then
                            Continue For
                        End If

                        If IsOK = False Then
                            IsOK = True
                            best = index2
                        ElseIf IsOK Then
                            textIndex += 1
                            GoTo TextIndexLabel
                        End If

                    Next

                    If IsOK Then
                        Dim pEage As PoleEage = pTextEage.ListEage(best)
                        Dim pPole As New Pole(pEage, pTextEage.PoleDim)
                        pDataClass.AddPole(pPole)
                        ' textIndex is not advanced after this removal, because Remove shifts the
                        ' next text into the same position.
                        pGroup.TextEagesCol.Remove(textIndex)
                        pGroup.DeleteEageContainsId(pEage.Id, Nothing)
                    Else
                        textIndex += 1
                    End If
TextIndexLabel:
                End While
                ' The group is dropped from dataCol only once IsNull reports it empty; otherwise
                ' it moves on to the later passes.
                If pGroup.IsNull Then
                    dataCol.Remove(index)
                Else
                    index += 1
                End If


            End While

        End Sub

        ''' <summary>
        ''' Handles only groups with exactly one text: the largest-area candidate outline is
        ''' accepted only if it contains every other candidate, meaning the candidates are nested
        ''' regions around a single label.
        ''' </summary>
        Protected Sub GetData1TextToMEage(ByRef dataCol As Collection, ByRef pDataClass As BasePole.DataClass)

            Dim pLayerColor As CalLayerColor = pDataClass.LayerColor

            Dim index As Integer = 1
            While index <= dataCol.Count
                Dim pGroup As BasePole.Group = dataCol(index)

                If pGroup.TextEagesCol.Count <> 1 Then
                    index += 1

                Else
                    Dim pBasePole As BasePole.TextToEage = pGroup.TextEagesCol(1)
                    ' Candidates are narrowed to outlines whose layer passes IsContainsLayer with
                    ' 0.2; when that filter leaves none, all of the text's outlines are used.
                    Dim eageCol As List(Of PoleEage) = pBasePole.ListEage.Where(Function(o) pLayerColor.IsContainsLayer(o.Layer, 0.2)).Select(Function(o) o).ToList
                    If eageCol.Count = 0 Then
                        eageCol = pBasePole.ListEage
                    End If
                    ' Because bestArea starts at Double.MinValue, the first outline is always
                    ' taken, and it is replaced only by a strictly larger area. Example: for areas
                    ' 4, 9 and 9, best ends at index 1.
                    Dim bestArea As Double = Double.MinValue
                    Dim best As Integer
                    For Cindex As Integer = 0 To eageCol.Count - 1
                        Dim pLine As MxDrawPolyline = eageCol(Cindex).Profile
                        If pLine.GetArea2 > bestArea Then
                            bestArea = pLine.GetArea2
                            best = Cindex
                        End If
                    Next
                    Dim pEage As PoleEage = eageCol(best)
                    ' Any candidate not inside the largest outline makes the group ambiguous, so
                    ' index is advanced and the group stays in dataCol.
                    For Each pIntoEage As PoleEage In eageCol

                        If pEage.Id = pIntoEage.Id Then
                            Continue For
                        End If

                        If PolylineUtil.IsContains(pEage.Profile, pIntoEage.Profile) Then
                            Continue For
                        Else
                            index += 1
                            GoTo LabelIndex
                        End If
                    Next

                    Dim pPole As New Pole(pEage, pBasePole.PoleDim)

                    pDataClass.AddPole(pPole)
                    ' The resolved group is removed and index is not advanced, so the next group
                    ' is read at the same position.
                    dataCol.Remove(index)

                End If
LabelIndex:
            End While


        End Sub

        ''' <summary>
        ''' Greedy nearest matching: each text, in collection order, takes the remaining edge
        ''' closest to its centre, measured to the nearest point of the edge outline. Both the text
        ''' and the edge are then removed from the group.
        ''' </summary>
        Protected Sub GetCloseTextEage(ByRef pGroup As BasePole.Group, ByRef pDataClass As BasePole.DataClass)

            Dim index As Integer = 1
            While index <= pGroup.TextEagesCol.Count

                '字符串到边的最小的准则

                '第一种是和描述
                Dim pTextEage As BasePole.TextToEage = pGroup.TextEagesCol(index)
                ' The text is removed before the search, so index stays 1 and always points at the
                ' next unprocessed text. If no edges remain, the loop exits with that text already
                ' taken out of TextEagesCol.
                pGroup.TextEagesCol.Remove(index)

                Dim pDimPt As MxDrawPoint = pTextEage.GetTextCenterPt
                Dim minDist As Double = Double.MaxValue
                Dim bestIndex As Integer = -1

                Dim eageIndex As Integer = 1
                While eageIndex <= pGroup.EageTextsCol.Count
                    Dim pEageToText As BasePole.EageToText = pGroup.EageTextsCol(eageIndex)
                    Dim pClost As MxDrawPoint = pEageToText.Egae.Profile.GetClosestPointTo2(pDimPt, False)
                    Dim dist As Double = pDimPt.DistanceTo(pClost)
                    ' The strict comparison keeps the earlier edge when two distances are equal.
                    If minDist > dist Then
                        minDist = dist
                        bestIndex = eageIndex
                    End If
                    eageIndex += 1
                End While

                If bestIndex = -1 Then
                    Exit While
                End If
                '匹配到的边
                Dim pEage2 As BasePole.EageToText = pGroup.EageTextsCol(bestIndex)
                pGroup.EageTextsCol.Remove(bestIndex)
                Dim pPole As New Pole(pEage2.Egae, pTextEage.PoleDim)
                pDataClass.AddPole(pPole)
            End While

        End Sub

        ''' <summary>
        ''' Groups whose edge and text counts are equal are handed whole to Get1To1ByGroup and
        ''' removed; all other groups stay for the later passes.
        ''' </summary>
        Protected Sub GetDataOneToOne(ByRef dataCol As Collection, ByRef pDataClass As BasePole.DataClass)

            '技术的一个描述中，里面的字符串的数量和边长的数量一致
            Dim index As Integer = 1
            While index <= dataCol.Count
                Dim pGroup As BasePole.Group = dataCol(index)
                If pGroup.EageTextsCol.Count = pGroup.TextEagesCol.Count Then
                    Get1To1ByGroup(pGroup, pDataClass)
                    dataCol.Remove(index)
                Else
                    index += 1
                End If
            End While

        End Sub

        '删除包含字符串数量大于2个,字符的轮廓被多个删除的轮廓包含
        Protected Sub RemoveMaxClosed(ByRef dataCol As Collection)

            ' Only groups with unequal counts are examined. An outline is removed only if it holds
            ' the centres of at least two texts and also contains at least two other outlines of
            ' the group. Example: an outline holding three text centres and three smaller outlines
            ' is removed, while one holding two texts but only one inner outline is kept.
            Dim index As Integer = 1
            While index <= dataCol.Count
                Dim pGroup As BasePole.Group = dataCol(index)
                If pGroup.EageTextsCol.Count = pGroup.TextEagesCol.Count Then
                    index += 1
                Else

                    Dim iIndex As Integer = 1
                    While iIndex <= pGroup.EageTextsCol.Count
                        Dim pEgae As PoleEage = DirectCast(pGroup.EageTextsCol(iIndex), BasePole.EageToText).Egae

                        '包含自己的字符串的数量
                        Dim pEageTextNum As Integer = 0
                        For Each pTextEage As BasePole.TextToEage In pGroup.TextEagesCol
                            If PolylineUtil.IsPointInPolygon(pTextEage.PoleDim.GetCenterPt, pEgae.Profile) Then
                                pEageTextNum += 1
                            End If
                        Next

                        If pEageTextNum < 2 Then
                            iIndex += 1
                            Continue While
                        End If

                        '包含自己的多段边的数量

                        Dim pEageTextEgaeNum As Integer = 0
                        For Each pEageText As BasePole.EageToText In pGroup.EageTextsCol
                            If pEgae.Id = pEageText.Egae.Id Then
                                Continue For
                            ElseIf PolylineUtil.IsContains(pEgae.Profile, pEageText.Egae.Profile) Then
                                pEageTextEgaeNum += 1
                            End If
                        Next

                        If pEageTextEgaeNum < 2 Then
                            iIndex += 1
                            Continue While
                        End If


                        pGroup.EageTextsCol.Remove(iIndex)
                        pGroup.DeleteEageContainsId(pEgae.Id, Nothing)




                        ' The loop exits after the first removal, so a group with several such
                        ' enclosing outlines loses only one of them per call.
                        Exit While
                    End While
                    index += 1
                End If

            End While

        End Sub

        ''' <summary>
        ''' This type string decides which symbols GetDbIndependentFoundationSymbolCol loads for
        ''' GetIFSteps.
        ''' </summary>
        Public Overrides Function GetComponentType() As String
            Return STRTYPE_IF
        End Function
    End Class
End Namespace
