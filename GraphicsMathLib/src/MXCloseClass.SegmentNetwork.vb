' Builds a network of segment endpoints from polylines and arcs, then walks that network to trace
' closed outlines. Endpoints are merged into the shared AllPs list by IsSamePoint matching.
' LinkPsAngle is kept parallel to AllPs and holds, for each point, a collection of Angle records,
' one for each segment touching it. DataPsCol holds one Data record per segment, keyed by the
' running MaxIndex. FilterAllLine removes segments that repeat another segment's endpoints from
' both stores, and FindLine1 then walks outward from a starting pair of points using the records
' gathered around each point reached.
Imports CadLib
Imports GraphicsMathLib.ComponentMath
Imports GraphicsMathLib.LayerObjectClass
Imports MXCadDrawClass.MXCadDrawClass
Partial Public Class MXCloseClass

    ''' <summary>
    ''' Builds the network from the given arrays and calls InitParam first, unlike the parameterless
    ''' overload, which relies on CalParam for that; because no drawing object exists here, every
    ''' fid is set to the segment's own MaxIndex.
    ''' </summary>
    Public Sub FindAllLine(ByVal lineObjs() As PolyLineBlock, ByVal arcObjs() As ArcBlock)
        InitParam()
        Dim tempData As New Data
        Dim tempAngle As New Angle
        Dim tempSPtIndex As Integer
        Dim tempEPtIndex As Integer
        Dim tempLine1Pt As New PointDouble
        Dim tempLine2Pt As New PointDouble
        Dim tempCadObj As New GraphyRec
        Dim tempEntity As GraphicsBlock = Nothing
        ' A Nothing line array skips only the polyline pass, and the arc pass below still runs.
        If (lineObjs Is Nothing) = False Then
            For i As Integer = 0 To lineObjs.Length - 1
                tempEntity = lineObjs(i)
                If tempEntity Is Nothing = True Then Continue For
                If TypeOf (tempEntity) Is PolyLineBlock Then
                    Dim linePl As PolyLineBlock = DirectCast(tempEntity, PolyLineBlock)
                    Dim LinePs1 As New PointDouble
                    Dim LinePs2 As New PointDouble
                    ' Only vertices ps(0) and ps(1) are used, so a polyline with more vertices
                    ' enters the network as the single straight segment between its first two.
                    tempSPtIndex = AllPsIndexOf(AllPs, linePl.ps(0))
                    tempEPtIndex = AllPsIndexOf(AllPs, linePl.ps(1))
                    If tempSPtIndex = -1 Then
                        LinePs1 = linePl.ps(0)
                        ' ArrayList.Add returns the new point's index, and LinkPsAngle is grown to
                        ' exactly that index so LinkPsAngle(k) always belongs to AllPs(k).
                        tempSPtIndex = AllPs.Add(LinePs1)
                        ReDim Preserve Me.LinkPsAngle(tempSPtIndex)
                        LinkPsAngle(tempSPtIndex) = New Collection
                    Else
                        ' Reuses the stored point, so the records carry the coordinates already in
                        ' AllPs rather than ones that only matched within IsSamePoint's tolerance.
                        LinePs1 = AllPs(tempSPtIndex)
                    End If

                    If tempEPtIndex = -1 Then
                        LinePs2 = linePl.ps(1)
                        tempEPtIndex = AllPs.Add(LinePs2)
                        ReDim Preserve Me.LinkPsAngle(tempEPtIndex)
                        LinkPsAngle(tempEPtIndex) = New Collection
                    Else
                        LinePs2 = AllPs(tempEPtIndex)
                    End If

                    ' MaxIndex rises once per segment, giving each Data record and its two Angle
                    ' records the same Index, which FilterAllLine later uses to remove them
                    ' together.
                    MaxIndex += 1
                    tempData.Index = MaxIndex
                    tempData.Left = False
                    tempData.Right = False
                    tempData.LinePs1.Pt = LinePs1
                    tempData.LinePs1.fid = MaxIndex
                    tempData.LinePs1.fno = 0
                    tempData.LinePs1.Index = tempData.Index
                    tempData.LinePs2.Pt = LinePs2
                    tempData.LinePs2.fid = MaxIndex
                    tempData.LinePs2.fno = 0
                    tempData.LinePs2.Index = tempData.Index
                    ' The Index string is the Collection key, so a second record with the same
                    ' Index would make Add throw.
                    DataPsCol.Add(tempData, tempData.Index.ToString)

                    ' The start point's entry gets GetLineAngle with the end point as first
                    ' argument, and the end point's entry below gets the arguments swapped, so
                    ' each point stores the angle with the segment's ends in opposite order.
                    tempAngle.Index = tempData.Index
                    tempAngle.m = GetLineAngle(tempData.LinePs2.Pt, tempData.LinePs1.Pt)
                    tempAngle.LinePs1.Pt = LinePs1
                    tempAngle.LinePs1.fid = MaxIndex
                    tempAngle.LinePs1.fno = 0
                    tempAngle.LinePs1.Index = tempAngle.Index
                    tempAngle.LinePs2.Pt = LinePs2
                    tempAngle.LinePs2.fid = MaxIndex
                    tempAngle.LinePs2.fno = 0
                    tempAngle.LinePs2.Index = tempAngle.Index
                    LinkPsAngle(tempSPtIndex).Add(tempAngle)
                    ' m is reassigned on the same tempAngle after the first Add, and every other
                    ' field stays as set above.
                    tempAngle.m = GetLineAngle(tempData.LinePs1.Pt, tempData.LinePs2.Pt)
                    LinkPsAngle(tempEPtIndex).Add(tempAngle)
                End If
            Next
        End If

        ' With no arcs the method ends here, keeping whatever the polyline pass added.
        If (arcObjs Is Nothing) = True Then Exit Sub
        For i As Integer = 0 To arcObjs.Length - 1
            Dim tempArcObj As ArcBlock = arcObjs(i)
            Dim tempOrgPt As PointDouble = ComponentMath.GetOriginPtByMbr(tempArcObj.DblMbr)
            Dim tempR As Double = ComponentMath.GetRadiusByMbr(tempArcObj.DblMbr)
            ' The arc's angles are mirrored as 360 minus the value and swapped; for StartAng 30
            ' and EndAng 120 this gives tempStartAng 240 and tempEndAng 330.
            Dim tempStartAng As Double = 360 - tempArcObj.EndAng
            Dim tempEndAng As Double = 360 - tempArcObj.StartAng
            Dim tempPs24(1) As PointDouble
            ' The two endpoints are the points at those angles and distance tempR from the centre
            ' found from DblMbr.
            tempPs24(0) = GetExtendPt(tempOrgPt, tempStartAng, tempR)
            tempPs24(1) = GetExtendPt(tempOrgPt, tempEndAng, tempR)
            Dim tempLinePt1 As New PointDouble
            Dim tempLinePt2 As New PointDouble
            tempSPtIndex = AllPsIndexOf(AllPs, tempPs24(0))
            tempEPtIndex = AllPsIndexOf(AllPs, tempPs24(1))
            If tempSPtIndex = -1 Then
                tempLinePt1 = tempPs24(0)
                tempSPtIndex = AllPs.Add(tempLinePt1)
                ReDim Preserve Me.LinkPsAngle(tempSPtIndex)
                LinkPsAngle(tempSPtIndex) = New Collection
            Else
                tempLinePt1 = AllPs(tempSPtIndex)
            End If

            If tempEPtIndex = -1 Then
                tempLinePt2 = tempPs24(1)
                tempEPtIndex = AllPs.Add(tempLinePt2)
                ReDim Preserve Me.LinkPsAngle(tempEPtIndex)
                LinkPsAngle(tempEPtIndex) = New Collection
            Else
                tempLinePt2 = AllPs(tempEPtIndex)
            End If

            MaxIndex += 1
            tempData.Index = MaxIndex
            tempData.Left = False
            tempData.Right = False
            tempData.LinePs1.Pt = tempLinePt1
            tempData.LinePs1.fid = MaxIndex
            tempData.LinePs1.fno = 0
            tempData.LinePs1.Index = tempData.Index
            tempData.LinePs2.Pt = tempLinePt2
            tempData.LinePs2.fid = MaxIndex
            tempData.LinePs2.fno = 0
            tempData.LinePs2.Index = tempData.Index
            DataPsCol.Add(tempData, tempData.Index.ToString)

            tempAngle.Index = tempData.Index
            ' The tangent slope at the endpoint is taken with the arc's mid angle, which is
            ' (240+330)/2 = 285 in the example above.
            tempAngle.m = LayerObjectClass.GetTangentSlope(tempData.LinePs1.Pt, tempOrgPt, tempR, tempStartAng, tempEndAng, (tempStartAng + tempEndAng) / 2)
            ' The value is shifted by +1 when the point matches the first computed endpoint and by
            ' -1 otherwise, so a slope of 45 becomes 46 at the start and 44 at the end; if both
            ' endpoints coincide, both entries get +1.
            If IsSamePoint(tempData.LinePs1.Pt, tempPs24(0)) = True Then
                tempAngle.m += 1
            Else
                tempAngle.m -= 1
            End If

            tempAngle.LinePs1.Pt = tempData.LinePs1.Pt
            tempAngle.LinePs1.fid = MaxIndex
            tempAngle.LinePs1.fno = 0
            tempAngle.LinePs1.Index = tempAngle.Index
            tempAngle.LinePs2.Pt = tempData.LinePs2.Pt
            tempAngle.LinePs2.fid = MaxIndex
            tempAngle.LinePs2.fno = 0
            tempAngle.LinePs2.Index = tempAngle.Index
            LinkPsAngle(tempSPtIndex).Add(tempAngle)
            tempAngle.m = LayerObjectClass.GetTangentSlope(tempData.LinePs2.Pt, tempOrgPt, tempR, tempStartAng, tempEndAng, (tempStartAng + tempEndAng) / 2)
            If IsSamePoint(tempData.LinePs2.Pt, tempPs24(0)) = True Then
                tempAngle.m += 1
            Else
                tempAngle.m -= 1
            End If

            LinkPsAngle(tempEPtIndex).Add(tempAngle)
        Next

    End Sub

    ''' <summary>
    ''' Removes segments whose two endpoints repeat another segment's, keeping the first one met at
    ''' each point and deleting the rest from LinkPsAngle and DataPsCol; it reads the stores filled
    ''' by FindAllLine and must run after it.
    ''' </summary>
    Public Sub FilterAllLine()
        Dim DeleteFid As New Collection
        Dim State As Boolean = True
        For i As Integer = 0 To AllPs.Count - 1
            State = False
            Dim BackCol As Collection = LinkPsAngle(i)
            Dim DeleteIndexs() As Integer = Nothing
            ' A point with one entry cannot hold a duplicate, and an empty collection also does
            ' nothing because the loop below does not run.
            If BackCol.Count = 1 Then Continue For
            ' Collection positions are 1-based, and every pair j < m at this point is compared.
            For j As Integer = 1 To BackCol.Count - 1
                Dim tempFirstAngle As Angle = BackCol(j)
                For m As Integer = j + 1 To BackCol.Count
                    Dim tempSecondAngle As Angle = BackCol(m)
                    ' Both endpoints of the first record must appear among the second's endpoints,
                    ' in either order, so (0,0)-(5,0) and (5,0)-(0,0) count as the same segment.
                    If IsSamePoint(tempFirstAngle.LinePs1.Pt, tempSecondAngle.LinePs1.Pt) OrElse IsSamePoint(tempFirstAngle.LinePs1.Pt, tempSecondAngle.LinePs2.Pt) Then
                        If IsSamePoint(tempFirstAngle.LinePs2.Pt, tempSecondAngle.LinePs1.Pt) OrElse IsSamePoint(tempFirstAngle.LinePs2.Pt, tempSecondAngle.LinePs2.Pt) Then
                            If DeleteIndexs Is Nothing Then
                                ReDim DeleteIndexs(0)
                            Else
                                ReDim Preserve DeleteIndexs(DeleteIndexs.Length)
                            End If

                            ' Only the later position m is marked, so the earlier record j
                            ' survives.
                            DeleteIndexs(DeleteIndexs.Length - 1) = m
                            ' DeleteFid is keyed by the Index string, so each removed segment is
                            ' listed once even when it is found at both of its endpoints.
                            If DeleteFid.Contains(tempSecondAngle.Index.ToString) = False Then DeleteFid.Add(tempSecondAngle.Index, tempSecondAngle.Index.ToString)
                            State = True
                            ' Stopping at the first match for j still handles three copies,
                            ' because the matched copy later becomes j and finds the third.
                            Exit For
                        End If
                    Else
                        Continue For
                    End If
                Next
            Next

            If (DeleteIndexs Is Nothing) = False Then
                Dim GroupLists As List(Of Integer) = DeleteIndexs.ToList
                ' Removing from the highest position down keeps the lower positions valid;
                ' removing 2 and then 4 in ascending order would take out the item that was at 5.
                GroupLists.Sort()
                For g As Integer = GroupLists.Count - 1 To 0 Step -1
                    BackCol.Remove(GroupLists.Item(g))
                Next
            End If
        Next

        If (DeleteFid Is Nothing) = False AndAlso DeleteFid.Count > 0 Then
            For i As Integer = 1 To DeleteFid.Count
                ' Each listed Index is removed from DataPsCol by its key.
                DataPsCol.Remove(DeleteFid.Item(i).ToString)
            Next
        End If

        If (DeleteFid Is Nothing) = False AndAlso DeleteFid.Count > 0 Then
            ' A second sweep over every point is needed because a removed segment's Angle record
            ' also sits at its other endpoint, which the first pass may not have touched.
            For i As Integer = 0 To LinkPsAngle.Length - 1
                Dim DeleteIndexs() As Integer = Nothing
                For j As Integer = 1 To LinkPsAngle(i).Count
                    Dim CurrentAngle As Angle = LinkPsAngle(i)(j)
                    If DeleteFid.Contains(CurrentAngle.Index.ToString) = True Then
                        If DeleteIndexs Is Nothing Then
                            ReDim DeleteIndexs(0)
                        Else
                            ReDim Preserve DeleteIndexs(DeleteIndexs.Length)
                        End If

                        DeleteIndexs(DeleteIndexs.Length - 1) = j
                    End If
                Next

                If (DeleteIndexs Is Nothing) = False Then

                    ' DeleteIndexs was filled in rising j order, so walking it backwards removes
                    ' the highest position first.
                    For g As Integer = DeleteIndexs.Length - 1 To 0 Step -1
                        LinkPsAngle(i).Remove(DeleteIndexs(g))
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds the network from every entity in the drawing and stores each entity's ObjectID as
    ''' fid; it does not call InitParam, so CalParam or CalParamNotCheck does the reset beforehand.
    ''' </summary>
    Public Sub FindAllLine()
        Dim tempData As New Data
        Dim tempAngle As New Angle
        Dim tempSPtIndex As Integer
        Dim tempEPtIndex As Integer
        Dim tempLine1Pt As New PointDouble
        Dim tempLine2Pt As New PointDouble
        Dim tempCadObj As New GraphyRec
        Dim tempEntity As GraphicsBlock = Nothing
        Dim allEntitys As List(Of MxDrawXLib.MxDrawEntity) = MxCadObj.GetAllEntity
        If (allEntitys Is Nothing) = True Then Exit Sub
        For i As Integer = 0 To allEntitys.Count - 1
            Dim tempEntity_ As MxDrawXLib.MxDrawEntity = allEntitys(i)
            tempEntity = GetGraphyByEntity(tempEntity_)
            ' Entities that GetGraphyByEntity returns Nothing for are skipped.
            If tempEntity Is Nothing = True Then Continue For
            If TypeOf (tempEntity) Is PolyLineBlock Then
                Dim linePl As PolyLineBlock = DirectCast(tempEntity, PolyLineBlock)
                Dim LinePs1 As New PointDouble
                Dim LinePs2 As New PointDouble
                tempSPtIndex = AllPsIndexOf(AllPs, linePl.ps(0))
                tempEPtIndex = AllPsIndexOf(AllPs, linePl.ps(1))
                If tempSPtIndex = -1 Then
                    LinePs1 = linePl.ps(0)
                    tempSPtIndex = AllPs.Add(LinePs1)
                    ReDim Preserve Me.LinkPsAngle(tempSPtIndex)
                    LinkPsAngle(tempSPtIndex) = New Collection
                Else
                    LinePs1 = AllPs(tempSPtIndex)
                End If

                If tempEPtIndex = -1 Then
                    LinePs2 = linePl.ps(1)
                    tempEPtIndex = AllPs.Add(LinePs2)
                    ReDim Preserve Me.LinkPsAngle(tempEPtIndex)
                    LinkPsAngle(tempEPtIndex) = New Collection
                Else
                    LinePs2 = AllPs(tempEPtIndex)
                End If

                MaxIndex += 1
                tempData.Index = MaxIndex
                tempData.Left = False
                tempData.Right = False
                tempData.LinePs1.Pt = LinePs1
                tempData.LinePs1.fid = tempEntity_.ObjectID
                tempData.LinePs1.fno = 0
                tempData.LinePs1.Index = tempData.Index
                tempData.LinePs2.Pt = LinePs2
                tempData.LinePs2.fid = tempEntity_.ObjectID
                tempData.LinePs2.fno = 0
                tempData.LinePs2.Index = tempData.Index
                DataPsCol.Add(tempData, tempData.Index.ToString)

                tempAngle.Index = tempData.Index
                tempAngle.m = GetLineAngle(tempData.LinePs2.Pt, tempData.LinePs1.Pt)
                tempAngle.LinePs1.Pt = LinePs1
                tempAngle.LinePs1.fid = tempEntity_.ObjectID
                tempAngle.LinePs1.fno = 0
                tempAngle.LinePs1.Index = tempAngle.Index
                tempAngle.LinePs2.Pt = LinePs2
                tempAngle.LinePs2.fid = tempEntity_.ObjectID
                tempAngle.LinePs2.fno = 0
                tempAngle.LinePs2.Index = tempAngle.Index
                LinkPsAngle(tempSPtIndex).Add(tempAngle)
                tempAngle.m = GetLineAngle(tempData.LinePs1.Pt, tempData.LinePs2.Pt)
                LinkPsAngle(tempEPtIndex).Add(tempAngle)
            Else
                ' Any graphic that is not a PolyLineBlock is assumed to be an ArcBlock, and
                ' DirectCast throws InvalidCastException for any other type.
                Dim tempArcObj As ArcBlock = DirectCast(tempEntity, ArcBlock)
                Dim tempOrgPt As PointDouble = ComponentMath.GetOriginPtByMbr(tempArcObj.DblMbr)
                Dim tempR As Double = ComponentMath.GetRadiusByMbr(tempArcObj.DblMbr)
                ' Same mirroring and swapping of the arc's angles as in the array overload, with
                ' the same ±1 shift of the tangent values below.
                Dim tempStartAng As Double = 360 - tempArcObj.EndAng
                Dim tempEndAng As Double = 360 - tempArcObj.StartAng
                Dim tempPs24(1) As PointDouble
                tempPs24(0) = GetExtendPt(tempOrgPt, tempStartAng, tempR)
                tempPs24(1) = GetExtendPt(tempOrgPt, tempEndAng, tempR)
                Dim tempLinePt1 As New PointDouble
                Dim tempLinePt2 As New PointDouble
                tempSPtIndex = AllPsIndexOf(AllPs, tempPs24(0))
                tempEPtIndex = AllPsIndexOf(AllPs, tempPs24(1))
                If tempSPtIndex = -1 Then
                    tempLinePt1 = tempPs24(0)
                    tempSPtIndex = AllPs.Add(tempLinePt1)
                    ReDim Preserve Me.LinkPsAngle(tempSPtIndex)
                    LinkPsAngle(tempSPtIndex) = New Collection
                Else
                    tempLinePt1 = AllPs(tempSPtIndex)
                End If

                If tempEPtIndex = -1 Then
                    tempLinePt2 = tempPs24(1)
                    tempEPtIndex = AllPs.Add(tempLinePt2)
                    ReDim Preserve Me.LinkPsAngle(tempEPtIndex)
                    LinkPsAngle(tempEPtIndex) = New Collection
                Else
                    tempLinePt2 = AllPs(tempEPtIndex)
                End If

                MaxIndex += 1
                tempData.Index = MaxIndex
                tempData.Left = False
                tempData.Right = False
                tempData.LinePs1.Pt = tempLinePt1
                tempData.LinePs1.fid = tempEntity_.ObjectID
                tempData.LinePs1.fno = 0
                tempData.LinePs1.Index = tempData.Index
                tempData.LinePs2.Pt = tempLinePt2
                tempData.LinePs2.fid = tempEntity_.ObjectID
                tempData.LinePs2.fno = 0
                tempData.LinePs2.Index = tempData.Index
                DataPsCol.Add(tempData, tempData.Index.ToString)

                tempAngle.Index = tempData.Index
                tempAngle.m = LayerObjectClass.GetTangentSlope(tempData.LinePs1.Pt, tempOrgPt, tempR, tempStartAng, tempEndAng, (tempStartAng + tempEndAng) / 2)
                If IsSamePoint(tempData.LinePs1.Pt, tempPs24(0)) = True Then
                    tempAngle.m += 1
                Else
                    tempAngle.m -= 1
                End If
                tempAngle.LinePs1.Pt = tempData.LinePs1.Pt
                tempAngle.LinePs1.fid = tempEntity_.ObjectID
                tempAngle.LinePs1.fno = 0
                tempAngle.LinePs1.Index = tempAngle.Index
                tempAngle.LinePs2.Pt = tempData.LinePs2.Pt
                tempAngle.LinePs2.fid = tempEntity_.ObjectID
                tempAngle.LinePs2.fno = 0
                tempAngle.LinePs2.Index = tempAngle.Index
                LinkPsAngle(tempSPtIndex).Add(tempAngle)
                tempAngle.m = LayerObjectClass.GetTangentSlope(tempData.LinePs2.Pt, tempOrgPt, tempR, tempStartAng, tempEndAng, (tempStartAng + tempEndAng) / 2)
                If IsSamePoint(tempData.LinePs2.Pt, tempPs24(0)) = True Then
                    tempAngle.m += 1
                Else
                    tempAngle.m -= 1
                End If

                LinkPsAngle(tempEPtIndex).Add(tempAngle)
            End If

        Next
    End Sub

    ''' <summary>
    ''' 判断是否闭合
    ''' </summary>
    Public Sub CalParam()
        ' Resetting must come first because this FindAllLine overload only appends, and filtering
        ' must follow it because it works on the stores that building fills.
        InitParam()

        FindAllLine()
        FilterAllLine()
    End Sub

    ''' <summary>
    ''' 判断是否闭合
    ''' </summary>
    ''' <remarks>不做重叠线判定</remarks>
    Public Sub CalParamNotCheck()
        ' Duplicate segments stay in DataPsCol and LinkPsAngle, so both records of an overlapping
        ' pair remain open to the walk.
        InitParam()
        FindAllLine()
    End Sub


    ''' <summary>
    ''' Ps is cleared first, so with fewer than two points the caller receives Nothing; otherwise it
    ''' receives FindLine1's traced collection whether or not that walk succeeded, because the
    ''' Boolean result is discarded, and only the first two points are used.
    ''' </summary>
    Public Sub GetObjsByfid(ByVal CadObj As CadCore, ByVal towPs As UserPoint(), ByVal IsS As Boolean, ByRef Ps As Collection)
        Ps = Nothing
        If (towPs Is Nothing) = True OrElse towPs.Length < 2 Then Exit Sub
        Dim Firstps As UserPoint = towPs(0)
        Dim secondPs As UserPoint = towPs(1)
        FindLine1(CadObj, Firstps, secondPs, IsS, Ps)
    End Sub

    ''' <summary>
    ''' Walks from spt to ept and keeps adding next points until a step lands back on the spt-ept
    ''' line heading the same way; it returns True only if that happens with exactly four points
    ''' collected.
    ''' </summary>
    Private Function FindLine1(ByVal CadObj As CadCore, ByVal spt As UserPoint, ByVal ept As UserPoint, ByVal IsS As Boolean, ByRef tempBackPs As Collection) As Boolean
        tempBackPs = New Collection
        tempBackPs.Add(spt)
        tempBackPs.Add(ept)
        ' The object at ept is looked up once and checked on every step, so a walk that begins on
        ' an arc fails at its first step.
        Dim tempGroups As GraphicsBlock = CadObj.GetObjValue(ept.fno, ept.fid)
        ' SAngle is the heading from spt to ept, which the stop test below compares against each
        ' new step.
        Dim SAngle = GetLineAngle(spt.Pt, ept.Pt)
        Dim NowAngle As Double = 0
        Dim tempindex As Integer = 0
        If IsS = True Then
            Do While True
                ' Collection items are 1-based, so Count-1 and Count are the last two points
                ' collected, and NowAngle is the heading arriving at the latest one.
                NowAngle = GetAngle(tempBackPs.Item(tempBackPs.Count - 1), tempBackPs.Item(tempBackPs.Count))
                ' The latest point is looked up in AllPs by tolerance matching; a point absent
                ' from the network gives -1, which is passed to IsFindNextPt unchanged.
                tempindex = AllPsIndexOf(AllPs, tempBackPs.Item(tempBackPs.Count).Pt)
                If IsFindNextPt(tempindex) = False Then Return False
                Dim nextNodePt As New UserPoint
                If FindSThirdPt(tempindex, tempBackPs.Item(tempBackPs.Count - 1), tempBackPs.Item(tempBackPs.Count), NowAngle, nextNodePt) = False Then
                    Return False
                Else
                    Dim tempCadObj As New GraphyRec
                    Dim tempGroup As GraphicsBlock = CadObj.GetObjValue(nextNodePt.fno, nextNodePt.fid, tempCadObj)
                    ' Both the starting object and the next point's object must be polylines;
                    ' reaching an arc ends the walk with False.
                    If TypeOf (tempGroups) Is PolyLineBlock AndAlso TypeOf (tempGroup) Is PolyLineBlock Then
                        Dim tempSpt As New PointDouble
                        Dim tempEpt As New PointDouble
                        tempGroup.GetBegEndPoint(tempSpt, tempEpt)
                        ' The loop ends only when the next segment lies on the spt-ept line and
                        ' the step onto it has the same heading as SAngle; that closing point is
                        ' not added.
                        If IsOnSameLine(tempSpt, tempEpt, spt.Pt, ept.Pt) = True Then
                            Dim nextAngle As Double = GetLineAngle(tempBackPs.Item(tempBackPs.Count).Pt, nextNodePt.Pt)
                            If IsSameAngle2(SAngle, nextAngle) = True Then Exit Do
                        End If
                    Else
                        Return False
                    End If

                    tempBackPs.Add(nextNodePt)
                End If
            Loop


            ' Four entries means spt, ept and exactly two points added before the walk closed; any
            ' other count returns False even though tempBackPs still holds the traced points for
            ' the caller.
            If tempBackPs.Count = 4 Then
                Return True
            Else
                Return False
            End If

        Else
            ' This branch matches the one above except that FindNThirdPt chooses each next point.
            Do While True
                NowAngle = GetAngle(tempBackPs.Item(tempBackPs.Count - 1), tempBackPs.Item(tempBackPs.Count))
                tempindex = AllPsIndexOf(AllPs, tempBackPs.Item(tempBackPs.Count).Pt)
                If IsFindNextPt(tempindex) = False Then Return False
                Dim nextNodePt As New UserPoint
                If FindNThirdPt(tempindex, tempBackPs.Item(tempBackPs.Count - 1), tempBackPs.Item(tempBackPs.Count), NowAngle, nextNodePt) = False Then
                    Return False
                Else
                    Dim tempCadObj As New GraphyRec
                    Dim tempGroup As GraphicsBlock = CadObj.GetObjValue(nextNodePt.fno, nextNodePt.fid, tempCadObj)
                    If TypeOf (tempGroups) Is PolyLineBlock AndAlso TypeOf (tempGroup) Is PolyLineBlock Then
                        Dim tempSpt As New PointDouble
                        Dim tempEpt As New PointDouble
                        tempGroup.GetBegEndPoint(tempSpt, tempEpt)
                        If IsOnSameLine(tempSpt, tempEpt, spt.Pt, ept.Pt) = True Then
                            Dim nextAngle As Double = GetLineAngle(tempBackPs.Item(tempBackPs.Count).Pt, nextNodePt.Pt)
                            If IsSameAngle2(SAngle, nextAngle) = True Then Exit Do
                        End If
                    Else
                        Return False
                    End If

                    tempBackPs.Add(nextNodePt)
                End If
            Loop

            If tempBackPs.Count = 4 Then
                Return True
            Else
                Return False
            End If

        End If

    End Function



    ''' <summary>
    ''' Linear scan that returns the first stored point matching within IsSamePoint's tolerance, or
    ''' -1; because every endpoint is looked up this way, building the network costs time quadratic
    ''' in the number of distinct points.
    ''' </summary>
    Private Function AllPsIndexOf(ByVal AddPs As ArrayList, ByVal pt As PointDouble) As Integer
        Dim tempIndex As Integer = -1
        If AddPs.Count = 0 Then Return -1
        For i As Integer = 0 To AddPs.Count - 1
            Dim tempPs As PointDouble = AddPs(i)
            If IsSamePoint(tempPs, pt) = True Then
                Return i
            End If
        Next

        Return -1
    End Function

End Class
