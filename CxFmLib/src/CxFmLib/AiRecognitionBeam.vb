' Recognizes beam spans from drawing lines and default beam marks. The first pass collects the
' lines around each support outline, groups them by path and turns each group into spans. It then
' grows outward from every recognized span: it collects lines along the span's direction, builds
' further spans from them and adds those to the same worklist. Every pass shares mBeamSpanArray
' and records consumed or rejected lines through mRecoLineArc.BoxLineArry.AddDel.
' AiRecoBeamEageLine fixes the order: support pass, then cross-pole and edge setup per span, then
' span-to-span growth. Board and BoardDim hold slab data.
Imports BelneVia
Imports DorroVio.BeamInfo
Imports BelneVia.Geometry
Imports MxDrawXLib
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath

Namespace CxFmLib
    Public MustInherit Class AiRecognitionBeam
        Inherits BaseBeam

        ''' <summary>
        ''' Reads the project's ConcentratedMark parameter and parses it into name, width, height
        ''' and span text through the ByRef arguments. It returns False, leaving the arguments
        ''' untouched, when the parameter is empty; otherwise it returns the parser's result.
        ''' </summary>
        Public Function GetDefaultNameSize(ByRef name As String, ByRef w As Integer, ByRef h As Integer, ByRef spanStr As String) As Boolean
            Dim defaultName = m_DbM.ProjectDefaultDb.Parameter(RenraRio.DB.BuildParameter.ConcentratedMark).AsString
            If Not String.IsNullOrEmpty(defaultName) Then
                Return RegexClass.GetBeamConcentratioMark(defaultName, name, w, h, spanStr)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Builds one beam for each grider paragraph that no earlier step has claimed and whose
        ''' real width matches a known dimension width. Every beam gets the NoNameSpan mode and
        ''' shares the same name data, taken from defaultName.
        ''' </summary>
        Protected Sub RecoNoNameBeam(ByRef pBeamArray As BeamArray, ByVal defaultName As String)
            Dim clsGriderInfo As New BeamDim
            ' The mark is parsed once before the loop, so a successful parse gives every beam the
            ' same width, height, span text and name.
            Dim bHasName As Boolean = RegexClass.GetBeamConcentratioMark(defaultName, clsGriderInfo.Name, clsGriderInfo.Width, clsGriderInfo.Height, clsGriderInfo.SpanStr)

            '设置一个默认名称
            For Each pcol As GriderParagraph In mBeamSpanArray.GroupGriderParagraphManager.GetAllGriderParagraph
                '如果这个线段已经被处理则跳过
                If mIdSet.Contains(pcol.Id) Then
                    Continue For
                End If

                '宽度校验
                If Not mDimArray.WidthArray.Contains(pcol.RealWidth, 0, 5) Then
                    Continue For
                End If

                '这种只处理没有名称，只有宽度的集中标准
                '图层也需要效验
                If pcol.Layer IsNot Nothing Then
                    ' A layer that holds less than 10% of the colour-layer share rejects the
                    ' paragraph; a paragraph with no layer skips this check entirely.
                    If pBeamArray.ColorLayer.GetMLayerPercent(pcol.Layer) < 0.1 Then
                        Continue For
                    End If
                End If

                Dim clsBeamDim As New BeamDim
                Dim pBeam As Beam = Beam.NewBeam(clsBeamDim, pcol)
                clsBeamDim.NameMode = ENameMode.NoNameSpan

                If bHasName Then
                    clsBeamDim.Width = clsGriderInfo.Width
                    clsBeamDim.Height = clsGriderInfo.Height
                    clsBeamDim.SpanStr = clsGriderInfo.SpanStr
                    clsBeamDim.Name = clsGriderInfo.Name
                Else
                    ' When the mark can't be parsed, the raw text becomes the name and the
                    ' paragraph's own width is used; Height and SpanStr keep their BeamDim
                    ' defaults.
                    clsBeamDim.Name = defaultName
                    clsBeamDim.Width = pcol.RealWidth
                End If
                pBeamArray.Add(pBeam)
            Next

        End Sub


        ''' <summary>
        ''' AI识别边线
        ''' </summary>
        Protected Sub AiRecoBeamEageLine(ByVal listSuport As IList, Optional scale As Double = 15.0)
            ' Fills mBeamSpanArray from the supports first, because the per-span steps below and
            ' the growth pass both work from those spans.
            GetGroupByListPath(listSuport, scale, mBeamSpanArray)
            ' The count is taken before the loop, so only spans from the support pass get
            ' cross-pole and edge setup here.
            Dim tempSpanCount = mBeamSpanArray.Count
            For i As Integer = 1 To tempSpanCount
                Dim mBeamSpan = mBeamSpanArray.Item(i)

                SetBeamSpanStartCrossPole(mBeamSpan)
                SetBeamSpanEndCrossPole(mBeamSpan)
                RecoOtherBeamEageLine(mBeamSpan)

                mBeamSpan.ToStandard()
            Next

            RecoBeamSpanByBeamSpan(Me.mBeamSpanArray)
        End Sub

        ''' <summary>
        ''' Works as a queue: each span is taken out of pArray, kept if long enough, and used to
        ''' find nearby groups whose new spans are appended to pArray. The outer loop repeats until
        ''' pArray is empty.
        ''' </summary>
        Private Sub RecoBeamSpanByBeamSpan(ByRef pArray As FlloweRecoBeamSpanParam)
            Dim oCol_Old As New Collection

            While pArray.Count <> 0

                Dim i As Integer = 1
                While i <= pArray.Count

                    Dim pMBeamSpan As BeamSpan = pArray.Item(i)
                    ' i is never increased, so every iteration takes the current first item, and
                    ' spans appended during processing are handled after the older ones.
                    pArray.Remove(i)

                    ' The span has already been removed, so one shorter than 5 is dropped for
                    ' good; for example, a length of 4 never returns to pArray.
                    If pMBeamSpan.GetLength < 5 Then Continue While

                    oCol_Old.Add(pMBeamSpan)

                    ' Widens the span's outline by the widest known beam width on both sides, then
                    ' scales it by the expansion distance to get the search region.
                    Dim pPolyline = MxMath.PolylineUtil.ScalePolyline(pMBeamSpan.ToPolyline(mDimArray.WidthArray.Max, mDimArray.WidthArray.Max), mBeamSpanArray.BeamRecoParam.GetSpanByBeam_ExpendDist)

                    Dim listLe = GetLinesByBeam(pPolyline, pMBeamSpan.Angle)
                    If listLe Is Nothing OrElse listLe.Count = 0 Then Continue While

                    Dim listGroupCol = GetGroupByPath(pPolyline, listLe)

                    Dim m2 As Integer = 1
                    While m2 <= listGroupCol.Count
                        Dim tempSingleLinePool As List(Of CxLine) = listGroupCol(m2)

                        '清理非关注图层
                        ReMoveNoContainLayer(tempSingleLinePool, pArray.LayerColor)

                        ' A group that forms a single span joins the queue and leaves the
                        ' collection at the same index; only a failed group advances m2.
                        Dim pMBeamSpan2 = Create1BeamSpanByListLe(tempSingleLinePool, New PathToGroup)
                        If pMBeamSpan2 IsNot Nothing Then
                            pArray.Add(pMBeamSpan2)
                            listGroupCol.Remove(m2)
                        Else
                            m2 += 1
                        End If
                    End While

                    Dim pPathToGroup As New PathToGroup(listGroupCol)
                    GetBeamSpanByBeamGroup(pPathToGroup, pArray)
                End While
            End While

            ' After the queue empties, every kept span gets edge lines if it lacks them, is
            ' standardised and goes back into pArray, so pArray ends up holding only spans of
            ' length 5 or more.
            For Each pNewSpan As BeamSpan In oCol_Old
                If pNewSpan.IsRecoedEndLine = False Then
                    SetBeamSpanStartCrossPole(pNewSpan)
                    SetBeamSpanEndCrossPole(pNewSpan)
                    RecoOtherBeamEageLine(pNewSpan)
                End If
                pNewSpan.ToStandard()
                pArray.AddBeamSpanInBox(pNewSpan)
            Next
        End Sub

        ''' <summary>
        ''' Removes untagged lines whose layer is not in pLayerColor and passes them to AddDel;
        ''' tagged lines are always kept. The index advances only on a kept line, because RemoveAt
        ''' shifts the rest down. For example, [tagged A, off-layer B, C] keeps A, drops B, then
        ''' checks C at index 1.
        ''' </summary>
        Protected Sub ReMoveNoContainLayer(ByRef listLe As List(Of CxLine), pLayerColor As CalLayerColor)
            Dim i As Integer = 0
            Do While i < listLe.Count
                Dim pLine = listLe(i)

                If pLine.IsTageed Then
                    i += 1
                    Continue Do
                ElseIf Not pLayerColor.IsContainsLayer(pLine.Layer) Then
                    listLe.RemoveAt(i)
                    mRecoLineArc.BoxLineArry.AddDel(pLine)
                    Continue Do
                Else
                    i += 1
                End If
            Loop
        End Sub

        ''' <summary>
        ''' For each group it tries close spans first, then the rest of the lines as a single span.
        ''' Empty groups are removed without advancing. Otherwise it splits the group by layer,
        ''' rebuilds it, and tries PCT and pairing before sending the remaining lines to AddDel.
        ''' </summary>
        Private Sub GetBeamSpanByBeamGroup(pPathToGroup As PathToGroup, ByRef pBeamSpanArray As FlloweRecoBeamSpanParam)
            Dim listLeGroupCol = pPathToGroup.GroupCol

            Dim m2 As Integer = 1
            While m2 <= listLeGroupCol.Count
                Dim listGroupLe As List(Of CxLine) = listLeGroupCol(m2)

                '处理附件线段
                CreateMBeamSpanByCloseSpan(listGroupLe, pPathToGroup, pBeamSpanArray)

                If listGroupLe.Count > 0 Then
                    Dim pMBeamSpan = Create1BeamSpanByListLe(listGroupLe, pPathToGroup)
                    If pMBeamSpan IsNot Nothing Then
                        pBeamSpanArray.Add(pMBeamSpan)
                    End If
                End If

                '处理多跨
                If listGroupLe.Count = 0 Then
                    listLeGroupCol.Remove(m2)
                    Continue While
                End If

                Dim ocolLayer = GetGroupByLayer(listGroupLe)
                For Each tempList As List(Of CxLine) In ocolLayer
                    ' A single-line layer subgroup is only put back. An odd-sized subgroup goes to
                    ' close-span recognition and an even-sized one to pairwise recognition, and
                    ' either is then appended back onto the group.
                    If tempList.Count = 1 Then
                        listGroupLe.AddRange(tempList)
                    Else
                        If tempList.Count Mod 2 = 1 Then '奇数
                            CreateMBeamSpanByCloseSpan(tempList, pPathToGroup, pBeamSpanArray)
                        Else
                            CreateMBeamSpanByListLe(tempList, pPathToGroup, pBeamSpanArray)
                        End If
                        listGroupLe.AddRange(tempList)
                    End If
                Next

                If listGroupLe.Count > 2 Then
                    GetBeamSpanByPCT(listGroupLe, pPathToGroup, pBeamSpanArray)
                End If

                CreateMBeamSpanByListLe(listGroupLe, pPathToGroup, pBeamSpanArray)

                mRecoLineArc.BoxLineArry.AddDel(listGroupLe)
                m2 += 1
            End While
        End Sub

        '通过路径识别
        Private Sub GetGroupByListPath(listSupport As IList, scale As Double, ByRef reSpanArray As FlloweRecoBeamSpanParam)
            Dim Index As Integer = 0

            Dim tempOcol As New Collection

            For Each pSupportPole As SupportBase In listSupport
                Dim pPolyline = MxMath.PolylineUtil.ScalePolyline(pSupportPole.EageLine, scale)

                Dim listLe = GetLinesByPole(pPolyline, pSupportPole)
                If listLe Is Nothing OrElse listLe.Count = 0 Then Continue For

                Dim listGroupCol = GetGroupByPath(pPolyline, listLe)

                Dim m2 As Integer = 1
                While m2 <= listGroupCol.Count
                    Dim tempSingleLinePool As List(Of CxLine) = listGroupCol(m2)
                    ' Groups of more than two lines first lose duplicate and contained segments so
                    ' that overlaps don't block single-span recognition.
                    If tempSingleLinePool.Count > 2 Then
                        ExcludeOverlappingSegments(tempSingleLinePool)
                    End If

                    Dim pMBeamSpan = Create1BeamSpanByListLe(tempSingleLinePool, New PathToGroup(pSupportPole))
                    If pMBeamSpan IsNot Nothing Then
                        reSpanArray.Add(pMBeamSpan)
                        listGroupCol.Remove(m2)
                    Else
                        ' A failed group of one or two lines can't produce a span later, so its
                        ' lines are sent to AddDel and the group is dropped; a failed group of
                        ' three stays for the group passes.
                        If tempSingleLinePool.Count = 2 OrElse tempSingleLinePool.Count = 1 Then
                            mRecoLineArc.BoxLineArry.AddDel(tempSingleLinePool)
                            listGroupCol.Remove(m2)
                        Else
                            m2 += 1
                        End If
                    End If
                End While

                If listGroupCol.Count > 0 Then
                    Dim pPathToGroup As New PathToGroup(pSupportPole, listGroupCol)
                    tempOcol.Add(pPathToGroup)
                End If
            Next


            ' The colour pass runs only when width mapping is on and no layer is set; it removes
            ' the groups it resolves, so GetBeamSpanByGroup sees only the leftovers.
            If mBeamDimParam.IsMappingWidth Then
                If reSpanArray.LayerColor.GetLayer Is Nothing Then
                    GetTrueBeamSpanByGroup(tempOcol, reSpanArray)
                End If
            End If

            GetBeamSpanByGroup(tempOcol, reSpanArray)
        End Sub

        '通过分组序列识别
        Private Sub GetBeamSpanByGroup(pGropCol As Collection, ByRef reSpanArray As FlloweRecoBeamSpanParam)
            Dim Index = 1
            While Index <= pGropCol.Count
                Dim pPathToGroup As PathToGroup = pGropCol(Index)
                Dim groupIndex As Integer = 1
                While groupIndex <= pPathToGroup.GroupCol.Count
                    Dim listLe As List(Of CxLine) = pPathToGroup.GroupCol(groupIndex)

                    ' An empty list after filtering is skipped but not removed; it goes away with
                    ' its PathToGroup at the end of the round.
                    ReMoveNoContainLayer(listLe, reSpanArray.LayerColor)
                    If listLe.Count = 0 Then
                        groupIndex += 1
                        Continue While
                    End If

                    Dim pMBeamSpan = Create1BeamSpanByListLe(listLe, pPathToGroup)
                    If pMBeamSpan IsNot Nothing Then
                        reSpanArray.Add(pMBeamSpan)
                        groupIndex += 1
                        Continue While
                    End If

                    Dim ocolLayer = GetGroupByLayer(listLe)
                    For Each tempList As List(Of CxLine) In ocolLayer
                        If tempList.Count = 1 Then
                            listLe.AddRange(tempList)
                        Else
                            If tempList.Count Mod 2 = 1 Then '奇数
                                CreateMBeamSpanByCloseSpan(tempList, pPathToGroup, reSpanArray)
                            Else
                                CreateMBeamSpanByListLe(tempList, pPathToGroup, reSpanArray)
                            End If
                            listLe.AddRange(tempList)
                        End If
                    Next

                    If listLe.Count > 2 Then
                        GetBeamSpanByPCT(listLe, pPathToGroup, reSpanArray)
                    End If

                    ' Unlike GetBeamSpanByBeamGroup, the final pairing step needs at least two
                    ' lines.
                    If listLe.Count >= 2 Then
                        CreateMBeamSpanByListLe(listLe, pPathToGroup, reSpanArray)
                    End If


                    mRecoLineArc.BoxLineArry.AddDel(listLe)
                    pPathToGroup.GroupCol.Remove(groupIndex)
                End While
                pGropCol.Remove(Index)
            End While
        End Sub

        '通过分组颜色识别
        Private Sub GetTrueBeamSpanByGroup(ByRef pGropCol As Collection, ByRef reSpanArray As FlloweRecoBeamSpanParam)
            Dim Index = 1
            While Index <= pGropCol.Count
                Dim pPathToGroup As PathToGroup = pGropCol(Index)
                Dim groupIndex As Integer = 1
                While groupIndex <= pPathToGroup.GroupCol.Count
                    Dim listLe As List(Of CxLine) = pPathToGroup.GroupCol(groupIndex)
                    If listLe.Count = 3 Then
                        Dim groupCol = GetGroupByColor(listLe)
                        If groupCol.Count <> 2 Then
                            Dim listUseLe As New List(Of CxLine)
                            For Each listLine As List(Of CxLine) In groupCol
                                listUseLe.AddRange(listLine)
                            Next
                            CreateMBeamSpanByListLe(listUseLe, pPathToGroup, reSpanArray)
                            pPathToGroup.GroupCol.Remove(groupIndex)
                            mRecoLineArc.BoxLineArry.AddDel(listUseLe)
                        Else
                            ' Despite its name, this flag becomes True when a span was formed.
                            Dim NoCloseSpan = False
                            For Each listLine As List(Of CxLine) In groupCol
                                Dim pMBeamSpan = Create1BeamSpanByListLe(listLine, pPathToGroup)
                                If pMBeamSpan IsNot Nothing Then
                                    reSpanArray.Add(pMBeamSpan)
                                    NoCloseSpan = True
                                End If
                                ' Each colour subgroup's lines are appended back onto the group's
                                ' list, so a group that forms no span stays for the general pass.
                                listLe.AddRange(listLine)
                            Next
                            If NoCloseSpan = False Then
                                groupIndex += 1
                            Else
                                mRecoLineArc.BoxLineArry.AddDel(listLe)
                                pPathToGroup.GroupCol.Remove(groupIndex)
                            End If
                        End If
                    Else
                        groupIndex += 1
                    End If
                End While
                ' A PathToGroup is dropped once its groups are used up; otherwise Index moves on
                ' and the rest are left for GetBeamSpanByGroup.
                If pPathToGroup.GroupCol.Count = 0 Then
                    pGropCol.Remove(Index)
                Else
                    Index += 1
                End If
            End While
        End Sub

        ''' <summary>
        ''' Compares every ordered pair with tolerance 1. A line that matches another in either
        ''' direction is collected as a duplicate, and a line whose two endpoints both lie on
        ''' another line is marked useless. Among the duplicates, each one with a later match is
        ''' removed, so the last copy survives. For example, with A and B identical and C inside A,
        ''' A and C are removed and B stays.
        ''' </summary>
        Private Sub ExcludeOverlappingSegments(listLe As List(Of CxLine))
            Dim listUseless As New List(Of CxLine)
            Dim bHasSame As Boolean = False
            Dim dic As New Dictionary(Of Int32, CxLine)
            For i = 0 To listLe.Count - 1
                Dim index As Integer = 0
                Do While index < listLe.Count
                    If i = index Then
                        index += 1
                        Continue Do
                    End If

                    If GeometryMath.IsSameLine(listLe(index).GetStartPoint, listLe(index).GetEndPoint, listLe(i).GetStartPoint, listLe(i).GetEndPoint, 1) _
                        OrElse GeometryMath.IsSameLine(listLe(index).GetEndPoint, listLe(index).GetStartPoint, listLe(i).GetStartPoint, listLe(i).GetEndPoint, 1) Then

                        bHasSame = True
                        If dic.ContainsKey(index) = False Then
                            dic.Add(index, listLe.Item(index))
                        End If
                        index += 1
                    Else
                        If GeometryMath.IsPointOnLine(listLe(index).GetStartPoint, listLe(i).GetStartPoint, listLe(i).GetEndPoint, False, 1) _
                           AndAlso GeometryMath.IsPointOnLine(listLe(index).GetEndPoint, listLe(i).GetStartPoint, listLe(i).GetEndPoint, False, 1) Then
                            listUseless.Add(listLe(index))
                        End If
                        index += 1
                    End If
                Loop
            Next
            If bHasSame Then
                Dim dicList = dic.Values.ToList
                For i = 0 To dicList.Count - 1
                    For j = i + 1 To dicList.Count - 1
                        Dim px = dicList.Item(i)
                        Dim py = dicList.Item(j)
                        If GeometryMath.IsSameLine(px.GetStartPoint, px.GetEndPoint, py.GetStartPoint, py.GetEndPoint, 1) _
                        OrElse GeometryMath.IsSameLine(px.GetEndPoint, px.GetStartPoint, py.GetStartPoint, py.GetEndPoint, 1) Then
                            listUseless.Add(px)
                            Exit For
                        End If
                    Next
                Next
            End If
            For Each pUsele In listUseless
                listLe.Remove(pUsele)
            Next
        End Sub

        ''' <summary>
        ''' Calls Erased on any beam that has a segment whose start-to-end distance exceeds
        ''' SpanMaxDist. The beam stays in pBeamArray, and checking stops at its first long segment.
        ''' </summary>
        Protected Sub DeleteErrorBeam(pBeamArray As BeamArray)
            For Each pBeam As Beam In pBeamArray
                Dim bHasErase = False
                For i = 0 To pBeam.Count - 1
                    For im = 0 To pBeam.Item(i).Count - 1
                        Dim pGri = pBeam.Item(i).Item(im)
                        Dim dist = pGri.StartPt.DistanceTo(pGri.EndPt)
                        If dist > mBeamSpanArray.BeamRecoParam.SpanMaxDist Then
                            pBeam.Erased()
                            bHasErase = True
                            Exit For
                        End If
                    Next
                    ' The inner Exit For only leaves the segment loop, so this check leaves the
                    ' span loop too.
                    If bHasErase Then Exit For
                Next
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Holds a slab's dimension data, geometry and sedimentation value.
    ''' </summary>
    Public Class Board
        Public Property BoardDim As BoardDim
        Public Property Geometry As CxGeometry
        Public Property Sedimentation As Double
    End Class

    Public Class BoardDim
        Public Property CenterPt As MxDrawPoint
        Private pName As String
        Public Property Name As String
            Get
                Return pName
            End Get
            Set(value As String)
                ' Null or empty values are ignored, so setting "" after "B1" keeps "B1"; other
                ' values are stored after the cleanup replacement.
                If String.IsNullOrEmpty(value) Then Return
                pName = RegexClass.ReplaceRvtUserlessChar(value, "")
            End Set
        End Property

        ''' <summary>
        ''' Assigns through the property, so names given at construction get the same cleanup.
        ''' </summary>
        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public Sub New()
        End Sub
        Public Property ThickName As String
        Public Property Thick As Integer
    End Class
End Namespace
