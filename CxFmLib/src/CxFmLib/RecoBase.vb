' Abstract base for component recognizers that holds the recognition window (mMinPt/mMaxPt plus
' the original mOriBox), the floor number and the axis manager. Results collect in mIdSet, which
' holds entity IDs, and in mListReMoveId, which holds curves lying on closed boundaries.
' SetAxisHandle or SetBox must run first, because EliminateTageedData filters by mMinPt/mMaxPt.
' The grouping helpers turn a CxLine list into a VB Collection of List(Of CxLine); the distance,
' layer and color variants empty the list they receive. Subclasses supply GetComponentType, which
' GetErrPrefix joins with the floor number.
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath.GeometryMath
Imports RaldaZa.MxBase.MxMath.PolylineUtil
Imports BelneVia
Imports BelneVia.Box
Imports BelneVia.Geometry
Imports RenraRio
Imports DorroVio
Imports MxDrawXLib

Namespace CxFmLib
Public MustInherit Class RecoBase
    '构件类型
    Public MustOverride Function GetComponentType() As String

    Protected mMinPt As MxDrawPoint
    Protected mMaxPt As MxDrawPoint
    ''' <summary>
    ''' 楼层号
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property mFloorNum As Integer
    Protected mFilterClass As FilterClass = New FilterClass
    ''' <summary>
    ''' 轴网操作句柄
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Property AxisHandle As AxisManager
    ''' <summary>
    ''' 全局
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Property mSameTextEntityCalss As SameTextEntityCalss = New SameTextEntityCalss
    ''' <summary>
    ''' Original range kept for later filtering; both setters store it even when mMinPt/mMaxPt come
    ''' from the axis grid.
    ''' </summary>
    Protected mOriBox As CxBox

    '恢复失败的图元句柄
    Public mIdSet As CXObjIdSet = New CXObjIdSet
    ''' <summary>
    ''' One entry per boundary polyline that had at least one matching curve, added by
    ''' RemoveInPolylineCurve.
    ''' </summary>
    Protected mListReMoveId As List(Of CurveInCloseEage) = New List(Of CurveInCloseEage)
    ''' <summary>
    ''' 设置轴网操作句柄
    ''' </summary>
    ''' <param name="pAxisHandle">轴网操作句柄</param>
    ''' <remarks></remarks>
    Public Sub SetAxisHandle(pAxisHandle As AxisManager, oriBox As CxBox)
        '原始范围 过滤时需要
        mOriBox = oriBox
        Me.AxisHandle = pAxisHandle
        ' The axis bounding is used only with more than five axes and IsMappingAxisDim true: six
        ' mapped axes take points 0 and 1 of GetBounding, five axes fall back to oriBox.
        If pAxisHandle.GetListAxisInstance.Count > 5 AndAlso pAxisHandle.IsMappingAxisDim Then
            Dim points As MxDrawPoints = pAxisHandle.GetBounding()
            Me.mMinPt = points.Item(0)
            Me.mMaxPt = points.Item(1)
        Else
            Me.mMinPt = oriBox.mMinPt
            Me.mMaxPt = oriBox.mMaxPt
        End If
    End Sub
    ''' <summary>
    ''' 设置范围
    ''' </summary>
    ''' <param name="minPt"></param>
    ''' <param name="maxPt"></param>
    ''' <remarks></remarks>
    Public Sub SetBox(minPt As MxDrawPoint, maxPt As MxDrawPoint)
        mOriBox = New CxBox(minPt, maxPt)
        Me.mMinPt = minPt
        Me.mMaxPt = maxPt
    End Sub
    ''' <summary>
    ''' 按原始轴网线分组
    ''' </summary>
    ''' <param name="centerPath"></param>
    ''' <param name="mListLe"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetGroupByXline(centerPath As MxDrawPolyline, mListLe As List(Of CxLine)) As Collection
        Dim layerPref As Integer = 0
        Dim col As Collection = New Collection
        ' Each line joins the first group whose first member's angle matches, so the group key
        ' never drifts as lines are added; otherwise it starts a new group.
        For Each lele In mListLe
            ' Lines ending inside centerPath are passed to Reverse2 before their angle is read, so
            ' orientation relative to the path affects grouping.
            If IsPointInPolygon(lele.EndPt, centerPath) Then
                lele.Reverse2()
            End If

            ' CInt rounds ties to even (44.5 gives 44, 45.5 gives 46), while the group angle it is
            ' compared with stays unrounded.
            Dim lAngle As Double = CInt(lele.Angle)
            Dim bFind As Boolean = False
            For Each li In col
                Dim list As List(Of CxLine) = li
                Dim lCurGroupAngle As Double = list.Item(0).Angle
                If IsSameAngle(lCurGroupAngle, lAngle, 1) Then
                    list.Add(lele)
                    bFind = True
                    Exit For
                End If
            Next
            If bFind Then

            Else
                Dim listA As List(Of CxLine) = New List(Of CxLine)
                listA.Add(lele)
                col.Add(listA)
            End If
        Next
        Return col
    End Function
    ''' <summary>
    ''' 按距离分组
    ''' </summary>
    ''' <param name="mListLe"></param>
    ''' <param name="inDist"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetGroupByDist(mListLe As List(Of CxLine), inDist As Double) As Collection
        Dim col As Collection = New Collection
        ' Consumes mListLe, which is the caller's list object, so it is empty on return.
        Do Until mListLe.Count = 0
            Dim list As List(Of CxLine) = New List(Of CxLine)
            list.Add(mListLe(0))
            mListLe.RemoveAt(0)
            Dim i As Integer = 0
            ' i is never advanced, so only the head of the remaining list is tried and a group is
            ' a run of consecutive lines; the input order decides the groups.
            Do Until i >= mListLe.Count
                Dim l2 As CxLine = mListLe(i)
                Dim l1 As CxLine = list.Item(list.Count - 1)
                ' Compared with the most recently added line. With inDist 120 and lines at offsets
                ' 0, 100, 250: 0 and 100 group, then 250 is 150 away, so it opens a new group.
                Dim dDist As Double = GetPointToLineDistance(l1.StartPt, l2.StartPt, l2.EndPt, True)
                If dDist > inDist Then
                    Exit Do
                End If
                ' Also requires overlap: a start point of either line must project onto the other
                ' segment, otherwise the run ends even at a small distance.
                If Not (IsPointProjectOnSegment(l2.StartPt, l1.StartPt, l1.EndPt) OrElse IsPointProjectOnSegment(l1.StartPt, l2.StartPt, l2.EndPt)) Then
                    Exit Do
                End If
                list.Add(l2)
                mListLe.RemoveAt(i)
            Loop
            col.Add(list)
        Loop
        Return col
    End Function
    ''' <summary>
    ''' 按层分组
    ''' </summary>
    ''' <param name="mListLe"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetGroupByLayer(ByRef mListLe As List(Of CxLine)) As Collection
        Dim col As Collection = New Collection
        ' Takes the head line, then moves every remaining line on the same layer into its group
        ' wherever it sits; others are skipped by advancing i. Order within groups is kept and the
        ' ByRef list ends empty.
        Do Until mListLe.Count = 0
            Dim list As List(Of CxLine) = New List(Of CxLine)
            list.Add(mListLe(0))
            mListLe.RemoveAt(0)
            Dim i As Integer = 0
            Do Until i >= mListLe.Count
                Dim l2 As CxLine = mListLe(i)
                If list(0).Layer <> l2.Layer Then
                    i = i + 1
                    Continue Do
                End If
                list.Add(l2)
                mListLe.RemoveAt(i)
            Loop
            col.Add(list)
        Loop
        Return col
    End Function
    ''' <summary>
    ''' 按颜色分组
    ''' </summary>
    ''' <param name="mListLe"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetGroupByColor(ByRef mListLe As List(Of CxLine)) As Collection
        Dim col As Collection = New Collection
        ' Same sweep as GetGroupByLayer but keyed on Color.
        Do Until mListLe.Count = 0
            Dim list As List(Of CxLine) = New List(Of CxLine)
            list.Add(mListLe(0))
            mListLe.RemoveAt(0)
            Dim i As Integer = 0
            Do Until i >= mListLe.Count
                Dim l2 As CxLine = mListLe(i)
                If list(0).Color <> l2.Color Then
                    i = i + 1
                    Continue Do
                End If
                list.Add(l2)
                mListLe.RemoveAt(i)
            Loop
            col.Add(list)
        Loop
        Return col
    End Function
    ''' <summary>
    ''' 删除在闭合边界上的图元
    ''' </summary>
    ''' <param name="plCol"></param>
    ''' <param name="scanl">内扫描距离</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function RemoveInPolylineCurve(plCol As Collection, Optional scanl As Double = 20) As Boolean
        ' Returns False only for a missing or empty collection; otherwise True whether or not
        ' anything matched.
        If plCol Is Nothing OrElse plCol.Count = 0 Then
            Return False
        End If
        Dim filter As String = "=LX_GUID,""Closed Area!"
        For Each pl As MxDrawPolyline In plCol
            ' The selection region is pl passed through ScalePolyline with scanl; the nearness
            ' tests below still use pl itself.
            Dim scalePl As MxDrawPolyline = ScalePolyline(pl, scanl)
            Dim mxpts As MxDrawPoints = ToPoints(scalePl)
            Dim listE As List(Of MxDrawEntity) = GraphicFilter.GetEntityOfPs(mxpts, "", filter, True, False)
            If (listE Is Nothing) Then
                Continue For
            End If
            Dim listCuv As List(Of MxDrawCurve) = New List(Of MxDrawCurve)()
            ' Non-curve entities go straight into mIdSet; a curve reaches mIdSet and listCuv only
            ' after passing every test, since each failed test skips to the next entity.
            For Each e As MxDrawEntity In listE
                If TypeOf e Is MxDrawCurve Then
                    Dim mcuv As MxDrawCurve = CType(e, MxDrawCurve)

                    ' A curve needs its start and its midpoint (half of GetLength2) inside pl or
                    ' within scanl of it.
                    Dim bCurveClosePr As Boolean = IsClosePolePoint(pl, mcuv.GetStartPoint(), scanl)
                    If Not bCurveClosePr Then
                        Continue For
                    End If
                    Dim pt As MxDrawPoint = mcuv.GetPointAtDist2(mcuv.GetLength2() / 2)
                    Dim bMiddleClosePt As Boolean = IsClosePolePoint(pl, pt, scanl)
                    If Not bMiddleClosePt Then
                        Continue For
                    End If
                    If TypeOf e Is MxDrawPolyline Then
                        Dim plCuv As MxDrawPolyline = CType(e, MxDrawPolyline)
                        ' After merging colinear vertices with tolerance 1, every vertex must be
                        ' near the boundary, since start and midpoint alone do not show a polyline
                        ' leaving it; other curves only check the end point.
                        plCuv = MergeColinearPoint(plCuv, 1)
                        Dim bVertexOut As Boolean = False
                        For n = 0 To plCuv.NumVerts - 1
                            If Not IsClosePolePoint(pl, plCuv.GetPointAt(n), scanl) Then
                                bVertexOut = True
                                Exit For
                            End If
                        Next
                        If bVertexOut Then
                            Continue For
                        End If
                    Else
                        Dim bEndClosePr As Boolean = Me.IsClosePolePoint(pl, mcuv.GetEndPoint(), scanl)
                        If Not bEndClosePr Then
                            Continue For
                        End If
                    End If

                    ' Curves longer than the boundary by more than 10000 are dropped, e.g.
                    ' perimeter 4000 and curve 15000 differ by 11000.
                    If mcuv.GetLength2() - pl.GetLength2() > 10000 Then
                        Continue For
                    End If

                    listCuv.Add(mcuv)
                End If
                Me.mIdSet.Add(e.ObjectID)
            Next
            If listCuv.Count > 0 Then
                Me.mListReMoveId.Add(New CurveInCloseEage(pl, listCuv))
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' 判断点是否在闭合边界上,或者一定范围内
    ''' </summary>
    ''' <param name="poleProfile">看成一条闭合曲线</param>
    ''' <param name="pt">点</param>
    ''' <param name="presion">范围距离</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsClosePolePoint(poleProfile As MxDrawPolyline, pt As MxDrawPoint, presion As Double) As Boolean
        pt.z = 0
        If poleProfile.PointInPolygon(pt.x, pt.y) Then
            Return True
        End If
        Dim cloPoint As MxDrawPoint = poleProfile.GetClosestPointTo2(pt, False)
        Dim dist As Double = pt.DistanceTo(cloPoint)
        ' Strict comparison: with presion 20 a closest-point distance of 19.9 counts, 20 does not.
        If dist < presion Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' 获取操作句柄 后面可以扩展为复杂的 不同情况的句柄
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function GetHandle() As CxDrawHandle
        Return Nothing
    End Function
    ''' <summary>
    '''   返回前缀
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetErrPrefix() As String
        ' E.g. floor 3 with component type "Wall" gives "3层Wall:".
        Return String.Format("{0}层{1}:", mFloorNum, GetComponentType)
    End Function
    ''' <summary>
    ''' 删除类型相同的图元
    ''' </summary>
    ''' <param name="tagType">图元类型</param>
    ''' <remarks></remarks>
    Protected Sub EliminateTageedData(tagType As ETaggedType)
        ' Uses the current window, so SetAxisHandle or SetBox must come first; ETaggedType.Empty
        ' is passed as the type argument of the query.
        Dim ltag As List(Of MxDrawEntity) = GraphicFilterTagged.GetVisibleTagged(mMinPt, mMaxPt, ETagged.struct, ETaggedType.Empty, Nothing, Nothing)
        If ltag Is Nothing OrElse ltag.Count = 0 Then
            Return
        End If
        For Each e As MxDrawEntity In ltag
            Dim lvalue As ETaggedType = GraphicFilterTagged.GetTaggedValue(e, ETagged.struct)
            ' Entities tagged with tagType or left Empty are kept; any other struct tag sends the
            ' entity to mIdSet.
            If lvalue = tagType OrElse lvalue = ETaggedType.Empty Then
                Continue For
            End If
            Me.mIdSet.Add(e.ObjectID)
        Next
    End Sub

    ''' <summary>
    ''' Pairs a boundary polyline with the curves found lying along it.
    ''' </summary>
    Protected Class CurveInCloseEage
        Public Sub New(Eage As MxDrawPolyline, ListCurve As List(Of MxDrawCurve))
            Me.Eage = Eage
            Me.ListCurve = ListCurve
        End Sub

        Public Eage As MxDrawPolyline
        Public ListCurve As List(Of MxDrawCurve)
    End Class

    Public CustomsRecoParam As CustomRecoParam = New CustomRecoParam
End Class

Public Class CustomRecoParam
    Public Property DrawingRegion As RenraRio.DrawingRegion

    ''' <summary>
    ''' 是否存在核心筒
    ''' </summary>
    ''' <returns></returns>
    Public Function HasCoreWall() As Boolean
        If DrawingRegion Is Nothing Then
            Return False
        End If
        ' True when the region's Types contains the core-wall component type; a missing region
        ' gives False above.
        Return DrawingRegion.Types.Contains(ComponetTypeDefine.Component_類型_核心筒)
    End Function
End Class
End Namespace
