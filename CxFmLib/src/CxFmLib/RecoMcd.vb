' Recognises opening symbols in a CAD drawing by turning loose lines, arcs, polylines and block
' references into CxMcd objects (CxDoor or CxWindow) and pairing them with text labels parsed into
' McdDim. RecoMcdDim gathers the labels into mDimCol, keyed by type. RecoDoorByTexts and
' RecoWindowByTexts then search the geometry near each label, and RecoMcdByLayer sweeps whole
' layers. ConbinMcdWithDim finally flattens mDimCol and binds each pending shape in mCxMcdArray to
' a compatible label. Every recogniser records the ids it consumes in the shared mIdSet, and the
' queries drop ids already there, so the order of the passes decides which pass claims an entity.
' EntityGroup accumulates entities with their endpoints and bounding box for the clustering and
' matching tests.
Imports BelneVia
Imports BelneVia.Geometry
Imports RenraRio
Imports DorroVio
Imports RaldaZa.MxBase
Imports MxDrawXLib
Namespace CxFmLib
Partial Public MustInherit Class RecoMcd
    Inherits RecoBase
    ''' <summary>
    ''' Left to derived classes; the protected passes in this class are the steps such an override
    ''' can combine.
    ''' </summary>
    Public MustOverride Function RecoAllDoorWindowHole() As Collection
    ''' <summary>
    ''' Holds labels as a Collection of Collections keyed by the type string from mFilterClass until
    ''' ConbinMcdWithDim replaces it with a flat Collection of McdDim; code that reads it by key
    ''' must run before that replacement.
    ''' </summary>
    Protected mDimCol As New Collection
    ''' <summary>
    ''' Looked up by a label's full text in CreateMcdDim; a hit overrides the parsed width and
    ''' height with the XSymbleDoorWindowHole values.
    ''' </summary>
    Protected mXmlMcdCol As New Collection
    ''' <summary>
    ''' Shapes recognised but not yet bound to a label; ConbinMcdWithDim moves matched entries out
    ''' to the result collection and leaves unmatched ones here.
    ''' </summary>
    Protected mCxMcdArray As New CxMcdArray
    ''' <summary>
    ''' Shapes found inside labelled block references, which already carry their McdDim; they are
    ''' kept apart from mCxMcdArray.
    ''' </summary>
    Protected mMcdCol As New Collection
    ''' <summary>
    ''' Its Max and Min set the two length thresholds passed to the window builders in
    ''' GetWindowByEntityGroup.
    ''' </summary>
    Public mWidthSet As New WidthArray
    ''' <summary>
    ''' Returns the DoorWindowHole symbols of the active floor keyed by Name; when two symbols share
    ''' a name the first is kept, and a missing list yields an empty Collection rather than Nothing.
    ''' </summary>
    Protected Function GetDbDoorWindowHoleCol() As Collection
        Dim pList As List(Of RenraRio.XDbSymble.XSymble) = m_DbM.MxDraw.GetXSymbleOfType(RenraRio.XDbSymble.EType.DoorWindowHole, m_UiM.ActivityFloor)
        Dim returnCol As New Collection
        If pList Is Nothing Then Return returnCol
        For Each pSymble As XDbSymble.XSymble In pList
            If Not returnCol.Contains(pSymble.Name) Then
                returnCol.Add(pSymble, pSymble.Name)
            End If
        Next

        Return returnCol
    End Function
    ''' <summary>
    ''' Runs three stages on one layer: two rounds of clustering with forced recognition, a merge of
    ''' nearby leftovers, and a final GetTLM attempt on each merged group. Each round calls
    ''' GetAllDataByLayer afresh. A successful recognition adds its curves to mIdSet and that query
    ''' drops such ids, so the second round regroups only the entities the first round left.
    ''' </summary>
    Protected Sub RecoMcdByLayer(ByVal layerStr As String)
        Dim pGroupCol As Collection = GetAllDataByLayer(layerStr)
        If pGroupCol.Count = 0 Then Exit Sub
        Dim pGroupIndex As Integer
        pGroupIndex = 1
        ' Collection indexes start at 1; on success the group is removed and the index is not
        ' advanced, because Remove shifts the next group into the same slot.
        Do While Not (pGroupIndex > pGroupCol.Count)
            Dim pGroup As EntityGroup = pGroupCol(pGroupIndex)
            Dim reCxMcd As CxMcd = Nothing
            If GetMcdByGroupEntity1(pGroup, True, reCxMcd) Then
                mCxMcdArray.Add(reCxMcd)
                pGroupCol.Remove(pGroupIndex)
            Else
                pGroupIndex += 1
            End If
        Loop
        ' The merge stage below works on the groups that survive this second round, not on those
        ' of the first.
        pGroupCol = GetAllDataByLayer(layerStr)
        If pGroupCol.Count = 0 Then Exit Sub
        pGroupIndex = 1
        Do While Not (pGroupIndex > pGroupCol.Count)
            Dim pGroup As EntityGroup = pGroupCol(pGroupIndex)
            Dim reCxMcd As CxMcd = Nothing
            If GetMcdByGroupEntity1(pGroup, True, reCxMcd) Then
                mCxMcdArray.Add(reCxMcd)
                pGroupCol.Remove(pGroupIndex)
            Else
                pGroupIndex += 1
            End If
        Loop
        ' Merge stage: each group with at least two endpoints absorbs every other group with more
        ' than two endpoints whose box relates to its grown box by containment either way,
        ' intersection, or a shared edge.
        pGroupIndex = 1
        Do While Not (pGroupIndex > pGroupCol.Count)
            Dim index As Integer = 1
            Dim pGroup As EntityGroup = pGroupCol(pGroupIndex)
            If pGroup.mListPs.Count < 2 Then
                pGroupIndex += 1
            Else
                ' The group's bounding box as a polyline, grown by ScalePolyline with 25, so
                ' groups sitting just outside the box can still be merged.
                Dim testBoxExtend As MxDrawPolyline = MxMath.PolylineUtil.ScalePolyline(pGroup.Box.ToPolyline, 25)
                Do While Not (index > pGroupCol.Count)
                    ' A group is never tested against itself.
                    If pGroupIndex = index Then
                        index += 1
                        Continue Do
                    End If
                    Dim testGroup As EntityGroup = pGroupCol(index)
                    ' Groups with two or fewer endpoints, such as a lone line, are never absorbed,
                    ' though a group with exactly two can still absorb others.
                    If testGroup.mListPs.Count <= 2 Then
                        index += 1
                        Continue Do
                    End If
                    Dim testBox As MxDrawPolyline = testGroup.Box.ToPolyline
                    ' The Then branch is empty: when none of the four relations holds, the
                    ' candidate is skipped; any one of them sends control to the merge in Else.
                    If Not MxMath.PolylineUtil.IsContains(testBoxExtend, testBox) AndAlso
                        Not MxMath.PolylineUtil.IsContains(testBox, testBoxExtend) AndAlso
                        Not MxMath.GeometryMath.IsEntityInserct(testBoxExtend, testBox, MCAD_McExtendOption.mcExtendBoth, Nothing) AndAlso
                        Not MxMath.PolylineUtil.ExitsCoverEage(testBoxExtend, testBox) Then
                    Else
                        For Each pEntity As MxDrawEntity In testGroup.GetEntitys
                            pGroup.Add(pEntity)
                        Next
                        ' The box is regrown after each merge, so later candidates are tested
                        ' against the enlarged group; candidates before index were tested against
                        ' the box as it was then.
                        testBoxExtend = MxMath.PolylineUtil.ScalePolyline(pGroup.Box.ToPolyline, 25)
                        pGroupCol.Remove(index)
                        ' Removing an earlier entry shifts the current group down one slot, and
                        ' the decrement keeps pGroupIndex on it. index stays unchanged because the
                        ' next candidate now occupies that slot.
                        If pGroupIndex > index Then
                            pGroupIndex -= 1
                        End If
                        Continue Do
                    End If
                    index += 1
                Loop
                pGroupIndex += 1
            End If
        Loop
        ' Whatever remains after merging gets only the GetTLM test, not door or window
        ' recognition.
        For Each pGroup As EntityGroup In pGroupCol
            Dim reCxMcd As CxMcd = Nothing
            If GetTLM(pGroup, reCxMcd) Then
                mCxMcdArray.Add(reCxMcd)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Chooses a recogniser by content. If the group has any arc, only the door builders are tried,
    ''' precise first and then fuzzy, and a failure returns False without trying window or GetTLM.
    ''' Arc-free groups try a window, precise only when isFuzzy is False, and then GetTLM. On
    ''' success reCxMcd holds the result and its curves are already in mIdSet.
    ''' </summary>
    Public Function GetMcdByGroupEntity1(ByRef pGroup As EntityGroup, Optional ByVal isForceReco As Boolean = False, Optional ByRef reCxMcd As CxMcd = Nothing, Optional ByVal isFuzzy As Boolean = True) As Boolean
        Dim pArcList As New List(Of BelneVia.Geometry.CxArc)
        Dim pLineList As New List(Of BelneVia.Geometry.CxLine)
        Dim mcdList As New List(Of CxMcd)
        CxMcdCreate.GetLineAndArc(pGroup.GetEntitys, pArcList, pLineList)
        If pArcList.Count > 0 Then
            If GetDoorByGroupEntity(pGroup, True, reCxMcd) Then
                Return True
            End If
            If GetDoorByGroupEntity(pGroup, False, reCxMcd) Then
                Return True
            End If
            Return False
        End If
        If GetWindowByEntityGroup(pGroup, Not isFuzzy, reCxMcd) Then
            Return True
        End If
        If GetTLM(pGroup, reCxMcd) Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Breadth-first clustering from pEg. Any group in listEnt that touches a group already reached
    ''' is queued and removed from listEnt; touching means the two intersect or some pair of their
    ''' endpoints is closer than minLen. The entities of all reached groups, pEg included, are
    ''' copied into a new EntityGroup, so the caller's listEnt shrinks as a side effect. Example
    ''' with minLen 80: a line ending 50 from another group's endpoint joins; one ending 90 away
    ''' joins only through some other link.
    ''' </summary>
    Public Function GetIntersectEntity(ByVal pEg As EntityGroup, ByRef listEnt As List(Of EntityGroup), ByVal minLen As Double) As EntityGroup
        Dim pEgList As New List(Of EntityGroup)
        pEgList.Add(pEg)
        Dim reEntityGroup As New EntityGroup
        Do While pEgList.Count > 0
            Dim testEntityGroup As EntityGroup = pEgList.Item(0)
            Dim entIndex As Integer = 0
            Dim tempEntityGroup As EntityGroup = Nothing
            Dim tempMinLen As Double = Nothing
            Do While entIndex < listEnt.Count
                tempEntityGroup = listEnt.Item(entIndex)

                ' Intersection is tested first; the endpoint distance is computed only when the
                ' groups do not cross.
                If testEntityGroup.IsInsertEntityGroup(tempEntityGroup) Then
                    pEgList.Add(tempEntityGroup)
                    listEnt.RemoveAt(entIndex)
                Else
                    tempMinLen = testEntityGroup.GetMinLenPsToPs(tempEntityGroup)
                    If tempMinLen < minLen Then
                        pEgList.Add(tempEntityGroup)
                        ' No increment after RemoveAt, because the next candidate moves into
                        ' entIndex.
                        listEnt.RemoveAt(entIndex)
                    Else
                        entIndex += 1

                    End If
                End If
            Loop

            ' Each reached group's entities are appended through Add, which also rebuilds the
            ' endpoint list and box of the result.
            For lineIndex As Integer = 0 To testEntityGroup.Count() - 1
                reEntityGroup.Add(testEntityGroup.Item(lineIndex))
            Next
            pEgList.RemoveAt(0)
        Loop

        Return reEntityGroup
    End Function
    ''' <summary>
    ''' Collects candidate entities on the layer inside the mMinPt to mMaxPt window and clusters
    ''' them into EntityGroups. Returns an empty Collection for a Nothing layer, for any layer
    ''' string containing CXDOORTEXT, or when the query finds nothing. Block references are offered
    ''' to GetMcdByGroupEntity1 straight away; those recognised go to mCxMcdArray and skip
    ''' clustering, and the rest are clustered like plain curves.
    ''' </summary>
    Private Function GetAllDataByLayer(ByVal layerStr As String) As Collection
        Dim returnCol As New Collection
        If layerStr Is Nothing Then Return returnCol
        If layerStr.Contains("CXDOORTEXT") Then Return returnCol

        Dim typeStr As String = "LINE,ARC,LWPOLYLINE,BLOCKREFERENCE"

        Dim pEntityList As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfRect(mMinPt, mMaxPt, layerStr, typeStr, True, False)
        If pEntityList Is Nothing Then Return returnCol

        Dim pEntityIndex As Integer = 0
        Dim pLayer As New Collection


        Do While pEntityIndex < pEntityList.Count
            Dim pEntity As MxDrawEntity = pEntityList.Item(pEntityIndex)
            ' Claimed entities are removed from the list; the index stays put because the next
            ' entity shifts into it.
            If mIdSet.Contains(pEntity.ObjectID) Then
                pEntityList.RemoveAt(pEntityIndex)
                Continue Do
            End If
            Dim pGroup As New EntityGroup(pEntity)
            If TypeOf pEntity Is MxDrawBlockReference Then 'Block
                Dim reCxMcd As CxMcd = Nothing
                If GetMcdByGroupEntity1(pGroup, False, reCxMcd) Then
                    mCxMcdArray.Add(reCxMcd)
                    pEntityIndex += 1
                    Continue Do
                End If
            End If

            ' Groups are bucketed per layer name, so the clustering below never joins entities
            ' from different layers.
            If pLayer.Contains(pEntity.Layer) Then
                Dim tempList As List(Of EntityGroup) = pLayer.Item(pEntity.Layer)
                tempList.Add(pGroup)
            Else
                Dim tempList As New List(Of EntityGroup)
                tempList.Add(pGroup)
                pLayer.Add(tempList, pEntity.Layer)
            End If
            pEntityIndex += 1
        Loop
        Dim geoGroupCol As New Collection
        ' listIndex stays 0: each pass removes the seed at 0 and GetIntersectEntity removes
        ' everything it pulls in, so the loop ends when the bucket is empty.
        For Each listGroup As List(Of EntityGroup) In pLayer
            Dim listIndex As Integer = 0
            Do While listIndex < listGroup.Count
                Dim testEg As EntityGroup = listGroup.Item(listIndex)
                listGroup.RemoveAt(listIndex)
                ' 80 is the endpoint gap below which two groups count as connected.
                Dim eg As EntityGroup = GetIntersectEntity(testEg, listGroup, 80)
                ' Clusters with fewer than two endpoints are dropped; the seed is already removed,
                ' so the loop still advances.
                If eg.mListPs.Count < 2 Then
                    Continue Do
                End If
                geoGroupCol.Add(eg)
            Loop
        Next
        Return geoGroupCol


    End Function
    ''' <summary>
    ''' Flattens the keyed label collections into one Collection of McdDim, then binds labels to
    ''' shapes in two greedy passes. First each shape takes the nearest parallel label whose centre
    ''' lies over its start line; then each remaining label takes the nearest parallel shape by
    ''' start-line endpoint. Bound shapes go to reMcdCol, and both sides leave their pools; unbound
    ''' ones stay in mCxMcdArray and mDimCol. Afterwards mDimCol has no type keys, so
    ''' RecoDoorByTexts and RecoWindowByTexts exit at once.
    ''' </summary>
    Protected Sub ConbinMcdWithDim(ByRef reMcdCol As Collection)
        Dim temColCol As New Collection
        For Each temCol As Collection In mDimCol
            For Each dim1 As McdDim In temCol
                temColCol.Add(dim1)
            Next
        Next
        mDimCol = temColCol
        GetTextParallDimByMcdArray(reMcdCol)
        GetCloseDimByMcdArray(reMcdCol)
    End Sub
    ''' <summary>
    ''' For each pending shape, picks a label whose direction matches the start line within 5, same
    ''' or reversed, and whose centre projects onto the start-line segment. Among those it takes the
    ''' one with the smallest perpendicular distance below the Mcd_Dim_StartLine_MaxDis parameter,
    ''' which is reread for every shape and also serves as the starting minimum. Example with a
    ''' limit of 600: labels at 200 and 450 both qualify and the one at 200 wins; one at 700 never
    ''' does.
    ''' </summary>
    Private Sub GetTextParallDimByMcdArray(ByRef reMcdCol As Collection)
        Dim index As Integer = 0
        Do While index < mCxMcdArray.Count
            Dim mcd As CxMcd = mCxMcdArray.Item(index)
            Dim minLen As Double = m_DbM.ProjectDefaultDb.Parameter(RenraRio.DB.BuildParameter.Mcd_Dim_StartLine_MaxDis).AsDouble
            Dim minIndex As Integer = -1
            ' mDimCol is a Collection here, so indexes run from 1; minIndex stays -1 when no label
            ' qualifies.
            For i As Integer = 1 To mDimCol.Count
                Dim curDim As McdDim = mDimCol(i)
                Dim MidPt As MxDrawPoint = curDim.GetCenterPt
                If Not MxMath.GeometryMath.IsSameOrInverseAngle(curDim.GetAngle, mcd.StartLine.Angle, 5) Then
                    Continue For
                End If
                If Not MxMath.GeometryMath.IsPointProjectOnSegment(MidPt, mcd.StartLine.StartPt, mcd.StartLine.EndPt) Then
                    Continue For
                End If
                Dim line1Len As Double = MxMath.GeometryMath.GetPointToLineDistance(MidPt, mcd.StartLine.StartPt, mcd.StartLine.EndPt, False)
                If minLen > line1Len Then
                    minLen = line1Len
                    minIndex = i
                End If
            Next
            ' Unmatched shapes are skipped. Matched ones are removed below, so index is not
            ' advanced and the next shape takes its slot.
            If minIndex = -1 Then
                index += 1
                Continue Do
            End If
            Dim tempDim As McdDim = mDimCol(minIndex)
            mcd.McdDim = tempDim
            reMcdCol.Add(mcd)
            ' Removing the label keeps it from being assigned to a second shape, so shapes earlier
            ' in the array get first choice.
            mDimCol.Remove(minIndex)
            mCxMcdArray.Remove(index)
        Loop

    End Sub
    ''' <summary>
    ''' Second pass, from the label side, for labels left over by GetTextParallDimByMcdArray; here
    ''' the centre need not lie over the start line. A label takes the parallel shape (within 5)
    ''' whose nearer start-line endpoint is closest to the label centre, below the same distance
    ''' parameter. Example with a limit of 600: endpoints at 300 and 900 give 300, which qualifies.
    ''' </summary>
    Private Sub GetCloseDimByMcdArray(ByRef reMcdCol As Collection)

        Dim index As Integer = 1
        Do While Not (index > mDimCol.Count)
            Dim testDim As McdDim = mDimCol(index)
            Dim angle As Double = testDim.GetAngle
            Dim centerpt As MxDrawPoint = testDim.GetCenterPt
            Dim minLen As Double = m_DbM.ProjectDefaultDb.Parameter(RenraRio.DB.BuildParameter.Mcd_Dim_StartLine_MaxDis).AsDouble
            Dim tempIndex As Integer = -1
            For tempMcdIndex As Integer = 0 To mCxMcdArray.Count - 1
                Dim tempMcd As CxMcd = mCxMcdArray.Item(tempMcdIndex)
                ' Shapes without a start line cannot be compared and are passed over.
                If tempMcd.StartLine Is Nothing Then Continue For
                If Not MxMath.GeometryMath.IsSameOrInverseAngle(angle, tempMcd.StartLine.Angle, 5) Then Continue For
                Dim tempLen As Double = Math.Min(MxMath.GeometryMath.CalcDistance(centerpt, tempMcd.StartLine.StartPt, False),
                    MxMath.GeometryMath.CalcDistance(centerpt, tempMcd.StartLine.EndPt, False))
                If minLen > tempLen Then
                    minLen = tempLen
                    tempIndex = tempMcdIndex
                End If
            Next

            If tempIndex = -1 Then
                index += 1
                Continue Do
            Else
                Dim tempMcd As CxMcd = mCxMcdArray.Item(tempIndex)
                tempMcd.McdDim = testDim
                reMcdCol.Add(tempMcd)
                ' On a match both the label and the shape are removed, so index is not advanced;
                ' unmatched labels stay in mDimCol.
                mDimCol.Remove(index)
                mCxMcdArray.Remove(tempIndex)
            End If

        Loop
    End Sub
    ''' <summary>
    ''' Looks for shapes near each TEXT_DOOR label. It first queries a band along the label's
    ''' vertical filter line of length 1500, and if that finds nothing, a band along the parallel
    ''' filter line with the LINE type. Non-arc entities are tried alone as a precise door, and
    ''' failures are pooled in geoGpTextCol. Arcs are grown into connected chains first and tried
    ''' the same way. Every pooled group then gets one fuzzy attempt, so precise matches from all
    ''' labels claim their entities before any fuzzy match.
    ''' </summary>
    Protected Sub RecoDoorByTexts(Optional ByRef layerStr As String = "")
        ' Exits when no TEXT_DOOR label was gathered, which includes any call after
        ' ConbinMcdWithDim has flattened mDimCol.
        If Not mDimCol.Contains(McdDim.TEXT_DOOR) Then Exit Sub

        Dim doorDimCol As Collection = mDimCol.Item(McdDim.TEXT_DOOR)
        Dim pLayer As String = "CXDOORTEXT"
        Dim index As Integer = 1
        Dim geoGpTextCol As New Collection
        Dim arcGpTextCol As New Collection
        ' Ids of entities already handled for any label, so an entity found near two labels is
        ' processed once.
        Dim testCirleGroupCol As New List(Of Long)
        Dim addGroupCol As New List(Of Long)
        Do While Not (index > doorDimCol.Count)
            Dim tempDim As McdDim = doorDimCol.Item(index)
            Dim verLine As MxDrawLine = tempDim.GetVerticalTextFilterLine(1500)
            ' The band is built with 5 percent of the label's Width, so a width of 900 gives 45.
            Dim filterPs As MxDrawPoints = MxMath.GeometryMath.GetLineBoundPoints(verLine.StartPoint, verLine.EndPoint, tempDim.Width * 0.05)
            Dim pEntityCol As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPs(filterPs, layerStr, pLayer, True, False)
            If pEntityCol Is Nothing OrElse pEntityCol.Count = 0 Then
                verLine = tempDim.GetParallelTextFilterLine(1500)
                filterPs = MxMath.GeometryMath.GetLineBoundPoints(verLine.StartPoint, verLine.EndPoint, tempDim.Width * 0.05)
                pEntityCol = MxGraphic.GraphicFilter.GetEntityOfPs(filterPs, layerStr, "LINE", True, False)
                ' Only a Nothing result skips the label; an empty list just leaves the loop below
                ' with nothing to do.
                If pEntityCol Is Nothing Then
                    index += 1
                    Continue Do
                End If
            End If
            For Each pEntity As MxDrawEntity In pEntityCol
                If mIdSet.Contains(pEntity.ObjectID) Then Continue For
                If testCirleGroupCol.Contains(pEntity.ObjectID) Then Continue For
                testCirleGroupCol.Add(pEntity.ObjectID)
                ' Arcs are held back until every label is scanned; they are later expanded into
                ' connected chains by GetIntersectionByArc before being tried.
                If TypeOf pEntity Is MxDrawArc Then
                    arcGpTextCol.Add(pEntity)
                Else
                    Dim group As New EntityGroup(pEntity)
                    Dim geoMcd As CxMcd = Nothing
                    If GetDoorByGroupEntity(group, True, geoMcd) Then
                        mCxMcdArray.Add(geoMcd)
                    Else
                        ' After a failure, a group that shares any entity id with a pooled group
                        ' is merged into it, adding only entities not already present; otherwise
                        ' it is pooled as a new group.
                        Dim isFind As Boolean = False
                        Dim tempIdCol As New List(Of Long)
                        For Each ent As MxDrawEntity In group.GetEntitys
                            tempIdCol.Add(ent.ObjectID)
                        Next
                        For Each tempG As EntityGroup In geoGpTextCol
                            If isFind Then Exit For
                            For Each tempEnt As MxDrawEntity In tempG.GetEntitys
                                If tempIdCol.Contains(tempEnt.ObjectID) Then
                                    Dim tempIdCol1 As New List(Of Long)
                                    For Each ent As MxDrawEntity In tempG.GetEntitys
                                        tempIdCol1.Add(ent.ObjectID)
                                    Next
                                    For Each tempEnt1 As MxDrawEntity In group.GetEntitys
                                        If tempIdCol1.Contains(tempEnt1.ObjectID) Then Continue For
                                        tempG.Add(tempEnt1)
                                    Next
                                    isFind = True
                                    Exit For
                                End If
                            Next

                        Next
                        If Not isFind Then
                            geoGpTextCol.Add(group)
                        End If
                    End If
                End If
            Next
            index += 1
        Loop
        For Each arc1 As MxDrawArc In arcGpTextCol
            Dim geoGroup As EntityGroup = GetIntersectionByArc(arc1)
            ' An arc with nothing connected at its ends is not tried.
            If geoGroup.Count = 1 Then
                Continue For
            End If
            Dim arcGeoMcd As CxMcd = Nothing
            If GetDoorByGroupEntity(geoGroup, True, arcGeoMcd) Then
                mCxMcdArray.Add(arcGeoMcd)
            Else
                Dim isFind As Boolean = False
                Dim tempIdCol As New List(Of Long)
                For Each ent As MxDrawEntity In geoGroup.GetEntitys
                    tempIdCol.Add(ent.ObjectID)
                Next
                For Each tempG As EntityGroup In geoGpTextCol
                    If isFind Then Exit For
                    For Each tempEnt As MxDrawEntity In tempG.GetEntitys
                        If tempIdCol.Contains(tempEnt.ObjectID) Then
                            Dim tempIdCol1 As New List(Of Long)
                            For Each ent As MxDrawEntity In tempG.GetEntitys
                                tempIdCol1.Add(ent.ObjectID)
                            Next
                            For Each tempEnt1 As MxDrawEntity In geoGroup.GetEntitys
                                If tempIdCol1.Contains(tempEnt1.ObjectID) Then Continue For
                                tempG.Add(tempEnt1)
                            Next
                            isFind = True
                            Exit For
                        End If
                    Next

                Next
                If Not isFind Then
                    geoGpTextCol.Add(geoGroup)
                End If
            End If
        Next
        ' Fuzzy attempt for every pooled group, made after all precise attempts from every label
        ' have run.
        For Each geoGroup As EntityGroup In geoGpTextCol
            Dim geoMcd As CxMcd = Nothing
            If GetDoorByGroupEntity(geoGroup, False, geoMcd) Then
                mCxMcdArray.Add(geoMcd)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Grows a connected chain from the arc. Every line, arc or polyline on the arc's layer found
    ''' within 10 of a pending endpoint is added, and its own two endpoints are queued in turn.
    ''' idList keeps each entity from being added twice, which also bounds the walk.
    ''' </summary>
    Private Function GetIntersectionByArc(ByVal arcEnt As MxDrawArc) As EntityGroup
        Dim typeStr As String = "LINE,ARC,LWPOLYLINE"
        Dim psCol As New List(Of MxDrawPoint)
        psCol.Add(arcEnt.GetStartPoint)
        psCol.Add(arcEnt.GetEndPoint)
        Dim eg As New EntityGroup(arcEnt)
        Dim idList As New List(Of Long)
        idList.Add(arcEnt.ObjectID)
        Do While psCol.Count > 0
            Dim tempPs As MxDrawPoint = psCol.Item(0)
            psCol.RemoveAt(0)
            Dim pEntityList As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPoint(tempPs, 10, arcEnt.Layer, typeStr, False)
            If pEntityList Is Nothing Then Continue Do
            ' Each hit is read as MxDrawCurve for its start and end points; the type filter limits
            ' hits to curve kinds.
            For Each pEntity As MxDrawCurve In pEntityList
                If idList.Contains(pEntity.ObjectID) Then
                    Continue For
                Else
                    idList.Add(pEntity.ObjectID)
                    psCol.Add(pEntity.GetStartPoint)
                    psCol.Add(pEntity.GetEndPoint)
                    eg.Add(pEntity)
                End If
            Next
        Loop

        Return eg
    End Function
    ''' <summary>
    ''' Sends a single block reference to the block builder and anything else to the curve builder.
    ''' On success every curve reference of the door goes into mIdSet, so later queries skip those
    ''' entities; on failure mIdSet and reDoor are untouched.
    ''' </summary>
    Private Function GetDoorByGroupEntity(ByVal pEntityGroup As EntityGroup, ByVal isPrecision As Boolean, Optional ByRef reDoor As CxMcd = Nothing) As Boolean
        Dim pDoor As CxDoor = Nothing
        If pEntityGroup.IsOneBlock Then
            pDoor = GetDoorByBlockGroupEntity(pEntityGroup, isPrecision)
        Else
            pDoor = GetDoorByCurveGroupEntity(pEntityGroup, isPrecision)
        End If
        If pDoor Is Nothing Then Return False
        For Each tempCurve As CxCurve In pDoor.ListCurve
            mIdSet.Add(tempCurve.Reference)
        Next
        reDoor = pDoor
        Return True
    End Function
    ''' <summary>
    ''' Same contract as GetDoorByGroupEntity, but the result comes from GetTLMByBlockGroupEntity,
    ''' which accepts only arc-free line groups; the result is still a CxDoor.
    ''' </summary>
    Private Function GetTLM(ByVal pEntityGroup As EntityGroup, Optional ByRef reDoor As CxMcd = Nothing) As Boolean
        Dim pDoor As CxDoor = Nothing
        pDoor = GetTLMByBlockGroupEntity(pEntityGroup)
        If pDoor Is Nothing Then Return False
        For Each tempCurve As CxCurve In pDoor.ListCurve
            mIdSet.Add(tempCurve.Reference)
        Next
        reDoor = pDoor
        Return True
    End Function
    ''' <summary>
    ''' Needs at least one arc and one line. Every arc whose GetArcAngle lies from 30 up to but not
    ''' including 95 is tried with all the lines. The curves of every door produced are merged into
    ''' one CxDoor, whose start line comes from the first door that had one. Example: arcs of 90 and
    ''' 95 give one attempt, for the 90 arc. Returns Nothing when no arc produced curves.
    ''' </summary>
    Private Function GetDoorByCurveGroupEntity(ByVal pEntityGroup As EntityGroup, ByVal isPrecision As Boolean) As CxDoor
        Dim pArcList As New List(Of BelneVia.Geometry.CxArc)
        Dim pLineList As New List(Of BelneVia.Geometry.CxLine)
        CxMcdCreate.GetLineAndArc(pEntityGroup.GetEntitys, pArcList, pLineList)
        If pArcList.Count = 0 OrElse pLineList.Count = 0 Then
            Return Nothing
        End If
        Dim returnDoor As New CxDoor

        If isPrecision Then
            For Each tempArc As CxArc In pArcList
                Dim arcAngle As Double = tempArc.GetArcAngle
                If arcAngle < 30 OrElse arcAngle >= 95 Then Continue For
                Dim tempDoor As CxDoor = CxMcdCreate.CreatePrecisionCxDoor(tempArc, pLineList)
                If tempDoor Is Nothing Then Continue For
                If returnDoor.StartLine Is Nothing AndAlso Not tempDoor.StartLine Is Nothing Then
                    returnDoor.StartLine = tempDoor.StartLine
                End If
                returnDoor.AddCurve(tempDoor.ListCurve)
            Next
        Else
            For Each tempArc As CxArc In pArcList
                Dim arcAngle As Double = tempArc.GetArcAngle
                If arcAngle < 30 OrElse arcAngle >= 95 Then Continue For
                Dim tempDoor As CxDoor = CxMcdCreate.CreateFuzzyCxDoor(tempArc, pLineList)
                If tempDoor Is Nothing Then Continue For
                If returnDoor.StartLine Is Nothing AndAlso Not tempDoor.StartLine Is Nothing Then
                    returnDoor.StartLine = tempDoor.StartLine
                End If
                returnDoor.AddCurve(tempDoor.ListCurve)
            Next
        End If
        If returnDoor.ListCurve.Count = 0 Then
            Return Nothing
        End If
        Return returnDoor
    End Function
    ''' <summary>
    ''' Stops at the first arc in the 30 to 95 range that yields a door, then adds every line and
    ''' the other arcs of the group to that door, so the whole block belongs to one result. The
    ''' winning arc is removed from pArcList first, so it is not passed to AddCurve again.
    ''' </summary>
    Private Function GetDoorByBlockGroupEntity(ByVal pEntityGroup As EntityGroup, ByVal isPrecision As Boolean) As CxDoor
        Dim pArcList As New List(Of BelneVia.Geometry.CxArc)
        Dim pLineList As New List(Of BelneVia.Geometry.CxLine)
        CxMcdCreate.GetLineAndArc(pEntityGroup.GetEntitys, pArcList, pLineList)
        If pArcList.Count = 0 OrElse pLineList.Count = 0 Then Return Nothing
        Dim pDoor As CxDoor = Nothing
        If isPrecision Then
            Dim index As Integer = 0
            Do While index < pArcList.Count
                Dim tempArc As CxArc = pArcList.Item(index)
                Dim arcAngle As Double = tempArc.GetArcAngle
                If arcAngle < 30 OrElse arcAngle >= 95 Then
                    index += 1
                    Continue Do
                End If
                pDoor = CxMcdCreate.CreatePrecisionCxDoor(tempArc, pLineList)
                If pDoor Is Nothing Then
                    index += 1
                    Continue Do
                Else
                    pArcList.RemoveAt(index)
                    Exit Do
                End If
            Loop
        Else
            Dim index As Integer = 0
            Do While index < pArcList.Count
                Dim tempArc As CxArc = pArcList.Item(index)
                Dim arcAngle As Double = tempArc.GetArcAngle
                If arcAngle < 30 OrElse arcAngle >= 95 Then
                    index += 1
                    Continue Do
                End If
                pDoor = CxMcdCreate.CreateFuzzyCxDoor(tempArc, pLineList)
                If pDoor Is Nothing Then
                    index += 1
                    Continue Do
                Else
                    pArcList.RemoveAt(index)
                    Exit Do
                End If
            Loop
        End If
        If pDoor Is Nothing Then Return Nothing
        pDoor.AddCurve(pLineList)
        pDoor.AddCurve(pArcList)

        Return pDoor
    End Function
    ''' <summary>
    ''' Recognises an arc-free line group by its corner pattern. It needs 6 or 8 lines that each
    ''' meet another line end to end at an angle that is neither parallel nor perpendicular. The two
    ''' longest of those fix a centre point, and the nearest remaining line not perpendicular to
    ''' them becomes the base line. The base is then stretched to span every line parallel to it,
    ''' and all lines of the group become the door's curves.
    ''' </summary>
    Private Function GetTLMByBlockGroupEntity(ByVal pEntityGroup As EntityGroup) As CxDoor
        Dim pArcList As New List(Of BelneVia.Geometry.CxArc)
        Dim pLineList As New List(Of BelneVia.Geometry.CxLine)
        CxMcdCreate.GetLineAndArc(pEntityGroup.GetEntitys, pArcList, pLineList)
        If pArcList.Count > 0 Then Return Nothing
        If pLineList.Count = 0 Then Return Nothing
        Dim arrowList As List(Of CxLine) = GetArrowList(pLineList)
        If arrowList.Count <> 6 AndAlso arrowList.Count <> 8 Then Return Nothing
        Dim leFirst As CxLine = Nothing
        Dim leSecond As CxLine = Nothing
        GetArrowLine(arrowList, leFirst, leSecond)
        Dim pline1 As MxDrawPoint = New MxDrawPointClass()
        Dim pline2 As MxDrawPoint = New MxDrawPointClass()
        ' With GetFar False these are the facing ends of the two longest lines, and centerPt is
        ' their midpoint.
        GetNoOrderLinePt(leFirst, leSecond, pline1, pline2, False)
        Dim centerPt As MxDrawPoint = MxMath.GeometryMath.GetCenterPoint(pline1, pline2)
        Dim StartLine As CxLine = Nothing
        Dim StartLine2 As CxLine = Nothing
        GetStartLine1(arrowList, pLineList, centerPt, leFirst, leSecond, StartLine)
        Dim returnDoor As New CxDoor
        If StartLine Is Nothing Then Return Nothing
        Dim pPsList As New List(Of MxDrawPoint)
        pPsList.Add(StartLine.StartPt)
        pPsList.Add(StartLine.EndPt)
        For Each pLine As CxLine In pLineList

            If pLine Is StartLine Then Continue For
            If MxMath.GeometryMath.IsParallel(StartLine.StartPt, StartLine.EndPt, pLine.StartPt, pLine.EndPt, 0.001, False) Then
                pPsList.Add(pLine.StartPt)
                pPsList.Add(pLine.EndPt)
            End If
        Next
        ' The two endpoints farthest apart among the base line and its parallels are dropped
        ' perpendicularly onto the base line, and the new start line runs between those feet.
        ' Example: a base from (0,0) to (100,0) and a parallel from (-20,10) to (130,10) give a
        ' start line from (-20,0) to (130,0).
        Dim maxPss As MxDrawPoints = MxMath.GeometryMath.GetMaxLenTwoPoint(pPsList.ToArray)
        Dim ptStart As MxDrawPoint = MxMath.GeometryMath.GetPedalPoint(maxPss.Item(0), StartLine.StartPt, StartLine.EndPt)
        Dim ptEnd As MxDrawPoint = MxMath.GeometryMath.GetPedalPoint(maxPss.Item(1), StartLine.StartPt, StartLine.EndPt)
        returnDoor.StartLine = BelneVia.Geometry.CxLine.CreateSC(ptStart, ptEnd)
        returnDoor.ListCurve.AddRange(pLineList)
        Return returnDoor
    End Function
    ''' <summary>
    ''' Keeps each line that shares an endpoint, within 1, with another line of the list to which it
    ''' is neither perpendicular (tolerance 1) nor parallel (tolerance 0.001); both lines of such a
    ''' pair are kept once each. Every ordered pair is examined, so the cost grows with the square
    ''' of the list size. Example: a V of two lines meeting at 45 is kept; an L at 90 or a collinear
    ''' pair is not.
    ''' </summary>
    Private Function GetArrowList(ByVal listLine As List(Of CxLine)) As List(Of CxLine)
        Dim reArrow As New List(Of CxLine)
        For ind As Integer = 0 To listLine.Count - 1
            Dim lineTest As CxLine = listLine.Item(ind)
            Dim ind2 As Integer = 0
            Do While ind2 < listLine.Count
                If ind2 = ind Then
                    ind2 += 1
                    Continue Do
                End If
                Dim lineTest2 As CxLine = listLine.Item(ind2)
                If MxMath.GeometryMath.IsTwoAngleVerticle(MxMath.GeometryMath.GetLineAngle(lineTest.StartPt, lineTest.EndPt), MxMath.GeometryMath.GetLineAngle(lineTest2.StartPt, lineTest2.EndPt), 1) Then
                    ind2 += 1
                    Continue Do
                ElseIf MxMath.GeometryMath.IsParallel(lineTest.StartPt, lineTest.EndPt, lineTest2.StartPt, lineTest2.EndPt, 0.001, False) Then
                    ind2 += 1
                    Continue Do
                ElseIf MxMath.GeometryMath.IsSamePoint(lineTest.StartPt, lineTest2.StartPt, 1) OrElse
                    MxMath.GeometryMath.IsSamePoint(lineTest.EndPt, lineTest2.StartPt, 1) OrElse
                    MxMath.GeometryMath.IsSamePoint(lineTest.EndPt, lineTest2.EndPt, 1) OrElse
                    MxMath.GeometryMath.IsSamePoint(lineTest.StartPt, lineTest2.EndPt, 1) Then
                    If Not reArrow.Contains(lineTest) Then
                        reArrow.Add(lineTest)
                    End If
                    If Not reArrow.Contains(lineTest2) Then
                        reArrow.Add(lineTest2)
                    End If
                End If
                ind2 += 1
            Loop

        Next
        Return reArrow
    End Function
    ''' <summary>
    ''' Single pass that keeps the longest line in leFirst and the runner-up in leSecond; a new
    ''' longest demotes the previous one to second. With a single line leSecond keeps whatever it
    ''' held on entry.
    ''' </summary>
    Private Sub GetArrowLine(ByVal listArrow As List(Of CxLine), ByRef leFirst As CxLine, ByRef leSecond As CxLine)
        Dim maxDis1 As Double = Double.MinValue
        Dim maxDis2 As Double = Double.MinValue
        For Each tempLine As CxLine In listArrow
            If tempLine.Distance > maxDis1 Then
                leSecond = leFirst
                maxDis2 = maxDis1

                leFirst = tempLine
                maxDis1 = tempLine.Distance
            Else
                If tempLine.Distance > maxDis2 Then
                    leSecond = tempLine
                    maxDis2 = tempLine.Distance
                End If
            End If

        Next
    End Sub
    Private Function GetCenterPt(ByRef leFirst As CxLine, ByRef leSecond As CxLine) As MxDrawPoint
        Dim pline1 As MxDrawPoint = New MxDrawPointClass()
        Dim pline2 As MxDrawPoint = New MxDrawPointClass()
        GetNoOrderLinePt(leFirst, leSecond, pline1, pline2, False)
        Return MxMath.GeometryMath.GetCenterPoint(pline1, pline2)
    End Function
    ''' <summary>
    ''' Picks one endpoint of each line relative to the other line's start point. With GetFar True,
    ''' pt1 is the end of leSecond farther from leFirst.StartPt and pt2 the end of leFirst farther
    ''' from leSecond.StartPt; with False both are the nearer ends, and ties go to the Else choice.
    ''' Example with False: leFirst (0,0)-(100,0) and leSecond (0,10)-(100,10) give pt1 (0,10) and
    ''' pt2 (0,0).
    ''' </summary>
    Private Sub GetNoOrderLinePt(ByVal leFirst As CxLine, ByVal leSecond As CxLine, ByRef pt1 As MxDrawPoint, ByRef pt2 As MxDrawPoint, Optional ByVal GetFar As Boolean = True)
        If GetFar Then
            If MxMath.GeometryMath.CalcDistance(leFirst.StartPt, leSecond.EndPt, False) > MxMath.GeometryMath.CalcDistance(leFirst.StartPt, leSecond.StartPt, False) Then
                pt1 = leSecond.EndPt
            Else
                pt1 = leSecond.StartPt
            End If

            If MxMath.GeometryMath.CalcDistance(leSecond.StartPt, leFirst.EndPt, False) > MxMath.GeometryMath.CalcDistance(leSecond.StartPt, leFirst.StartPt, False) Then
                pt2 = leFirst.EndPt
            Else
                pt2 = leFirst.StartPt
            End If

        Else
            If MxMath.GeometryMath.CalcDistance(leFirst.StartPt, leSecond.EndPt, False) > MxMath.GeometryMath.CalcDistance(leFirst.StartPt, leSecond.StartPt, False) Then
                pt1 = leSecond.StartPt
            Else
                pt1 = leSecond.EndPt
            End If
            If MxMath.GeometryMath.CalcDistance(leSecond.StartPt, leFirst.EndPt, False) > MxMath.GeometryMath.CalcDistance(leSecond.StartPt, leFirst.StartPt, False) Then
                pt2 = leFirst.StartPt
            Else
                pt2 = leFirst.EndPt
            End If
        End If

    End Sub
    Private Sub GetStartLine(ByVal listArrow As List(Of CxLine), ByVal listLine As List(Of CxLine), ByVal CenterPt As MxDrawPoint, ByVal leFirst As CxLine, ByVal leSecond As CxLine, ByRef StartLine1 As CxLine, ByRef StartLine2 As CxLine)
        Dim minLine1Len As Double = Double.MaxValue
        Dim minLine2Len As Double = Double.MaxValue
        For Each Line1 As CxLine In listLine
            If MxMath.GeometryMath.IsTwoAngleVerticle(Line1.Angle, leFirst.Angle, 0.5) OrElse MxMath.GeometryMath.IsTwoAngleVerticle(Line1.Angle, leSecond.Angle, 0.5) Then
                Continue For
            End If
            If listArrow.Contains(Line1) Then Continue For
            Dim line1Len As Double = MxMath.GeometryMath.GetPointToLineDistance(CenterPt, Line1.StartPt, Line1.EndPt, False)
            If line1Len < minLine1Len Then
                StartLine2 = StartLine1
                minLine2Len = minLine1Len

                StartLine1 = Line1
                minLine1Len = line1Len
            ElseIf line1Len < minLine2Len Then
                StartLine2 = Line1
                minLine2Len = line1Len
            End If
        Next

    End Sub
    ''' <summary>
    ''' Chooses the line with the smallest GetPointToLineDistance to CenterPt, skipping arrow lines
    ''' and lines perpendicular within 0.5 to either of the two longest arrow lines. StartLine1 is
    ''' left untouched when no line qualifies, and the caller then returns Nothing.
    ''' </summary>
    Private Sub GetStartLine1(ByVal listArrow As List(Of CxLine), ByVal listLine As List(Of CxLine), ByVal CenterPt As MxDrawPoint, ByVal leFirst As CxLine, ByVal leSecond As CxLine, ByRef StartLine1 As CxLine)
        Dim minLine1Len As Double = Double.MaxValue
        For Each Line1 As CxLine In listLine
            If MxMath.GeometryMath.IsTwoAngleVerticle(Line1.Angle, leFirst.Angle, 0.5) OrElse MxMath.GeometryMath.IsTwoAngleVerticle(Line1.Angle, leSecond.Angle, 0.5) Then
                Continue For
            End If
            If listArrow.Contains(Line1) Then Continue For
            Dim line1Len As Double = MxMath.GeometryMath.GetPointToLineDistance(CenterPt, Line1.StartPt, Line1.EndPt, False)
            If line1Len < minLine1Len Then
                StartLine1 = Line1
                minLine1Len = line1Len
            End If
        Next

    End Sub
    ''' <summary>
    ''' Window counterpart of RecoDoorByTexts for TEXT_WINDOW labels, using filter lines of length
    ''' 1000 and bands built with 10. Entities found near a label are split by layer. Each layer
    ''' group that passes IsPossibleMcd gets a precise window attempt, and failures are pooled. A
    ''' pooled group gets a fuzzy attempt only when its layer is in LayerColor, which RecoMcdDim
    ''' fills for each labelled block it recognises.
    ''' </summary>
    Protected Sub RecoWindowByTexts(Optional ByRef layer As String = "")
        If Not mDimCol.Contains(McdDim.TEXT_WINDOW) Then Exit Sub
        Dim windowDimCol As Collection = mDimCol.Item(McdDim.TEXT_WINDOW)
        Dim index As Integer = 1
        Dim geoTextCol As New Collection
        Dim windowTextIdList As New List(Of Long)
        Do While Not (index > windowDimCol.Count)
            Dim tempDim As McdDim = windowDimCol.Item(index)
            Dim verLine As MxDrawLine = tempDim.GetVerticalTextFilterLine(1000)
            Dim filterPs As MxDrawPoints = MxMath.GeometryMath.GetLineBoundPoints(verLine.StartPoint, verLine.EndPoint, 10)
            Dim pEntityCol As List(Of MxDrawEntity) = GetEntityByPs(filterPs, True, layer)
            ' GetEntityByPs returns Nothing rather than an empty list, so this covers both no hits
            ' and hits that were all already claimed.
            If pEntityCol Is Nothing Then
                verLine = tempDim.GetParallelTextFilterLine(1000)
                filterPs = MxMath.GeometryMath.GetLineBoundPoints(verLine.StartPoint, verLine.EndPoint, 10)
                pEntityCol = GetEntityByPs(filterPs, True, layer)
            End If
            If pEntityCol Is Nothing Then
                index += 1
                Continue Do
            End If
            Dim entityGpCol As Collection = GetGroupEntityByLayer(pEntityCol)
            For Each pEntiyList As List(Of MxDrawEntity) In entityGpCol
                Dim group As New EntityGroup()
                For Each pEntity As MxDrawEntity In pEntiyList
                    group.Add(pEntity)
                Next
                If Not group.IsPossibleMcd() Then Continue For
                Dim geoMcd As CxMcd = Nothing
                If GetWindowByEntityGroup(group, True, geoMcd) Then
                    mCxMcdArray.Add(geoMcd)
                Else
                    ' A failed group is pooled only if at least one of its entities has not yet
                    ' been pooled for an earlier label; its ids are then recorded.
                    If IsIdContains(windowTextIdList, pEntiyList) Then
                        geoTextCol.Add(group)
                        For Each pEntity As MxDrawEntity In pEntiyList
                            windowTextIdList.Add(pEntity.ObjectID)
                        Next
                    End If
                End If
            Next

            index += 1
        Loop
        For Each geoGroup As EntityGroup In geoTextCol
            If Not mCxMcdArray.LayerColor.IsContainsLayer(geoGroup.Layer) Then Continue For
            Dim geoMcd As CxMcd = Nothing
            If GetWindowByEntityGroup(geoGroup, False, geoMcd) Then
                mCxMcdArray.Add(geoMcd)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns True as soon as one entity's id is missing from curvesIdCol, and False when every id
    ''' is present or the list is empty.
    ''' </summary>
    Private Function IsIdContains(ByVal curvesIdCol As List(Of Long), ByVal list As List(Of MxDrawEntity)) As Boolean
        For Each entity As MxDrawEntity In list
            If Not curvesIdCol.Contains(entity.ObjectID) Then Return True
        Next

        Return False
    End Function
    ''' <summary>
    ''' Builds a window from the group's lines; arcs are not passed to the builders. The two
    ''' thresholds come from mWidthSet: a Max of 240 and a Min of 100 give (240+1)/2 = 120.5 and
    ''' (100-1)/3 = 33. For a single block, all its lines and arcs are added after
    ''' GetWindowRedefineData, so the whole block is claimed; loose curves contribute only what the
    ''' builder kept. Every curve of the result goes into mIdSet.
    ''' </summary>
    Private Function GetWindowByEntityGroup(ByVal pEntityGroup As EntityGroup, ByVal isPresient As Boolean, Optional ByRef reWindow As CxMcd = Nothing) As Boolean
        Dim pArcList As New List(Of BelneVia.Geometry.CxArc)
        Dim pLineList As New List(Of BelneVia.Geometry.CxLine)
        CxMcdCreate.GetLineAndArc(pEntityGroup.GetEntitys, pArcList, pLineList)
        If pLineList.Count = 0 Then
            Return False
        End If

        Dim pWindow As CxWindow = Nothing
        If pEntityGroup.IsOneBlock Then
            If isPresient Then
                pWindow = CxMcdCreate.CreatePrecisionCxWindow(pLineList, (mWidthSet.Max + 1) / 2, (mWidthSet.Min - 1) / 3)
            Else
                pWindow = CxMcdCreate.CreateFuzzyCxWindow(pLineList, (mWidthSet.Max + 1) / 2, (mWidthSet.Min - 1) / 3)
            End If
            If pWindow Is Nothing Then
                Return False
            End If
            pWindow.GetWindowRedefineData()
            pWindow.AddCurve(pLineList)
            pWindow.AddCurve(pArcList)
        Else
            If isPresient Then
                pWindow = CxMcdCreate.CreatePrecisionCxWindow(pLineList, (mWidthSet.Max + 1) / 2, (mWidthSet.Min - 1) / 3)
            Else
                pWindow = CxMcdCreate.CreateFuzzyCxWindow(pLineList, (mWidthSet.Max + 1) / 2, (mWidthSet.Min - 1) / 3)
            End If
            If pWindow Is Nothing Then
                Return False
            End If
            pWindow.GetWindowRedefineData()
        End If
        For index1 As Integer = 0 To pWindow.ListCurve.Count - 1
            mIdSet.Add(pWindow.ListCurve.Item(index1).Reference)
        Next
        reWindow = pWindow
        Return True
    End Function
    ''' <summary>
    ''' Gathers labels from a given entity list. A text becomes an McdDim when mFilterClass yields a
    ''' type for it, it is longer than one character, it has no D, FiltTextAboutChinese with 3 does
    ''' not flag it, and mSameTextEntityCalss accepts it. Labels are grouped in mDimCol by that
    ''' type. A block reference takes the first qualifying visible attribute as its label and is
    ''' itself recognised with GetMcdByGroupEntity1; a labelled block goes to mMcdCol, not
    ''' mCxMcdArray.
    ''' </summary>
    Protected Sub RecoMcdDim(ByVal list As List(Of MxDrawEntity))
        If list Is Nothing Then Return
        For Each pEntity As MxDrawEntity In list
            If TypeOf pEntity Is MxDrawText Then
                Dim pText As MxDrawText = pEntity
                Dim str As String = Nothing
                If Not mFilterClass.Contains(pText.TextString, str) Then Continue For
                If pText.TextString.Length = 1 Then Continue For
                ' The pattern is the literal letter D, so any text containing an uppercase D
                ' anywhere is skipped.
                If System.Text.RegularExpressions.Regex.IsMatch(pText.TextString, "D") Then Continue For
                If MxDbOperation.FiltTextAboutChinese(pText.TextString, 3) Then Continue For
                ' CreateMcdDim runs before AddText in this branch and after it in the attribute
                ' branch below; once called, its stitching records the ids of the pieces in mIdSet
                ' either way.
                Dim pText1 As McdDim = CreateMcdDim(pText, str)
                If pText1 Is Nothing Then Continue For
                If Not mSameTextEntityCalss.AddText(pText) Then Continue For
                ' Labels are kept per type, and a new type key gets a fresh inner Collection.
                If mDimCol.Contains(str) Then
                    Dim tempCol As Collection = mDimCol.Item(str)
                    tempCol.Add(pText1)
                Else
                    Dim tempCol As New Collection
                    tempCol.Add(pText1)
                    mDimCol.Add(tempCol, str)
                End If

            ElseIf TypeOf pEntity Is MxDrawBlockReference Then
                Dim pBlock As MxDrawBlockReference = pEntity
                Dim pText As McdDim = Nothing
                For index As Integer = 0 To pBlock.AttributeCount - 1
                    Dim pAttText As MxDrawAttribute = pBlock.AttributeItem(index)
                    If pAttText.IsInvisible Then Continue For
                    Dim str As String = Nothing
                    If Not mFilterClass.Contains(pAttText.TextString, str) Then Continue For
                    If pAttText.TextString.Length = 1 Then Continue For
                    If System.Text.RegularExpressions.Regex.IsMatch(pAttText.TextString, "D") Then Continue For
                    If MxDbOperation.FiltTextAboutChinese(pAttText.TextString, 3) Then Continue For
                    If Not mSameTextEntityCalss.AddText(pAttText) Then Continue For
                    pText = CreateMcdDim(pAttText, str)
                    If pText Is Nothing Then Continue For
                    ' Only the first attribute that yields a label is used; later attributes are
                    ' not examined.
                    Exit For
                Next
                If pText Is Nothing Then Continue For
                Dim group As EntityGroup = New EntityGroup(pEntity)
                Dim geoMcd As CxMcd = Nothing
                If Not GetMcdByGroupEntity1(group, True, geoMcd) Then
                    Continue For
                End If
                ' A recognised block with no curves is not kept, and its id is not recorded.
                If geoMcd.ListCurve.Count = 0 Then Continue For
                geoMcd.McdDim = pText
                mMcdCol.Add(geoMcd)
                ' Registering the block's layer lets RecoWindowByTexts accept fuzzy windows on
                ' this layer.
                mCxMcdArray.LayerColor.AddLayer(pBlock.Layer)
                mIdSet.Add(pEntity.ObjectID)
                Continue For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Applies the same label rules as the list overload, but takes its entities from a query over
    ''' mMinPt to mMaxPt. It also skips ids already in mIdSet and entities that XComponentParam
    ''' marks obsolete.
    ''' </summary>
    Protected Sub RecoMcdDim(Optional ByVal layerStr As String = "")
        Dim textLayer As String = "McdText,CXDOORTEXT"
        Dim pList As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfRect(mMinPt, mMaxPt, layerStr, textLayer, True, False)
        If pList Is Nothing Then Return
        For Each pEntity As MxDrawEntity In pList
            If mIdSet.Contains(pEntity.ObjectID) Then Continue For
            If TypeOf pEntity Is MxDrawText Then
                If XComponentParam.IsObsoleteEntity(pEntity) Then Continue For
                Dim pText As MxDrawText = pEntity
                Dim str As String = Nothing
                If Not mFilterClass.Contains(pText.TextString, str) Then Continue For
                If pText.TextString.Length = 1 Then Continue For
                If System.Text.RegularExpressions.Regex.IsMatch(pText.TextString, "D") Then Continue For
                If MxDbOperation.FiltTextAboutChinese(pText.TextString, 3) Then Continue For
                Dim pText1 As McdDim = CreateMcdDim(pText, str)
                If pText1 Is Nothing Then Continue For
                If Not mSameTextEntityCalss.AddText(pText) Then Continue For
                If mDimCol.Contains(str) Then
                    Dim tempCol As Collection = mDimCol.Item(str)
                    tempCol.Add(pText1)
                Else
                    Dim tempCol As New Collection
                    tempCol.Add(pText1)
                    mDimCol.Add(tempCol, str)
                End If

            ElseIf TypeOf pEntity Is MxDrawBlockReference Then
                Dim pBlock As MxDrawBlockReference = pEntity
                Dim pText As McdDim = Nothing
                For index As Integer = 0 To pBlock.AttributeCount - 1
                    Dim pAttText As MxDrawAttribute = pBlock.AttributeItem(index)
                    If pAttText.IsInvisible Then Continue For
                    Dim str As String = Nothing
                    If Not mFilterClass.Contains(pAttText.TextString, str) Then Continue For
                    If pAttText.TextString.Length = 1 Then Continue For
                    If System.Text.RegularExpressions.Regex.IsMatch(pAttText.TextString, "D") Then Continue For
                    If MxDbOperation.FiltTextAboutChinese(pAttText.TextString, 3) Then Continue For
                    If Not mSameTextEntityCalss.AddText(pAttText) Then Continue For
                    pText = CreateMcdDim(pAttText, str)
                    If pText Is Nothing Then Continue For
                    Exit For
                Next
                If pText Is Nothing Then Continue For
                Dim group As EntityGroup = New EntityGroup(pEntity)
                Dim geoMcd As CxMcd = Nothing
                If Not GetMcdByGroupEntity1(group, True, geoMcd) Then
                    Continue For
                End If
                If geoMcd.ListCurve.Count = 0 Then Continue For
                geoMcd.McdDim = pText
                mMcdCol.Add(geoMcd)
                mCxMcdArray.LayerColor.AddLayer(pBlock.Layer)
                mIdSet.Add(pEntity.ObjectID)
                Continue For
            End If

        Next
    End Sub
    ''' <summary>
    ''' Stitches a label split over several text entities of the same layer and colour. From the
    ''' start text it walks one way through firstPts, appending each piece, and then the other way
    ''' through endPts, prepending. Each walk stops at a piece that is itself a label by
    ''' mFilterClass, a duplicate, or one flagged by the FiltTextAboutChinese or D checks. Every
    ''' piece visited, except a new label, goes into mIdSet. Example: start 09, with 21 found
    ''' through firstPts and M through endPts, reads M0921.
    ''' </summary>
    Private Sub GetOtherPartText(ByVal pText As MxDrawText, ByRef mcdDim As McdDim)
        mIdSet.Add(pText.ObjectID)
        Dim textStr As String = pText.TextString
        Dim firstPts As MxDrawPoints = New MxDrawPointsClass
        Dim endPts As MxDrawPoints = New MxDrawPointsClass
        ' 150 sizes the first regions; later steps use 100 (GetTextFiltEndPs shows the resulting
        ' sizes).
        GetTextFiltEndPs(pText, firstPts, endPts, 150)
        Dim listText As New List(Of MxDrawText)
        Dim idList As New List(Of Long)
        idList.Add(pText.ObjectID)
        listText.Add(pText)
        ' Only the start text and the pieces found in the forward walk are tagged as Part.
        GraphicFilterTagged.SetTagged(pText, McdDim.TEXT_DOOR, ETaggedType.Part)

        Dim otherPartText As MxDrawText = GetOtherPartFilterText(firstPts, pText.Layer, pText.colorIndex)
        Do While Not (otherPartText Is Nothing)
            GraphicFilterTagged.SetTagged(otherPartText, McdDim.TEXT_DOOR, ETaggedType.Part)
            Dim typeStr As String = Nothing
            If mFilterClass.Contains(otherPartText.TextString, typeStr) Then Exit Do
            If Not mSameTextEntityCalss.AddText(otherPartText) Then
                mIdSet.Add(otherPartText.ObjectID)
                Exit Do
            End If
            If MxDbOperation.FiltTextAboutChinese(otherPartText.TextString, 3) OrElse
                System.Text.RegularExpressions.Regex.IsMatch(otherPartText.TextString, "D") Then
                mIdSet.Add(otherPartText.ObjectID)
                Exit Do
            End If

            mIdSet.Add(otherPartText.ObjectID)
            textStr &= otherPartText.TextString
            listText.Add(otherPartText)
            idList.Add(otherPartText.ObjectID)
            ' The next search region is rebuilt from the newly added piece, so the walk advances
            ' one piece at a time.
            firstPts.RemoveAll()
            GetTextFiltEndPs(otherPartText, firstPts, Nothing, 100)
            otherPartText = GetOtherPartFilterText(firstPts, pText.Layer, pText.colorIndex)
        Loop
        Dim otherPartText1 As MxDrawText = GetOtherPartFilterText(endPts, pText.Layer, pText.colorIndex)
        Do While Not (otherPartText1 Is Nothing)
            Dim typeStr As String = Nothing
            If mFilterClass.Contains(otherPartText1.TextString, typeStr) Then Exit Do
            If Not mSameTextEntityCalss.AddText(otherPartText1) Then
                mIdSet.Add(otherPartText1.ObjectID)
                Exit Do
            End If
            If MxDbOperation.FiltTextAboutChinese(otherPartText1.TextString, 3) OrElse
                System.Text.RegularExpressions.Regex.IsMatch(otherPartText1.TextString, "D") Then
                mIdSet.Add(otherPartText1.ObjectID)
                Exit Do
            End If

            mIdSet.Add(otherPartText1.ObjectID)
            textStr = otherPartText1.TextString & textStr
            listText.Insert(0, otherPartText1)
            idList.Add(otherPartText1.ObjectID)
            endPts.RemoveAll()
            GetTextFiltEndPs(otherPartText1, Nothing, endPts, 100)
            otherPartText1 = GetOtherPartFilterText(endPts, pText.Layer, pText.colorIndex)
        Loop


        ' listText is in reading order because backward pieces are inserted at the front; idList
        ' keeps discovery order instead.
        mcdDim.ListText = listText
        mcdDim.TextIds = idList
        mcdDim.Text = textStr.Trim

    End Sub
    ''' <summary>
    ''' Returns the first TEXT entity in the region on the given layer that is unclaimed and has
    ''' exactly the given colour index, or Nothing.
    ''' </summary>
    Private Function GetOtherPartFilterText(ByVal filterPs As MxDrawPoints, ByVal layerStr As String, ByVal mcad_ As MCAD_COLOR) As MxDrawText
        Dim textEntityList As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPs(filterPs, layerStr, "TEXT", True, False)
        If textEntityList Is Nothing Then Return Nothing
        Dim Index As Integer = 0
        Do While Index < textEntityList.Count
            Dim textEntity As MxDrawEntity = textEntityList.Item(Index)
            If mIdSet.Contains(textEntity.ObjectID) Then
                textEntityList.RemoveAt(Index)
            ElseIf mcad_ <> textEntity.colorIndex Then
                textEntityList.RemoveAt(Index)
            Else
                Index += 1
            End If
        Loop
        If textEntityList.Count = 0 Then Return Nothing
        Return textEntityList.Item(0)
    End Function
    ''' <summary>
    ''' Builds two search regions at opposite ends of the text from its four bound points. The
    ''' corners are reordered by whether the rotation matches the direction from bound point 0 to 1
    ''' within 1, so both cases use the same edge pairs. filtExtend is expendTextLen/2 - 100: 150
    ''' gives -25, so edges are extended by -23 and the band is built with 175; 100 gives -50, -48
    ''' and 150. Either ByRef argument may be passed Nothing, since both are assigned.
    ''' </summary>
    Private Sub GetTextFiltEndPs(ByVal pText As MxDrawText, ByRef firstPs As MxDrawPoints, ByRef secondPs As MxDrawPoints, ByVal expendTextLen As Double)
        Dim textPts As MxDrawPoint() = MxGraphic.GraphicParameter.GetTextBoundPts(pText)
        Dim textRoAngle As Double = MxMath.GeometryMath.RadianToAngle(pText.Rotation)
        Dim textLineAngle As Double = MxMath.GeometryMath.GetLineAngle(textPts(0), textPts(1))
        Dim pPoints(textPts.Length - 1) As MxDrawPoint

        If MxMath.GeometryMath.IsSameOrInverseAngle(textRoAngle, textLineAngle, 1) Then
            pPoints(0) = textPts(1)
            pPoints(1) = textPts(2)
            pPoints(2) = textPts(3)
            pPoints(3) = textPts(0)
        Else
            pPoints(0) = textPts(3)
            pPoints(1) = textPts(2)
            pPoints(2) = textPts(1)
            pPoints(3) = textPts(0)
        End If
        Dim filtExtend As Double = (expendTextLen) / 2 - 100
        Dim extendPtl1 As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(pPoints(3), pPoints(0), filtExtend + 2)
        Dim extendPtl2 As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(pPoints(2), pPoints(1), filtExtend + 2)
        firstPs = MxMath.GeometryMath.GetLineBoundPoints(extendPtl1, extendPtl2, filtExtend + 200)
        extendPtl1 = MxMath.GeometryMath.GetExtendPoint(pPoints(0), pPoints(3), filtExtend + 2)
        extendPtl2 = MxMath.GeometryMath.GetExtendPoint(pPoints(1), pPoints(2), filtExtend + 2)

        secondPs = MxMath.GeometryMath.GetLineBoundPoints(extendPtl1, extendPtl2, filtExtend + 200)
    End Sub
    ''' <summary>
    ''' Creates a label of the given type from the stitched text and then fills its size, which
    ''' ComponentStrUtil.GetMcdSize parses from the text. If parsing fails, windows default to 800
    ''' by 1000 and doors to 900 by 2100, with IsDefault set; other types keep whatever GetMcdSize
    ''' left. A matching entry in mXmlMcdCol for the full text overrides the size and clears
    ''' IsDefault, even when parsing succeeded.
    ''' </summary>
    Private Function CreateMcdDim(ByVal pText As MxDrawText, ByVal type As String) As McdDim
        Dim reMcdDim As McdDim = New McdDim
        reMcdDim.Type = type
        GetOtherPartText(pText, reMcdDim)
        reMcdDim.EntityText = pText.Clone
        reMcdDim.Id = pText.ObjectID
        If ComponentStrUtil.GetMcdSize(reMcdDim.Text, reMcdDim) = False Then
            If reMcdDim.Type = McdDim.TEXT_WINDOW Then
                reMcdDim.Width = 800
                reMcdDim.Height = 1000
                reMcdDim.IsDefault = True
            ElseIf reMcdDim.Type = McdDim.TEXT_DOOR Then
                reMcdDim.Width = 900
                reMcdDim.Height = 2100
                reMcdDim.IsDefault = True
            End If
        End If
        Dim mcTextStr1 As String = reMcdDim.Text
        If mXmlMcdCol.Contains(mcTextStr1) Then
            Dim mcDwhModel As XDbSymble.XSymbleDoorWindowHole = mXmlMcdCol.Item(mcTextStr1)
            reMcdDim.Width = mcDwhModel.Width
            reMcdDim.Height = mcDwhModel.Height
            reMcdDim.IsDefault = False
        End If
        Return reMcdDim
    End Function
    Private Function RecoMcdText(ByVal name As String, ByRef pDim As McdDim) As Boolean
        Dim nameRegx As New System.Text.RegularExpressions.Regex("(\d)+")
        If Not nameRegx.IsMatch(name) Then Return False
        Dim psText As String = nameRegx.Matches(name).Item(nameRegx.Matches(name).Count - 1).Value
        If psText.Length < 4 Then Return False
        Dim widthstr As String = psText(0) & psText(1) & "0"
        Dim width As Integer = CInt(widthstr)
        Dim heightStr As String = psText.Substring(2) & "0"
        Dim height As Integer = CInt(heightStr)
        Dim endStr As String = name.Replace(psText, "").Trim

        pDim.Width = width
        pDim.Height = height
        pDim.Text = name
        Return True
    End Function
    ''' <summary>
    ''' Replaces mIdSet, which every pass reads to skip claimed entities and writes on success.
    ''' </summary>
    Public Sub SetIdSet(ByRef idSet As CXObjIdSet)
        mIdSet = idSet
    End Sub
    ''' <summary>
    ''' Returns Nothing, not an empty list, when the query fails or every hit is already in mIdSet.
    ''' </summary>
    Private Function GetEntityByPs(ByVal ps As MxDrawPoints, Optional ByVal isCross As Boolean = True, Optional ByVal entityLayer As String = "") As List(Of MxDrawEntity)
        Dim filterType As String = "LINE,ARC,LWPOLYLINE,BLOCKREFERENCE"
        Dim filterReult As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPs(ps, entityLayer, filterType, isCross, False)
        If filterReult Is Nothing Then Return Nothing
        Dim index As Integer = 0
        Do While index < filterReult.Count
            Dim entity As MxDrawEntity = filterReult.Item(index)
            If mIdSet.Contains(entity.ObjectID) Then
                filterReult.RemoveAt(index)
            Else
                index += 1
            End If
        Loop

        If filterReult.Count = 0 Then Return Nothing
        Return filterReult
    End Function
    ''' <summary>
    ''' Buckets entities into lists keyed by layer name, in first-seen order; a Nothing input gives
    ''' Nothing.
    ''' </summary>
    Private Function GetGroupEntityByLayer(ByVal listObj As List(Of MxDrawEntity)) As Collection
        If listObj Is Nothing Then Return Nothing
        Dim reCol As New Collection
        For Each entity As MxDrawEntity In listObj
            If reCol.Contains(entity.Layer) Then
                Dim tempList As List(Of MxDrawEntity) = reCol.Item(entity.Layer)
                tempList.Add(entity)

            Else
                Dim tempList As New List(Of MxDrawEntity)
                tempList.Add(entity)
                reCol.Add(tempList, entity.Layer)
            End If
        Next
        Return reCol
    End Function
    Public Overrides Function GetComponentType() As String
        Return "DOOR"
    End Function
    ''' <summary>
    ''' Accumulates entities along with two derived views used by the clustering tests: mListPs, the
    ''' endpoints gathered by GetPsByBlock, and Box, the running bounding box. Both views only grow;
    ''' Remove drops an entity from mList but leaves its points and box extent in place.
    ''' </summary>
    Public Class EntityGroup
        Implements BelneVia.Box.IADUS(Of MxDrawEntity)
        Private mList As New List(Of MxDrawEntity)
        Public Property mListPs As New List(Of MxDrawPoint)
        Public Property Box As New BelneVia.Box.CxBox
        Private isContainsArc As Boolean
        ''' <summary>
        ''' Layer of the first stored entity, so the group must hold at least one entity.
        ''' </summary>
        Public ReadOnly Property Layer As String
            Get
                Return mList.Item(0).Layer
            End Get
        End Property
        Public Sub New(ByVal pEntity As MxDrawEntity)
            Add(pEntity)
        End Sub
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Judges by endpoint count: more than 5 points, or more than 3 when an arc was seen.
        ''' Example: two lines and an arc give 6 points and pass; one line and one arc give 4 and
        ''' pass only because of the arc; two lines alone give 4 and fail.
        ''' </summary>
        Public Function IsPossibleMcd() As Boolean
            If mListPs.Count > 5 Then
                Return True
            ElseIf isContainsArc AndAlso mListPs.Count > 3 Then
                Return True
            End If
            Return False
        End Function
        Public ReadOnly Property Count As Integer Implements BelneVia.Box.IADUS(Of MxDrawEntity).Count
            Get
                Return mList.Count
            End Get
        End Property

        ''' <summary>
        ''' Endpoints are collected before the bounding-box check, so they are recorded even when
        ''' the entity is not stored. When GetBoundingBox2 returns Nothing, a block reference is
        ''' exploded and its combined extent used; any other entity is left out of mList.
        ''' </summary>
        Public Sub Add(ByVal arg As MxDrawEntity) Implements BelneVia.Box.IADUS(Of MxDrawEntity).Add
            Dim pPs As MxDrawPoints = Nothing
            Call GetPsByBlock(arg, mListPs)
            pPs = arg.GetBoundingBox2
            If pPs Is Nothing Then
                If TypeOf (arg) Is MxDrawBlockReference Then
                    Dim listEntity As List(Of MxDrawEntity) = MxGraphic.GraphicParameter.ExplodeEntity(m_DbM.CptCadObj, arg, False)
                    If listEntity Is Nothing Then Exit Sub
                    Dim maxPs As MxDrawPoints = FMMath.GetMaxBoundingBox(listEntity)
                    FMMath.GetMaxBoundingBox(Me.Box.mMinPt, Me.Box.mMaxPt, maxPs.Item(0))
                    FMMath.GetMaxBoundingBox(Me.Box.mMinPt, Me.Box.mMaxPt, maxPs.Item(1))
                    Me.mList.Add(arg)
                End If
            Else
                FMMath.GetMaxBoundingBox(Me.Box.mMinPt, Me.Box.mMaxPt, pPs.Item(0))
                FMMath.GetMaxBoundingBox(Me.Box.mMinPt, Me.Box.mMaxPt, pPs.Item(1))
                Me.mList.Add(arg)
            End If

        End Sub
        ''' <summary>
        ''' A box-overlap test comes first; only overlapping groups get the pairwise IntersectWith
        ''' check without extension, which stops at the first crossing found.
        ''' </summary>
        Public Function IsInsertEntityGroup(ByVal pEntityGroup As EntityGroup) As Boolean
            If pEntityGroup.Box.InsertctBox(Me.Box) = False Then Return False
            For Each entity1 As MxDrawEntity In Me.mList
                For Each entity2 As MxDrawEntity In pEntityGroup.mList
                    Dim intersectPs As MxDrawPoints = entity1.IntersectWith(entity2, MCAD_McExtendOption.mcExtendNone)
                    If intersectPs.Count <> 0 Then Return True
                Next
            Next
            Return False
        End Function
        ''' <summary>
        ''' Smallest distance over all endpoint pairs of the two groups; Double.MaxValue when either
        ''' group has no points, which never falls under a clustering limit.
        ''' </summary>
        Public Function GetMinLenPsToPs(ByVal pEntityGroup As EntityGroup) As Double
            Dim minLen As Double = Double.MaxValue
            For Each pt1 As MxDrawPoint In Me.mListPs
                For Each pt2 As MxDrawPoint In pEntityGroup.mListPs
                    Dim angle As Double = pt1.DistanceTo(pt2)
                    If minLen > angle Then
                        minLen = angle
                    End If
                Next
            Next

            Return minLen
        End Function
        Public Sub Remove(ByVal index As Integer) Implements BelneVia.Box.IADUS(Of MxDrawEntity).Remove
            mList.RemoveAt(index)
        End Sub

        Public Function Item(ByVal index As Integer) As MxDrawEntity Implements BelneVia.Box.IADUS(Of MxDrawEntity).Item
            Return mList.Item(index)
        End Function
        Public Function GetEntitys() As List(Of MxDrawEntity)
            Return mList
        End Function
        ''' <summary>
        ''' Collects endpoints. Lines, arcs and polylines give their start and end only, not the
        ''' polyline vertices in between. A solid gives every corner read until GetPointAt returns
        ''' Nothing, and a block reference gives the points of its exploded parts, recursively.
        ''' Seeing an arc also sets isContainsArc for IsPossibleMcd.
        ''' </summary>
        Private Sub GetPsByBlock(ByVal tempEntity As MxDrawEntity, ByRef listPt As List(Of MxDrawPoint))
            If TypeOf tempEntity Is MxDrawLine Then
                Dim line As MxDrawCurve = tempEntity
                listPt.Add(line.GetStartPoint)
                listPt.Add(line.GetEndPoint)
            ElseIf TypeOf tempEntity Is MxDrawArc Then
                Dim arc As MxDrawArc = tempEntity
                If Not isContainsArc Then
                    If TypeOf tempEntity Is MxDrawArc Then isContainsArc = True
                End If
                listPt.Add(arc.GetStartPoint)
                listPt.Add(arc.GetEndPoint)
            ElseIf TypeOf tempEntity Is MxDrawPolyline Then
                Dim polyline As MxDrawPolyline = tempEntity
                listPt.Add(polyline.GetStartPoint)
                listPt.Add(polyline.GetEndPoint)
            ElseIf TypeOf tempEntity Is MxDrawBlockReference Then
                Dim pBlock As MxDrawBlockReference = tempEntity
                Dim pReTest As MxDrawResbuf = pBlock.Explode
                For i As Integer = 0 To pReTest.Count - 1
                    Call GetPsByBlock(pReTest.AtObject(i), listPt)
                    ' The exploded parts are needed only for their points and are erased right
                    ' after being read.
                    pReTest.AtObject(i).Erase()
                Next
            ElseIf TypeOf tempEntity Is MxDrawSolid Then
                Dim index As Integer = 0
                Dim solid As MxDrawSolid = tempEntity
                Do While index >= 0
                    Dim pt As MxDrawPoint = solid.GetPointAt(index)
                    If pt Is Nothing Then
                        Exit Do
                    Else
                        listPt.Add(pt)
                    End If
                    index += 1
                Loop

            End If
        End Sub
        ''' <summary>
        ''' True only for a group of exactly one block reference; this selects the block builder for
        ''' doors and the whole-block handling for windows.
        ''' </summary>
        Public Function IsOneBlock() As Boolean
            If mList.Count <> 1 Then Return False
            Dim pEntity As MxDrawEntity = mList.Item(0)
            If TypeOf pEntity Is MxDrawBlockReference Then
                Return True
            Else
                Return False
            End If
        End Function


    End Class


End Class
End Namespace
