' These routines build and prune lists of support points (ZzPoint) for custom rebar, then order
' them into one path with bulges. GetListZzPoint collects polyline vertices as points, merging any
' that lie within 300 units. GetListSameCurve groups each point under the polyline it lies on, and
' GetNewPolyline sorts the groups and their points, using GetBugle to give each point on an arc
' group the bulge to its successor. The ExZz* routines prune lists in place by containment,
' crossing, distance, wall direction and width, or beam height. Each pruning loop advances its
' index only when nothing was removed at that position.
Imports MxDrawXLib
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxGraphic
Imports BelneVia
Imports RenraRio.XDbInstance


Namespace CxFmLib
Partial Public Class CustomRebarFun

    '墙边柱和地梁碰撞
    Private Shared Sub ExZzPointAboutDLJCAndColumn(ByRef listPole As List(Of ZzPoint), ByRef listDljc As List(Of ZzPoint))
        ' Walks listDljc by index and removes any entry whose geometry contains or crosses the
        ' geometry of any pole; listPole itself is never changed.
        Dim i As Integer = 0
        Do Until i > listDljc.Count - 1
            For Each item In listPole
                Dim polineDljc As MxDrawPolyline = listDljc(i).mXInstance.GetGeometry
                Dim polineDljcZz As MxDrawPolyline = item.mXInstance.GetGeometry
                ' The containment test is one-way: it asks whether the listDljc polyline contains
                ' the pole polyline, not the reverse.
                Dim pReult As Boolean = PolylineUtil.IsContains(polineDljc, polineDljcZz)
                Dim pIntersect As MxDrawPoints = polineDljc.IntersectWith(polineDljcZz, MCAD_McExtendOption.mcExtendNone)
                If pReult = True Then
                    ' Continue Do leaves the For Each and skips i += 1, so the element that shifts
                    ' into slot i is tested next.
                    listDljc.RemoveAt(i) : Continue Do
                End If
                If Not pIntersect Is Nothing Then
                    If pIntersect.Count > 0 Then
                        listDljc.RemoveAt(i) : Continue Do
                    End If
                End If
            Next
            i += 1
        Loop
    End Sub

    '零时柱中相同重心的柱
    Private Shared Sub ExZzSamePoint(ByRef listPoint As List(Of ZzPoint))
        ' Same pruning as above but within one list: an entry is dropped when its polyline
        ' contains or crosses any other entry's polyline.
        Dim i As Integer = 0
        Do Until i > listPoint.Count - 1
            ' The For upper bound is fixed when the loop starts; this is harmless because the loop
            ' is left as soon as an element is removed.
            For j = 0 To listPoint.Count - 1
                Dim item As ZzPoint = listPoint(j)
                If i = j Then Continue For
                Dim polineDljc As MxDrawPolyline = listPoint(i).mXInstance.GetGeometry
                Dim polineDljcZz As MxDrawPolyline = item.mXInstance.GetGeometry
                Dim pReult As Boolean = PolylineUtil.IsContains(polineDljc, polineDljcZz)
                Dim pIntersect As MxDrawPoints = polineDljc.IntersectWith(polineDljcZz, MCAD_McExtendOption.mcExtendNone)
                If pReult = True Then
                    ' Example: if A and B cross and A comes first, A is removed at i = 0; B then
                    ' moves to slot 0, has no partner left and survives.
                    listPoint.RemoveAt(i) : Continue Do
                End If
                If Not pIntersect Is Nothing Then
                    If pIntersect.Count > 0 Then
                        listPoint.RemoveAt(i) : Continue Do
                    End If
                End If
            Next
            i += 1
        Loop
    End Sub

    '零时柱和正式柱不能重复
    Private Shared Sub ExZzPoint(ByRef listFirst As List(Of ZzPoint), ByRef listSecond As List(Of ZzPoint))
        ' Removes from listSecond every point lying within 300 units of any point in listFirst;
        ' listFirst is left untouched.
        Dim i As Integer = 0
        Do Until i > listSecond.Count - 1
            For Each item In listFirst
                If GeometryMath.IsSamePoint(item.pt, listSecond(i).pt, 300) Then
                    listSecond.RemoveAt(i) : Continue Do
                End If
            Next
            i += 1
        Loop
    End Sub

    '墙体碰撞
    Private Shared Sub ExZzPointAboutCoreWall(startPt As MxDrawPoint, endPt As MxDrawPoint, ByRef listZzPoint As List(Of ZzPoint))
        ' Resolves crossing wall outlines in one list, using each wall's direction relative to
        ' startPt–endPt and its Width to decide which wall to remove.
        Dim i As Integer = 0
        Do Until i > listZzPoint.Count - 1
            For Each item In listZzPoint
                If listZzPoint(i).mHandle = item.mHandle Then Continue For
                ' Both mXInstance values are later treated as XInstanceCoreWall, so every entry
                ' here must carry that instance type.
                Dim polineWall As MxDrawPolyline = listZzPoint(i).mXInstance.GetGeometry
                Dim polineWallZz As MxDrawPolyline = item.mXInstance.GetGeometry
                Dim pIntersect As MxDrawPoints = polineWall.IntersectWith(polineWallZz, MCAD_McExtendOption.mcExtendNone)
                If Not pIntersect Is Nothing Then
                    If pIntersect.Count > 0 Then
                        Dim baseCoreWall As XInstanceCoreWall = listZzPoint(i).mXInstance
                        Dim baseCoreWall2 As XInstanceCoreWall = item.mXInstance
                        ' The 0.01 value is the tolerance passed to the parallel test.
                        Dim isParallel1 As Boolean = GeometryMath.IsParallel(startPt, endPt, baseCoreWall.StartPt, baseCoreWall.EndPt, 0.01, False)
                        Dim isParallel2 As Boolean = GeometryMath.IsParallel(startPt, endPt, baseCoreWall2.StartPt, baseCoreWall2.EndPt, 0.01, False)
                        ' Example: both walls parallel with widths 300 at i and 200 as item: 300
                        ' >= 200, so the 200 wall is removed. When the wall at i is parallel and
                        ' the item is not, neither wall is removed at this pairing.
                        If isParallel1 AndAlso isParallel2 Then
                            If baseCoreWall.Width >= baseCoreWall2.Width Then
                                ' Continue Do exits the For Each right after Remove, so the
                                ' enumerator never advances over the changed list.
                                listZzPoint.Remove(item) : Continue Do
                            End If
                        ElseIf (Not isParallel1) AndAlso isParallel2 Then
                            listZzPoint.Remove(item) : Continue Do
                        ElseIf (Not isParallel1) AndAlso Not isParallel2 Then
                            If baseCoreWall.Width >= baseCoreWall2.Width Then
                                listZzPoint.Remove(item) : Continue Do
                            End If
                        End If
                    End If
                End If
            Next
            i += 1
        Loop
    End Sub

    '梁碰撞
    Private Shared Sub ExZzPointAboutBeam(ByRef listZzPoint As List(Of ZzPoint))
        ' For points within 300 units of each other, removes the one whose pBeamHeight is greater
        ' than or equal to that of the point at i.
        Dim i As Integer = 0
        Do Until i > listZzPoint.Count - 1
            For Each item In listZzPoint
                If listZzPoint(i).mHandle = item.mHandle Then Continue For
                If GeometryMath.IsSamePoint(listZzPoint(i).pt, item.pt, 300) Then
                    ' Example: heights 500 at i and 600 as item gives 600 >= 500, so the 600 point
                    ' is removed; with equal heights, the point reached first as i is kept.
                    If item.pBeamHeight >= listZzPoint(i).pBeamHeight Then
                        listZzPoint.Remove(item) : Continue Do
                    End If
                End If
            Next
            i += 1
        Loop
    End Sub

    '获取所有的支撑点
    Private Shared Sub GetListZzPoint(pLocationCuve As MxDrawPolyline, ByRef listZzPoint As List(Of ZzPoint))
        ' Adds one ZzPoint per vertex of pLocationCuve unless an existing point lies within 300
        ' units; these new points have no mXInstance.
        For i As Integer = 0 To pLocationCuve.NumVerts - 1
            Dim isSame As Boolean = False
            For Each item In listZzPoint
                If GeometryMath.IsSamePoint(pLocationCuve.GetPointAt(i), item.pt, 300) Then
                    ' A near match is moved onto the current vertex, so later vertices overwrite
                    ' the position of the point they merge into.
                    item.pt = pLocationCuve.GetPointAt(i)
                    isSame = True : Exit For
                End If
            Next
            If isSame = False Then
                Dim newZzPolint As New ZzPoint
                newZzPolint.pt = pLocationCuve.GetPointAt(i)
                listZzPoint.Add(newZzPolint)
            End If
        Next
    End Sub

    '获取所有相同的线段上的点
    Private Shared Function GetListSameCurve(listZzPoint As List(Of ZzPoint), listPolyline As List(Of MxDrawPolyline)) As List(Of SameZzPoint)
        ' Assigns each point to the first polyline, within tolerance 1, that it lies on, grouping
        ' points by polyline index; points on no polyline are left out.
        Dim pResultList As New List(Of SameZzPoint)
        For Each item In listZzPoint
            For i As Integer = 0 To listPolyline.Count - 1
                Dim pPolyline As MxDrawPolyline = listPolyline.Item(i)
                ' Only the bulge at vertex 0 is read, so each polyline is treated as one straight
                ' or one arc segment.
                Dim pBugle As Double = pPolyline.GetBulgeAt(0)
                Dim pStartPt As MxDrawPoint = pPolyline.GetStartPoint
                Dim pEndPt As MxDrawPoint = pPolyline.GetEndPoint
                ' The last polyline has no successor to defer to, so a point on it is taken
                ' directly.
                If i = listPolyline.Count - 1 Then
                    If GeometryMath.IsPointOnCurve(pPolyline, item.pt, False, 1) Then
                        Dim isSame As Boolean = False
                        For Each sameItem In pResultList
                            If sameItem.pNum = i Then
                                isSame = True
                                ' disToStart is the straight-line distance from the segment's
                                ' start point, and it is the key SortZzPoint orders by.
                                item.disToStart = item.pt.DistanceTo(pStartPt)
                                sameItem.listZzPoint.Add(item)
                                Exit For
                            End If
                        Next
                        If isSame = False Then
                            item.disToStart = item.pt.DistanceTo(pStartPt)
                            Dim newSamePoint As New SameZzPoint
                            If pBugle <> 0 Then newSamePoint.pArc = GraphicConstruct.ConstructArc(m_DbM.CptCadObj, pStartPt, pEndPt, pBugle)
                            newSamePoint.pNum = i
                            newSamePoint.listZzPoint.Add(item)
                            pResultList.Add(newSamePoint)
                        End If
                        ' Stops searching polylines once the point is grouped, so a point joins at
                        ' most one group.
                        Exit For
                    End If
                Else
                    If GeometryMath.IsPointOnCurve(pPolyline, item.pt, False, 1) Then
                        ' A point on both this polyline and the next, such as their shared end, is
                        ' left to the next one. Example: the junction of segments 0 and 1 joins
                        ' group 1 with disToStart 0.
                        If GeometryMath.IsPointOnCurve(listPolyline(i + 1), item.pt, False, 1) Then 'If不加话会导致 如果点在第二条线上会在第一条提出点
                        Else
                            Dim isSame As Boolean = False
                            For Each sameItem In pResultList
                                If sameItem.pNum = i Then
                                    isSame = True
                                    item.disToStart = item.pt.DistanceTo(pStartPt)
                                    sameItem.listZzPoint.Add(item)
                                    Exit For
                                End If
                            Next
                            If isSame = False Then
                                item.disToStart = item.pt.DistanceTo(pStartPt)
                                Dim newSamePoint As New SameZzPoint
                                If pBugle <> 0 Then newSamePoint.pArc = GraphicConstruct.ConstructArc(m_DbM.CptCadObj, pStartPt, pEndPt, pBugle)
                                newSamePoint.pNum = i
                                newSamePoint.listZzPoint.Add(item)
                                pResultList.Add(newSamePoint)
                            End If
                            Exit For
                        End If
                    End If
                End If
            Next
        Next
        Return pResultList
    End Function

    '自定义整理
    Private Shared Function GetNewPolyline(listSameCurve As List(Of SameZzPoint)) As List(Of ZzPoint)
        ' Orders groups by polyline index and points within each group by disToStart, then
        ' flattens them into one list in that order.
        Dim pSortSameCurve As New SortSameCurve
        listSameCurve.Sort(pSortSameCurve)
        Dim pSortZzPoint As New SortZzPoint
        For Each item In listSameCurve
            item.listZzPoint.Sort(pSortZzPoint)
        Next
        Dim pZzPointList As New List(Of ZzPoint)
        For i = 0 To listSameCurve.Count - 1
            Dim item As SameZzPoint = listSameCurve(i)
            ' Points in straight groups keep whatever pBugle they already have.
            If i = listSameCurve.Count - 1 Then
                If item.pArc Is Nothing Then
                    For Each itemZzPoint In item.listZzPoint
                        pZzPointList.Add(itemZzPoint)
                    Next
                Else
                    For j = 0 To item.listZzPoint.Count - 1
                        ' The final point of the final arc group has no successor, so its pBugle
                        ' is left unchanged.
                        If j = item.listZzPoint.Count - 1 Then
                            pZzPointList.Add(item.listZzPoint(j))
                        Else
                            item.listZzPoint(j).pBugle = GetBugle(item.pArc, item.listZzPoint(j).pt, item.listZzPoint(j + 1).pt)
                            pZzPointList.Add(item.listZzPoint(j))
                        End If
                    Next
                End If
            Else
                If item.pArc Is Nothing Then
                    For Each itemZzPoint In item.listZzPoint
                        pZzPointList.Add(itemZzPoint)
                    Next
                Else
                    For j = 0 To item.listZzPoint.Count - 1
                        If j = item.listZzPoint.Count - 1 Then
                            ' The last point of a non-final arc group bulges toward the first
                            ' point of the next group; that group has at least one point because
                            ' groups are created with one.
                            item.listZzPoint(j).pBugle = GetBugle(item.pArc, item.listZzPoint(j).pt, listSameCurve(i + 1).listZzPoint(0).pt)
                            pZzPointList.Add(item.listZzPoint(j))
                        Else
                            item.listZzPoint(j).pBugle = GetBugle(item.pArc, item.listZzPoint(j).pt, item.listZzPoint(j + 1).pt)
                            pZzPointList.Add(item.listZzPoint(j))
                        End If
                    Next
                End If
            End If
        Next
        Return pZzPointList
    End Function

    '求凸度
    Private Shared Function GetBugle(pArc As MxDrawArc, mPt As MxDrawPoint, nextPt As MxDrawPoint) As Double
        ' Returns 0 unless exactly one intersection is found and the three-point arc can be built.
        Dim dResult As Double = 0
        ' The line from the arc center through this point, extended to meet the arc, picks the arc
        ' point between mPt and nextPt.
        Dim pPedalPoint As MxDrawPoint = GeometryMath.GetPedalPoint(pArc.Center, mPt, nextPt)
        Dim line As MxDrawLine = GraphicConstruct.ConstructLine(pArc.Center, pPedalPoint)
        ' mcExtendOtherEntity extends the constructed line, not the arc, so it can reach the arc.
        Dim pIntersect As MxDrawPoints = pArc.IntersectWith(line, MCAD_McExtendOption.mcExtendOtherEntity)
        If Not pIntersect Is Nothing Then
            If pIntersect.Count = 1 Then
                Dim pPo As MxDrawPoint = pIntersect.Item(0)
                Dim newArc As MxDrawArc = GraphicConstruct.ConstructArc(mPt, pPo, nextPt)
                ' The bulge of the arc through mPt, the arc point and nextPt is computed from its
                ' start and end angles.
                If Not newArc Is Nothing Then dResult = PolylineUtil.GetBulge(newArc.StartAngle, newArc.EndAngle)
            End If

        End If
        Return dResult
    End Function

    ''' <summary>
    ''' 文字钢筋标注（带选择）
    ''' </summary>
    Public Class BoxTextRebar
        Inherits BelneVia.Box.CxBox

        ''' <summary>
        ''' The two corners are passed unchanged to the CxBox base.
        ''' </summary>
        Public Sub New(minPt As MxDrawXLib.MxDrawPoint, mMaxpt As MxDrawXLib.MxDrawPoint)
            MyBase.New(minPt, mMaxpt)
        End Sub
        '文字对象
        Public meText As New MxDrawText
        '文字中钢筋标注
        ''' <summary>钢筋属性，如果存在则优先取此字符串</summary>
        Public listXInstanceBaseBeam As New List(Of XInstanceBaseBeam)
        ''' <summary>从文字中提取出来的原信息</summary>
        Public ReadOnly Property meStr As String
            Get
                ' A linked beam attribute takes priority: the FullName of the first entry is
                ' returned and the text is ignored.
                If listXInstanceBaseBeam.Count > 0 Then
                    Return listXInstanceBaseBeam(0).FullName '优先取出属性
                End If
                Dim str As String = meText.TextString '第一个已经将替代符号带入
                ' Otherwise the text string is handed to RebarStringChangeSub and the resulting
                ' str is returned.
                m_DbM.SystemDb.RebarStringChange.RebarStringChangeSub(str)
                Return str
            End Get
        End Property
        ''' <summary>钢筋标注错误产生的原因</summary>
        Public changeProblemStr As String
        ''' <summary>
        ''' Read-only view of changeProblemStr; it stays Nothing until that field is assigned.
        ''' </summary>
        Public ReadOnly Property pProblem As String
            Get
                Return changeProblemStr
            End Get
        End Property

    End Class


    ''' <summary>
    ''' One support point: its position, distance from segment start for sorting, bulge toward the
    ''' next point, beam height and an optional linked instance.
    ''' </summary>
    Private Class ZzPoint
        Public pt As New MxDrawXLib.MxDrawPoint
        Public disToStart As Double = 0
        Public pBugle As Double = 0
        Public pBeamHeight As Double = 0
        Public mXInstance As XInstance = Nothing
        ''' <summary>
        ''' Returns an empty string when no instance is attached.
        ''' </summary>
        Public ReadOnly Property mHandle As String
            Get
                If mXInstance Is Nothing Then Return ""
                Return mXInstance.GetHandle()
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The points that share polyline index pNum.
    ''' </summary>
    Private Class SameZzPoint
        Public listZzPoint As New List(Of ZzPoint)
        Public pNum As Integer
        ''' <summary>
        ''' Set only when that polyline has a non-zero bulge at vertex 0; GetNewPolyline uses it to
        ''' compute bulges.
        ''' </summary>
        Public pArc As MxDrawArc = Nothing

    End Class

    ''' <summary>
    ''' Sorts groups ascending by pNum, which follows the order of the polyline list.
    ''' </summary>
    Private Class SortSameCurve
        Implements IComparer(Of SameZzPoint)

        Public Function Compare(x As SameZzPoint, y As SameZzPoint) As Integer Implements IComparer(Of SameZzPoint).Compare
            If x.pNum > y.pNum Then
                Return 1
            ElseIf x.pNum = y.pNum Then
                Return 0
            Else
                Return -1
            End If
        End Function
    End Class

    ''' <summary>
    ''' Sorts points ascending by disToStart; ties return 0, and List.Sort does not keep their
    ''' order.
    ''' </summary>
    Private Class SortZzPoint
        Implements IComparer(Of ZzPoint)

        Public Function Compare(x As ZzPoint, y As ZzPoint) As Integer Implements IComparer(Of ZzPoint).Compare
            If x.disToStart > y.disToStart Then
                Return 1
            ElseIf x.disToStart = y.disToStart Then
                Return 0
            Else
                Return -1
            End If
        End Function
    End Class

End Class

End Namespace
