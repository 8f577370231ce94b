' Recognises beam annotations in a drawing and links them to beam groups. Matching text entities
' become BeamInfo.BeamDim records, and neighbouring size texts are gathered into a BeamSituDim. A
' leader is chosen for each label and traced through connected lines and arcs into a polyline, and
' separately found size texts are attached to labels that lack sizes. Finally, labels are assigned
' to GroupBeam groups by geometry. A shared CXObjIdSet records the ids of consumed entities so
' they are not reused, while BeamDimParam collections hold labels as they move between stages;
' GetCloseDimLine2 fills RecoedDimCol and RecoedNoSizeDimCol through AddBeamDim, so it must run
' before GetSizeDimCol reads them.
Imports BelneVia
Imports BelneVia.Box
Imports BelneVia.Geometry
Imports RenraRio
Imports MxDrawXLib

Public Class BaseBeam
    ''' <summary>
    ''' Returns Nothing as soon as any step fails: the filter (which also reports the beam type),
    ''' the AddText check, or the span and size parse. The tag is set before AddText is called, so a
    ''' text that AddText rejects stays tagged.
    ''' </summary>
    Public Shared Function GetDimText(ByVal pText As MxDrawXLib.MxDrawText, ByVal mFilterClass As RenraRio.FilterClass,
                                      ByVal mSameTextEntityCalss As SameTextEntityCalss) As BeamInfo.BeamDim
        ' Filtering and parsing both work on the string returned by GetEscapeCharacter, not on the
        ' raw TextString.
        Dim TextStr As String = BelneVia.RegexClass.GetEscapeCharacter(pText.TextString)
        Dim beamType As String = Nothing
        If mFilterClass.Contains(TextStr, beamType) = False Then
            Return Nothing
        End If
        GraphicFilterTagged.SetTagged(pText, ETaggedType.TT梁编号)
        If mSameTextEntityCalss.AddText(pText) = False Then
            Return Nothing
        End If
        Dim pDim As New BeamInfo.BeamDim
        pDim.EntityName = pText
        pDim.BeamType = beamType
        If ComponentStrUtil.RecoSpanAndSize(TextStr, pDim) = False Then
            Return Nothing
        End If
        ' The label's own ObjectID is kept in TextIds, so the dim carries the ids of the text
        ' entities it was built from.
        pDim.TextIds.Add(pText.ObjectID)
        Return pDim
    End Function

    ''' <summary>
    ''' Builds a search region around pEnt. A segment comes from GetPedalLine using the centre, the
    ''' rotation and four text heights on each side, and GetLineBoundPoints widens it by 2 into a
    ''' closed polyline. For example, a height of 300 gives a reach of 1200 on each side. Returns
    ''' the texts whose bounding boxes cross that region, are not yet in mIdSet, and run parallel or
    ''' antiparallel to pEnt.
    ''' </summary>
    Public Shared Function GetDimOtherText(ByVal TextList As List(Of MxDrawText), ByVal pEnt As CxText, ByVal mIdSet As CXObjIdSet) As List(Of CxText)
        Dim TextLine As MxDrawLine = pEnt.GetCenterLine
        Dim centerPt = pEnt.GetCenterPt
        Dim ps = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalLine(centerPt, pEnt.Rotation, pEnt.Height * 4, pEnt.Height * 4)
        Dim pointlist = RaldaZa.MxBase.MxMath.GeometryMath.GetLineBoundPoints(ps(0), ps(1), 2)
        Dim pline = RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(pointlist, True)
        Dim reList As New List(Of MxDrawText)
        For Each pText As MxDrawText In TextList
            ' Each candidate's GetBoundingBox2 outline is turned into a closed polyline, so the
            ' test is polygon against polygon rather than point in region.
            Dim textPline = RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(pText.GetBoundingBox2, True)
            If RaldaZa.MxBase.MxMath.GeometryMath.IsEntityInserct(pline, textPline) Then
                reList.Add(pText)
            End If
        Next
        If reList Is Nothing Then
            Return Nothing
        End If
        Dim listT As New List(Of CxText)
        ' Angles are compared in degrees. Tolerance 1 accepts, for example, 0° against 180.5° as
        ' inverse, but rejects 0° against 2°.
        Dim entAngle = RaldaZa.MxBase.MxMath.GeometryMath.RadianToAngle(pEnt.Rotation)
        For Each pText As MxDrawText In reList
            If mIdSet.Contains(pText.ObjectID) Then
                Continue For
            End If
            If RaldaZa.MxBase.MxMath.GeometryMath.IsSameOrInverseAngle(entAngle, RaldaZa.MxBase.MxMath.GeometryMath.RadianToAngle(pText.Rotation), 1) = False Then
                Continue For
            End If
            Dim textblock = BelneVia.Geometry.CxText.Create(pText)
            listT.Add(textblock)
        Next
        ' An empty result is returned as Nothing because the caller tests for Nothing, not for
        ' Count = 0.
        If listT.Count = 0 Then
            Return Nothing
        End If
        Return listT
    End Function

    ''' <summary>
    ''' Picks the text in listT nearest to pEnt's centre line, but only among texts within twice
    ''' pEnt's height whose direction to their foot point on that line matches ang within 1°. For
    ''' example, a height of 250 gives a limit of 500. The chosen text is removed from the caller's
    ''' list, so repeated calls never return the same text twice.
    ''' </summary>
    Public Shared Function GetDimOtherText1(ByVal pEnt As CxText, ByRef listT As List(Of CxText), ByVal ang As Double) As CxText
        Dim TextLine As MxDrawLine = pEnt.GetCenterLine
        Dim aimIndex As Integer = -1
        Dim distance As Double = Double.MaxValue
        For index As Integer = 0 To listT.Count - 1
            Dim textblock As CxText = listT(index)
            Dim textPt = textblock.GetCenterPt
            Dim pePt = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalPoint(textPt, TextLine.StartPoint, TextLine.EndPoint)
            ' The angle runs from the text centre to its projection on the line, so matching it
            ' against ang keeps texts on one side of the line and drops those on the other.
            Dim tempAng2 = RaldaZa.MxBase.MxMath.GeometryMath.GetLineAngle(textPt, pePt)
            If RaldaZa.MxBase.MxMath.GeometryMath.IsSameAngle(ang, tempAng2, 1) = False Then
                Continue For
            End If
            ' Among the survivors, the strict > comparison keeps the first text found at the
            ' smallest distance when two tie.
            Dim tempDis = RaldaZa.MxBase.MxMath.GeometryMath.GetPointToLineDistance(textPt, TextLine.StartPoint, TextLine.EndPoint, True)
            If tempDis > (pEnt.Height * 2) Then
                Continue For
            End If
            If distance > tempDis Then
                distance = tempDis
                aimIndex = index
            End If
        Next
        If aimIndex = -1 Then
            Return Nothing
        End If
        Dim textblock2 = listT(aimIndex)
        listT.RemoveAt(aimIndex)
        Return textblock2
    End Function

    ''' <summary>
    ''' Collects the stack of size texts around pEnt by walking outwards in two directions. Each
    ''' walk chains from the most recently accepted text, so every step must lie within two text
    ''' heights of the previous text, not of the seed.
    ''' </summary>
    Public Function GetBeamSituDimBySizeDim(ByVal TextList As List(Of MxDrawText), ByVal pEnt As MxDrawText,
                                ByVal mIdSet As CXObjIdSet) As BeamInfo.BeamSituDim
        Dim newDim As New BeamInfo.BeamSituDim(pEnt)
        ' The seed's id is added before candidates are gathered, so GetDimOtherText skips the seed
        ' itself.
        mIdSet.Add(pEnt.ObjectID)
        Dim firstText = BelneVia.Geometry.CxText.Create(pEnt)
        Dim vecText As New List(Of CxText)
        vecText.Add(firstText)
        Dim listText = GetDimOtherText(TextList, firstText, mIdSet)
        ' With no candidates, the dim holds only the seed text.
        If listText Is Nothing Then
            Return newDim
        End If
        Dim angle = RaldaZa.MxBase.MxMath.GeometryMath.RadianToAngle(pEnt.Rotation)
        Dim angle1 = angle + 90
        While True
            Dim textT = GetDimOtherText1(vecText.Item(vecText.Count - 1), listText, angle1)
            If textT Is Nothing Then
                Exit While
            End If
            ' Each accepted text goes into the dim and into mIdSet, and GetDimOtherText1 has
            ' already taken it out of listText, so the second walk cannot pick it again.
            newDim.AddText(textT.GetTextEntity)
            mIdSet.Add(textT.Id)
            vecText.Add(textT)
        End While
        ' The reference is reset to the seed so that the second walk starts from the label, not
        ' from the far end of the first stack.
        vecText.Clear()
        vecText.Add(firstText)
        angle1 = angle1 - 180
        While True
            Dim textT = GetDimOtherText1(vecText.Item(vecText.Count - 1), listText, angle1)
            If textT Is Nothing Then
                Exit While
            End If
            newDim.AddText(textT.GetTextEntity)
            mIdSet.Add(textT.Id)
            vecText.Add(textT)
        End While
        Return newDim
    End Function

    '--------------------------三段式处理方式--------------
    ''' <summary>
    ''' 根据梁编号框选范围 获取起始直线段
    ''' </summary>
    ''' <param name="LineList"></param>
    ''' <param name="mIdSet"></param>
    ''' <param name="pText"></param>
    ''' <param name="boundPs"></param>
    ''' <param name="reList"></param>
    Public Shared Sub GetDimFirstLineByText(ByRef LineList As List(Of BelneVia.Geometry.CxLine), ByVal mIdSet As CXObjIdSet,
     ByVal pText As MxDrawText, ByVal boundPs As MxDrawPoints, ByRef reList As List(Of CxLine))
        ' Appends to reList (it never clears it), so the caller can run this for several regions
        ' into one list. The cheap box-overlap and id checks run before the polyline intersection
        ' test.
        Dim textBox As New CxBox(boundPs)
        Dim pline = RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(boundPs, True)
        Dim textAngle = RaldaZa.MxBase.MxMath.GeometryMath.RadianToAngle(pText.Rotation)
        For Each Ent As BelneVia.Geometry.CxLine In LineList
            ' Only lines within 2° of perpendicular to the text are kept; a line along the text's
            ' direction is rejected.
            If RaldaZa.MxBase.MxMath.GeometryMath.IsTwoAngleVerticle(Ent.Angle, textAngle, 2) = False Then
                Continue For
            End If
            If textBox.InsertctBox(Ent.GetCxBox) = False Then
                Continue For
            End If
            If mIdSet.Contains(Ent.Id) Then
                Continue For
            End If
            If RaldaZa.MxBase.MxMath.GeometryMath.IsEntityInserct(pline, Ent.mEntity) = False Then
                Continue For
            End If
            reList.Add(Ent)
        Next
    End Sub

    ''' <summary>
    ''' 根据梁编号 获取起始标注线 列表
    ''' </summary>
    ''' <param name="LineList"></param>
    ''' <param name="pBeamDim"></param>
    ''' <param name="mIdSet"></param>
    ''' <returns></returns>
    Public Shared Function GetDimLineByText(ByRef LineList As List(Of CxLine), ByRef pBeamDim As BeamInfo.BeamDim,
                           ByRef mIdSet As CXObjIdSet, ByVal expendLen As Double) As List(Of CxLine)
        ' Scans the left and right regions produced by GetTextFilterLeftRightPs, widened by
        ' expendLen, and merges both results into one list.
        Dim leftPs As MxDrawPoints = New MxDrawPointsClass, rightPs As MxDrawPoints = New MxDrawPointsClass
        RecoBase.GetTextFilterLeftRightPs(pBeamDim.EntityName, leftPs, rightPs, expendLen)
        Dim reList As New List(Of CxLine)
        GetDimFirstLineByText(LineList, mIdSet, pBeamDim.EntityName, leftPs, reList)
        GetDimFirstLineByText(LineList, mIdSet, pBeamDim.EntityName, rightPs, reList)
        Return reList
    End Function
    ''' <summary>
    ''' 根据起始直线 跟踪生成第二段标注线
    ''' </summary>
    ''' <param name="beam"></param>
    ''' <param name="line"></param>
    ''' <param name="mIdSet"></param>
    ''' <param name="LineList"></param>
    ''' <param name="ArcList"></param>
    ''' <returns></returns>
    Public Function RecoDimSecondLineByText2(ByRef beam As BeamInfo.BeamDim, ByVal line As CxLine, ByVal mIdSet As CXObjIdSet,
            ByVal LineList As List(Of CxLine), ByVal ArcList As List(Of CxArc)) As Boolean
        ' Extends the seed line into a chain of connected curves. pointL holds the chain's
        ' vertices in order, starting with the seed's two ends. The first loop grows the front and
        ' the second loop grows the back, and every curve taken is added to mIdSet and to
        ' LineIdList.
        Dim pointL As New List(Of MxDrawPoint)
        pointL.Add(line.StartPt)
        pointL.Add(line.EndPt)
        Dim LineIdList As New List(Of Long)
        LineIdList.Add(line.Id)
        Dim isLineTrack As Boolean = False
        Dim isEndTrack As Boolean = False
        Dim isArcTrack As Boolean = False
        While (True)
            Dim ptx = pointL(0)
            Dim templine = GetDimSecondLineByPoint(ptx, LineList, ArcList)
            ' Fewer than two curves meeting at the current end point stops the walk; the curve
            ' just reached accounts for one of them when it is in LineList.
            If templine Is Nothing OrElse templine.Count <= 1 Then
                Exit While
            End If
            Dim isFind = False
            For Each cmpent As BelneVia.Geometry.CxCurve In templine
                ' Curves already in this chain are skipped, which stops the walk from turning back
                ' along itself.
                If LineIdList.Contains(cmpent.Id) Then
                    Continue For
                End If
                Dim line3 As CxCurve = cmpent
                If TypeOf line3 Is CxArc = False Then
                    ' A straight line that covers, or is covered by, the current end segment lies
                    ' on top of it and is not taken as the next step. These two checks stop for
                    ' the rest of this walk once an arc has been taken.
                    If isArcTrack = False AndAlso RaldaZa.MxBase.MxMath.GeometryMath.IsSegmentCoverSegment(line3.GetStartPoint, line3.GetEndPoint, ptx, pointL(1), False) Then
                        Continue For
                    End If
                    If isArcTrack = False AndAlso RaldaZa.MxBase.MxMath.GeometryMath.IsSegmentCoverSegment(ptx, pointL(1), line3.GetStartPoint, line3.GetEndPoint, False) Then
                        Continue For
                    End If
                Else
                    isArcTrack = True
                End If
                Dim newPt As MxDrawPoint = Nothing
                ' The front walk matches endpoints with tolerance 3 and the back walk with
                ' tolerance 2. The far end of the matched curve becomes the new front vertex.
                If ptx.IsEqualTo(line3.GetStartPoint, 3) Then
                    newPt = line3.GetEndPoint
                ElseIf ptx.IsEqualTo(line3.GetEndPoint, 3) Then
                    newPt = line3.GetStartPoint
                Else
                    Continue For
                End If
                pointL.Insert(0, newPt)
                mIdSet.Add(cmpent.Id)
                LineIdList.Add(cmpent.Id)
                isFind = True
                isLineTrack = True
                ' The first acceptable curve wins; the order comes from GetDimSecondLineByPoint,
                ' which lists lines before arcs.
                Exit For
            Next
            If isFind = False Then
                Exit While
            End If
        End While
        ' The arc flag is cleared so that the back walk applies the overlap checks from its own
        ' start.
        isArcTrack = False
        While (True)
            Dim ptx = pointL(pointL.Count - 1)
            Dim templine = GetDimSecondLineByPoint(ptx, LineList, ArcList)
            If templine Is Nothing OrElse templine.Count <= 1 Then
                Exit While
            End If
            Dim isFind = False
            For Each cmpent As BelneVia.Geometry.CxCurve In templine
                If LineIdList.Contains(cmpent.Id) Then
                    Continue For
                End If
                Dim line3 As CxCurve = cmpent
                If TypeOf line3 Is CxArc = False Then
                    If isArcTrack = False Then
                        ' The current end segment here runs from the last vertex to the one before
                        ' it.
                        If RaldaZa.MxBase.MxMath.GeometryMath.IsSegmentCoverSegment(line3.GetStartPoint, line3.GetEndPoint, ptx, pointL(pointL.Count - 2), False) Then
                            Continue For
                        End If
                        If RaldaZa.MxBase.MxMath.GeometryMath.IsSegmentCoverSegment(ptx, pointL(pointL.Count - 2), line3.GetStartPoint, line3.GetEndPoint, False) Then
                            Continue For
                        End If
                        isArcTrack = False
                    End If
                Else
                    isArcTrack = True
                End If
                Dim newPt As MxDrawPoint = Nothing
                If ptx.IsEqualTo(line3.GetStartPoint, 2) Then
                    newPt = line3.GetEndPoint
                ElseIf ptx.IsEqualTo(line3.GetEndPoint, 2) Then
                    newPt = line3.GetStartPoint
                Else
                    Continue For
                End If
                pointL.Add(newPt)
                mIdSet.Add(cmpent.Id)
                LineIdList.Add(cmpent.Id)
                isEndTrack = True
                isFind = True
                Exit For
            Next
            If isFind = False Then
                Exit While
            End If
        End While
        Dim mpline = RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(pointL.ToArray, False)
        ' If the front walk added vertices, pointL(0) is no longer the seed's start point and the
        ' polyline is reversed. For example, [P, S, E] becomes E→S→P.
        If pointL(0).IsEqualTo(line.StartPt, 1) = False Then
            mpline = RaldaZa.MxBase.MxMath.PolylineUtil.Reverse(mpline)
        End If
        ' When both ends grew, every id in LineIdList is taken back out of mIdSet, including the
        ' seed line's id that GetCloseDimLine2 added, and the label counts as having no leader.
        If isEndTrack AndAlso isLineTrack Then
            For Each idx In LineIdList
                mIdSet.Remove(idx)
            Next
            Return False
        End If
        ' A closed chain (tolerance 2) is rejected without setting EntiyPolyline, but its ids stay
        ' in mIdSet.
        If RaldaZa.MxBase.MxMath.PolylineUtil.IsClosed(mpline, 2) = False Then
            beam.EntiyPolyline = mpline
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' 获取aimPt为端点的 line,arc的集合
    ''' </summary>
    ''' <param name="aimPt"></param>
    ''' <param name="LineList"></param>
    ''' <param name="ArcList"></param>
    ''' <returns></returns>
    Private Function GetDimSecondLineByPoint(ByVal aimPt As MxDrawPoint, ByVal LineList As List(Of BelneVia.Geometry.CxLine),
          ByVal ArcList As List(Of BelneVia.Geometry.CxArc)) As List(Of BelneVia.Geometry.CxCurve)
        ' Lists every line with an endpoint within 2 of aimPt and every arc with an endpoint
        ' within 3. Curves already used are included here; the caller filters them out by id.
        Dim reList As New List(Of BelneVia.Geometry.CxCurve)
        Dim mBox As CxBox = New CxBox(aimPt, 2)
        For Each Ent As BelneVia.Geometry.CxLine In LineList
            If Ent.StartPt.IsEqualTo(aimPt, 2) OrElse Ent.EndPt.IsEqualTo(aimPt, 2) Then
                reList.Add(Ent)
            End If
        Next
        Dim index As Integer = 0
        While index < ArcList.Count
            Dim ent As BelneVia.Geometry.CxArc = ArcList.Item(index)
            If ent.GetStartPoint.IsEqualTo(aimPt, 3) OrElse ent.GetEndPoint.IsEqualTo(aimPt, 3) Then
                reList.Add(ent)
            End If
            index += 1
        End While
        Return reList
    End Function

#Region "起始直线查找对应的标注直线"
    ''' <summary>
    ''' 优化标注对应的标注直线
    ''' </summary>
    ''' <param name="inParam"></param>
    ''' <param name="mIdSet"></param>
    ''' <param name="LineList"></param>
    ''' <param name="ArcList"></param>
    Public Sub GetCloseDimLine2(ByVal inParam As BeamDimParam, ByVal mIdSet As CXObjIdSet,
                                ByVal LineList As List(Of CxLine), ByVal ArcList As List(Of CxArc))
        ' NoRecoDimCol is a 1-based VB Collection. Every path through the loop removes item i, so
        ' i stays 1 and the loop drains the collection, handling each label once.
        Dim i = 1
        While (i <= inParam.NoRecoDimCol.Count)
            Dim beamDim As BeamInfo.BeamDim = inParam.NoRecoDimCol.Item(i)
            Dim templist As New List(Of CxLine)
            For Each lineT In beamDim.DimFirstCxLines
                ' Candidate first lines already taken by another label are excluded before the
                ' nearest one is chosen.
                If mIdSet.Contains(lineT.Id) Then
                    Continue For
                End If
                templist.Add(lineT)
            Next
            Dim line = GetCloseCurve2(templist, beamDim.EntityName)
            ' A label with no usable line is dropped from NoRecoDimCol and placed in no other
            ' collection.
            If line Is Nothing Then
                inParam.NoRecoDimCol.Remove(i)
                Continue While
            End If
            beamDim.AddDimLines(line)
            mIdSet.Add(line.Id)
            ' On success, AddBeamDim files the dim by IsRecoSize; on failure, it goes to
            ' NoDimLineBeamDimCol for span matching without a leader.
            If RecoDimSecondLineByText2(beamDim, line, mIdSet, LineList, ArcList) = True Then
                inParam.AddBeamDim(beamDim)
            Else
                inParam.NoDimLineBeamDimCol.Add(beamDim)
            End If
            ' The chosen line's layer and colour are recorded whether or not tracing succeeded.
            inParam.LayerColor.AddLayerColor(line.Layer, line.Color)
            inParam.NoRecoDimCol.Remove(i)
        End While
    End Sub

    ''' <summary>
    ''' 寻求跟梁编号最近的直线 计算距离必须小于 插入标注的 间距
    ''' </summary>
    ''' <param name="listLe"></param>
    ''' <param name="pText"></param>
    ''' <returns></returns>
    Public Shared Function GetCloseCurve2(ByVal listLe As List(Of CxLine), ByVal pText As MxDrawText) As CxLine
        ' Measures from the text's centre to each line's closest point (GetClosePt with False) and
        ' returns the nearest line. Lines with no closest point are skipped. Ties keep the earlier
        ' line, and no distance limit is applied here.
        Dim ptx As MxDrawPoint = RaldaZa.MxBase.MxGraphic.GraphicParameter.GetTextCenterPt(pText)
        Dim dis As Double = Double.MaxValue
        Dim aimIndex As Integer = -1
        For index As Integer = 0 To listLe.Count - 1
            Dim line As CxLine = listLe.Item(index)
            Dim tempPt = line.GetClosePt(ptx, False)
            If tempPt Is Nothing Then
                Continue For
            End If
            Dim tempDis = ptx.DistanceTo(tempPt)

            If dis > tempDis Then
                dis = tempDis
                aimIndex = index
            End If
        Next
        If aimIndex = -1 Then
            Return Nothing
        End If
        Return listLe(aimIndex)
    End Function


#End Region
#Region "获取标注组对应的实际上的集合 只对应一列标注的"
    ''' <summary>
    ''' 从标注组中间抓取对应符合 取值范围的保存下来 
    ''' </summary>
    ''' <param name="pBeamDim"></param>
    ''' <param name="listText"></param>
    ''' <returns></returns>
    Public Shared Function GetSizeDimByListSize(ByVal pBeamDim As BeamInfo.BeamDim, ByRef listText As List(Of BeamInfo.BeamSituDim)) As BeamInfo.BeamSituDim
        ' Chooses the one candidate on the same layer as the label text. If no candidate shares
        ' the layer, or more than one does, it falls back to item 0. For example, layers [B, A, A]
        ' against a label on A give item 0. The choice is removed from the caller's list; the only
        ' caller passes at least two items.
        Dim aimIndex As Integer = -1
        For index As Integer = 0 To listText.Count - 1
            If listText.Item(index).SizeText.Layer <> pBeamDim.EntityName.Layer Then
                Continue For
            End If
            If aimIndex <> -1 Then
                aimIndex = -1
                Exit For
            End If
            aimIndex = index
        Next
        Dim newBeamDim As BeamInfo.BeamSituDim = Nothing
        If aimIndex = -1 Then
            newBeamDim = listText.Item(0)
            listText.RemoveAt(0)
        Else
            newBeamDim = listText.Item(aimIndex)
            listText.RemoveAt(aimIndex)
        End If
        Return newBeamDim
    End Function

    ''' <summary>
    ''' Attaches separately found size texts to labels that lack a size, then flattens every label
    ''' into one Collection and returns it. Labels with sizes that GetCloseDimLine2 or this loop
    ''' placed in RecoedDimCol come first, followed by the labels that are still sizeless.
    ''' </summary>
    Public Shared Function GetSizeDimCol(ByVal param As BeamDimParam, ByVal mDimArray As BeamInfo.BeamDimArray) As Microsoft.VisualBasic.Collection
        Dim dimNormalG As Microsoft.VisualBasic.Collection = param.RecoedDimCol
        Dim dimNoSizeCol As Microsoft.VisualBasic.Collection = param.RecoedNoSizeDimCol
        Dim i = 1
        ' i advances only when no size is found, because Remove(i) on success moves the next label
        ' into slot i.
        While (i <= dimNoSizeCol.Count)
            Dim beamDim As BeamInfo.BeamDim = dimNoSizeCol.Item(i)
            Dim pDimPts() As MxDrawPoint = RaldaZa.MxBase.MxGraphic.GraphicParameter.GetTextBoundPts(beamDim.EntityName)
            Dim beamDimAngle As Double = BelneVia.MathUtil.RadianToAngle(beamDim.EntityName.Rotation)
            ' Only the first segment of the leader polyline (vertices 0 and 1) is used for the
            ' projection test.
            Dim startPt = beamDim.EntiyPolyline.GetPointAt(0)
            Dim endPt = beamDim.EntiyPolyline.GetPointAt(1)
            Dim beamDimBox = beamDim.CxBox
            ' The label's box is enlarged with ScaleBox(300) before querying the spatial buckets
            ' for nearby size dims.
            beamDimBox.ScaleBox(300)
            Dim situDimList As New List(Of BeamInfo.BeamSituDim)
            Dim boxIms = mDimArray.BoxSituDims.OfInsertctAll(beamDimBox)
            For Each boxIm As BoxItemArray(Of BeamInfo.BeamSituDim) In boxIms
                Dim j = 0
                ' j advances only on rejection, because boxIm.Remove(j) moves the next item into
                ' slot j.
                While (j < boxIm.Count)
                    Dim pText = boxIm.Item(j).SizeText
                    Dim textAngle = RaldaZa.MxBase.MxMath.GeometryMath.RadianToAngle(pText.Rotation)
                    ' This overload is called without a tolerance argument, unlike the calls
                    ' elsewhere that pass 1.
                    If RaldaZa.MxBase.MxMath.GeometryMath.IsSameOrInverseAngle(textAngle, beamDimAngle) = False Then
                        j += 1
                        Continue While
                    End If
                    Dim pTextPt = RaldaZa.MxBase.MxGraphic.GraphicParameter.GetTextCenterPt(pText)
                    Dim isInPoly = RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(pTextPt, startPt, endPt)
                    If isInPoly = False Then
                        j += 1
                        Continue While
                    End If
                    Dim textPos() As MxDrawPoint = RaldaZa.MxBase.MxGraphic.GraphicParameter.GetTextBoundPts(pText)
                    Dim ipValue = BelneVia.Geometry.FMMath.GetMinLenBy2Ps(pDimPts, textPos)
                    ' The limit of 280 applies to the smallest distance GetMinLenBy2Ps finds
                    ' between the label's bound points and the size text's bound points.
                    If ipValue > 280 Then
                        j += 1
                        Continue While
                    End If
                    ' Accepted size dims are removed from their bucket, so no other label can
                    ' claim them.
                    situDimList.Add(boxIm.Item(j))
                    boxIm.Remove(j)
                End While
            Next
            If situDimList.Count = 0 Then
                i += 1
                Continue While
            End If
            Dim newBeamDim As BeamInfo.BeamSituDim = Nothing
            If situDimList.Count = 1 Then
                newBeamDim = situDimList.Item(0)
            Else
                newBeamDim = GetSizeDimByListSize(beamDim, situDimList)
                ' Every candidate except the chosen one was already removed from situDimList by
                ' GetSizeDimByListSize, so this loop returns the unchosen ones to the array.
                For Each t1 In situDimList
                    Try
                        mDimArray.AddSituDim(t1)
                    Catch ex As Exception
                        Dim y = 0
                    End Try
                Next
            End If
            ' After the size is copied and IsRecoSize is set, AddBeamDim files the label under
            ' RecoedDimCol instead of the no-size collection.
            beamDim.Width = newBeamDim.Width
            beamDim.Height = newBeamDim.Height
            beamDim.IsRecoSize = True
            param.AddBeamDim(beamDim)
            dimNoSizeCol.Remove(i)
        End While
        Dim nby1 As New Collection
        ' RecoedDimCol holds one inner Collection per beam name, and each is flattened here.
        For Each col As Microsoft.VisualBasic.Collection In dimNormalG
            For Each beamX As BeamInfo.BeamDim In col
                nby1.Add(beamX)
            Next
        Next
        For Each beamX As BeamInfo.BeamDim In dimNoSizeCol
            If dimNormalG.Contains(beamX.Name) Then
                Dim oldCol As Collection = dimNormalG(beamX.Name)
                Dim oldBeamDim As BeamInfo.BeamDim = Nothing
                ' Inner keys are span numbers as strings: span 2 looks up "2". A missing span
                ' borrows the sizes from the first span stored under that name.
                If oldCol.Contains(beamX.SpanNum.ToString) Then
                    oldBeamDim = oldCol(beamX.SpanNum.ToString)
                Else
                    oldBeamDim = oldCol.Item(1)
                End If
                beamX.Height = oldBeamDim.Height
                beamX.Width = oldBeamDim.Width
            End If
            nby1.Add(beamX)
        Next
        ' Labels without a leader get sizes borrowed the same way but are not added to the
        ' returned collection.
        For Each beamX As BeamInfo.BeamDim In param.NoDimLineBeamDimCol
            If dimNormalG.Contains(beamX.Name) Then
                Dim oldCol As Collection = dimNormalG(beamX.Name)
                Dim oldBeamDim As BeamInfo.BeamDim = Nothing
                If oldCol.Contains(beamX.SpanNum.ToString) Then
                    oldBeamDim = oldCol(beamX.SpanNum.ToString)
                Else
                    oldBeamDim = oldCol.Item(1)
                End If
                beamX.Height = oldBeamDim.Height
                beamX.Width = oldBeamDim.Width
            End If
        Next
        Return nby1
    End Function
#End Region
#Region "获取标注所对的 跨"
    ''' <summary>
    ''' Matches labels that have no leader to beam groups. The text's bounding box is expanded with
    ''' ScaleBoudingBox(600) to pick candidate groups. A beam qualifies when the text centre
    ''' projects onto its line, the beam is parallel to the text, and the beam lies within 750 plus
    ''' half its RealWidth; for example, a width of 300 gives a limit of 900.
    ''' </summary>
    Protected Sub GetNoDimLineBeamSpanDim(ByVal BeamList As List(Of GroupBeam), ByVal mBeamDimParam As BeamDimParam, Optional ByVal IsSecondTime As Boolean = False)
        Dim oldCol As New Collection
        Dim i As Integer = 1
        If BeamList.Count = 0 Then
            Return
        End If
        While (i <= mBeamDimParam.NoDimLineBeamDimCol.Count)
            Dim pDim As BeamInfo.BeamDim = mBeamDimParam.NoDimLineBeamDimCol.Item(i)
            Dim minPt As MxDrawPoint = Nothing, maxPt As MxDrawPoint = Nothing
            pDim.EntityName.GetBoundingBox(minPt, maxPt)
            RaldaZa.MxBase.MxMath.GeometryMath.ScaleBoudingBox(minPt, maxPt, 600)
            Dim entlist As New List(Of GroupBeam)
            Dim textLine = RaldaZa.MxBase.MxGraphic.GraphicParameter.GetTextCenterLine(pDim.EntityName)
            Dim textCenterPt = RaldaZa.MxBase.MxMath.GeometryMath.GetCenterPoint(textLine.StartPoint, textLine.EndPoint)
            Dim beamIndexs As New List(Of Integer())
            For index = 0 To BeamList.Count - 1
                Dim bG As GroupBeam = BeamList.Item(index)
                If bG.InsertctBox(minPt, maxPt) = False Then
                    Continue For
                End If
                For j = 0 To bG.Count - 1
                    Dim beam As Beam = bG.Item(j)
                    Dim beamPolyline = beam.ToPolyline
                    Dim beamLine = beam.ToLine
                    Dim beamLineRes = RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(textCenterPt, beamLine.StartPoint, beamLine.EndPoint)
                    If beamLineRes = False Then
                        Continue For
                    End If
                    Dim isMLineParalle = RaldaZa.MxBase.MxMath.GeometryMath.IsParallel(beamLine.StartPoint, beamLine.EndPoint, textLine.StartPoint, textLine.EndPoint)
                    If isMLineParalle = False Then
                        Continue For
                    End If

                    Dim distance = RaldaZa.MxBase.MxMath.GeometryMath.GetPointToLineDistance(textCenterPt, beamLine.StartPoint, beamLine.EndPoint)
                    If distance <= (750 + beam.RealWidth / 2) Then
                        beamIndexs.Add(New Integer() {index, j})
                    End If
                Next
            Next
            ' With a single qualifying beam, the first pass also requires the label width to be
            ' within 25 of the beam's RealWidth. For example, 300 against 350 differs by 50 and is
            ' left for the pass with IsSecondTime set.
            If beamIndexs.Count = 1 Then
                Dim bT = BeamList(beamIndexs.First.First)

                If Math.Abs(pDim.Width - bT.Item(beamIndexs.First.Last).RealWidth) > 25 Then
                    If IsSecondTime = False Then
                        i += 1
                        Continue While
                    End If
                End If
                ' A group that already has a BeamDim is never overwritten; the label stays in the
                ' collection for later.
                If bT.BeamDim IsNot Nothing Then
                    i += 1
                    Continue While
                End If
                bT.BeamDim = pDim
                mBeamDimParam.NoDimLineBeamDimCol.Remove(i)
            Else
                ' Several qualifying beams are resolved only on the second pass, by taking the
                ' nearest beam line to the text centre.
                If IsSecondTime AndAlso beamIndexs.Count > 1 Then
                    Dim dis As Double = Double.MaxValue
                    Dim index As Integer() = New Integer(1) {}
                    For Each aimIndex As Integer() In beamIndexs
                        Dim beam = BeamList(aimIndex.First).Item(aimIndex.Last)
                        Dim beamLine As MxDrawLine = beam.ToLine
                        Dim tempDis = RaldaZa.MxBase.MxMath.GeometryMath.GetPointToLineDistance(textCenterPt, beamLine.StartPoint, beamLine.EndPoint)
                        If dis > tempDis Then
                            dis = tempDis
                            index = aimIndex
                        End If
                    Next
                    Dim bT = BeamList(index.First)
                    If bT.BeamDim IsNot Nothing Then
                        i += 1
                        Continue While
                    End If
                    bT.BeamDim = pDim
                    mBeamDimParam.NoDimLineBeamDimCol.Remove(i)
                Else
                    i += 1
                    Continue While
                End If
            End If
        End While
    End Sub

    '混合处理

    Protected Sub GetBeamDimBy1DimTo1Span(ByVal BeamList As List(Of GroupBeam), ByVal mDimArray As BeamInfo.BeamDimArray,
                                          ByVal isVertical As Boolean, ByVal expendLen As Double)
        ' Assigns a label to a group when GetBeamSpanByBeamDim yields a single unassigned group.
        ' Labels are removed from their bucket when assigned, so index moves only past labels left
        ' unassigned.
        For Each boxT As BoxItemArray(Of BeamInfo.BeamDim) In mDimArray.BoxBeamDims
            Dim index = 0
            While index < boxT.Count
                Dim pDim As BeamInfo.BeamDim = boxT.Item(index)
                Dim aimBeamList = GetBeamSpanByBeamDim(BeamList, pDim, expendLen)
                ' A label with no candidate group ends the scan of its bucket; the later labels in
                ' that bucket are not tried in this call.
                If aimBeamList.Count = 0 Then
                    Exit While
                End If
                If aimBeamList.Count = 1 Then
                    Dim bG = aimBeamList(0)
                    bG.BeamDim = pDim
                    boxT.Remove(index)
                Else
                    Dim dimLineEndL = pDim.GetDimLineEndLine
                    Dim l2 = 0
                    While l2 < aimBeamList.Count
                        Dim groupBeam = aimBeamList(l2)
                        ' When isVertical is False, every candidate is removed here, so a label
                        ' with several candidates stays in the bucket.
                        If isVertical = False Then
                            aimBeamList.RemoveAt(l2)
                            Continue While
                        End If
                        ' A candidate is kept only if its first beam is within 0.5° of
                        ' perpendicular to the label's leader end line.
                        If RaldaZa.MxBase.MxMath.GeometryMath.IsTwoAngleVerticle(dimLineEndL.Angle, groupBeam.Item(0).Angle, 0.5) = False Then
                            aimBeamList.RemoveAt(l2)
                            Continue While
                        End If

                        l2 += 1
                    End While
                    If aimBeamList.Count = 1 Then
                        Dim bG = aimBeamList(0)
                        bG.BeamDim = pDim
                        boxT.Remove(index)
                    Else
                        index += 1
                        Continue While
                    End If
                End If
            End While
        Next
    End Sub

    ''' <summary>
    ''' Returns the unassigned groups that overlap the label's box and contain a beam, not parallel
    ''' to the leader's last segment, whose outline scaled by expendLen holds either leader end. The
    ''' leader needs at least two vertices.
    ''' </summary>
    Private Function GetBeamSpanByBeamDim(ByVal BeamList As List(Of GroupBeam), ByVal pDim As BeamInfo.BeamDim, ByVal expendLen As Double) As List(Of GroupBeam)
        Dim startPt As MxDrawPoint = pDim.EntiyPolyline.GetStartPoint
        Dim endPt As MxDrawPoint = pDim.EntiyPolyline.GetEndPoint
        Dim dimAngle = RaldaZa.MxBase.MxMath.GeometryMath.GetLineAngle(pDim.EntiyPolyline.GetPointAt(pDim.EntiyPolyline.NumVerts - 2), pDim.EntiyPolyline.GetPointAt(pDim.EntiyPolyline.NumVerts - 1))
        Dim aimBox = pDim.CxBox
        Dim retList As New List(Of GroupBeam)
        For Each bG In BeamList
            If bG.InsertctBox(aimBox) = False Then
                Continue For
            End If
            If bG.BeamDim IsNot Nothing Then
                Continue For
            End If
            For i = 0 To bG.Count - 1
                Dim beam = bG.Item(i)
                ' Beams parallel or antiparallel to the last leader segment are skipped, so only
                ' beams the leader runs into can match.
                If RaldaZa.MxBase.MxMath.GeometryMath.IsSameOrInverseAngle(dimAngle, beam.Angle) Then
                    Continue For
                End If
                Dim pline = RaldaZa.MxBase.MxMath.PolylineUtil.ScalePolyline(beam.ToPolyline, expendLen)
                Dim res = RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon2(startPt, pline)
                ' If the start point lies in the beam, the label's polyline is reversed so that
                ' its end sits in the beam. This change persists on pDim, and later groups are
                ' tested against the updated end points.
                If res Then
                    pDim.EntiyPolyline = RaldaZa.MxBase.MxMath.PolylineUtil.Reverse(pDim.EntiyPolyline)
                    startPt = pDim.EntiyPolyline.GetStartPoint
                    endPt = pDim.EntiyPolyline.GetEndPoint
                    retList.Add(bG)
                    ' Exit For stops after the first matching beam in a group, so each group is
                    ' added at most once.
                    Exit For
                End If
                res = RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon2(endPt, pline)
                If res Then
                    retList.Add(bG)
                    Exit For
                End If
            Next
        Next
        Return retList
    End Function

    ''' <summary>
    ''' Assigns each label to the first group returned by GetBeamSpanByBeamDim, whatever the number
    ''' of candidates; that order follows BeamList. Labels with no candidate are skipped, so the
    ''' loop ends once every label in the bucket is either assigned or skipped.
    ''' </summary>
    Protected Sub GetBeamDimByFuzz(ByVal BeamList As List(Of GroupBeam), ByVal mDimArray As BeamInfo.BeamDimArray,
                                                 ByVal expendLen As Double)
        For Each boxT As BoxItemArray(Of BeamInfo.BeamDim) In mDimArray.BoxBeamDims
            Dim index = 0
            While index < boxT.Count
                Dim pDim As BeamInfo.BeamDim = boxT.Item(index)
                Dim aimBeamList = GetBeamSpanByBeamDim(BeamList, pDim, expendLen)
                If aimBeamList.Count = 0 Then
                    index += 1
                ElseIf aimBeamList.Count > 0 Then
                    Dim bG = aimBeamList(0)
                    aimBeamList.RemoveAt(0)
                    bG.BeamDim = pDim
                    boxT.Remove(index)
                End If
            End While
        Next
    End Sub

    ''' <summary>
    ''' Holds the collections that labels move between during recognition. RecoedDimCol is a
    ''' Collection of inner Collections keyed first by beam name and then by span number.
    ''' </summary>
    Public Class BeamDimParam
        Public Property IsMappingWidth As Boolean = True
        Public Property JudgeSupportAngle As Boolean = False
        Public Property LayerColor As CalLayerColor = New CalLayerColor
        Public Property StartBeamDims As List(Of BeamInfo.BeamDim) = New List(Of BeamInfo.BeamDim)
        Public Property NoRecoDimCol As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection 'BeamInfo.BeamDim
        Public Property NoDimLineBeamDimCol As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection 'BeamInfo.BeamDim
        Public Property RecoedDimCol As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection
        Public Property RecoedNoSizeDimCol As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection
        Public Sub AddStartBeamDim(ByVal pBeamDim As BeamInfo.BeamDim)
            StartBeamDims.Add(pBeamDim)
        End Sub
        ''' <summary>
        '''  Key (BeamName)  Key(SpanNum)
        ''' </summary>
        ''' <param name="pBeamDim"></param>
        Public Sub AddBeamDim(ByVal pBeamDim As BeamInfo.BeamDim)
            ' For example, a sized label with name A and span 2 is stored as
            ' RecoedDimCol("A")("2"). A second label with the same name and span is added without
            ' a key, so a lookup by key finds only the first one.
            If pBeamDim.IsRecoSize = False Then
                RecoedNoSizeDimCol.Add(pBeamDim)
            Else
                If Me.RecoedDimCol.Contains(pBeamDim.Name) = False Then
                    Dim col As New Collection
                    col.Add(pBeamDim, pBeamDim.SpanNum.ToString)
                    Me.RecoedDimCol.Add(col, pBeamDim.Name)
                Else
                    Dim col As Collection = Me.RecoedDimCol.Item(pBeamDim.Name)
                    If col.Contains(pBeamDim.SpanNum.ToString) = False Then
                        col.Add(pBeamDim, pBeamDim.SpanNum.ToString)
                    Else
                        col.Add(pBeamDim)
                    End If
                End If
            End If
        End Sub


    End Class
#End Region
End Class
