' Trims beams and masonry walls that run past pole boxes on the current floor, one box from
' listPoleBox at a time. For each box, two enlarged outlines collect the nearby walls and the
' elements to trim. Beams go through JudgeBeamCoverCore and masonry walls through
' JudgeBrickWallCoverCore. Each element is cut back to its nearest qualifying wall crossing.
' Elements that get no cut are gathered in the noCross list. The callers then hand that list to
' CoverJudge or CoverJudgeConnect, or hand over every element when the box has no shear walls.
Imports System.Runtime.InteropServices
Imports RenraRio.DB
Imports RenraRio.DB.DBModule
Imports RenraRio.DB.XBuildProcess
Imports RenraRio.XDbGeneralMethodDM
Imports RenraRio.XDbInstance
Imports CxFmLib.PubModule
Imports CxFmUIDM.CxFmUILogListBoxDM
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath
Imports MxDrawXLib
Imports RenraRio

Namespace CxFmLib
Partial Public Class SetClose
    ''' <summary>
    ''' 梁压剪力墙挑出
    ''' </summary>
    Public Sub BeamAndCoreCoverPole()
        For Each BoxCell In Me.listPoleBox
            ' Both layer names embed currFloor, so only entities on the current floor's layers are
            ' picked up.
            Dim beamLayer As String = "0-建施-柱那-" & currFloor & "梁"
            Dim coreLayer As String = "0-建施-柱那-" & currFloor & "剪力墙"
            Dim scaleVal As Double
            Dim beamScale As New MxDrawPolyline '放大墙
            Dim beamPoleScale As New MxDrawPolyline '梁箍筋（锁定层）
            ' The wall-search outline is the box scaled by type_arrangeDistance7 plus 0.1, so a
            ' parameter of 200 scales by 200.1.
            scaleVal = m_DbM.ProjectDefaultDb.Parameter(BuildParameter.type_arrangeDistance7).AsDouble
            beamScale = PolylineUtil.ScalePolyline(BoxCell.mPolyline, scaleVal + 0.1)
            ' scaleVal is reused for the beam-search outline, which type_JZTC_BeamArrangeDistance
            ' controls instead; beamPoleScale is also the selection polygon for the later
            ' trimming.
            scaleVal = m_DbM.ProjectDefaultDb.Parameter(BuildParameter.type_JZTC_BeamArrangeDistance).AsDouble
            beamPoleScale = PolylineUtil.ScalePolyline(BoxCell.mPolyline, scaleVal + 0.1)
            Dim corescaleEntitys As List(Of MxDrawEntity) '放大偏移线提取的梁
            Dim coreEntitys As List(Of MxDrawEntity)
            corescaleEntitys = GraphicFilter.GetEntityOfPl(beamPoleScale, beamLayer, "McDbCustomEntity", True, False)
            ' A box with no beams nearby is skipped entirely, even if walls were found.
            If corescaleEntitys Is Nothing Then
                Continue For
            End If
            coreEntitys = GraphicFilter.GetEntityOfPl(beamScale, coreLayer, "McDbCustomEntity", True, False)
            Dim beams As New List(Of XDbInstance.XInstanceBeam) '剪力墙的梁
            Dim cores As List(Of XDbInstance.XInstanceCoreWall)
            For i = 0 To corescaleEntitys.Count - 1
                Dim beamCell As XInstanceBeam
                ' Each raw entity is wrapped through CreateAttrBase so that span, bulge and width
                ' data are available to JudgeBeamCoverCore.
                beamCell = RenraRio.XElementCreate.CreateAttrBase(m_DbM.CptCadObj, corescaleEntitys(i))
                beams.Add(beamCell)
            Next

            cores = New List(Of XInstanceCoreWall)
            ' Unlike the beam lookup, a Nothing wall result is allowed and just leaves cores
            ' empty.
            If coreEntitys IsNot Nothing Then
                For i = 0 To coreEntitys.Count - 1
                    Dim coreCell As XDbInstance.XInstanceCoreWall
                    coreCell = RenraRio.XElementCreate.CreateAttrBase(m_DbM.CptCadObj, coreEntitys(i))
                    cores.Add(coreCell)
                Next
            End If
            '1、剔除内柱内部的梁
            ExcludeBeamInOtherPole(BoxCell, beamPoleScale, beams)
            ' With walls present, only the beams JudgeBeamCoverCore could not trim reach
            ' CoverJudge; with none, every beam goes there along with an empty wall list.
            If cores.Count > 0 Then
                Dim crossList As New List(Of XInstanceBeam)
                '判断梁是否被碰
                JudgeBeamCoverCore(beams, cores, beamPoleScale, BoxCell.mPolyline, crossList)
                If crossList.Count <> 0 Then
                    CoverJudge(crossList, beamPoleScale, BoxCell.mPolyline, beams, cores)
                End If
            Else
                CoverJudge(beams, beamPoleScale, BoxCell.mPolyline, beams, New List(Of XInstanceCoreWall))
            End If

        Next
    End Sub
    ''' <summary>
    ''' 砌体墙挑出
    ''' </summary>
    Public Sub BrickWallCoverPole()
        For Each BoxCell In Me.listPoleBox
            Dim brickLayer As String = "0-建施-柱那-" & currFloor & "砌体墙"
            Dim coreLayer As String = "0-建施-柱那-" & currFloor & "剪力墙"
            Dim scaleVal As Double
            Dim beamScale As New MxDrawPolyline '放大墙
            Dim beamPoleScale As New MxDrawPolyline '梁箍筋（锁定层）
            scaleVal = m_DbM.ProjectDefaultDb.Parameter(BuildParameter.type_arrangeDistance7).AsDouble
            beamScale = PolylineUtil.ScalePolyline(BoxCell.mPolyline, scaleVal + 0.1)
            ' Masonry walls are searched with type_arrangeDistance8, not the beam distance
            ' parameter.
            scaleVal = m_DbM.ProjectDefaultDb.Parameter(BuildParameter.type_arrangeDistance8).AsDouble
            beamPoleScale = PolylineUtil.ScalePolyline(BoxCell.mPolyline, scaleVal + 0.1)
            Dim corescaleEntitys As List(Of MxDrawEntity) '放大偏移线提取的梁
            Dim coreEntitys As List(Of MxDrawEntity)
            corescaleEntitys = GraphicFilter.GetEntityOfPl(beamPoleScale, brickLayer, "McDbCustomEntity", True, False)
            If corescaleEntitys Is Nothing Then
                Continue For
            End If
            coreEntitys = GraphicFilter.GetEntityOfPl(beamScale, coreLayer, "McDbCustomEntity", True, False)
            Dim beams As New List(Of MxDrawCustomEntity) '剪力墙的梁
            Dim cores As List(Of MxDrawCustomEntity)
            For i = 0 To corescaleEntitys.Count - 1
                ' Masonry walls stay as raw custom entities; their geometry is read later through
                ' XComponentParam rather than an instance wrapper.
                Dim beamCell As MxDrawCustomEntity = corescaleEntitys(i)
                beams.Add(beamCell)
            Next

            cores = New List(Of MxDrawCustomEntity)
            If coreEntitys IsNot Nothing Then
                For i = 0 To coreEntitys.Count - 1
                    Dim coreCell As MxDrawCustomEntity = coreEntitys(i)
                    cores.Add(coreCell)
                Next
            End If
            '1、剔除内柱内部的梁
            ExcludeInOtherPole(beams, BoxCell, beamPoleScale)
            ' Same split as for beams: only untrimmed walls reach CoverJudgeConnect when shear
            ' walls exist, otherwise every wall does.
            If cores.Count > 0 Then
                Dim crossList As New List(Of MxDrawCustomEntity)
                '判断梁是否被碰
                JudgeBrickWallCoverCore(beams, cores, BoxCell.mPolyline, crossList)
                If crossList.Count <> 0 Then
                    CoverJudgeConnect(crossList, BoxCell.mPolyline, beams)
                End If
            Else
                CoverJudgeConnect(beams, BoxCell.mPolyline, beams)
            End If

        Next
    End Sub
    ''' <summary>
    ''' 判断梁是否有交点，有的话剪下，裁切到最近的剪力墙上
    ''' </summary>
    Private Sub JudgeBeamCoverCore(crossBeams As List(Of XInstanceBeam), crossCoreWalls As List(Of XInstanceCoreWall), selPolyline As MxDrawPolyline, polePath As MxDrawPolyline, ByRef noCross As List(Of XDbInstance.XInstanceBeam))
        ' For each beam, the end that lies inside selPolyline picks the span to trim: the first
        ' span if sPt is inside, the last if only ePt is. selPt becomes the opposite end of the
        ' whole beam.
        For i = 0 To crossBeams.Count - 1
            Dim beamCell As XInstanceBeam = crossBeams(i)
            Dim bStart As Boolean = True
            Dim spanList As New List(Of XInstanceBaseBeamSpan)
            Dim selPt As New MxDrawPoint
            Dim sPt = beamCell.sPt
            Dim ePt = beamCell.ePt

            If PolylineUtil.IsPointInPolygon2(sPt, selPolyline, 1) Then
                bStart = True
                selPt = ePt
                spanList.Add(beamCell.GetSpan(0))
            ElseIf PolylineUtil.IsPointInPolygon2(ePt, selPolyline, 1) Then
                bStart = False
                selPt = sPt
                spanList.Add(beamCell.GetSpan(beamCell.SpanCount - 1))
            End If
            ' A beam with neither end inside selPolyline is skipped and is not added to noCross.
            If spanList.Count <> 1 Then
                Continue For
            End If
            Dim beamPl As MxDrawPolyline
            beamPl = beamCell.GetLocationCuve()
            ' dLen is the length of the chosen span; a cut point must lie at least about dLen from
            ' selPt. With dLen 3000, a crossing 3200 from selPt qualifies and one 2500 away does
            ' not.
            Dim dLen As Double = spanList(0).GetLocationCuve().GetLength2()
            Dim minDis As Double = Double.MaxValue
            Dim minPt As New MxDrawPoint
            Dim bResult As Boolean = False
            For Each coreCell In crossCoreWalls
                Dim bParallel As Boolean = False
                ' The parallel test applies only when both the span and the wall are straight;
                ' arcs always go to the intersection branch.
                If spanList(0).Bulge = 0 AndAlso coreCell.Bulge = 0 Then
                    '判断是否平行
                    bParallel = GeometryMath.IsParallel(spanList(0).StartPt, spanList(0).EndPt, coreCell.StartPt, coreCell.EndPt, 0.001, False)
                    '平行
                    If bParallel Then
                        ' The perpendicular foot of the wall's start point gives the gap between
                        ' the two centrelines; they overlap when that gap is under half the sum of
                        ' the span draw width and the wall width.
                        Dim ptPed1 = GeometryMath.GetPedalPoint(coreCell.StartPt, spanList(0).StartPt, spanList(0).EndPt)
                        Dim dis As Double = GeometryMath.CalcDistance(ptPed1, coreCell.StartPt, False)
                        If dis < (spanList(0).GetDrawWidth + coreCell.Width) / 2 Then
                            ' Both wall ends are projected onto the span line, and the projection
                            ' nearer to selPt becomes the candidate.
                            Dim ptPed2 = GeometryMath.GetPedalPoint(coreCell.EndPt, spanList(0).StartPt, spanList(0).EndPt)

                            Dim ptPedDis As Double = GeometryMath.CalcDistance(selPt, ptPed1, False)
                            Dim EpDis As Double = GeometryMath.CalcDistance(selPt, ptPed2, False)
                            '与selPt的距离越长，裁切点越近
                            If ptPedDis > EpDis Then
                                If PolylineUtil.IsPointInPolygon2(ptPed2, polePath, 1) Then
                                    If EpDis >= dLen - 1 Then
                                        If EpDis <= minDis Then
                                            minDis = EpDis
                                            minPt = ptPed2
                                            bResult = True
                                        End If
                                    End If
                                End If
                            Else
                                If PolylineUtil.IsPointInPolygon2(ptPed1, polePath, 1) Then
                                    If ptPedDis >= dLen - 1 Then
                                        If ptPedDis <= minDis Then
                                            minDis = ptPedDis
                                            minPt = ptPed1
                                            bResult = True
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' A parallel wall that does not overlap the span is skipped with no
                            ' intersection test.
                            Continue For
                        End If
                    End If
                End If

                If Not bParallel Then
                    ' Non-parallel or curved pairs use intersections of the whole beam curve with
                    ' the wall geometry, called with extend option 1.
                    Dim ptArr = beamPl.IntersectWith(coreCell.GetGeometry, CType(1, MCAD_McExtendOption))
                    If ptArr IsNot Nothing Then
                        For ii = 0 To ptArr.Count - 1
                            ' Only intersections inside the pole outline count, and the qualifying
                            ' one closest to selPt wins across all walls.
                            If Not PolylineUtil.IsPointInPolygon2(ptArr.Item(ii), polePath, 1) Then
                                Continue For
                            End If
                            Dim dis As Double = GeometryMath.CalcDistance(ptArr.Item(ii), selPt, False)
                            If dis > dLen - 1 Then
                                If dis < minDis Then
                                    minDis = dis
                                    minPt = ptArr.Item(ii)
                                    bResult = True
                                End If
                            End If
                        Next
                    End If
                End If
            Next
            If bResult = True Then
                Dim spanCell As XInstanceBaseBeamSpan = spanList(0)
                ' When the start end was inside, the span's start moves to minPt; otherwise its
                ' end does. Arc spans are rebuilt from three points through NewPolyline and left
                ' unchanged if that returns Nothing.
                If bStart = True Then
                    '选中的是第一跨
                    If spanCell.Bulge <> 0 Then
                        Dim mpl = PolylineUtil.NewPolyline(minPt, spanCell.StartPt, spanCell.EndPt)
                        If mpl IsNot Nothing Then
                            XComponentParam.SetCurveComponentLocationPoints(spanCell.GetEntity, mpl)
                        End If
                    Else
                        XComponentParam.SetCurveComponentLocationPoints(spanCell.GetEntity, minPt, spanCell.EndPt, 0)
                    End If
                Else
                    If spanCell.Bulge <> 0 Then
                        Dim mpl = PolylineUtil.NewPolyline(spanCell.StartPt, spanCell.EndPt, minPt)
                        If mpl IsNot Nothing Then
                            XComponentParam.SetCurveComponentLocationPoints(spanCell.GetEntity, mpl)
                        End If
                    Else
                        XComponentParam.SetCurveComponentLocationPoints(spanCell.GetEntity, spanCell.StartPt, minPt, 0)
                    End If
                End If
                ' Called on the beam entity after its span's location points have been reset.
                beamCell.GetEntity.AssertWriteEnabled()

            Else
                ' Beams with no qualifying cut point are collected here, and the caller passes
                ' this list on to CoverJudge.
                noCross.Add(beamCell)
            End If
        Next

    End Sub
    ''' <summary>
    ''' 判断梁是否有交点，有的话剪下，裁切到最近的剪力墙上
    ''' </summary>
    Private Sub JudgeBrickWallCoverCore(cross As List(Of MxDrawCustomEntity), crossCore As List(Of MxDrawCustomEntity), polePath As MxDrawPolyline, ByRef noCross As List(Of MxDrawCustomEntity))
        For i = 0 To cross.Count - 1
            ' Only the first two location points are read; abs starts as the distance between
            ' them.
            Dim pts = XComponentParam.GetCurveComponentLocationPoints(cross(i))
            Dim pt1 As MxDrawPoint = pts(0)
            Dim pt2 As MxDrawPoint = pts(1)

            Dim abs As Double = GeometryMath.CalcDistance(pts(0), pts(1), False)
            ' A component whose two points are 49 to 51 units apart is left alone and never
            ' reaches noCross.
            If Math.Abs(abs - 50) < 1 Then
                Continue For
            End If
            Dim selPt As New MxDrawPoint
            Dim bResult As Boolean = False
            Dim dis As Double = Double.MaxValue
            For Each coreCell In crossCore
                ' GetBrickWallCoreWallPt returns Nothing when it finds no usable crossing for this
                ' wall, so that wall is ignored.
                Dim crossPt = GetBrickWallCoreWallPt(cross(i), coreCell, polePath)
                If crossPt IsNot Nothing Then
                    Dim dis1 As Double = GeometryMath.CalcDistance(pts(0), crossPt, False)
                    Dim dis2 As Double = GeometryMath.CalcDistance(pts(1), crossPt, False)
                    ' The endpoint farther from the crossing is kept and the nearer one is
                    ' replaced. With points 4000 apart and a crossing 4150 from pts(0) and 150
                    ' from pts(1), pts(0) is kept and the wall becomes pts(0) to the crossing,
                    ' 4150 long.
                    If dis1 > dis2 Then
                        'pt2不变
                        If dis1 > abs - 1 Then
                            ' The first accepted candidate must be more than abs minus 1 from the
                            ' kept end.
                            If dis1 < dis Then
                                dis = dis1
                                ' Once a candidate is accepted, dis and abs both hold its
                                ' distance. A later wall then replaces it only when its distance
                                ' is below that value but above that value minus 1.
                                abs = dis1

                                pt1 = pts(0)
                                pt2 = pts(1)
                                selPt = crossPt
                                bResult = True
                            End If
                        End If
                    Else
                        'pt1不变
                        If dis2 > abs - 1 Then
                            If dis2 < dis Then
                                dis = dis2
                                abs = dis2

                                ' pt1 is always the kept endpoint and pt2 the replaced one,
                                ' whichever end was chosen.
                                pt1 = pts(1)
                                pt2 = pts(0)
                                selPt = crossPt
                                bResult = True
                            End If
                        End If
                    End If
                End If
            Next
            If bResult = True Then
                Dim bulge As Double = XComponentParam.GetCurveComponentBulge(cross(i))
                ' Curved walls are rebuilt through kept end, old far end and crossing; straight
                ' ones get the kept end and crossing with zero bulge.
                If bulge <> 0 Then
                    Dim resultPl = PolylineUtil.NewPolyline(pt1, pt2, selPt)
                    If resultPl IsNot Nothing Then
                        XComponentParam.SetCurveComponentLocationPoints(cross(i), resultPl)
                    End If
                Else
                    XComponentParam.SetCurveComponentLocationPoints(cross(i), pt1, selPt, 0)
                End If
            Else
                ' Walls that found no crossing are collected for CoverJudgeConnect in the caller.
                noCross.Add(cross(i))
            End If
        Next

    End Sub
End Class
End Namespace
