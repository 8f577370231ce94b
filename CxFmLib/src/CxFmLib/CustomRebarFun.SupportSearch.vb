' Finds the members that support or cross a beam and reduces each one to a support point on that
' beam. SelGj collects entities inside a thin rectangle around a center line, skips the beam's own
' entity, and sorts the rest by instance class and StructureType into the caller's lists.
' SelGjByPoint instead looks near a single point for one enclosing member. GetZzPointByPoint and
' GetZzPointByCurve turn those lists into ZzPoint entries placed on the beam's location curve, and
' ExZzPointAboutPoint then drops entries of one list that overlap members already held in another.
' The lists are passed ByRef and appended to rather than recreated, so the caller must create them
' and decides the order of collection and filtering.
Imports MxMath = RaldaZa.MxBase.MxMath
Imports MxGraphic = RaldaZa.MxBase.MxGraphic
Imports ZenriRen
Imports BelneVia
Imports CxFmCommon.LibSystem
Imports RenraRio
Imports RenraRio.XDbInstance
Imports RenraRio.XElementBase
Imports MxDrawXLib

Namespace CxFmLib
Partial Public Class CustomRebarFun

    ''' <summary>
    ''' Searches entities within 200 of pZzPoint.pt and stores the first acceptable member whose
    ''' outline contains the point (tolerance 1.0) in pZzPoint.mXInstance. The base beam's
    ''' ComponentType decides which classes count: Beam accepts columns, core walls and beams, and
    ''' FoundationBeam accepts independent foundations, columns and foundation beams. Candidates are
    ''' tried in the order the filter returns them, so the first match wins. If nothing matches, or
    ''' the ComponentType is neither value, mXInstance is left as it was.
    ''' </summary>
    Private Shared Sub SelGjByPoint(ByRef pZzPoint As ZzPoint, mBaseBeam As XInstanceBaseBeam)
        Dim listEntity As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPoint(pZzPoint.pt, 200, Nothing, DicValteZaType("Beam"), False)
        Dim bFind As Boolean = False
        For Each pEntity As MxDrawEntity In listEntity
            ' The base beam is excluded so that its own outline, which may contain the point, is
            ' not returned as its own support.
            If pEntity.ObjectID = mBaseBeam.GetEntity.ObjectID Then
                Continue For
            End If
            If mBaseBeam.ComponentType = DicValteZaTypeStr("Beam") Then
                ' The attribute object is rebuilt from the raw entity so that its class can be
                ' tested. An entity of any other class falls through without setting bFind.
                Dim pInstanceBase = XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, pEntity)
                If TypeOf pInstanceBase Is XInstanceColumn Then   '框架柱边缘
                    Dim tempInstance = CType(pInstanceBase, XInstanceColumn)
                    If (MxMath.PolylineUtil.IsPointInPolygon2(pZzPoint.pt, tempInstance.GetGeometry(), 1.0)) Then
                        bFind = True
                    End If
                ElseIf TypeOf pInstanceBase Is XInstanceCoreWall Then '剪力墙边缘
                    Dim tempInstance = CType(pInstanceBase, XInstanceCoreWall)
                    If (MxMath.PolylineUtil.IsPointInPolygon2(pZzPoint.pt, tempInstance.GetGeometry(), 1.0)) Then
                        bFind = True
                    End If
                ElseIf TypeOf pInstanceBase Is XInstanceBeam Then  '边缘梁
                    Dim tempInstance = CType(pInstanceBase, XInstanceBeam)
                    If (MxMath.PolylineUtil.IsPointInPolygon2(pZzPoint.pt, tempInstance.GetGeometry(), 1.0)) Then
                        bFind = True
                    End If
                End If
                ' The method returns as soon as bFind is set, so the flag never carries over into
                ' the test of a later entity.
                If bFind = True Then
                    pZzPoint.mXInstance = pInstanceBase
                    Return
                End If
            ElseIf mBaseBeam.ComponentType = DicValteZaTypeStr("FoundationBeam") Then
                Dim pInstanceBase = XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, pEntity)
                If TypeOf pInstanceBase Is XInstanceIndependentFoundation Then   '独立基础边缘
                    Dim tempInstance = CType(pInstanceBase, XInstanceIndependentFoundation)
                    If (MxMath.PolylineUtil.IsPointInPolygon2(pZzPoint.pt, tempInstance.GetGeometry(), 1.0)) Then
                        bFind = True
                    End If
                ElseIf TypeOf pInstanceBase Is XInstanceColumn Then '框架柱边缘
                    Dim tempInstance = CType(pInstanceBase, XInstanceColumn)
                    If (MxMath.PolylineUtil.IsPointInPolygon2(pZzPoint.pt, tempInstance.GetGeometry(), 1.0)) Then
                        bFind = True
                    End If
                ElseIf TypeOf pInstanceBase Is XInstanceFoundationBeam Then  '基础梁边缘
                    Dim tempInstance = CType(pInstanceBase, XInstanceFoundationBeam)
                    If (MxMath.PolylineUtil.IsPointInPolygon2(pZzPoint.pt, tempInstance.GetGeometry(), 1.0)) Then
                        bFind = True
                    End If
                End If
                If bFind = True Then
                    pZzPoint.mXInstance = pInstanceBase
                    Return
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Merges colinear vertices (tolerance 1.0) and writes the merged polyline back through the
    ''' ByRef argument, so the caller's variable is replaced. It then splits the result into one
    ''' two-vertex polyline per consecutive vertex pair. For example, 4 vertices after merging give
    ''' 3 segments, and a polyline with 0 or 1 vertex gives an empty list.
    ''' </summary>
    Private Shared Function GetSimplePolyline(ByRef pPolyline As MxDrawPolyline) As List(Of MxDrawPolyline)
        pPolyline = MxMath.PolylineUtil.MergeColinearPoint(pPolyline, 1.0)
        Dim retListPolyline = New List(Of MxDrawPolyline)
        For i As Integer = 0 To pPolyline.NumVerts - 1 Step 1
            ' The last vertex has no successor, so it starts no segment. Only segments between
            ' consecutive stored vertices are produced.
            If i = pPolyline.NumVerts - 1 Then Continue For
            Dim pPolyline2 As MxDrawPolyline = New MxDrawPolylineClass
            ' The start vertex keeps its bulge, so an arc segment stays an arc. The end vertex
            ' gets bulge 0 because a two-vertex polyline has no following segment.
            pPolyline2.AddVertexAt(pPolyline.GetPointAt(i), pPolyline.GetBulgeAt(i), -1.0, -1.0)
            pPolyline2.AddVertexAt(pPolyline.GetPointAt(i + 1), 0.0, -1.0, -1.0)
            retListPolyline.Add(pPolyline2)
        Next
        Return retListPolyline
    End Function

    ''' <summary>
    ''' Classifies every entity found around the center line into one of the ByRef lists, chosen by
    ''' instance class and then by StructureType. An entity whose StructureType matches none of the
    ''' listed keys is dropped without notice. Beams and foundation beams are kept only when they
    ''' are not parallel to the center line.
    ''' </summary>
    Private Shared Sub SelGj(centerLine As MxDrawPolyline, mBaseBeam As XInstanceBaseBeam,
                             ByRef listDljc As List(Of XInstancePoint),
                             ByRef listZCT As List(Of XInstancePoint),
                             ByRef listPoleKJZ As List(Of XInstancePoint),
                             ByRef listPoleGZ As List(Of XInstancePoint),
                             ByRef listPoleAZ As List(Of XInstancePoint),
                             ByRef listPoleDZ As List(Of XInstancePoint),
                             ByRef listCoreWallN As List(Of XInstanceCurve),
                             ByRef listCoreWallW As List(Of XInstanceCurve),
                             ByRef listCoreWallX As List(Of XInstanceCurve),
                             ByRef listBeamKJL As List(Of XInstanceCurve),
                             ByRef listBeamCL As List(Of XInstanceCurve),
                             ByRef listBeamLL As List(Of XInstanceCurve),
                             ByRef listBeamLTL As List(Of XInstanceCurve),
                             ByRef listFBeamKJL As List(Of XInstanceCurve),
                             ByRef listFBeamCL As List(Of XInstanceCurve),
                             ByRef listFBeamLL As List(Of XInstanceCurve))
        ' A bounding rectangle is built around the segment from the start point to the end point,
        ' with 10 given for each of the four margins. Only the two end points are used, so a bent
        ' center line is searched along its chord.
        Dim pPoints As MxDrawPoints = MxMath.GeometryMath _
            .GetLineBoundPoints(centerLine.GetStartPoint, centerLine.GetEndPoint, 10, 10, 10, 10)
        Dim pPolyline As MxDrawPolyline = MxMath.PolylineUtil.NewPolyline(pPoints, False)
        Dim listEntity As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPl(pPolyline, "", DicValteZaType("Beam"), True, False)
        For Each pEntity As MxDrawEntity In listEntity
            If pEntity.ObjectID = mBaseBeam.GetEntity.ObjectID Then
                Continue For
            End If
            Dim pInstanceBase = XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, pEntity)
            ' Columns and foundations are cast to XInstancePoint and walls to XInstanceCurve.
            ' These base types are what GetZzPointByPoint and GetZzPointByCurve accept.
            If TypeOf pInstanceBase Is XInstanceIndependentFoundation Then '独立基础
                Dim tempInstance = CType(pInstanceBase, XInstancePoint)
                If pInstanceBase.StructureType = DicValteZaTypeStr("DLJC") Then
                    listDljc.Add(tempInstance) '独立基础
                ElseIf pInstanceBase.StructureType = DicValteZaTypeStr("ZCT") Then
                    listZCT.Add(tempInstance) '支承台
                End If
            ElseIf TypeOf pInstanceBase Is XInstanceColumn Then '框架柱
                Dim tempInstance = CType(pInstanceBase, XInstancePoint)
                If pInstanceBase.StructureType = DicValteZaTypeStr("KJZ") Then
                    listPoleKJZ.Add(tempInstance) '框架柱
                ElseIf pInstanceBase.StructureType = DicValteZaTypeStr("GZ") Then
                    listPoleGZ.Add(tempInstance) '构造柱
                ElseIf pInstanceBase.StructureType = DicValteZaTypeStr("AZ") Then
                    listPoleAZ.Add(tempInstance) '暗柱
                ElseIf pInstanceBase.StructureType = DicValteZaTypeStr("DZ") Then
                    listPoleDZ.Add(tempInstance) '端柱
                End If
            ElseIf TypeOf pInstanceBase Is XInstanceCoreWall Then '剪力墙
                Dim tempInstance = CType(pInstanceBase, XInstanceCurve)
                If pInstanceBase.StructureType = DicValteZaTypeStr("JLN") Then
                    listCoreWallN.Add(tempInstance) '剪力墙洞口两侧
                ElseIf pInstanceBase.StructureType = DicValteZaTypeStr("JLW") Then
                    listCoreWallW.Add(tempInstance) '剪力墙洞口上面
                ElseIf pInstanceBase.StructureType = DicValteZaTypeStr("JLX") Then
                    listCoreWallX.Add(tempInstance) '剪力墙洞口下面
                End If
            ElseIf TypeOf pInstanceBase Is XInstanceBeam Then '梁
                Dim tempInstance = CType(pInstanceBase, XInstanceBeam)
                Dim pLocationCuve = tempInstance.GetLocationCuve
                Dim pStart = centerLine.GetStartPoint
                Dim pEnd = centerLine.GetEndPoint
                Dim pStart1 = pLocationCuve.GetStartPoint
                Dim pEnd1 = pLocationCuve.GetEndPoint
                ' The parallel test uses only the start and end points of each curve, with
                ' tolerance 0.001. A beam running alongside the center line is therefore skipped
                ' even if it touches the rectangle.
                If MxMath.GeometryMath.IsParallel(pStart, pEnd, pStart1, pEnd1, 0.001, False) Then Continue For '只获取垂直交叉的梁
                ' A beam whose SpanStr contains the KJL key goes to listBeamKJL regardless of its
                ' StructureType. This check comes first, so the StructureType branches below only
                ' see beams without that text.
                If tempInstance.SpanStr.Contains(DicValteZaTypeStr("KJL")) Then
                    listBeamKJL.Add(tempInstance) '框架梁
                ElseIf pInstanceBase.StructureType = DicValteZaTypeStr("KJL") Then
                    listBeamKJL.Add(tempInstance) '框架梁
                ElseIf pInstanceBase.StructureType = DicValteZaTypeStr("CL") Then
                    listBeamCL.Add(tempInstance) '次梁
                ElseIf pInstanceBase.StructureType = DicValteZaTypeStr("LL") Then
                    listBeamLL.Add(tempInstance) '连梁
                ElseIf pInstanceBase.StructureType = DicValteZaTypeStr("LTL") Then
                    listBeamLTL.Add(tempInstance)
                End If
            ElseIf TypeOf pInstanceBase Is XInstanceFoundationBeam Then '基础梁
                Dim tempInstance = CType(pInstanceBase, XInstanceFoundationBeam)
                Dim pLocationCuve = tempInstance.GetLocationCuve
                Dim pStart = centerLine.GetStartPoint
                Dim pEnd = centerLine.GetEndPoint
                Dim pStart1 = pLocationCuve.GetStartPoint
                Dim pEnd1 = pLocationCuve.GetEndPoint
                If MxMath.GeometryMath.IsParallel(pStart, pEnd, pStart1, pEnd1, 0.001, False) Then Continue For '只获取垂直交叉的梁
                ' Foundation beams follow the same rule with the same KJL key. A foundation beam
                ' with StructureType JCL also lands in listFBeamKJL.
                If tempInstance.SpanStr.Contains(DicValteZaTypeStr("KJL")) Then
                    listFBeamKJL.Add(tempInstance) '基础梁
                ElseIf pInstanceBase.StructureType = DicValteZaTypeStr("JCL") Then
                    listFBeamKJL.Add(tempInstance) '基础梁
                ElseIf pInstanceBase.StructureType = DicValteZaTypeStr("JCLCL") Then
                    listFBeamCL.Add(tempInstance) '基础梁次梁
                ElseIf pInstanceBase.StructureType = DicValteZaTypeStr("JCLLL") Then
                    listFBeamLL.Add(tempInstance)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' For each point-type member, the outline is expanded by 5, and the beam ends are tested
    ''' first, startPt before endPt. An end inside the outline becomes the ZzPoint. Otherwise the
    ''' expanded outline is cut with the location curve without extension, and the midpoint of the
    ''' two farthest-apart intersections is used. For example, cuts at x=1000 and x=1600 on a
    ''' horizontal beam give a point at x=1300. Each member adds at most one entry, and a member
    ''' that neither contains an end nor crosses the curve adds none.
    ''' </summary>
    Private Shared Sub GetZzPointByPoint(listPoint As List(Of XInstancePoint),
                                         startPt As MxDrawPoint,
                                         endPt As MxDrawPoint,
                                         pLocationCuve As MxDrawPolyline,
                                         ByRef listZzPoint As List(Of ZzPoint))
        For Each item In listPoint
            Dim pScalePolyline As MxDrawPolyline = RaldaZa.MxBase.MxMath.PolylineUtil.ScalePolyline(item.GetGeometry, 5)
            If MxMath.PolylineUtil.IsPointInPolygon2(startPt, pScalePolyline, 1.0) Then
                Dim pZzPoint As New ZzPoint
                pZzPoint.pt = startPt
                pZzPoint.mXInstance = item
                listZzPoint.Add(pZzPoint)
            ElseIf MxMath.PolylineUtil.IsPointInPolygon2(endPt, pScalePolyline, 1.0) Then
                Dim pZzPoint As New ZzPoint
                pZzPoint.pt = endPt
                pZzPoint.mXInstance = item
                listZzPoint.Add(pZzPoint)
            Else
                Dim pPoints As MxDrawPoints = pScalePolyline.IntersectWith(pLocationCuve, MCAD_McExtendOption.mcExtendNone) '查找边缘线上面的交点
                '找到交点，查找离梁起点或者终点最近的交点
                If pPoints IsNot Nothing AndAlso pPoints.Count > 0 Then
                    Dim pLinePoints As New List(Of MxDrawPoint)
                    For i As Integer = 0 To pPoints.Count - 1 Step 1
                        pLinePoints.Add(pPoints.Item(i))
                    Next
                    Dim pMaxPoints As MxDrawPoints = MxMath.GeometryMath.GetMaxLenTwoPoint(pLinePoints.ToArray) '计算交点的最大的两个点
                    ' The midpoint is used only when exactly two points come back. In any other
                    ' case the member adds nothing.
                    If pMaxPoints IsNot Nothing AndAlso pMaxPoints.Count = 2 Then
                        Dim ptIntersection As MxDrawPoint = MxMath.GeometryMath.GetCenterPoint(pMaxPoints.Item(0), pMaxPoints.Item(1))
                        Dim pZzPoint As New ZzPoint
                        pZzPoint.pt = ptIntersection
                        pZzPoint.mXInstance = item
                        listZzPoint.Add(pZzPoint)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Turns crossing beams or walls into ZzPoint entries on pLocationCuve, and pType selects which
    ''' ones are kept. For beams, 0 keeps all, 1 keeps those taller than the base beam's span at the
    ''' crossing, 2 keeps equal heights and 3 keeps taller or equal. Any other value adds no beam.
    ''' For walls, 4 keeps only walls parallel to startPt-endPt, 5 keeps only non-parallel walls,
    ''' and other values keep every wall.
    ''' </summary>
    Private Shared Sub GetZzPointByCurve(pBaseBeam As XInstanceBaseBeam,
                                    listXInstanceCurve As List(Of XInstanceCurve),
                                    startPt As MxDrawPoint,
                                    endPt As MxDrawPoint,
                                    pLocationCuve As MxDrawPolyline,
                                    pType As Integer,
                                    ByRef listZzPoint As List(Of ZzPoint))
        For Each item In listXInstanceCurve
            ' The branch depends on the crossing item's ComponentType. Anything that is neither
            ' Beam nor FoundationBeam is handled as a wall.
            If item.ComponentType = DicValteZaTypeStr("FoundationBeam") OrElse item.ComponentType = DicValteZaTypeStr("Beam") Then '梁
                Dim pCenterLine As MxDrawPolyline = MxMath.PolylineUtil.MergeColinearPoint(item.GetLocationCuve, 1.0)
                ' Both curves are extended, so a beam that stops short of the base beam still
                ' yields a crossing. The result is used only when there is exactly one
                ' intersection, which excludes parallel or multiply-crossing center lines.
                Dim pPoints As MxDrawPoints = pCenterLine.IntersectWith(pLocationCuve, MCAD_McExtendOption.mcExtendBoth)
                If pPoints IsNot Nothing AndAlso pPoints.Count = 1 Then
                    Dim pPointCenterLine As MxDrawPoint = pPoints.Item(0)
                    Dim SpanBeamHeight As Double = 0 '找到跨度位置的梁高，进行判断是否需要绘制增加进去
                    ' The base beam's height is taken from the first of its spans whose curve
                    ' passes through the crossing (tolerance 1.0). If no span does, the height
                    ' stays 0.
                    For Each pSpan In pBaseBeam.GetSpans
                        If MxMath.GeometryMath.IsPointOnCurve(pSpan.GetLocationCuve, pPointCenterLine, False, 1.0) Then
                            SpanBeamHeight = pSpan.GetDrawHeight
                            Exit For
                        End If
                    Next
                    Dim PointBeamHeight As Double = 0 '找到点位置的梁高，进行判断是否需要绘制增加进去
                    ' The crossing beam's height is found the same way, also defaulting to 0. The
                    ' cast assumes every Beam or FoundationBeam item is an XInstanceBaseBeam.
                    For Each pPointSpan In CType(item, XInstanceBaseBeam).GetSpans
                        If MxMath.GeometryMath.IsPointOnCurve(pPointSpan.GetLocationCuve, pPointCenterLine, False, 1.0) Then
                            PointBeamHeight = pPointSpan.GetDrawHeight
                            Exit For
                        End If
                    Next
                    Dim llDis As Double = startPt.DistanceTo(pPoints.Item(0))
                    Dim rrDis As Double = endPt.DistanceTo(pPoints.Item(0))
                    Dim pZzPoint As MxDrawPoint = Nothing
                    ' When the crossing lies on the location curve, it snaps to an end if within
                    ' 100 of it, checking startPt first. For example, with ends at (0,0) and
                    ' (6000,0), a crossing at (80,0) becomes (0,0) and one at (3000,0) is kept. A
                    ' crossing on the extension, such as (-500,0), is replaced by the nearer end.
                    If MxMath.GeometryMath.IsPointOnCurve(pLocationCuve, pPoints.Item(0), False, 1.0) Then
                        If llDis < 100 Then
                            pZzPoint = startPt
                        ElseIf rrDis < 100 Then
                            pZzPoint = endPt
                        Else
                            pZzPoint = pPoints.Item(0)
                        End If
                    Else
                        ' When both distances are equal, the point goes to startPt.
                        If llDis > rrDis Then
                            pZzPoint = endPt
                        Else
                            pZzPoint = startPt
                        End If
                    End If
                    If pZzPoint IsNot Nothing Then
                        If pType = 0 Then
                            Dim pZzPoint1 As New ZzPoint
                            pZzPoint1.pt = pZzPoint
                            pZzPoint1.mXInstance = item
                            pZzPoint1.pBeamHeight = PointBeamHeight
                            listZzPoint.Add(pZzPoint1)
                        ElseIf pType = 1 Then
                            ' The heights are compared as exact Double values. Type 2 therefore
                            ' needs GetDrawHeight to return identical numbers for both spans.
                            If PointBeamHeight > SpanBeamHeight Then
                                Dim pZzPoint1 As New ZzPoint
                                pZzPoint1.pt = pZzPoint
                                pZzPoint1.mXInstance = item
                                pZzPoint1.pBeamHeight = PointBeamHeight
                                listZzPoint.Add(pZzPoint1)
                            End If
                        ElseIf pType = 2 Then
                            If PointBeamHeight = SpanBeamHeight Then
                                Dim pZzPoint1 As New ZzPoint
                                pZzPoint1.pt = pZzPoint
                                pZzPoint1.mXInstance = item
                                pZzPoint1.pBeamHeight = PointBeamHeight
                                listZzPoint.Add(pZzPoint1)
                            End If
                        ElseIf pType = 3 Then
                            If PointBeamHeight >= SpanBeamHeight Then
                                Dim pZzPoint1 As New ZzPoint
                                pZzPoint1.pt = pZzPoint
                                pZzPoint1.mXInstance = item
                                pZzPoint1.pBeamHeight = PointBeamHeight
                                listZzPoint.Add(pZzPoint1)
                            End If
                        End If
                    End If
                End If
            Else '墙体
                Dim pLocationCuve2 As MxDrawPolyline = item.GetLocationCuve
                If pType = 4 Then
                    ' The parallel test compares the wall's location end points with startPt-endPt
                    ' at tolerance 0.001. Only the two end points of each line are used.
                    If Not MxMath.GeometryMath.IsParallel(pLocationCuve2.GetStartPoint, pLocationCuve2.GetEndPoint, startPt, endPt, 0.001, False) Then Continue For
                ElseIf pType = 5 Then
                    If MxMath.GeometryMath.IsParallel(pLocationCuve2.GetStartPoint, pLocationCuve2.GetEndPoint, startPt, endPt, 0.001, False) Then Continue For
                End If
                Dim pScalePolyline As MxDrawPolyline = item.GetGeometry
                ' The wall outline is cut with the location curve extended both ways. One
                ' intersection is used as is, and two give their midpoint. With three or more,
                ' pMidPoint stays Nothing and the wall adds nothing.
                Dim pPoints As MxDrawPoints = pScalePolyline.IntersectWith(pLocationCuve, MCAD_McExtendOption.mcExtendBoth) '查找边缘线上面的交点
                If pPoints IsNot Nothing AndAlso pPoints.Count > 0 Then
                    Dim pMidPoint As MxDrawPoint = Nothing
                    If pPoints.Count = 1 Then
                        pMidPoint = pPoints.Item(0)
                    ElseIf pPoints.Count = 2 Then
                        pMidPoint = MxMath.GeometryMath.GetCenterPoint(pPoints.Item(0), pPoints.Item(1))
                    End If
                    If pMidPoint IsNot Nothing Then
                        Dim pZzPoint As MxDrawPoint = Nothing
                        Dim llDis As Double = startPt.DistanceTo(pMidPoint)
                        Dim rrDis As Double = endPt.DistanceTo(pMidPoint)
                        ' The same snapping as for beams applies, measured from the midpoint:
                        ' within 100 of an end on the curve snaps to that end, and off the curve
                        ' the nearer end is chosen.
                        If MxMath.GeometryMath.IsPointOnCurve(pLocationCuve, pMidPoint, False, 1.0) Then
                            If llDis < 100 Then
                                pZzPoint = startPt
                            ElseIf rrDis < 100 Then
                                pZzPoint = endPt
                            Else
                                pZzPoint = pMidPoint
                            End If
                        Else
                            If llDis > rrDis Then
                                pZzPoint = endPt
                            Else
                                pZzPoint = startPt
                            End If
                        End If
                        If pZzPoint IsNot Nothing Then
                            Dim pZzPoint1 As New ZzPoint
                            pZzPoint1.pt = pZzPoint
                            pZzPoint1.mXInstance = item
                            ' Walls carry a height of 0, so height-based logic elsewhere cannot
                            ' tell walls apart by pBeamHeight.
                            pZzPoint1.pBeamHeight = 0
                            listZzPoint.Add(pZzPoint1)
                        End If
                    End If
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Removes from listSecond each entry whose point lies inside the outline of any listFirst
    ''' member (tolerance 1.0), or whose member outline intersects any listFirst member outline.
    ''' listFirst is only read. An empty listFirst removes nothing.
    ''' </summary>
    Private Shared Sub ExZzPointAboutPoint(ByRef listFirst As List(Of ZzPoint), ByRef listSecond As List(Of ZzPoint)) '第二个list中排除第一个list中的对象
        Dim i As Integer = 0
        While i <= listSecond.Count - 1
            Dim pZzPoint As ZzPoint = listSecond(i)
            For Each item In listFirst
                '第一个list中对象的范围包含了第二个list对象的中心点
                If MxMath.PolylineUtil.IsPointInPolygon2(pZzPoint.pt, item.mXInstance.GetGeometry, 1.0) Then
                    ' After RemoveAt the next element shifts into index i. The jump to Line10
                    ' therefore skips the increment and leaves the For Each over listFirst, so the
                    ' shifted element is tested from the start.
                    listSecond.RemoveAt(i)
                    GoTo Line10
                End If
                Dim pPoly1 As MxDrawPolyline = listSecond.Item(i).mXInstance.GetGeometry
                Dim pPoly2 As MxDrawPolyline = item.mXInstance.GetGeometry
                ' Outlines are intersected without extension, so only outlines that actually meet
                ' cause a removal.
                Dim pPoints As MxDrawPoints = pPoly1.IntersectWith(pPoly2, MCAD_McExtendOption.mcExtendNone)
                '两个范围有交点
                If pPoints IsNot Nothing AndAlso pPoints.Count > 0 Then
                    listSecond.RemoveAt(i)
                    GoTo Line10
                End If
            Next
            ' The index is reached only when the entry survived every listFirst member. Kept
            ' entries keep their original order.
            i += 1
Line10:
        End While
    End Sub

End Class
End Namespace
