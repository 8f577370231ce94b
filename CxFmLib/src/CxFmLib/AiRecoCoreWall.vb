' Recognises core walls for one floor from drawing curves and adds them to a draw handle.
' GetHandle runs the steps in a fixed order: InitData, GetAllCurves, GetAllCoreWall, RecoAllDim,
' ConnectCxWall1, then GetArcWall. Walls are first gathered as Wall objects in mWallArray. They
' are then turned into CxWall objects held in the BoxCxWall buckets of mFollowParam. Colinear
' neighbours are merged, and each finished wall is moved to LastWallCol. BoxCxWall is a bounding
' box that carries its own list of CxWall and serves as one spatial bucket.
Imports System.Windows.Forms
Imports DevControlEx
Imports RaldaZa.MxBase.MxMath
Imports BelneVia
Imports BelneVia.Box
Imports BelneVia.Geometry
Imports BelneVia.Sort
Imports CxFmLib
Imports RenraRio
Imports RenraRio.XISymbol.XWall
Imports RenraRio.XDbInstance
Imports AlriDor

Imports MxDrawXLib
Imports RenraRio.DB
Imports CxFmFunctionLibraryDM

Namespace CxFmLib
Public Class AiRecoCoreWall
	Inherits RecoCoreWall


	Public Sub New()
		MyBase.New()
	End Sub


	''' <summary>
	''' InitData must run first because it creates mFollowParam and the box array of mWallArray,
	''' which later steps fill. Each later step reads what the step before it left in the shared
	''' fields.
	''' </summary>
	Public Overrides Function GetHandle() As CxDrawHandle
		InitData()
        DoubleProgress.SetProgressCPT(LANG.AiRecoCoreWall_001, DoubleProgress.GetCurProgressCPT())
        '1.获取所有的曲线
        GetAllCurves()
		' When no lines were recognised, the handle is returned as InitData left it and no wall
		' steps run.
		If mRecoLineArc.BoxLineArry.IsNull Then
			Return mCoreWallHandle
        End If
        DoubleProgress.SetProgressCPT(LANG.AiRecoCoreWall_002, DoubleProgress.GetCurProgressCPT())
        GetAllCoreWall()
        DoubleProgress.SetProgressCPT(LANG.AiRecoCoreWall_003, DoubleProgress.GetCurProgressCPT())
        RecoAllDim()
        DoubleProgress.SetProgressCPT(LANG.AiRecoCoreWall_004, DoubleProgress.GetCurProgressCPT())
        ConnectCxWall1()
		GetArcWall()

		Return mCoreWallHandle
	End Function

	''' <summary>
	''' Collects walls from three sources into mWallArray: poles, wall pairs, and optionally column
	''' edges when the project parameter is true. It then converts each Wall into a core CxWall with
	''' an empty name and 0 and registers it. Finally it rebuilds mFollowParam with the same
	''' extents, re-adding every CxWall through AddRealCxWall before the buckets' bounding boxes are
	''' initialised.
	''' </summary>
	Private Sub GetAllCoreWall()
		GetWallByPole()
		GetWallByWall()
		If PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.INT_BDSYS_DZ_WALL_EAVE).AsBoolean Then
			RecoColumnEageCoreWall()
		End If
		Dim i As Integer
		Dim lp As Wall
		Dim ln As MxDrawLine
		Dim cxLn As CxWall
		For i = 0 To mWallArray.Count - 1
			lp = mWallArray.Item(i)
			ln = lp.ToLine
			cxLn = CxWall.NewCoreWall(ln.StartPoint, ln.EndPoint, lp.Width, "", 0)
			mFollowParam.AddWall(lp, cxLn)
		Next
		' The replacement keeps mMinPt and mMaxPt. Only the walls already in the old buckets are
		' carried over, via AddRealCxWall.
		Dim newParam As FollowRecoWallParam = New FollowRecoWallParam(mMinPt, mMaxPt)
		Dim box As BoxCxWall
		Dim x As CxWall
        For Each box In mFollowParam.ListBoxWall
            For i = 0 To box.Count - 1
                x = box.Item(i)
                newParam.AddRealCxWall(x)
            Next
        Next
		mFollowParam = newParam
		mFollowParam.InitMaxBouding()
	End Sub

	''' <summary>
	''' Builds core walls from the edges of straight column outlines. Edges that cut across an
	''' existing wall are dropped, and the remaining parallel edges are paired by width.
	''' </summary>
	Private Sub RecoColumnEageCoreWall()
		Dim col As List(Of XInstance) = PubModule.m_DbM.MxDraw.GetXInstace(LANG.AiReducededParam_002, mFloorNum)
		Dim colFilter As FilterClass = FilterClassUtil.GetColumnTypeFilter(True)
		Dim xinstaceList As List(Of MxDrawPolyline) = New List(Of MxDrawPolyline)
        Dim xinst As XInstance
        Dim xinstName As String
		Dim eage As MxDrawPolyline
		For Each xinst In col
            xinstName = Nothing
            ' Contains also returns the matched configured name in xinstName. Columns whose
            ' configured name is LANG.AiReducededParam_011 are skipped.
            If colFilter.Contains(xinst.Name, xinstName) Then
                '根据配置坐标为原点的不处理
                If xinstName = LANG.AiReducededParam_011 Then
                    Continue For
                End If
                eage = xinst.GetGeometry
                ' Only outlines whose first segment has zero bulge, meaning it is straight, are
                ' kept.
                If eage.GetBulgeAt(0) = 0 Then
                    xinstaceList.Add(eage)
                End If
            End If
        Next
		Dim lineList As List(Of CxLine) = New List(Of CxLine)
		For i As Integer = 0 To mWallArray.Count - 1
			Dim w As Wall = mWallArray.Item(i)
			Dim line As MxDrawLine = w.ToLine
			' Each wall line is lengthened by 50 at both ends, so an edge that ends just short of
			' the wall still counts as crossing it. Tag keeps the wall width for the length test
			' below.
			line.EndPoint = GeometryMath.GetExtendPoint(line.StartPoint, line.EndPoint, 50)
			line.StartPoint = GeometryMath.GetExtendPoint(line.EndPoint, line.StartPoint, 50)
			Dim wallLine As CxLine = New CxLine(line.StartPoint, line.EndPoint)
			wallLine.Tag = w.Width
			lineList.Add(wallLine)
		Next
		Dim mlines As List(Of MxDrawLine)
		For Each eage In xinstaceList
			mlines = PolylineUtil.ToLines(eage)
			Dim j As Integer = 0
			'处理轴线上的
			While mlines.Count > 0
				If j >= mlines.Count Then
					Exit While
				End If
				Dim mline As MxDrawLine = mlines(j)
                For Each axisLine As BelneVia.Geometry.CxLine In lineList
                    ' CInt(Tag) is the wall width stored above, compared with the value GetLength2
                    ' returns.
                    If Math.Abs(CInt(axisLine.Tag) - mline.GetLength2) > 1 Then
                        Continue For
                    End If

                    If GeometryMath.IsTwoLineIntersect(mline.StartPoint, mline.EndPoint, axisLine.StartPt, axisLine.EndPt, False, False, 1) Then
                        ' Removals go from the highest index down so that earlier indices stay
                        ' valid. When j = 0, the neighbours are the last segment and segment 1.
                        If j = 0 Then
                            RemoveList(mlines, mlines.Count - 1)
                            RemoveList(mlines, j + 1)
                            RemoveList(mlines, j)
                        ElseIf j = mlines.Count - 1 Then
                            RemoveList(mlines, j)
                            RemoveList(mlines, j - 1)
                            RemoveList(mlines, 0)
                        Else
                            RemoveList(mlines, j + 1)
                            RemoveList(mlines, j)
                            RemoveList(mlines, j - 1)
                            ' After j-1, j and j+1 are removed, the segment that followed j+1 now
                            ' sits at j-1, so j steps back to it. For example, with 4 segments and
                            ' a hit at j=1, only the old segment 3 is left, at index 0.
                            j -= 1
                        End If
                        ' Jumps past j += 1 so the index set by the removal branch is used for the
                        ' next pass.
                        GoTo continueNext

                    End If
                Next

				j += 1
continueNext:
			End While

            Dim listLe As List(Of BelneVia.Geometry.CxLine) = New List(Of BelneVia.Geometry.CxLine)
            For Each mline As MxDrawLine In mlines
                listLe.Add(BelneVia.Geometry.CxLine.CreateSC(mline.StartPoint, mline.EndPoint))
            Next
            '分组
            Dim listGroup As Collection = BelneVia.Sort.OrderClass.GetGroupByParallel(listLe)
            ' Each group of parallel edges is ordered and then paired into walls by the overload
            ' below.
            For Each group As List(Of BelneVia.Geometry.CxLine) In listGroup
                BelneVia.Sort.OrderClass.OrderListParallelCxLine(group)
                Dim listWall As List(Of Wall) = RecoColumnEageCoreWall(group)
                For Each w As Wall In listWall
                    mWallArray.Add(w)
                Next
            Next
		Next
    End Sub

    ''' <summary>
    ''' Ignores indexes past the end. After earlier removals a short outline may no longer have the
    ''' neighbour being removed, for example a 2-segment list.
    ''' </summary>
    Private Sub RemoveList(ByRef lines As List(Of MxDrawXLib.MxDrawLine), index As Integer)
		If index < lines.Count Then
			lines.RemoveAt(index)
		End If
	End Sub

    ''' <summary>
    ''' Pairs lines of one ordered parallel group into walls and removes each matched pair from
    ''' listEage. It returns the walls found, or an empty list.
    ''' </summary>
    Private Function RecoColumnEageCoreWall(listEage As List(Of BelneVia.Geometry.CxLine)) As List(Of Wall)
        Dim i As Integer = 0
        Dim wallList As List(Of Wall) = New List(Of Wall)
        Dim j As Integer
        Dim isReco As Boolean
        Dim lineA As BelneVia.Geometry.CxLine
        Dim lineB As BelneVia.Geometry.CxLine


        While i < listEage.Count
            lineA = listEage(i)
            j = i + 1

            isReco = False
            While j < listEage.Count
                lineB = listEage(j)
                ' The feet of A's ends on B, together with B's ends, give the overall span. If
                ' that span is at least the two lengths added together minus 1, the lines do not
                ' overlap along their direction. For example, lengths 100 and 100 overlapping by
                ' 60 give a span of 140, which is less than 199, so the pair is kept. Otherwise
                ' the search for a partner of A stops.
                Dim ptAOnB As MxDrawPoint = GeometryMath.GetPedalPoint(lineA.StartPt, lineB.StartPt,
                                                                       lineB.EndPt)
                Dim ptBOnA As MxDrawPoint = GeometryMath.GetPedalPoint(lineA.EndPt, lineB.StartPt, lineB.EndPt)
                Dim pts As MxDrawPoints = GeometryMath.GetMaxLenTwoPoint(ptAOnB, ptBOnA, lineB.StartPt, lineB.EndPt)
                Dim maxLen1 As Double = pts.Item(0).DistanceTo(pts.Item(1)) '两点间的距离
                Dim len2 As Double = (lineA.Distance + lineB.Distance) '线段长度相加

                If maxLen1 - len2 > -1 Then
                    Exit While
                End If

                ' Overlap check on the longer line: if neither end of the shorter line projects
                ' onto it, the search for A's partner stops.
                If (lineA.Distance > lineB.Distance) Then
                    If (Not GeometryMath.IsPointProjectOnSegment(lineB.StartPt, lineA.StartPt, lineA.EndPt)) AndAlso
                    (Not GeometryMath.IsPointProjectOnSegment(lineB.EndPt, lineA.StartPt, lineA.EndPt)) Then
                        j += 1
                        Exit While
                    End If
                Else
                    If (Not GeometryMath.IsPointProjectOnSegment(lineA.StartPt, lineB.StartPt, lineB.EndPt)) AndAlso
                    (Not GeometryMath.IsPointProjectOnSegment(lineA.EndPt, lineB.StartPt, lineB.EndPt)) Then
                        j += 1
                        Exit While
                    End If
                End If

                Dim dis As Double = GeometryMath.GetPointToLineDistance(lineA.StartPt, lineB.StartPt,
                                                                        lineB.EndPt, True)
                Dim width As Integer
                ' The perpendicular gap must match a configured width within 5. The matched width
                ' is returned in width.
                If mWidthSet.Contains(dis, width, 5) Then
                    Dim newCoreWall As Wall = Wall.NewWall(lineA, lineB)
                    newCoreWall.Width = width
                    wallList.Add(newCoreWall)
                    ' j is removed before i because j > i, so index i stays valid. i is not
                    ' advanced, since the next line has moved into position i.
                    listEage.RemoveAt(j)
                    listEage.RemoveAt(i)
                    isReco = True
                    Exit While
                End If
                j += 1
            End While
            If isReco Then
                Continue While
            End If
            i += 1
        End While

        Return wallList
    End Function


    ''' <summary>
    ''' Drains each bucket. The first wall is taken out before it is merged, so it never meets
    ''' itself in its own bucket. It is then merged with its neighbours and moved to LastWallCol.
    ''' </summary>
    Protected Sub ConnectCxWall1()
        Dim tmpList As List(Of CxWall) = New List(Of CxWall)
        Dim box As BoxCxWall
        Dim curWall As CxWall

        For Each box In mFollowParam.ListBoxWall
            While box.Count > 0
                curWall = box.Item(0)
                box.Remove(0)
                ConnectCxWallByPs1(curWall)
                mFollowParam.LastWallCol.Add(curWall)
            End While
        Next
    End Sub

    ''' <summary>
    ''' Grows pCxWall by absorbing colinear walls of the same layer whose widths differ by at most 2
    ''' and whose outline meets its 15-unit buffer. Each absorbed wall is removed from its bucket.
    ''' The function returns 0; its effect is on pCxWall and the buckets.
    ''' </summary>
    Protected Function ConnectCxWallByPs1(ByRef pCxWall As CxWall) As Integer
        Dim p_Ps As MxDrawPolyline = pCxWall.GetProfile(False)
        Dim p_BufferRegion As MxDrawPolyline = PolylineUtil.ScalePolyline(p_Ps, 15)
        Dim p_Pnts As MxDrawPoints = p_BufferRegion.GetBoundingBox2

        Dim p_BoxCxWall As BoxCxWall
        ' Only buckets whose box meets the bounding box of the buffer are searched.
        For i As Integer = 0 To mFollowParam.ListBoxWall.Count - 1
            p_BoxCxWall = mFollowParam.ListBoxWall(i)
            If p_BoxCxWall.InsertctBox(p_Pnts.Item(0), p_Pnts.Item(1)) Then
                '相交WALL中的数据
                Dim pCrossWall As CxWall
                Dim isJoin = False
                Dim j As Integer = 0
                While j < p_BoxCxWall.Count
                    pCrossWall = p_BoxCxWall.Item(j)
                    If Not pCxWall.Id = pCrossWall.Id Then

                        If ((GeometryMath.IsTwoLineColinear(pCrossWall.Curve.GetStartPoint, pCrossWall.Curve.GetEndPoint, pCxWall.Curve.GetStartPoint, pCxWall.Curve.GetEndPoint, 1)) AndAlso
                                Math.Abs(pCrossWall.Width - pCxWall.Width) <= 2 AndAlso pCxWall.Layer = pCrossWall.Layer) Then
                            Dim interPts As MxDrawPoints = Nothing
                            If Not GeometryMath.IsEntityInserct(p_BufferRegion, pCrossWall.GetProfile(False), MCAD_McExtendOption.mcExtendNone, interPts) Then
                                j += 1
                                Continue While
                            End If

                            Dim pts As MxDrawPoints = GeometryMath.GetMaxLenTwoPoint(pCxWall.Curve.GetStartPoint,
                                pCxWall.Curve.GetEndPoint, pCrossWall.Curve.GetStartPoint,
                                pCrossWall.Curve.GetEndPoint)
                            ' The merged curve runs between the two farthest endpoints of both
                            ' walls. A name is inherited only when the growing wall has none.
                            pCxWall.Curve = New CxLine(pts.Item(0), pts.Item(1))
                            If pCrossWall.WallDim.Name IsNot Nothing AndAlso pCxWall.WallDim.Name Is Nothing Then
                                pCxWall.WallDim.Name = pCrossWall.WallDim.Name
                            End If
                            ' The buffer is rebuilt from the longer wall so that later tests use
                            ' its new extent. j is not advanced because Remove shifts the next
                            ' wall into place.
                            p_BufferRegion = PolylineUtil.ScalePolyline(pCxWall.GetProfile(True), 15)
                            p_Pnts = p_BufferRegion.GetBoundingBox2
                            p_BoxCxWall.Remove(j)
                            isJoin = True
                            Continue While
                        End If
                    End If
                    j += 1
                End While

                If isJoin Then
                    ' After a merge, i becomes -1 so the For loop restarts at 0. Buckets already
                    ' checked are searched again, because the longer wall may now reach them.
                    i = -1
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Runs after ConnectCxWall1 so LastWallCol is filled. Arc walls are recognised from arcs that
    ''' match the wall layer colour, and then every wall in LastWallCol that is not a beam goes to
    ''' the handle.
    ''' </summary>
    Private Sub GetArcWall()
        RecoArcWall(mRecoLineArc.BoxArcArry.GetListCxArc(mWallArray.WallLayerColor))
        For Each lastWall As CxWall In mFollowParam.LastWallCol
            If lastWall.IsBeam Then
                Continue For
            End If
            mCoreWallHandle.Add(lastWall)
        Next
    End Sub

    Private Sub RecoAllDim()
        '识别墙的标注
        RecoWallDim()
        '识别梁的标注
        RecoBeamDim()

        '将墙梁线上的标注删除
        DelBeamLineDim()
        '将墙中心线上的标注设置到墙上
        MappingWallDim(0)
        ' If ListCoreDim still holds entries after the first mapping with offset 0, a second
        ' mapping runs. It passes the project distance parameter, read as a Double.
        If (mFollowParam.ListCoreDim.Count > 0) Then
            Dim rangeOffDimToline = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.INT_BDSYS_DZ_WALL_DIM_DISTANCE).AsDouble
            MappingWallDim(rangeOffDimToline)

        End If
    End Sub

    ''' <summary>
    ''' 模糊识别墙
    ''' </summary>
    Protected Sub FuzzyRecoWall1(listLe As List(Of BelneVia.Geometry.CxLine))
        ' i never grows, so each pass handles the current head of the list and removes it at the
        ' end. j therefore starts at 1, the first line after the head. The loop ends when the list
        ' is empty.
        If listLe Is Nothing Then
            Return
        End If
        Dim i As Integer = 0
        Dim isCurReco As Boolean
        Dim lineA As BelneVia.Geometry.CxLine
        Dim lineB As BelneVia.Geometry.CxLine
        Dim j As Integer
        Dim dis As Double
        Dim width As Integer
        While i < listLe.Count
            lineA = listLe(i)
            isCurReco = False '是否是墙
            j = 1
            While j < listLe.Count
                lineB = listLe(j)
                ' A candidate must be parallel or opposite within 1, lie at a configured width
                ' from A, which IsContainsWidth returns in width, and pass IsWallSegment.
                If Not GeometryMath.IsSameOrInverseAngle(lineA.Angle, lineB.Angle, 1) Then
                    j += 1
                    Continue While
                End If
                dis = GeometryMath.GetPointToLineDistance(lineB.StartPt, lineA.StartPt, lineA.EndPt, True)
                If Not (IsContainsWidth(dis, width)) Then
                    j += 1
                    Continue While
                End If
                If Not IsWallSegment(lineA.StartPt, lineA.EndPt, lineB.StartPt, lineB.EndPt) Then
                    j += 1
                    Continue While
                End If

                Dim newWall As Wall = Wall.NewWall(lineA, lineB)
                newWall.Width = width
                newWall.IsFuzzyReco = True  '模糊识别的墙
                mWallArray.Add(newWall)
                listLe.RemoveAt(j)
                isCurReco = True
                Exit While
            End While
            ' A head line that found no partner goes back into the line box array through AddDel.
            If Not isCurReco Then '没有识别出是墙，则加入到lineArcCol中
                mRecoLineArc.BoxLineArry.AddDel(lineA)
            End If
            listLe.RemoveAt(i)
        End While
    End Sub


    ''' <summary>
    ''' Collects the floor's column edge lines and drops curves lying inside polylines, using 150.
    ''' It then sets up line recognition for the current extents, split curves, closed curves and
    ''' lines with width.
    ''' </summary>
    Private Sub GetAllCurves()
        Dim col As Collection = Me.GetAllPointCptEageLineCol(LANG.AiReducededParam_002, mFloorNum)
        '删除多段线内的曲线
        RemoveInPolylineCurve(col, 150)
        Dim param As RecoLineArcParam = New RecoLineArcParam
        param.IsSplitCurve = True
        param.IsGetClose = True
        param.MinPt = mMinPt
        param.MaxPt = mMaxPt
        param.IsGetHasLineWidth = True
        param.TaggedType = ETaggedType.CAD_NoTaggedNo
        Dim recoline As RecoLineArc = New RecoLineArc(param)

        recoline.DrawObj.DrawColumn(col)
        ' This must run before IdSet is assigned so that the ids it adds to mIdSet are in place
        ' when GetAllLines runs.
        EliminateTageedData()
        param.IdSet = mIdSet
        recoline.GetAllLines()
        RemoveInCloseCurve(recoline, col, 20)

        mRecoLineArc = recoline
        ' The Clone is kept in mDimRecoLineArc for dimension recognition, next to the recogniser
        ' used for walls.
        mDimRecoLineArc = recoline.Clone
    End Sub

    ''' <summary>
    ''' Adds to mIdSet the ids of visible entities in the extents whose LINE_DIM_TAGGED value is not
    ''' NoTaggedNo, CoreGeometry or NoTagged. An empty or Nothing result adds nothing.
    ''' </summary>
    Private Sub EliminateTageedData()
        Dim lst As List(Of MxDrawEntity) = GraphicFilterTagged.GetVisibleTagged(mMinPt, mMaxPt, LINE_DIM_TAGGED,
                                                                                ETaggedType.CAD_NoTagged, Nothing, Nothing)
        If lst Is Nothing OrElse lst.Count = 0 Then
            Return
        End If
        Dim xent As MxDrawEntity
        For Each xent In lst
            Dim taggedType As ETaggedType = GraphicFilterTagged.GetTaggedValue(xent, LINE_DIM_TAGGED)
            Select Case taggedType
                Case ETaggedType.CAD_NoTaggedNo, ETaggedType.CAD_CoreGeometry, ETaggedType.CAD_NoTagged
                    Continue For
            End Select
            mIdSet.Add(xent.ObjectID)
        Next
    End Sub

    ''' <summary>
    ''' Loads the configured core wall widths and the type filter. It adds the ids from
    ''' AxisHandle.RecoIds to mIdSet, and creates fresh containers sized to mMinPt and mMaxPt.
    ''' </summary>
    Protected Sub InitData()
        mWidthSet = FilterClassUtil.GetCoreWallWith()
        mFilterClass = FilterClassUtil.GetCoreWallTypeFilter(False)
        mIdSet.UnionWith(AxisHandle.RecoIds)
        mFollowParam = New FollowRecoWallParam(mMinPt, mMaxPt)
        mWallArray.BoxCxLineArry = New BelneVia.Box.BoxObjectArry(mMinPt, mMaxPt)
    End Sub

End Class

''' <summary>
''' A bounding box that carries its own list of CxWall. Remove shifts later items down, which is why
''' callers use Item(0) with Remove(0), or keep j unchanged after a removal.
''' </summary>
Public Class BoxCxWall
	Inherits CxBox
	Implements IADUS(Of CxWall)

	Private mList As List(Of CxWall)

	Public Sub New(pt1 As MxDrawPoint, pt2 As MxDrawPoint)
		MyBase.New(pt1, pt2)
		mList = New List(Of CxWall)
	End Sub

	Public ReadOnly Property Count As Integer Implements IADUS(Of CxWall).Count
		Get
			Return mList.Count
		End Get
	End Property

	Public Sub Add(arg As CxWall) Implements IADUS(Of CxWall).Add
		mList.Add(arg)
	End Sub

	Public Sub Remove(index As Integer) Implements IADUS(Of CxWall).Remove
		mList.RemoveAt(index)
	End Sub

	Public Function Item(index As Integer) As CxWall Implements IADUS(Of CxWall).Item
		Return mList(index)
	End Function

	''' <summary>
	''' Resets the box, unites it with the bounding box of every wall profile, and then applies
	''' ScaleBox(2). With an empty list only the reset and the scaling apply.
	''' </summary>
	Public Overrides Sub InitMaxBouding()
		MyBase.ReNew()
		For Each pCxWall In mList
			Dim p_Pnts As MxDrawPoints = pCxWall.GetProfile(False).GetBoundingBox2
			MyBase.UnionBox(p_Pnts.Item(0), p_Pnts.Item(1))
		Next
		MyBase.ScaleBox(2)
	End Sub

	''' <summary>
	''' Builds an array of the walls' curves for FMMath.GetMaxBoundingBox. An empty list gives a
	''' zero-length array.
	''' </summary>
	Public Function GetMaxBoundings() As MxDrawPoints
		Dim arr(mList.Count - 1) As BelneVia.Geometry.CxGeometry
		For i As Integer = 0 To mList.Count - 1
			arr(i) = mList(i).Curve
		Next
		Return FMMath.GetMaxBoundingBox(arr)
	End Function

End Class
End Namespace
