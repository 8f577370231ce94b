' Recognizes brick walls from drawing lines and arcs and turns them into CxWall objects. Straight
' walls are grown outward from mWallArray by searching lines inside each enlarged wall outline,
' and walls found this way are queued and processed in turn until no new ones appear. Arc walls
' come from groups of parallel arcs whose spacing passes the width check. Doors, windows and other
' components are attached to a matching wall or become walls of their own. Walls held in
' mFollowParam.ListBoxWall are merged when collinear and of equal width, and SettingWall then
' removes short walls and reshapes some others.
Imports RaldaZa
Imports BelneVia
Imports BelneVia.Box
Imports BelneVia.Geometry

Namespace CxFmLib
''' <summary>
''' Brick-wall recognizer built on BaseWall; the steps below read and change shared state from the
''' base class (mRecoLineArc, mWallArray, mDrawDataClass, mFollowParam), so line segments erased or
''' box entries removed by one step are gone for the steps after it.
''' </summary>
Public Class RecoBrickWall
    Inherits BaseWall

    Protected mWallHandle As BrickWallHandle '砖墙识别的预处理函数
    Protected mMcdCol As New Collection '记录模型中每个柱对应的墙
    Public Sub New()
        MyBase.New()
    End Sub

#Region "识别砖墙"

    ''' <summary>
    ''' 识别弧形砖墙
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub RecoArcWall()
        ' Leaves early when there are no arcs at all, or none on the wall layer and colour, so
        ' GetGroupByParallelArc never gets an empty list.
        If mRecoLineArc.BoxArcArry.Count = 0 Then Exit Sub
        Dim mArrayCxArc As List(Of CxArc) = mRecoLineArc.BoxArcArry.GetListCxArc(mWallArray.WallLayerColor)
        If mArrayCxArc.Count = 0 Then Exit Sub
        Dim mGoupColl As Collection = GetGroupByParallelArc(mArrayCxArc)
        For Each ls As List(Of CxArc) In mGoupColl
            ' One arc alone cannot form a wall, because a wall needs two parallel arcs as its two
            ' faces, so groups with fewer than two arcs are skipped.
            If ls.Count < 2 Then Continue For
            Dim up As New UpdataCurrency
            ' GetArcGJ turns the group into centre arcs, each with a width and bulge; only results
            ' whose width passes mWidthSet.Contains with the arguments 0 and 5 become walls.
            Dim mResultArcWall = up.GetArcGJ(ls)
            For Each OutArc As UpdataCurrency.OutPutDataArcALL In mResultArcWall
                If mWidthSet.Contains(OutArc.Width, 0, 5) = False Then Continue For
                ' The wall is built from the centre arc's end points and bulge, so the arc shape
                ' is kept in the new CxWall, which goes straight into mWallCol.
                Dim mCxWall = CxWall.NewBrickWall(OutArc.OutArc.GetStartPoint, OutArc.OutArc.GetEndPoint, OutArc.Width, OutArc.Bulge)
                mDrawDataClass.mWallCol.Add(mCxWall)
            Next
        Next
    End Sub

    ''' <summary>
    ''' 根据墙边线进行识别
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub RecoWallByWall()
        Dim mCurCxWallArray As New Collection
        ' Queue of walls found while scanning; it is filled during the first pass and then drained
        ' by the While loop below.
        Dim mNextCxWallCol As New Collection
        '遍历第一次根据墙识别墙
        For i As Integer = 0 To mWallArray.Count - 1
            '有剩余的墙去判断是否有平行梁边线
            Dim plBeamS As MxDrawXLib.MxDrawPolyline = mWallArray.Item(i).ToPolyline()
            Dim stLayer As String = mWallArray.Item(i).LayerColor.GetLayer()
            Dim mAngle As Double = mWallArray.Item(i).Angle
            ' The outline is enlarged by 10 so that edge lines lying on or just beyond the wall's
            ' boundary still fall inside it; GetLinesByWall also filters by the wall's angle and
            ' layer.
            Dim plSS As MxDrawXLib.MxDrawPolyline = RaldaZa.MxBase.MxMath.PolylineUtil.ScalePolyline(plBeamS, 10.0)
            Dim lineCol As List(Of CxLine) = GetLinesByWall(plSS, mAngle, stLayer)
            If lineCol Is Nothing OrElse lineCol.Count = 0 Then Continue For
            ' GetGroupByPath splits the candidate lines into groups, and GetPricetionBeamEage1 may
            ' add new walls to mNextCxWallCol for each group.
            Dim mGroupCol As Collection = GetGroupByPath(plSS, lineCol)
            If mGroupCol Is Nothing Then Continue For
            For Each mLine As List(Of CxLine) In mGroupCol
                GetPricetionBeamEage1(mLine, mNextCxWallCol)
            Next
        Next
        '第一次遍历后有可能存在后面一批的墙
        Dim mCurCount As Integer = 1
        ' The Collection is 1-based and the head is removed on every pass, so mCurCount stays 1
        ' and this works as a first-in first-out queue; Count is re-read each time because
        ' GetPricetionBeamEage1 can append while the loop runs, and the loop ends only when a pass
        ' adds nothing.
        While mCurCount <= mNextCxWallCol.Count
            Dim curWall As Wall = mNextCxWallCol.Item(mCurCount)
            ' Each wall taken from the queue joins mWallArray before its own surroundings are
            ' searched, so it ends up with the first-pass walls.
            mWallArray.Add(curWall)
            mNextCxWallCol.Remove(mCurCount)
            Dim plSS As MxDrawXLib.MxDrawPolyline = curWall.ToPolyline()
            Dim mAngle As Double = curWall.Angle
            Dim plSSS As MxDrawXLib.MxDrawPolyline = RaldaZa.MxBase.MxMath.PolylineUtil.ScalePolyline(plSS, 10.0)
            Dim lineCol As List(Of CxLine) = GetLinesByWall(plSSS, mAngle, curWall.LayerColor.GetLayer())
            If lineCol Is Nothing OrElse lineCol.Count = 0 Then Continue While
            Dim mGroupCol As Collection = GetGroupByPath(plSSS, lineCol)
            If mGroupCol Is Nothing Then Continue While
            For Each mLine As List(Of CxLine) In mGroupCol
                GetPricetionBeamEage1(mLine, mNextCxWallCol)
            Next
        End While
    End Sub

    ''' <summary>
    ''' 去除边界内的所有线段
    ''' </summary>
    ''' <param name="plCol"></param>
    ''' <remarks></remarks>
    Protected Sub RemoveInPolyline(ByVal plCol As Collection, Optional scanl As Double = 20.0)
        ' A missing or empty collection is a no-op.
        If plCol Is Nothing OrElse plCol.Count = 0 Then Exit Sub
        For Each pl As MxDrawXLib.MxDrawPolyline In plCol
            ' Each boundary is enlarged by scanl (20 by default), and the bounding box of the
            ' enlarged outline gives a quick spatial query against the line boxes before the exact
            ' polygon test.
            Dim plS As MxDrawXLib.MxDrawPolyline = RaldaZa.MxBase.MxMath.PolylineUtil.ScalePolyline(pl, scanl)
            Dim mBoxPt As MxDrawXLib.MxDrawPoints = plS.GetBoundingBox2
            Dim mResutCol As List(Of ApiObject) = mRecoLineArc.BoxLineArry.GetInsectBox(mBoxPt(0), mBoxPt(1))
            For Each ln As CxLine In mResutCol
                ' A line is erased only when both of its ends lie inside the enlarged polygon;
                ' lines that cross the boundary are kept.
                If RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon(ln.StartPt, plS) = True AndAlso _
                    RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon(ln.EndPt, plS) = True Then
                    ln.Erased()
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' 合并其他构建，包括柱子，门窗，实体隔间, 将墙加入，然后生成当前墙
    ''' </summary>
    ''' <param name="pCxMcd">柱子或墙</param>
    ''' <remarks></remarks>
    Protected Function CombineOtherCxMcd(pCxMcd As CxMcd) As Boolean
        ' Collects the walls whose outline actually meets the component's box; these candidates
        ' are then narrowed down to the one wall that receives the component.
        Dim mCxWallByInsert As New List(Of CxWall)
        Dim mMinPt As MxDrawXLib.MxDrawPoint = Nothing, mMaxPt As MxDrawXLib.MxDrawPoint = Nothing
        pCxMcd.GetBoundingBox(mMinPt, mMaxPt)
        ' boxPl is built from the box before ScaleBoudingBox is called with 150, so the exact
        ' intersection test uses the component's own box, while the coarse test against each
        ' BoxCxWall uses the points after that call.
        Dim boxPl As MxDrawXLib.MxDrawPolyline = New CxBox(mMinPt, mMaxPt).ToPolyline()
        MxBase.MxMath.GeometryMath.ScaleBoudingBox(mMinPt, mMaxPt, 150)
        For Each mCxBox As BoxCxWall In mFollowParam.ListBoxWall
            If mCxBox.InsertctBox(mMinPt, mMaxPt) = False Then Continue For
            For i As Integer = 0 To mCxBox.Count - 1
                Dim tempCxWall = mCxBox.Item(i)
                If RaldaZa.MxBase.MxMath.GeometryMath.IsEntityInserct(boxPl, tempCxWall.GetProfile(False)) = False Then Continue For
                mCxWallByInsert.Add(tempCxWall)
            Next
        Next
        ' False tells the caller that no wall took the component.
        If mCxWallByInsert.Count = 0 Then Return False
        ' Narrowing order: first by whether the component's centre projects onto the wall, then,
        ' if more than one wall is left, by nearest distance; the first wall left in the list
        ' receives the component.
        GetMcdByWallEnd(pCxMcd, mCxWallByInsert)
        If mCxWallByInsert.Count = 1 Then
            AddDicWallOfMcd(pCxMcd, mCxWallByInsert(0))
            Return True
        End If
        ' If even the nearest wall is more than 5000 away, GetMcdByCloseWall leaves the list
        ' unchanged, and the first wall in it is still used.
        GetMcdByCloseWall(pCxMcd, mCxWallByInsert)
        AddDicWallOfMcd(pCxMcd, mCxWallByInsert(0))
        Return True
    End Function

    ''' <summary>
    ''' Finds walls that run along the component's StartLine: the line is extended by 200 at both
    ''' ends, and a band 200 wide around it gives the box filter; a wall must also have the same or
    ''' opposite angle, with tolerance 1, and overlap within distance 100.
    ''' </summary>
    Private Function GetListCxWall(ByVal pCxMcd As CxMcd) As List(Of CxWall)
        Dim mPt1 As MxDrawXLib.MxDrawPoint = MxBase.MxMath.GeometryMath.GetExtendPoint(pCxMcd.StartLine.StartPt, pCxMcd.StartLine.EndPt, 200)
        Dim mPt2 As MxDrawXLib.MxDrawPoint = MxBase.MxMath.GeometryMath.GetExtendPoint(pCxMcd.StartLine.EndPt, pCxMcd.StartLine.StartPt, 200)
        Dim mPs As MxDrawXLib.MxDrawPoints = MxBase.MxMath.GeometryMath.GetLineBoundPoints(mPt1, mPt2, 200)
        Dim plE As MxDrawXLib.MxDrawPolyline = MxBase.MxMath.PolylineUtil.NewPolyline(mPs, True)
        Dim result As New List(Of CxWall)
        Dim mMaxPs As MxDrawXLib.MxDrawPoints = plE.GetBoundingBox2
        For Each CBoxWall As BoxCxWall In mFollowParam.ListBoxWall
            If CBoxWall.InsertctBox(mMaxPs(0), mMaxPs(1)) = False Then Continue For
            For i As Integer = 0 To CBoxWall.Count - 1
                Dim mCxWall = CBoxWall.Item(i)
                If MxBase.MxMath.GeometryMath.IsSameOrInverseAngle(pCxMcd.StartLine.Angle, mCxWall.Angle, 1) = False Then Continue For
                If IsSegmentCoverSegment(mPt1, mPt2, mCxWall.Curve.GetStartPoint, mCxWall.Curve.GetEndPoint, 100) = True Then
                    result.Add(mCxWall)
                End If
            Next
        Next
        Return result
    End Function
    ''' <summary>
    ''' 判断线段相互覆盖
    ''' </summary>
    ''' <param name="linePt1"></param>
    ''' <param name="linePt2"></param>
    ''' <param name="lePt1"></param>
    ''' <param name="lePt2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsSegmentCoverSegment(ByVal linePt1 As MxDrawXLib.MxDrawPoint, linePt2 As MxDrawXLib.MxDrawPoint, lePt1 As MxDrawXLib.MxDrawPoint, lePt2 As MxDrawXLib.MxDrawPoint, Optional isCalEndPtCover As Integer = 10) As Boolean
        ' The first point's distance to the second segment's line must be within the tolerance.
        ' Coverage then needs an end of either segment to project onto the other.
        Dim mDis As Double = MxBase.MxMath.GeometryMath.GetPointToLineDistance(linePt1, lePt1, lePt2, True)
        If mDis > isCalEndPtCover Then Return False
        ' Example: segment (0,0)-(1000,0) against (-100,5)-(500,5): the distance is 5, within the
        ' default of 10; (-100,5) projects outside the first segment, but (500,5) projects onto
        ' it, so the result is True.
        If MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(lePt1, linePt1, linePt2) = True Then Return True
        If MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(lePt2, linePt1, linePt2) = True Then Return True
        If MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(linePt1, lePt1, lePt2) = True Then Return True
        If MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(linePt2, lePt1, lePt2) = True Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Attaches a door, window or hole to a wall lying along it; when no wall is found, the hole
    ''' itself is added as a wall, with its width set to 200 if mWidthSet does not accept it.
    ''' </summary>
    Protected Sub CombineWindow(ByVal pCxMcd As CxMcd)
        Dim mMcd As Mcd = pCxMcd.GetDoorWindowHole()
        Dim mCxWallArray As List(Of CxWall) = GetListCxWall(pCxMcd)
        If mCxWallArray.Count = 0 Then
            If mWidthSet.Contains(pCxMcd.GetDoorWindowHole().Width, 0, 5) = False Then
                mMcd.Width = 200
            End If
            mFollowParam.AddWall(mMcd)
            Return
        End If
        ' At least one wall exists here and any finite distance is smaller than Double.MaxValue,
        ' so mIndex is set before it is used; the wall whose start point is closest to the hole's
        ' line is chosen.
        Dim mIndex As Integer = -1
        Dim mDis As Double = Double.MaxValue
        For i As Integer = 0 To mCxWallArray.Count - 1
            Dim tempDis As Double = MxBase.MxMath.GeometryMath.GetPointToLineDistance(mCxWallArray(i).Curve.GetStartPoint, mMcd.Pt1, mMcd.Pt2, True)
            If mDis > tempDis Then
                mIndex = i
                mDis = tempDis
            End If
        Next
        mCxWallArray(mIndex).AddCxMcd(mMcd)
    End Sub

    ''' <summary>
    ''' Empties every box one wall at a time: the head wall is taken out, the walls it connects to
    ''' are merged into it, and it is then moved to LastWallCol.
    ''' </summary>
    Protected Sub ConnectCxWall1()
        Dim mWallArray As New List(Of CxWall)
        For Each Box As BoxCxWall In mFollowParam.ListBoxWall
            While Box.Count > 0
                Dim firWall As CxWall = Box.Item(0)
                Box.Remove(0)
                ConnectCxWallByPs1(firWall)
                mFollowParam.LastWallCol.Add(firWall)
            End While
        Next
    End Sub
    ''' <summary>
    ''' 连接墙
    ''' </summary>
    ''' <param name="pCxWall"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function ConnectCxWallByPs1(ByRef pCxWall As CxWall) As Integer
        ' Merges every collinear wall of about the same width that touches pCxWall into it; the
        ' search uses the profile enlarged by 15 as a box query, and the wall's ends extended by
        ' 10 each way for the overlap test.
        Dim mResultCol As Integer
        Dim mPlS As MxDrawXLib.MxDrawPolyline = MxBase.MxMath.PolylineUtil.ScalePolyline(pCxWall.GetProfile(False), 15)
        Dim mBoxPt As MxDrawXLib.MxDrawPoints = mPlS.GetBoundingBox2
        Dim mPt1 As MxDrawXLib.MxDrawPoint = MxBase.MxMath.GeometryMath.GetExtendPoint(pCxWall.Curve.GetStartPoint, pCxWall.Curve.GetEndPoint, 10)
        Dim mPt2 As MxDrawXLib.MxDrawPoint = MxBase.MxMath.GeometryMath.GetExtendPoint(pCxWall.Curve.GetEndPoint, pCxWall.Curve.GetStartPoint, 10)
        For i As Integer = 0 To mFollowParam.ListBoxWall.Count - 1
            Dim mBoxWallP As BoxCxWall = mFollowParam.ListBoxWall.Item(i)
            If mBoxWallP.InsertctBox(mBoxPt(0), mBoxPt(1)) = False Then Continue For
            Dim j As Integer = 0
            Dim mIsConn As Boolean = False
            While j < mBoxWallP.Count
                Dim tempCxWall = mBoxWallP.Item(j)
                ' The wall itself is skipped by Id.
                If pCxWall.Id = tempCxWall.Id Then
                    j = j + 1
                    Continue While
                End If
                If MxBase.MxMath.GeometryMath.IsTwoLineColinear(tempCxWall.Curve.GetStartPoint, tempCxWall.Curve.GetEndPoint, _
                                                               pCxWall.Curve.GetStartPoint, pCxWall.Curve.GetEndPoint) = False Then
                    j = j + 1
                    Continue While
                End If
                ' Widths must agree within 2; for example, 240 and 241 merge, while 240 and 200 do
                ' not.
                If Math.Abs(tempCxWall.Width - pCxWall.Width) > 2 Then
                    j = j + 1
                    Continue While
                End If
                If IsSegmentCoverSegment(tempCxWall.Curve.GetStartPoint, tempCxWall.Curve.GetEndPoint, mPt1, mPt2) = False Then
                    j = j + 1
                    Continue While
                End If
                ' The merged curve runs between the two of the four end points that lie furthest
                ' apart, so walls from 0 to 1000 and from 995 to 2000 on one line give 0 to 2000;
                ' the absorbed wall's components move over too.
                Dim mMaxPs As MxDrawXLib.MxDrawPoints = MxBase.MxMath.GeometryMath.GetMaxLenTwoPoint(pCxWall.Curve.GetStartPoint, _
                                                                             pCxWall.Curve.GetEndPoint, tempCxWall.Curve.GetStartPoint, tempCxWall.Curve.GetEndPoint)
                pCxWall.Curve = New CxLine(mMaxPs(0), mMaxPs(1))
                pCxWall.AddRangeCxMcd(tempCxWall.McdList())
                ' The search area and extended ends are rebuilt from the longer wall so that
                ' further neighbours beyond its new ends can be found.
                mPlS = MxBase.MxMath.PolylineUtil.ScalePolyline(pCxWall.GetProfile(True), 15)
                mBoxPt = mPlS.GetBoundingBox2
                mPt1 = MxBase.MxMath.GeometryMath.GetExtendPoint(pCxWall.Curve.GetStartPoint, pCxWall.Curve.GetEndPoint, 10)
                mPt2 = MxBase.MxMath.GeometryMath.GetExtendPoint(pCxWall.Curve.GetEndPoint, pCxWall.Curve.GetStartPoint, 10)
                ' j is left unchanged after the removal, so the loop reads index j again instead
                ' of stepping forward.
                mBoxWallP.Remove(j)
                mIsConn = True
            End While
            ' Setting i to -1 makes Next restart the scan at box 0, because the grown wall may now
            ' reach boxes passed earlier; this repeats until a full pass makes no merge.
            If mIsConn = True Then i = -1
        Next
        Return mResultCol
    End Function

    ''' <summary>
    ''' 通过剩余的柱子生成墙
    ''' </summary>
    ''' <param name="mcdArray"></param>
    ''' <remarks></remarks>
    Protected Sub CreateCxWallByUnionSurplusCxMcd(ByRef mcdArray As Collection)
        ' Box polyline from the fields mMinPt and mMaxPt; each non-window component's line is
        ' extended to where it crosses this box.
        Dim mBoxPl As MxDrawXLib.MxDrawPolyline = New CxBox(mMinPt, mMaxPt).ToPolyline()
        For Each pCxMcd As CxMcd In mcdArray
            Dim mMcd As Mcd = pCxMcd.GetDoorWindowHole()
            If mMcd Is Nothing Then Continue For
            Dim mWidth As Integer = mMcd.Width
            Dim mPt1 As MxDrawXLib.MxDrawPoint = mMcd.Pt1, mPt2 As MxDrawXLib.MxDrawPoint = mMcd.Pt2
            ' Windows keep their own end points, and their width is replaced by 200 when
            ' IsContainsWidth with 0 and 5 rejects it.
            If TypeOf pCxMcd Is CxWindow Then
                If IsContainsWidth(mWidth, 0, 5) = False Then mWidth = 200
            Else
                Dim mLine As MxDrawXLib.MxDrawLine = MxBase.MxGraphic.GraphicConstruct.ConstructLine(mPt1, mPt2)
                ' For other components the line is extended (McIntExtPoly) to meet the box
                ' polyline; a band of 5 around the span between the first two crossings is scanned
                ' for wall entities on the wall layer.
                Dim mPrs As MxDrawXLib.MxDrawPoints = mBoxPl.IntersectWith(mLine, MxDrawXLib.MCAD_McExtendOption.McIntExtPoly)
                Dim mPsScan As MxDrawXLib.MxDrawPoints = MxBase.MxMath.GeometryMath.GetLineBoundPoints(mPrs(0), mPrs(1), 5)
                Dim midPoint As MxDrawXLib.MxDrawPoint = MxBase.MxMath.GeometryMath.GetCenterPoint(mPt1, mPt2)

                '查找一个认为靠近内轮廓线的墙
                Dim mWallList As List(Of MxDrawXLib.MxDrawEntity) = MxBase.MxGraphic.GraphicFilter.GetEntityOfPs(mPsScan, mDrawDataClass.WallLayer, ConstantDef.McDbTextString定制实体隔间名字, True)
                If mWallList Is Nothing Then
                    If IsContainsWidth(mWidth, 0, 5) = False Then mWidth = 200
                Else
                    Dim findIndex As Integer = -1
                    Dim mDis As Double = Double.MaxValue
                    For i As Integer = 0 To mWallList.Count - 1
                        Dim tempCustomEntity As MxDrawXLib.MxDrawCustomEntity = mWallList(i)
                        Dim tempId As String = tempCustomEntity.ObjectID.ToString
                        ' Only entities whose ObjectID string is a key in mWallCol count, and they
                        ' must be parallel to the component within 0.001; the nearest is judged by
                        ' the closer of its two ends to the component's midpoint.
                        If mDrawDataClass.mWallCol.Contains(tempId) = False Then Continue For
                        Dim tempCxWall As CxWall = mDrawDataClass.mWallCol(tempId)
                        If MxBase.MxMath.GeometryMath.IsParallel(tempCxWall.Curve.GetStartPoint(), tempCxWall.Curve.GetEndPoint(), mPt1, mPt2, 0.001) = False Then Continue For
                        Dim tempMinDis As Double = midPoint.DistanceTo(tempCxWall.Curve.GetStartPoint)
                        Dim disP As Double = midPoint.DistanceTo(tempCxWall.Curve.GetEndPoint)
                        If tempMinDis > disP Then tempMinDis = disP
                        If mDis > tempMinDis Then
                            mDis = tempMinDis
                            findIndex = i
                        End If
                    Next
                    If findIndex = -1 Then
                        '如果没有找到墙，则默认200
                        If IsContainsWidth(mWidth, 0, 5) = False Then mWidth = 200
                    Else
                        ' The component's ends are dropped perpendicularly onto the chosen wall's
                        ' line, and that wall's width is copied, so the new wall lines up with the
                        ' wall beside it.
                        Dim tempCxCxWall As CxWall = mDrawDataClass.mWallCol(mWallList(findIndex).ObjectID.ToString)
                        mPt1 = MxBase.MxMath.GeometryMath.GetPedalPoint(mPt1, tempCxCxWall.Curve.GetStartPoint(), tempCxCxWall.Curve.GetEndPoint())
                        mPt2 = MxBase.MxMath.GeometryMath.GetPedalPoint(mPt2, tempCxCxWall.Curve.GetStartPoint(), tempCxCxWall.Curve.GetEndPoint())
                        mWidth = tempCxCxWall.Width
                    End If
                End If
            End If
            ' The new straight wall (bulge 0) carries a Mcd spanning its full length with the
            ' component's McdDim and is registered through mFollowParam.AddWall.
            Dim tempCxWalls As CxWall = CxWall.NewBrickWall(mPt1, mPt2, mWidth, 0)
            Dim tempMcd As New Mcd(mPt1, mPt2)
            tempMcd.McdDim = pCxMcd.McdDim
            tempCxWalls.AddCxMcd(tempMcd)
            mFollowParam.AddWall(tempCxWalls)
        Next
    End Sub '根据多余的柱子创建墙

#End Region

#Region "合并重叠的墙"

    ''' <summary>
    ''' Replaces the list with the walls that the component's box centre does not project onto; when
    ''' there are none, the list stays as it was. It is ByRef, so the caller sees the replacement.
    ''' </summary>
    Private Sub GetMcdByWallEnd(ByVal pCxMcd As CxMcd, ByRef listWall As List(Of CxWall))
        Dim mMinPt As MxDrawXLib.MxDrawPoint = Nothing, mMaxPt As MxDrawXLib.MxDrawPoint = Nothing
        pCxMcd.GetBoundingBox(mMinPt, mMaxPt)
        Dim midPt As MxDrawXLib.MxDrawPoint = MxBase.MxMath.GeometryMath.GetCenterPoint(mMinPt, mMaxPt)
        Dim mRemoveCol As New List(Of CxWall)
        For Each pCxwall As CxWall In listWall
            If MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(midPt, pCxwall.Curve.GetStartPoint(), pCxwall.Curve.GetEndPoint()) = False Then
                mRemoveCol.Add(pCxwall)
            End If
        Next
        If mRemoveCol.Count = 0 Then Exit Sub
        listWall = mRemoveCol
    End Sub

    ''' <summary>
    ''' 需求筛选相交的墙中距离墙最近的墙
    ''' </summary>
    ''' <param name="pCxMcd"></param>
    ''' <param name="listWall"></param>
    ''' <remarks></remarks>
    Private Sub GetMcdByCloseWall(ByVal pCxMcd As CxMcd, ByRef listWall As List(Of CxWall))
        ' Keeps only the wall nearest to the component's box centre, measured by GetCloseLength;
        ' for example, distances 300 and 1200 leave only the first wall, while a nearest distance
        ' above 5000 leaves the list unchanged.
        Dim mIndex As Integer
        Dim mMinDis As Double = Double.MaxValue
        Dim mMinPt As MxDrawXLib.MxDrawPoint = Nothing
        Dim mMaxPt As MxDrawXLib.MxDrawPoint = Nothing
        pCxMcd.GetBoundingBox(mMinPt, mMaxPt)
        Dim midPt As MxDrawXLib.MxDrawPoint = MxBase.MxMath.GeometryMath.GetCenterPoint(mMinPt, mMaxPt)
        For i As Integer = 0 To listWall.Count - 1
            Dim mDis As Double = listWall(i).Curve.GetCloseLength(midPt, False)
            If mMinDis > mDis Then
                mMinDis = mDis
                mIndex = i
            End If
        Next
        If mMinDis > 5000 Then Exit Sub
        Dim tempCxWall As New List(Of CxWall)
        tempCxWall.Add(listWall(mIndex))
        listWall = tempCxWall
    End Sub

    ''' <summary>
    ''' 给墙添加柱子映射
    ''' </summary>
    ''' <param name="pCxMcd"></param>
    ''' <param name="pCxWall"></param>
    ''' <remarks></remarks>
    Private Sub AddDicWallOfMcd(ByVal pCxMcd As CxMcd, ByVal pCxWall As CxWall)
        ' GetMcd builds the component's Mcd against this wall's curve, and the result is stored on
        ' the wall.
        Dim mMcd As Mcd = pCxMcd.GetMcd(pCxWall.Curve)
        pCxWall.AddCxMcd(mMcd)
    End Sub
#End Region

#Region "设置墙的数值"

    ''' <summary>
    ''' 设置墙的数值
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub SettingWall()
        ' mWallCol is 1-based; the index is not advanced after a removal because the next wall
        ' moves into the same place. Walls shorter than 50 are dropped, and arc walls are left
        ' unchanged.
        Dim mCurCount As Integer = 1
        While mCurCount <= mDrawDataClass.mWallCol.Count
            Dim curWall As CxWall = mDrawDataClass.mWallCol.Item(mCurCount)
            If curWall.Curve.Distance() < 50 Then
                mDrawDataClass.mWallCol.Remove(mCurCount)
                Continue While
            End If
            If TypeOf curWall.Curve Is CxArc Then
                mCurCount = mCurCount + 1
                Continue While
            End If
            Dim mWidth As Integer
            ' The wall's length, not its width, is matched against the standard widths. If it
            ' matches a value smaller than the current width, the curve is replaced by one through
            ' the old midpoint, turned 90 degrees, with half the old width passed for each
            ' side. For example, a wall 1000 wide with a 240-long curve becomes 240 wide.
            If IsContainsWidth(curWall.Curve.Distance(), mWidth) = True Then
                If mWidth < curWall.Width Then
                    Dim mCxLine As CxLine = curWall.Curve
                    Dim pt1 As MxDrawXLib.MxDrawPoint = MxBase.MxMath.GeometryMath.GetCenterPoint(mCxLine.StartPt, mCxLine.EndPt)
                    Dim ptR As MxDrawXLib.MxDrawPoint() = MxBase.MxMath.GeometryMath.GetPedalLine(pt1, mCxLine.GetRadian(), curWall.Width / 2, curWall.Width / 2)
                    curWall.Curve = New BelneVia.Geometry.CxLine(ptR(0), ptR(1))
                    curWall.Width = mWidth
                End If
            End If
            mCurCount = mCurCount + 1
        End While
    End Sub

#End Region

#Region "识别墙的边界"
    ''' <summary>
    ''' 通过边界线识别端头线
    ''' </summary>
    ''' <param name="pWall"></param>
    ''' <remarks></remarks>
    Protected Sub GetOtherWallEageLine(ByRef pWall As Wall)
        '墙的第一条线的两个端头
        Dim pCxLine As CxLine = pWall.GetList1End
        ' For each of the four ends of the wall's two edge lines, an end-cap line on the same
        ' layer is looked up; every line found is added to the wall.
        Dim eageLayer As String = pWall.LayerColor.GetLayer()
        Dim tLine As CxLine = GetWallEndLineByPt(pCxLine.StartPt, eageLayer, pCxLine.Angle)
        If tLine IsNot Nothing Then pWall.AddWallLine(tLine)
        tLine = GetWallEndLineByPt(pCxLine.EndPt, eageLayer, pCxLine.Angle)
        If tLine IsNot Nothing Then pWall.AddWallLine(tLine)
        '墙的第二条线的两个端头
        pCxLine = pWall.GetList2End
        tLine = GetWallEndLineByPt(pCxLine.StartPt, eageLayer, pCxLine.Angle)
        If tLine IsNot Nothing Then pWall.AddWallLine(tLine)
        tLine = GetWallEndLineByPt(pCxLine.EndPt, eageLayer, pCxLine.Angle)
        If tLine IsNot Nothing Then pWall.AddWallLine(tLine)
    End Sub

    Private Function GetWallEndLineByPt(ByVal pt As MxDrawXLib.MxDrawPoint, ByVal layer As String, ByVal ang As Double) As CxLine
        ' Looks within a box of size 10 around pt for a line on the same layer whose angle matches
        ' ang, or its reverse, within 1, and which has an end within 2 of pt; the first match is
        ' erased and then returned.
        Dim mCxBox As CxBox = New CxBox(pt, 10)
        Dim mResultCol As List(Of ApiObject) = mRecoLineArc.BoxLineArry.GetInsectBox(mCxBox.mMinPt, mCxBox.mMaxPt)
        For Each apObj As CxLine In mResultCol
            If layer <> apObj.Layer Then Continue For
            If MxBase.MxMath.GeometryMath.IsSameOrInverseAngle(ang, apObj.Angle, 1) = False Then Continue For
            If pt.IsEqualTo(apObj.StartPt, 2) = True Then
                apObj.Erased()
                Return apObj
            ElseIf pt.IsEqualTo(apObj.EndPt, 2) = True Then
                apObj.Erased()
                Return apObj
            End If
        Next
        Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' Returns the brick-wall layer constant as this recognizer's component type.
    ''' </summary>
    Public Overrides Function GetComponentType() As String
        Return ConstantDef.McDbTextStringLayerCxBrickWall
    End Function

End Class

End Namespace
