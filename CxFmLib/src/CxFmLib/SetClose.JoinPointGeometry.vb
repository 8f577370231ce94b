' Finds where a straight or arc wall component should join a neighbouring component or core wall,
' and prunes candidate lists by their position against pole outlines. ArcBrickCoverCoreWall and
' ArcBrickCoverBrick loop over candidate entities and ask GetArcObjCoreWallPt or GetTowObjPt for a
' joint point. Those two build arcs from location points and bulge, and intersect them with lines
' through GetArcLineIntersectPt. The winning point is written back into changeCus as a new
' three-point location. Arc construction and profile lookup go through the shared m_DbM.CptCadObj.
' The exclude helpers read the class-level listPoleBox and remove items from the caller's list in
' place.
Imports MxDrawXLib
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxGraphic
Imports BelneVia.Geometry
Imports CxFmCommon.Object
Imports BelneVia.Box
Imports RenraRio
Imports RenraRio.XDbInstance

Namespace CxFmLib
    Partial Public Class SetClose

        ''' <summary>
        ''' 判断以basePt为圆心的圆弧Obj1 与实体Obj2 的圆心曲线连接点
        ''' </summary>
        Private Sub ArcBrickCoverCoreWall(ByVal cross As List(Of MxDrawCustomEntity), ByVal selPt As MxDrawPoint, ByVal basePt As MxDrawPoint, ByVal isEndPt As Boolean, ByVal ori As MxDrawPoint, ByRef changeCus As MxDrawCustomEntity, ByRef isInterCore As Boolean)
            ' ang starts at 360 as an upper bound, so the first candidate angle below 360 replaces
            ' it. Pt stays Nothing when no candidate qualifies, and changeCus is then left
            ' untouched.
            Dim ang As Double = 360
            Dim Pt As MxDrawPoint = Nothing
            For Each l In cross
                ' pt2 is a point on the circle of changeCus that lies inside the profile of the
                ' core wall l, or Nothing.
                Dim pt2 = GetArcObjCoreWallPt(changeCus, l, basePt, isEndPt)
                If Not pt2 Is Nothing Then
                    Dim ls As MxDrawPoint() = XComponentParam.GetCurveComponentLocationPoints(changeCus)
                    ' A candidate within 1 unit of either current location point would not move
                    ' the arc, so it is skipped.
                    Dim Flag1 As Boolean = ls(0).IsEqualTo(pt2, 1)
                    Dim Flag2 As Boolean = ls(1).IsEqualTo(pt2, 1)
                    If Flag1 OrElse Flag2 Then
                        Continue For
                    Else
                        '如果实体选择的两个点与选择的点不是顺时针关系
                        If isEndPt Then
                            ' Both branches measure the rotate angle around ori between basePt and
                            ' the candidate. The argument order is swapped with isEndPt so the
                            ' angle runs in the direction that leads away from the fixed end, and
                            ' the smallest one wins.
                            Dim rAng As Double = GeometryMath.GetTwoLineRotateAngle(pt2, ori, basePt)
                            If rAng < ang Then
                                ang = rAng
                                Pt = New MxDrawPoint
                                Pt.x = pt2.x
                                Pt.y = pt2.y
                            End If
                        Else
                            Dim rAng As Double = GeometryMath.GetTwoLineRotateAngle(basePt, ori, pt2)
                            If rAng < ang Then
                                ang = rAng
                                Pt = New MxDrawPoint
                                Pt.x = pt2.x
                                Pt.y = pt2.y
                            End If
                        End If
                    End If
                End If
            Next
            ' isInterCore is only ever set to True here; when nothing is found it keeps the
            ' caller's value.
            If Not Pt Is Nothing Then
                isInterCore = True
                If isEndPt Then
                    ' The moving end is replaced by Pt while basePt stays fixed and selPt stays
                    ' the middle point. The location is only rewritten when NewPolyline returns a
                    ' polyline.
                    Dim polyline2 = PolylineUtil.NewPolyline(Pt, selPt, basePt)
                    If Not polyline2 Is Nothing Then
                        XComponentParam.SetCurveComponentLocationPoints(changeCus, polyline2)
                    End If
                Else
                    ' Mirror of the end case: basePt remains the first point and Pt becomes the
                    ' last.
                    Dim polyline2 = PolylineUtil.NewPolyline(basePt, selPt, Pt)
                    If Not polyline2 Is Nothing Then
                        XComponentParam.SetCurveComponentLocationPoints(changeCus, polyline2)
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' 判断以basePt为圆心的圆弧Obj1 与实体Obj2 的圆心曲线连接点
        ''' </summary>
        Private Sub ArcBrickCoverBrick(ByVal cross As List(Of MxDrawCustomEntity), ByVal selPt As MxDrawPoint, ByVal basePt As MxDrawPoint, ByVal isEndPt As Boolean, ByVal ori As MxDrawPoint, ByRef changeCus As MxDrawCustomEntity)
            Dim ang As Double = 360
            Dim Pt As MxDrawPoint = Nothing
            For Each l In cross
                ' changeCus may itself be in cross. Comparing handles stops it from being
                ' intersected with itself.
                If l.Handle = changeCus.Handle Then
                    Continue For
                End If
                Dim isParal As Boolean = False
                ' The parallel flag is not used by this caller; only the returned point matters.
                Dim pt2 = GetTowObjPt(changeCus, l, isParal, basePt, isEndPt)
                If Not pt2 Is Nothing Then
                    Dim ls As MxDrawPoint() = XComponentParam.GetCurveComponentLocationPoints(changeCus)
                    Dim Flag1 As Boolean = ls(0).IsEqualTo(pt2, 1)
                    Dim Flag2 As Boolean = ls(1).IsEqualTo(pt2, 1)
                    If Flag1 OrElse Flag2 Then
                        Continue For
                    Else
                        '如果实体选择的两个点与选择的点不是顺时针关系
                        If isEndPt Then
                            ' Same selection rule as ArcBrickCoverCoreWall: the smallest rotate
                            ' angle around ori, with argument order set by isEndPt.
                            Dim rAng As Double = GeometryMath.GetTwoLineRotateAngle(pt2, ori, basePt)
                            If rAng < ang Then
                                ang = rAng
                                Pt = New MxDrawPoint
                                Pt.x = pt2.x
                                Pt.y = pt2.y
                            End If
                        Else
                            Dim rAng As Double = GeometryMath.GetTwoLineRotateAngle(basePt, ori, pt2)
                            If rAng < ang Then
                                ang = rAng
                                Pt = New MxDrawPoint
                                Pt.x = pt2.x
                                Pt.y = pt2.y
                            End If
                        End If
                    End If
                End If
            Next
            ' With no candidate, changeCus keeps its old location points.
            If Not Pt Is Nothing Then
                If isEndPt Then
                    Dim polyline2 = PolylineUtil.NewPolyline(Pt, selPt, basePt)
                    If Not polyline2 Is Nothing Then
                        XComponentParam.SetCurveComponentLocationPoints(changeCus, polyline2)
                    End If
                Else
                    Dim polyline2 = PolylineUtil.NewPolyline(basePt, selPt, Pt)
                    If Not polyline2 Is Nothing Then
                        XComponentParam.SetCurveComponentLocationPoints(changeCus, polyline2)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' 获取核心墙几何线范围
        ''' </summary>
        ''' <param name="Obj1">圆弧队形</param>
        ''' <param name="Obj2">核心墙队形</param>
        ''' <param name="basePt">圆心</param>
        ''' <param name="basePtIsEnd">终点是否在其他点的顺时针上</param>
        ''' <returns></returns>
        Private Function GetArcObjCoreWallPt(ByVal Obj1 As MxDrawCustomEntity, ByVal Obj2 As MxDrawCustomEntity, ByVal basePt As MxDrawPoint, ByVal basePtIsEnd As Boolean) As MxDrawPoint
            ' The core wall is handled through its profile outline rather than its axis, so joint
            ' points land on the wall's faces.
            Dim polyline = XComponentParam.GetComponentProfle(m_DbM.CptCadObj, Obj2)
            Dim bulge1 = XComponentParam.GetCurveComponentBulge(Obj1)
            Dim bulge2 = XComponentParam.GetCurveComponentBulge(Obj2)
            Dim ps As MxDrawPoint() = XComponentParam.GetCurveComponentLocationPoints(Obj1)
            Dim resPs As MxDrawPoint() = Nothing
            Dim tPs As MxDrawPoint() = Nothing
            Dim arc As New MxDrawArc
            ' The arc is rebuilt from the two location points and the bulge of Obj1, and its
            ' center and radius drive all later tests.
            arc = GraphicConstruct.ConstructArc(m_DbM.CptCadObj, ps(0), ps(1), bulge1)
            Dim cxArc As New CxArc(arc)
            '计算弧度
            Dim rAng As Double = GeometryMath.GetTwoLineRotateAngle(arc.GetStartPoint, arc.Center, arc.GetEndPoint)
            Dim polylines As List(Of MxDrawLine)
            ' Only a straight-sided core wall is split into edges. For a curved one the function
            ' exits and returns Nothing.
            If bulge2 = 0 Then
                polylines = PolylineUtil.ToLines(polyline)
            Else
                Exit Function
            End If
            Dim targetPolys As New List(Of MxDrawPoint)
            For Each line2 In polylines
                ' tPs receives the circle crossings of each edge line. These are points on the
                ' whole line and circle, so the inside test below filters them.
                GetArcLineIntersectPt(line2.StartPoint, line2.EndPoint, cxArc.Center, cxArc.Radius, cxArc.StartAngle, cxArc.EndAngle, tPs)
                If Not tPs Is Nothing Then
                    For i As Integer = 0 To tPs.Length - 1
                        ' Only crossings inside or within 1 unit of the wall profile are kept.
                        If PolylineUtil.IsPointInPolygon2(tPs(i), polyline, 1) Then
                            targetPolys.Add(tPs(i))
                        End If
                    Next

                End If
            Next
            ReDim resPs(0)
            Dim ang As Double = 360
            For Each l In targetPolys
                If basePtIsEnd Then
                    Dim lAng As Double = GeometryMath.GetTwoLineRotateAngle(l, cxArc.Center, basePt)
                    ' A point qualifies only if it extends the sweep past rAng by less than 15,
                    ' and the smallest such angle wins. Example: rAng 90 with candidates at 97 and
                    ' 120 gives 97, since 120 − 90 = 30 is not below 15.
                    If lAng > rAng AndAlso lAng - rAng < 15 Then
                        If lAng < ang Then
                            ang = lAng
                            resPs(0) = l
                        End If
                    End If
                Else
                    Dim lAng As Double = GeometryMath.GetTwoLineRotateAngle(basePt, cxArc.Center, l)
                    If lAng > rAng AndAlso lAng - rAng < 15 Then
                        If lAng < ang Then
                            ang = lAng
                            resPs(0) = l
                        End If
                    End If
                End If
            Next
            ' resPs has been sized, so when no point passed the filter, resPs(0) is still Nothing
            ' and that is what the caller gets.
            If resPs Is Nothing Then
                Return Nothing
            End If
            Return resPs(0)
        End Function

        ''' <summary>
        ''' 获取核心墙几何线范围(直线连接方式)
        ''' </summary>
        ''' <param name="Obj1">直线队形</param>
        ''' <param name="Obj2">核心墙队形</param>
        ''' <returns></returns>
        Private Function GetLineObjCoreWallPt(ByVal Obj1 As MxDrawCustomEntity, ByVal Obj2 As MxDrawCustomEntity) As MxDrawPoint
            ' This is the straight-line counterpart of GetArcObjCoreWallPt: it finds where the
            ' axis of Obj1 meets the profile of the core wall Obj2.
            Dim polyline As MxDrawPolyline = XComponentParam.GetComponentProfle(m_DbM.CptCadObj, Obj2)
            Dim bulge2 = XComponentParam.GetCurveComponentBulge(Obj2)
            Dim respt As MxDrawPoint
            Dim ps As MxDrawPoint() = XComponentParam.GetCurveComponentLocationPoints(Obj1)
            Dim psB As MxDrawPoint() = XComponentParam.GetCurveComponentLocationPoints(Obj2)
            ' Half widths are used so that their sum is the center-to-center gap at which two
            ' parallel members just touch.
            Dim w1 As Double = XComponentParam.GetCurveComponentWith(m_DbM.CptCadObj, Obj1.ObjectID) / 2
            Dim w2 As Double = XComponentParam.GetCurveComponentWith(m_DbM.CptCadObj, Obj2.ObjectID) / 2
            Dim line1 As New MxDrawLine
            line1.StartPoint = ps(0)
            line1.EndPoint = ps(1)
            Dim tPs As MxDrawPoint = Nothing
            If bulge2 = 0 Then
                ' A straight wall parallel to Obj1 cannot be crossed, so it is treated as a
                ' side-by-side overlap instead.
                If GeometryMath.IsParallel(ps(0), ps(1), psB(0), psB(1), 0.001, False) Then
                    Dim pedalPt As MxDrawPoint = GeometryMath.GetPedalPoint(ps(0), psB(0), psB(1))
                    Dim dis As Double = GeometryMath.CalcDistance(pedalPt, ps(0))
                    ' Example: widths 200 and 300 give w1 + w2 = 250. An axis offset of 200 joins,
                    ' and an offset of 300 returns Nothing.
                    If dis < w1 + w2 Then
                        Dim dis1 As Double = GeometryMath.CalcDistance(psB(0), pedalPt)
                        Dim dis2 As Double = GeometryMath.CalcDistance(psB(1), pedalPt)
                        ' The wall end farther from the foot point is projected onto Obj1's line,
                        ' so the join reaches across the wall's full run.
                        If dis1 > dis2 Then
                            tPs = GeometryMath.GetPedalPoint(psB(1), ps(0), ps(1))
                        Else
                            tPs = GeometryMath.GetPedalPoint(psB(0), ps(0), ps(1))
                        End If
                    Else
                        Return Nothing
                    End If
                Else
                    ' The line is extended to the profile with mcExtendOtherEntity, and of several
                    ' hits the one nearest Obj1's first location point is used.
                    Dim pt3 As MxDrawPoints = polyline.IntersectWith(line1, MCAD_McExtendOption.mcExtendOtherEntity)
                    If Not pt3 Is Nothing Then
                        '求出的交点可能有多个,取距离起点最近的一个交点
                        Dim dis As Double = Double.MaxValue
                        For ind As Integer = 0 To pt3.Count - 1
                            Dim pt As MxDrawPoint = pt3.Item(ind)
                            Dim distance As Double = GeometryMath.CalcDistance(pt, ps(0))
                            If distance < dis Then
                                dis = distance
                                tPs = pt3.Item(ind)
                            End If
                        Next
                    End If
                End If
            Else
                ' A curved wall goes straight to the extended intersection with its profile, with
                ' the same nearest-hit rule.
                Dim pt3 As MxDrawPoints = polyline.IntersectWith(line1, MCAD_McExtendOption.mcExtendOtherEntity)
                If Not pt3 Is Nothing Then
                    '求出的交点可能有多个,取距离起点最近的一个交点
                    Dim dis As Double = Double.MaxValue
                    For i As Integer = 0 To pt3.Count - 1
                        Dim pt As MxDrawPoint = pt3.Item(i)
                        Dim distance As Double = GeometryMath.CalcDistance(pt, ps(0))
                        If distance < dis Then
                            dis = distance
                            tPs = pt3.Item(i)
                        End If
                    Next
                End If
            End If
            If tPs Is Nothing Then
                Return Nothing
            End If
            ' Any result, including a projected foot point, must lie inside or within 1 unit of
            ' the wall profile.
            If PolylineUtil.IsPointInPolygon2(tPs, polyline, 1) = True Then
                respt = tPs
            Else
                Return Nothing
            End If
            Return respt
        End Function

        ''' <summary>
        ''' 判断两个实体的伸出线相交点
        ''' </summary>
        ''' <returns></returns>
        Private Function GetTowObjPt(Obj1 As MxDrawCustomEntity, Obj2 As MxDrawCustomEntity, ByRef isParal As Boolean, Optional basePt As MxDrawPoint = Nothing, Optional basePtIsEnd As Boolean = False) As MxDrawPoint
            ' The branch taken depends on which of the two members has a zero bulge, that is,
            ' which are straight.
            Dim bulge1 = XComponentParam.GetCurveComponentBulge(Obj1)
            Dim bulge2 = XComponentParam.GetCurveComponentBulge(Obj2)

            Dim ps As MxDrawPoint() = XComponentParam.GetCurveComponentLocationPoints(Obj1)
            Dim pE As MxDrawPoint() = XComponentParam.GetCurveComponentLocationPoints(Obj2)
            ' An Obj2 without location points yields no joint.
            If pE.Count = 0 Then Return Nothing
            Dim ptres As MxDrawPoint() = Nothing '最终的交点集合
            '两个实体均为直线
            If bulge1 = 0 And bulge2 = 0 Then
                Dim line1 As MxDrawPoint
                '如果共线，取离起点较远的端点
                If GeometryMath.IsTwoLineColinear(ps(0), ps(1), pE(0), pE(1)) Then
                    isParal = True
                    Dim dis1 As Double = ps(0).DistanceTo(pE(0))
                    Dim dis2 As Double = ps(0).DistanceTo(pE(1))

                    If dis1 > dis2 Then
                        Return pE(0)
                    Else
                        Return pE(1)
                    End If
                Else
                    ' A Nothing result, for example from parallel lines, falls through to the
                    ' Return Nothing below.
                    line1 = GeometryMath.GetTwoLineIntersectPoint(ps(0), ps(1), pE(0), pE(1))
                End If
                If line1 Is Nothing Then
                    Return Nothing
                End If
                ReDim ptres(0)
                ptres(0) = line1
                Return line1
            ElseIf bulge1 = 0 And bulge2 <> 0 Then
                Dim arc2 As New MxDrawArc
                arc2 = GraphicConstruct.ConstructArc(m_DbM.CptCadObj, pE(0), pE(1), bulge2)
                Dim cxArc2 As New CxArc(arc2)
                Dim Ocenter = cxArc2.Center
                Dim Oradius = cxArc2.Radius
                Dim OsAngle = cxArc2.StartAngle
                Dim OeAngle = cxArc2.EndAngle
                GetArcLineIntersectPt(ps(0), ps(1), Ocenter, Oradius, OsAngle, OeAngle, ptres)
                If ptres Is Nothing Then
                    Return Nothing
                End If
                ' Each crossing is scored by its distance to the nearer end of Obj1, seeded with
                ' ptres(0)'s distance to ps(0). Example: crossings 5 from ps(1) and 40 from ps(0)
                ' give the first one.
                If ptres.Count = 2 Then
                    Dim distance1 As Double = GeometryMath.CalcDistance(ptres(0), ps(0))
                    Dim minpoint As MxDrawPoint = ptres(0)
                    For Each item In ptres
                        Dim dis1 As Double = GeometryMath.CalcDistance(item, ps(0))
                        Dim dis2 As Double = GeometryMath.CalcDistance(item, ps(1))
                        If dis1 < dis2 Then
                            If dis1 <= distance1 Then
                                distance1 = dis1
                                minpoint = item
                            End If
                        Else
                            If dis2 <= distance1 Then
                                distance1 = dis2
                                minpoint = item
                            End If
                        End If
                    Next
                    Return minpoint
                Else
                    Return ptres(0)
                End If
            ElseIf bulge1 <> 0 Then
                '计算第一个实体的弧度
                Dim arc1 As New MxDrawArc
                ' When Obj1 is an arc, its own circle is intersected with a straight Obj2. An arc
                ' Obj2 matches no inner branch here.
                arc1 = GraphicConstruct.ConstructArc(m_DbM.CptCadObj, ps(0), ps(1), bulge1)
                Dim cxArc1 As New CxArc(arc1)
                Dim Ocenter = cxArc1.Center
                Dim Oradius = cxArc1.Radius
                Dim OsAngle = cxArc1.StartAngle
                Dim OeAngle = cxArc1.EndAngle
                '计算弧度
                Dim rAngStart As Double = GeometryMath.GetTwoLineRotateAngle(arc1.GetStartPoint, arc1.Center, arc1.GetEndPoint)
                If bulge2 = 0 Then

                    GetArcLineIntersectPt(pE(0), pE(1), Ocenter, Oradius, OsAngle, OeAngle, ptres)
                    If ptres Is Nothing Then
                        Return Nothing
                    End If
                    If ptres.Count = 2 Then
                        Dim minpoint As MxDrawPoint = Nothing
                        Dim ang As Double = 360
                        For Each l In ptres
                            If basePtIsEnd Then
                                Dim rAng As Double = GeometryMath.GetTwoLineRotateAngle(l, Ocenter, basePt)
                                ' The same sweep rule as GetArcObjCoreWallPt: a point must extend
                                ' the arc by less than 15 past rAngStart. If neither crossing
                                ' qualifies, Nothing is returned.
                                If rAng > rAngStart AndAlso rAng - rAngStart < 15 Then
                                    If rAng < ang Then
                                        ang = rAng
                                        minpoint = New MxDrawPoint
                                        minpoint.x = l.x
                                        minpoint.y = l.y
                                    End If
                                End If
                            Else
                                Dim rAng As Double = GeometryMath.GetTwoLineRotateAngle(basePt, Ocenter, l)
                                If rAng > rAngStart AndAlso rAng - rAngStart < 15 Then
                                    If rAng < ang Then
                                        ang = rAng
                                        minpoint = New MxDrawPoint
                                        minpoint.x = l.x
                                        minpoint.y = l.y
                                    End If
                                End If
                            End If
                        Next

                        Return minpoint
                    Else
                        Return ptres(0)
                    End If
                End If
            End If
            ' Reached only when both members are arcs. ptres was never filled, so the result is
            ' Nothing.
            If ptres Is Nothing Then
                Return Nothing
            Else
                Return ptres(0)
            End If
        End Function

        ''' <summary>
        ''' 排除在重件内部的梁
        ''' </summary>
        ''' <param name="thisPoleBox"></param>
        ''' <param name="thisPolePath"></param>
        ''' <param name="crossBeam"></param>
        Private Sub ExcludeBeamInOtherPole(thisPoleBox As ComponentBox, thisPolePath As MxDrawPolyline, ByRef crossBeam As List(Of XInstanceBeam))
            ' Removes, in place, beams that start in this pole but end up inside another pole's
            ' box.
            If crossBeam.Count = 0 Then Return
            Dim ind As Integer = 0
            ' A While loop is used because removal shifts the list. After RemoveAt, the GoTo skips
            ' the increment so the item that slid into ind is tested next.
            While ind <= crossBeam.Count - 1
                Dim pt1 As MxDrawPoint = crossBeam(ind).sPt
                Dim pt2 As MxDrawPoint = crossBeam(ind).ePt
                Dim bol As Boolean = False
                Dim inpt As New MxDrawPoint
                ' Only the first endpoint found inside thisPolePath is checked against the other
                ' boxes.
                If PolylineUtil.IsPointInPolygon2(pt1, thisPolePath) Then
                    bol = True
                    inpt = pt1
                ElseIf PolylineUtil.IsPointInPolygon2(pt2, thisPolePath) Then
                    bol = True
                    inpt = pt2
                End If
                If bol Then
                    For Each box In listPoleBox
                        ' The box of this pole is matched by entity handle and skipped, so only
                        ' other poles can cause removal.
                        If thisPoleBox.mEntity.handle = box.mEntity.handle Then
                            Continue For
                        Else
                            If PolylineUtil.IsPointInPolygon2(inpt, box.mPolyline) Then
                                crossBeam.RemoveAt(ind)
                                GoTo loopEnd
                            End If
                        End If
                    Next
                End If
                ind = ind + 1
loopEnd:
            End While
        End Sub
        ''' <summary>
        ''' 剔除在框体内部无贯穿的的实体
        ''' </summary>
        ''' <param name="cross"></param>
        ''' <param name="thisPoleBox"></param>
        ''' <param name="thisPolePath"></param>
        Private Sub ExcludeInOtherPole(ByRef cross As List(Of MxDrawCustomEntity), thisPoleBox As ComponentBox, thisPolePath As MxDrawPolyline)
            ' Same pruning as ExcludeBeamInOtherPole, using the members' location points as
            ' endpoints.
            If cross.Count = 0 Then Return
            Dim ind As Integer = 0
            While ind <= cross.Count - 1
                Dim ptes As MxDrawPoint() = XComponentParam.GetCurveComponentLocationPoints(cross(ind))
                ' Entities without location points are never removed.
                If Not ptes Is Nothing Then
                    Dim bol As Boolean = False
                    Dim inpt As New MxDrawPoint
                    If PolylineUtil.IsPointInPolygon2(ptes(0), thisPolePath) Then
                        bol = True
                        inpt = ptes(0)
                    ElseIf PolylineUtil.IsPointInPolygon2(ptes(1), thisPolePath) Then
                        bol = True
                        inpt = ptes(1)
                    End If
                    If bol Then
                        For Each box In listPoleBox
                            If thisPoleBox.mEntity.handle = box.mEntity.handle Then
                                Continue For
                            Else
                                If PolylineUtil.IsPointInPolygon2(inpt, box.mPolyline) Then
                                    ' The removal shifts later items down, so jumping past the
                                    ' increment keeps ind on the next unseen entity.
                                    cross.RemoveAt(ind)
                                    GoTo loopEnd
                                End If
                            End If
                        Next
                    End If
                End If
                ind = ind + 1
loopEnd:
            End While
        End Sub

        ''' <summary>
        ''' 线段和此线段的中点是否能与重件相交
        ''' </summary>
        ''' <param name="pt"></param>
        ''' <param name="polePath"></param>
        ''' <returns></returns>
        Private Function ptCanSelPole(ByVal pt As MxDrawPoint, ByVal polePath As MxDrawPolyline) As Boolean
            ' A box of size 100 around pt is drawn as a polyline, and the pole is selectable only
            ' if that outline crosses the pole path.
            Dim box = New CxBox(pt, 100)
            Dim bpath = box.ToPolyline
            Dim pts1 = New MxDrawPoints
            GeometryMath.IsEntityInserct(bpath, polePath, MCAD_McExtendOption.mcExtendNone, pts1)
            ' A box wholly inside or wholly outside the pole outline produces no crossing points,
            ' so the answer is False.
            If pts1.Count > 0 Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Intersects the infinite line through pt1 and pt2 with the circle of Radius around
        ''' OriginPt. On success Ps holds exactly two points, which are equal for a tangent. On
        ''' failure Ps is left as the caller passed it.
        ''' </summary>
        Private Sub GetArcLineIntersectPt(ByVal pt1 As MxDrawPoint, ByVal pt2 As MxDrawPoint, ByVal OriginPt As MxDrawPoint, ByVal Radius As Double, ByVal sAng As Double, ByVal eAng As Double, ByRef Ps() As MxDrawPoint)
            ' Two equal points define no line, so nothing is computed.
            If GeometryMath.IsSamePoint(pt1, pt2) Then Exit Sub

            Dim x1 As Double = 0.0
            Dim y1 As Double = 0.0
            Dim xSum As Double = 0.0
            Dim ySum As Double = 0.0
            Dim k As Double = 0.0
            Dim b As Double = 0.0

            ' Near-vertical segments, with an x spread under 1, would give a huge or infinite
            ' slope. The axes are swapped to x = k·y + b, and the circle center is swapped with
            ' them.
            If Math.Abs(pt1.x - pt2.x) < 1.0 Then
                k = (pt1.x - pt2.x) / (pt1.y - pt2.y)
                b = pt1.x - k * pt1.y
                xSum = OriginPt.y
                ySum = OriginPt.x
            Else
                k = (pt1.y - pt2.y) / (pt1.x - pt2.x)
                b = pt1.y - k * pt1.x
                xSum = OriginPt.x
                ySum = OriginPt.y
            End If

            Dim Calc As Double = 0.0

            ' Substituting y = kx + b into (x − xSum)² + (y − ySum)² = R² gives (1+k²)x² +
            ' (2k(b−ySum) − 2xSum)x + ((b−ySum)² + xSum² − R²) = 0, and Calc is its discriminant.
            Calc = (2 * k * (b - ySum) - 2 * xSum) * (2 * k * (b - ySum) - 2 * xSum) - 4 * (1 + k * k) * ((b - ySum) * (b - ySum) + xSum * xSum - Radius * Radius)

            ' A negative discriminant means the line misses the circle.
            If Calc < 0 Then Exit Sub

            ' Two slots are always filled below, because a tangent line yields the same point
            ' twice.
            ReDim Ps(1)

            If Math.Abs(pt1.x - pt2.x) < 1.0 Then '- 分别算出直线与圆的两个交点坐标
                y1 = (-(2 * k * (b - ySum) - 2 * xSum) + Math.Sqrt(Calc)) / (2 * (1 + k * k))
                x1 = k * y1 + b
                Dim sPt As New MxDrawPoint
                sPt.x = x1
                sPt.y = y1
                Ps(0) = sPt
                y1 = (-(2 * k * (b - ySum) - 2 * xSum) - Math.Sqrt(Calc)) / (2 * (1 + k * k))
                x1 = k * y1 + b
                Dim ePt As New MxDrawPoint
                ePt.x = x1
                ePt.y = y1
                Ps(1) = ePt
            Else
                ' Example: line y = 0 and center (5, 0) with radius 3 give Calc = 100 − 64 = 36,
                ' so x = (10 ± 6) / 2, which is 8 and 2.
                x1 = (-(2 * k * (b - ySum) - 2 * xSum) + Math.Sqrt(Calc)) / (2 * (1 + k * k))
                y1 = k * x1 + b
                Dim sPt As New MxDrawPoint
                sPt.x = x1
                sPt.y = y1
                Ps(0) = sPt
                x1 = (-(2 * k * (b - ySum) - 2 * xSum) - Math.Sqrt(Calc)) / (2 * (1 + k * k))
                y1 = k * x1 + b
                Dim ePt As New MxDrawPoint
                ePt.x = x1
                ePt.y = y1
                Ps(1) = ePt
            End If
        End Sub
        ''' <summary>
        ''' 收集指定点,range范围内的构件
        ''' </summary>
        ''' <param name="judgePt"></param>
        ''' <param name="range"></param>
        ''' <param name="listCus"></param>
        Private Sub FilterCusByPolyline(ByVal judgePt As MxDrawPoint, ByVal range As Integer, ByRef listCus As List(Of MxDrawEntity))
            ' A square of size range around judgePt is used as the outline that a component's
            ' profile must cross to be kept.
            Dim box = New CxBox(judgePt, range)
            Dim clPoly As MxDrawPolyline = box.ToPolyline()
            Dim intPts As MxDrawPoints
            Dim ind As Integer = 0
            ' listCus is shrunk in place. ind only advances when the current item is kept, so no
            ' item is skipped after a removal.
            While ind <= listCus.Count - 1

                Dim pl As MxDrawPolyline = XComponentParam.GetComponentProfle(m_DbM.CptCadObj, listCus(ind))
                intPts = clPoly.IntersectWith(pl, MCAD_McExtendOption.mcExtendNone)
                ' A profile wholly inside or outside the box has no crossings and is removed as
                ' well.
                If intPts Is Nothing OrElse intPts.Count = 0 Then
                    listCus.RemoveAt(ind)
                Else
                    ind += 1
                End If
            End While
        End Sub

    End Class

End Namespace
