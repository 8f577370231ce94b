' Extends beams and walls on the current floor so that their ends meet neighbouring members.
' SpanCover lengthens one end of a beam span to the nearest qualifying crossing with a core wall
' or another selected beam, then rewrites the span's location points. CoreCoverCore and
' BrickCoverCoreBrick walk listCoreWallBox and listBrickWallBox. Curved walls are passed end by
' end to ArcExtend or ArcExtendBrick. Straight walls have each location point probed with growing
' search squares for nearby CCSpanCx curves, which then go to CoreWallCover or LineTypeCover. The
' code relies on shared class state: m_DbM for drawing access and default parameters, and
' currFloor for the wall passes' query filters.
Imports BelneVia
Imports RenraRio
Imports RenraRio.DB
Imports RenraRio.XDbInstance
Imports CxFmToolDM.ArchPtDM.DataManager
Imports CxFmToolDM.ArchPtDM.PartETypes
Imports RaldaZa
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxDisplay
Imports RaldaZa.MxDMCad

Namespace CxFmLib
Partial Public Class SetClose

#Region "参数定义"


#End Region

#Region "属性"
#End Region

#Region "处理逻辑"

    ''' <summary>
    ''' Moves one end of changeSpan to the nearest point where its line, extended past that end,
    ''' meets a selected core wall or another selected beam. isFirst chooses the end: True replaces
    ''' StartPt and keeps EndPt, False replaces EndPt and keeps StartPt. If no hit qualifies, the
    ''' span is left unchanged.
    ''' </summary>
    Private Sub SpanCover(ByVal changeSpan As XInstanceBaseBeamSpan,
                          ByVal selCoreWalls As List(Of MxDrawXLib.MxDrawEntity),
                          ByVal selBeams As List(Of MxDrawXLib.MxDrawEntity),
                          ByVal isFirst As Boolean)

        '延伸主梁

        Dim startPt As New MxDrawXLib.MxDrawPoint
        Dim endPt As New MxDrawXLib.MxDrawPoint
        ' startPt always holds the end that stays put and endPt the end that moves, so every
        ' distance test below measures from the fixed end.
        If isFirst Then
            startPt = changeSpan.EndPt
            endPt = changeSpan.StartPt
        Else
            startPt = changeSpan.StartPt
            endPt = changeSpan.EndPt
        End If

        '根据原线段创建多线段，用于求交点
        Dim extendPoly As MxDrawXLib.MxDrawPolyline = changeSpan.GetLocationCuve()
        ' Straight distance between the two ends. For a curved span this is the chord, not the arc
        ' length, and it is compared against straight distances to the hits.
        Dim extendPolyLength As Double = MxBase.MxMath.GeometryMath.CalcDistance(startPt, endPt)
        '获取所有主次梁，求交点
        Dim listBeam_o As New List(Of RenraRio.XDbInstance.XInstanceBeam)
        For i As Integer = 0 To selBeams.Count - 1
            ' The span's own beam is skipped by handle, so it can never count as a crossing with
            ' itself.
            If changeSpan.mXInstanceBaseBeam.GetEntity.IMxDrawEntity.handle = selBeams(i).handle Then Continue For
            Dim attr As XInstance = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, selBeams(i))
            ' DirectCast requires each selected beam to yield an XInstanceBeam; any other type
            ' throws InvalidCastException here, and the same holds for core walls below.
            Dim beam As XInstanceBeam = DirectCast(attr, XInstanceBeam)
            listBeam_o.Add(beam)

        Next
        '实例化核心筒，用于求交点
        Dim listCore_o As New List(Of XInstanceCoreWall)
        For i As Integer = 0 To selCoreWalls.Count - 1
            Dim att As XInstance = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, selCoreWalls(i))
            Dim core As XInstanceCoreWall = DirectCast(att, XInstanceCoreWall)
            listCore_o.Add(core)
        Next
        '获取主次梁线型宽度
        Dim coreWidth As Double = m_DbM.ProjectDefaultDb.Parameter(BuildParameter.次梁宽度).AsDouble
        Dim minDistancePt As New MxDrawXLib.MxDrawPoint
        Dim getPt As Boolean = False

        Dim corePoint As MxDrawXLib.MxDrawPoint
        Dim getCorePt As Boolean
        ' When core walls were selected, the nearest core hit and the nearest beam hit are found
        ' separately and then compared; otherwise only beams are searched.
        If listCore_o.Count > 0 Then
            corePoint = New MxDrawXLib.MxDrawPoint
            getCorePt = False
            Dim minCoreDistance As Double = Double.MaxValue
            For Each core As XInstanceCoreWall In listCore_o
                ' McExtendThisEntity extends only the span's curve, so a core wall yields a hit
                ' only where its own geometry is actually crossed.
                Dim cPots As MxDrawXLib.MxDrawPoints = extendPoly.IMxDrawPolyline.IntersectWith(core.GetGeometry, MxDrawXLib.MCAD_McExtendOption.McExtendThisEntity)
                If cPots IsNot Nothing Then
                    For i As Integer = 0 To cPots.Count - 1

                        Dim dis As Double = MxBase.MxMath.GeometryMath.CalcDistance(cPots.Item(i), startPt)
                        ' A hit counts only if its straight distance from the fixed end is over the
                        ' distance between both ends minus 1, and it lies at most twice coreWidth
                        ' from the moving end. With coreWidth 600 the end moves at most 1200.
                        ' The minus 1 keeps a hit at the current end from counting.
                        If MxBase.MxMath.GeometryMath.CalcDistance(cPots.Item(i), endPt) > 2 * coreWidth Then Continue For '到终点的距离大于核心筒宽度（框边到点的距离）的两倍
                        If dis <= extendPolyLength - 1 Then Continue For '交点未超出原梁长度
                        If dis < minCoreDistance Then
                            minCoreDistance = dis
                            corePoint = cPots.Item(i)
                            getCorePt = True
                        End If
                    Next
                End If
            Next
            Dim beamPoint As New MxDrawXLib.MxDrawPoint
            Dim getBeamPt As Boolean = False
            Dim minBeamDistance As Double = Double.MaxValue
            For Each beam As XInstanceBeam In listBeam_o
                ' McExtendBoth extends the other beam as well, so a beam that stops short of the
                ' span's extended line still yields a hit.
                Dim cPots As MxDrawXLib.MxDrawPoints = extendPoly.IMxDrawPolyline.IntersectWith(beam.GetLocationCuve, MxDrawXLib.MCAD_McExtendOption.McExtendBoth)
                If cPots IsNot Nothing Then
                    For i As Integer = 0 To cPots.Count - 1

                        Dim dis As Double = MxBase.MxMath.GeometryMath.CalcDistance(cPots.Item(i), startPt)
                        If MxBase.MxMath.GeometryMath.CalcDistance(cPots.Item(i), endPt) > 2 * coreWidth Then Continue For
                        ' Example with a span from (0,0) to (5000,0), isFirst False and coreWidth
                        ' 600: a beam hit at (5300,0) has dis 5300 > 4999 and lies 300 from the
                        ' moving end, so it qualifies. A hit at (6500,0) lies 1500 away and is
                        ' dropped.
                        If dis <= extendPolyLength - 1 Then Continue For
                        If dis < minBeamDistance Then
                            minBeamDistance = dis
                            beamPoint = cPots.Item(i)
                            getBeamPt = True
                        End If
                    Next
                End If
            Next
            ' When both kinds hit, the one nearer the fixed end wins. On equal distances the
            ' core-wall point is kept, because the beam point is taken only when it is strictly
            ' nearer.
            If getCorePt Then '核心筒上有交点
                If getBeamPt Then '主次梁上都有交点
                    Dim corePtDistance As Double = MxBase.MxMath.GeometryMath.CalcDistance(corePoint, startPt)
                    Dim beamPtDistance As Double = MxBase.MxMath.GeometryMath.CalcDistance(beamPoint, startPt)
                    If corePtDistance > beamPtDistance Then '主次梁交点距离小，核心筒交点距离大
                        minDistancePt = beamPoint
                    Else
                        minDistancePt = corePoint
                    End If
                    getPt = True
                Else '主次梁上没有交点，核心筒有交点

                    minDistancePt = corePoint
                    getPt = True

                End If
            Else '核心筒没有交点
                If getBeamPt Then '主次梁上有交点
                    minDistancePt = beamPoint
                    getPt = True
                End If
            End If
        Else

            ' Same filters as above, but the nearest beam hit is written straight into
            ' minDistancePt.
            Dim minBeamDistance As Double = Double.MaxValue
            For Each beam As XInstanceBeam In listBeam_o
                Dim cPots As MxDrawXLib.MxDrawPoints = extendPoly.IMxDrawPolyline.IntersectWith(beam.GetLocationCuve, MxDrawXLib.MCAD_McExtendOption.McExtendBoth)
                If cPots IsNot Nothing Then
                    For i As Integer = 0 To cPots.Count - 1

                        Dim dis As Double = MxBase.MxMath.GeometryMath.CalcDistance(cPots.Item(i), startPt)
                        If MxBase.MxMath.GeometryMath.CalcDistance(cPots.Item(i), endPt) > 2 * coreWidth Then Continue For
                        If dis <= extendPolyLength - 1 Then Continue For
                        If dis < minBeamDistance Then
                            minBeamDistance = dis
                            minDistancePt = cPots.Item(i)
                            getPt = True
                        End If
                    Next
                End If
            Next
        End If

        '调整次梁长度
        If getPt Then
            ' minDistancePt is read only here, after a qualifying hit has set getPt. Its initial
            ' empty point is never applied.
            If isFirst Then

                '第一个
                If changeSpan.Bulge <> 0 Then
                    ' For a curved span the new polyline is built from three points, the new start
                    ' followed by the two old ends. A Nothing result leaves the span as it was.
                    Dim newPoly As MxDrawXLib.MxDrawPolyline = MxBase.MxMath.PolylineUtil.NewPolyline(minDistancePt, changeSpan.StartPt, changeSpan.EndPt)
                    If newPoly IsNot Nothing Then
                        XComponentParam.SetCurveComponentLocationPoints(changeSpan.GetEntity, newPoly)
                    End If
                Else
                    XComponentParam.SetCurveComponentLocationPoints(changeSpan.GetEntity, minDistancePt, changeSpan.EndPt, 0)
                End If
            Else
                '第二个
                If changeSpan.Bulge <> 0 Then
                    ' Here the two old ends come first and the new end point last, mirroring the
                    ' first-end case.
                    Dim newPoly As MxDrawXLib.MxDrawPolyline = MxBase.MxMath.PolylineUtil.NewPolyline(changeSpan.StartPt, changeSpan.EndPt, minDistancePt)
                    If newPoly IsNot Nothing Then
                        XComponentParam.SetCurveComponentLocationPoints(changeSpan.GetEntity, newPoly)
                    End If
                Else
                    XComponentParam.SetCurveComponentLocationPoints(changeSpan.GetEntity, changeSpan.StartPt, minDistancePt, 0)
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Joins each core wall in listCoreWallBox to nearby CCSpanCx members on currFloor. Curved
    ''' walls go through ArcExtend at both ends. Straight walls test each location point and pass
    ''' the location curves found near it to CoreWallCover.
    ''' </summary>
    Public Sub CoreCoverCore()

        For Each box As ComponentBox In listCoreWallBox

            '不需要延伸的构件框

            If MxCustomMethod.IsErased(m_DbM.CptCadObj, box.mEntity.IMxDrawEntity.ObjectID) Then Continue For

            ' filterStr matches CCSpanCx entities on the current floor with an empty 所属构件, and
            ' filterStrLocationCuve matches those on the floor that carry 定位曲线. Both are built
            ' from currFloor, so it must be set before this runs.
            Dim filterStr As String = "(ext_class=""CCSpanCx"" and 楼层=" + currFloor.ToString + " and 所属构件="""")"
            Dim filterStrLocationCuve As String = "(ext_class=""CCSpanCx"" and 楼层=" + currFloor.ToString + " and 定位曲线)"

            Dim currCurve As MxDrawXLib.MxDrawCustomEntity = box.mEntity
            Dim locationBulge As Double = XComponentParam.GetCurveComponentBulge(currCurve)

            If locationBulge <> 0 Then
                Dim currLocationCuve As MxDrawXLib.MxDrawPolyline = XComponentParam.GetCurveComponentLocation(currCurve)
                If currLocationCuve Is Nothing Then Continue For
                Dim currLocationWidth As Double = XComponentParam.GetCurveComponentWith(m_DbM.CptCadObj, currCurve.IMxDrawCustomEntity.ObjectID)
                Dim currArc As MxDrawXLib.MxDrawArc = MxBase.MxMath.PolylineUtil.ToArc(currLocationCuve)
                If currArc Is Nothing Then Continue For
                ' The first call works from the arc start toward its end with True. The curve is
                ' then read again, because that call may have rewritten it, and the second call
                ' runs the other way with False. Any Nothing along the way drops the rest of this
                ' wall.
                ArcExtend(currLocationWidth, currArc.IMxDrawArc.GetStartPoint, currArc.IMxDrawArc.GetEndPoint, True, filterStrLocationCuve, currArc.IMxDrawArc.Center, currCurve)
                currLocationCuve = XComponentParam.GetCurveComponentLocation(currCurve)
                If currLocationCuve Is Nothing Then Continue For
                currArc = MxBase.MxMath.PolylineUtil.ToArc(currLocationCuve)
                If currArc Is Nothing Then Continue For
                ArcExtend(currLocationWidth, currArc.IMxDrawArc.GetEndPoint, currArc.IMxDrawArc.GetStartPoint, False, filterStrLocationCuve, currArc.IMxDrawArc.Center, currCurve)
            Else
                Dim locationPts As MxDrawXLib.MxDrawPoint() = XComponentParam.GetCurveComponentLocationPoints(currCurve)
                ' currLength comes from the first two location points only, while the loop below
                ' visits every returned point. This length is passed on to CoreWallCover.
                Dim currLength As Double = MxBase.MxMath.GeometryMath.CalcDistance(locationPts(0), locationPts(1))

                For Each lct As MxDrawXLib.MxDrawPoint In locationPts

                    '通过点获取矩形框内构件,四边形判断.
                    Dim ents As List(Of MxDrawXLib.MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityOfPoint(lct, 300, filterStr, "")
                    If FilterCusByPoint(lct, ents) Then Continue For
                    Dim leftDown As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
                    Dim rightUp As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
                    ' The first search square spans ±99 around the point, 198 units a side.
                    Dim size As Integer = 99
                    leftDown.x = lct.x - size
                    leftDown.y = lct.y - size
                    rightUp.x = lct.x + size
                    rightUp.y = lct.y + size
                    Dim ents2 As List(Of MxDrawXLib.MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityOfRect(leftDown, rightUp, filterStrLocationCuve, "", True)
                    If ents2.Count = 0 Then Continue For
                    ' Exactly one curve in the small square (the 同一构件墙体 case) widens the square to
                    ' ±300. If the wider search still finds just that one curve there is no
                    ' neighbour, and the end is skipped.
                    If ents2.Count = 1 Then '同一构件墙体，附近
                        size = 300
                        leftDown.x = lct.x - size
                        leftDown.y = lct.y - size
                        rightUp.x = lct.x + size
                        rightUp.y = lct.y + size
                        ents2 = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityOfRect(leftDown, rightUp, filterStrLocationCuve, "", True)
                        If ents2.Count = 1 Then Continue For
                        CoreWallCover(ents2, currCurve, currLength)
                    Else
                        '通过定位曲线获取影响范围内的其它定位曲线
                        CoreWallCover(ents2, currCurve, currLength)
                    End If

                Next

            End If

        Next

    End Sub

    ''' <summary>
    ''' Same pass for brick walls in listBrickWallBox. Curved ends go through ArcExtendBrick, and
    ''' straight ends are judged on both location curves (ents2) and base curves (ents3) before
    ''' LineTypeCover is called with False.
    ''' </summary>
    Public Sub BrickCoverCoreBrick()

        For Each box As ComponentBox In listBrickWallBox

            '不需要延伸的构件框
            If MxCustomMethod.IsErased(m_DbM.CptCadObj, box.mEntity.IMxDrawEntity.ObjectID) Then Continue For
            Dim filterStr As String = "(ext_class=""CCSpanCx"" and 楼层=" + currFloor.ToString + " and 所属构件="""")"
            ' filterStrBaseCurve narrows filterStr further to entities that also carry 基线.
            Dim filterStrBaseCurve As String = "(ext_class=""CCSpanCx"" and 楼层=" + currFloor.ToString + " and 所属构件="""" and 基线)"

            Dim filterStrLocationCuve As String = "(ext_class=""CCSpanCx"" and 楼层=" + currFloor.ToString + " and 定位曲线)"

            Dim currCurve As MxDrawXLib.MxDrawCustomEntity = box.mEntity
            Dim locationBulge As Double = XComponentParam.GetCurveComponentBulge(currCurve)

            If locationBulge <> 0 Then
                Dim currLocationCuve As MxDrawXLib.MxDrawPolyline = XComponentParam.GetCurveComponentLocation(currCurve)
                If currLocationCuve Is Nothing Then Continue For
                Dim currLocationWidth As Double = XComponentParam.GetCurveComponentWith(m_DbM.CptCadObj, currCurve.IMxDrawCustomEntity.ObjectID)
                Dim currArc As MxDrawXLib.MxDrawArc = MxBase.MxMath.PolylineUtil.ToArc(currLocationCuve)
                If currArc Is Nothing Then Continue For
                ' Same two-pass order as for core walls, with Nothing passed to ArcExtendBrick and
                ' the base-curve filter added.
                ArcExtendBrick(currLocationWidth, currArc.IMxDrawArc.GetStartPoint, currArc.IMxDrawArc.GetEndPoint, True, currArc.IMxDrawArc.Center, filterStrLocationCuve, Nothing, filterStrBaseCurve, currCurve)
                currLocationCuve = XComponentParam.GetCurveComponentLocation(currCurve)
                If currLocationCuve Is Nothing Then Continue For
                currArc = MxBase.MxMath.PolylineUtil.ToArc(currLocationCuve)
                If currArc Is Nothing Then Continue For
                ArcExtendBrick(currLocationWidth, currArc.IMxDrawArc.GetEndPoint, currArc.IMxDrawArc.GetStartPoint, False, currArc.IMxDrawArc.Center, filterStrLocationCuve, Nothing, filterStrBaseCurve, currCurve)
            Else
                Dim locationPts As MxDrawXLib.MxDrawPoint() = XComponentParam.GetCurveComponentLocationPoints(currCurve)
                Dim currLength As Double = MxBase.MxMath.GeometryMath.CalcDistance(locationPts(0), locationPts(1))
                Dim currWidth As Double = XComponentParam.GetCurveComponentWith(m_DbM.CptCadObj, currCurve.IMxDrawCustomEntity.ObjectID)
                For Each lct As MxDrawXLib.MxDrawPoint In locationPts

                    '通过点获取矩形框内构件,四边形判断.
                    Dim ents As List(Of MxDrawXLib.MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityOfPoint(lct, 300, filterStr, "")
                    If FilterCusByPoint(lct, ents) Then Continue For
                    Dim leftDown As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
                    Dim rightUp As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
                    Dim size As Integer = 99
                    leftDown.x = lct.x - size
                    leftDown.y = lct.y - size
                    rightUp.x = lct.x + size
                    rightUp.y = lct.y + size
                    Dim ents2 As List(Of MxDrawXLib.MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityOfRect(leftDown, rightUp, filterStrLocationCuve, "", True)
                    Dim ents3 As List(Of MxDrawXLib.MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityOfRect(leftDown, rightUp, filterStrBaseCurve, "", True)

                    ' With no base curve near the point there is nothing to join, and this check
                    ' repeats at every search size.
                    If ents3.Count = 0 Then Continue For
                    ' No location curve plus a single base curve grows the square from ±99 to
                    ' ±200, then to ±300. An empty ents3 at any size skips the end, as does the
                    ' same pattern at ±300. Every other combination reaches LineTypeCover with the
                    ' lists from the last size tried.
                    If ents2.Count = 0 AndAlso ents3.Count = 1 Then '同一构件墙体，附近
                        size = 200
                        leftDown.x = lct.x - size
                        leftDown.y = lct.y - size
                        rightUp.x = lct.x + size
                        rightUp.y = lct.y + size
                        ents2 = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityOfRect(leftDown, rightUp, filterStrLocationCuve, "", True)
                        ents3 = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityOfRect(leftDown, rightUp, filterStrBaseCurve, "", True)
                        If ents3.Count = 0 Then Continue For
                        If ents2.Count = 0 AndAlso ents3.Count = 1 Then
                            size = 300
                            leftDown.x = lct.x - size
                            leftDown.y = lct.y - size
                            rightUp.x = lct.x + size
                            rightUp.y = lct.y + size
                            ents2 = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityOfRect(leftDown, rightUp, filterStrLocationCuve, "", True)
                            ents3 = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityOfRect(leftDown, rightUp, filterStrBaseCurve, "", True)
                            If ents3.Count = 0 Then Continue For
                            If ents2.Count = 0 AndAlso ents3.Count = 1 Then Continue For
                            LineTypeCover(currCurve, ents2, ents3, currLength, False)
                        Else
                            LineTypeCover(currCurve, ents2, ents3, currLength, False)
                        End If
                    Else
                        '通过定位曲线获取影响范围内的其它定位曲线
                        LineTypeCover(currCurve, ents2, ents3, currLength, False)
                    End If

                Next

            End If

        Next

    End Sub

#End Region

End Class
End Namespace
