' Turns a closed chain of picked boundary pieces into a UnionBlock whose data collection holds one
' line or arc per piece, merging neighbouring pieces that continue each other. Both builders read
' a 1-based Collection of UserPoint entries and look up each entry's drawing object through
' CadObj.GetObjValue with its fNo and fid. Entry 1 gives the start of the chain, and the piece for
' entry i joins its neighbour at the point of entry i-1. PsTransToUnion fuses only arcs of one
' circle that meet end to end, while UnionPsToUnion hands every join to UnionTowObj, which also
' fuses parallel line pieces using IsSameAngle. Each builder checks the last piece against the
' first to close the loop and then sets the union's DblMbr.
Imports CADAttribute
Imports CadLib
Imports CADShareClass
Imports MxDrawXLib
Imports System.Math

Partial Public Class MXCloseClass

    ''' <summary>
    ''' 斜线板 面板连接处 计算 其中两个多段线，取端点，中间点
    ''' </summary>
    Public Shared Sub PsTransToUnion(ByVal CadObj As CadLib.CadCore, ByVal ps As Collection, ByRef Union As UnionBlock)
        ' Union is replaced at once, even when ps is too short for the loop to run; the object the
        ' caller passed in is not changed.
        Union = New UnionBlock

        ' Collects two endpoints per emitted piece, growing by two with ReDim Preserve each time;
        ' it stays Nothing until the first piece is added.
        Dim linearr() As PointDouble = Nothing
        Dim beyondobj As GraphicsBlock = Nothing
        Dim tmp1 As GraphicsBlock = Nothing
        Dim tmp2 As GraphicsBlock = Nothing
        Dim tmp3 As GraphicsBlock = Nothing
        Dim tmp5 As GraphicsBlock = Nothing
        Dim i As Integer = 0
        ' Stops one entry early because each pass also reads entry i+1. Entry 1 only supplies a
        ' starting point, and the last entry is handled after the loop against entry 2.
        For i = 2 To ps.Count - 1

            beyondobj = CadObj.GetObjValue(CType(ps(i), UserPoint).fNo, CType(ps(i), UserPoint).fid)
            tmp1 = CadObj.GetObjValue(CType(ps(i + 1), UserPoint).fNo, CType(ps(i + 1), UserPoint).fid)


            ' A missing object at i or i+1 skips entry i, so no piece and no endpoints are
            ' recorded for it.
            If beyondobj Is Nothing Then Continue For
            If tmp1 Is Nothing Then Continue For
            If TypeOf beyondobj Is ArcBlock AndAlso TypeOf tmp1 Is ArcBlock Then
                Dim org As PointDouble = GetOriginPtByMbr(beyondobj.DblMbr)
                Dim r As Double = GetRadiusByMbr(beyondobj.DblMbr)
                ' Angles become 360 minus the stored value, which also swaps their roles: StartAng
                ' 30 and EndAng 90 give stagfirst 330 and endagfirst 270.
                Dim endagfirst As Double = 360 - CType(beyondobj, ArcBlock).EndAng
                Dim stagfirst As Double = 360 - CType(beyondobj, ArcBlock).StartAng


                Dim org2 As PointDouble = GetOriginPtByMbr(tmp1.DblMbr)
                Dim r2 As Double = GetRadiusByMbr(tmp1.DblMbr)
                Dim endagsecond As Double = 360 - CType(tmp1, ArcBlock).EndAng
                Dim stagsecond As Double = 360 - CType(tmp1, ArcBlock).StartAng
                ' The angle arguments are the same constants for both arcs, so only the centres
                ' and radii recovered from DblMbr vary between calls.
                If IsSameArc(org, r, 0, 90, org2, r2, 0, 90) Then
                    ' Example: a next arc with StartAng 90 and EndAng 150 gives stagsecond 270 and
                    ' endagsecond 210. Then endagfirst minus stagsecond is 0, so the arcs join,
                    ' and the arc built from 210 to 330 covers both. The second test lets 0 match
                    ' 360, and the tolerance is 0.1 degrees.
                    If Abs(endagfirst - stagsecond) < 0.1 OrElse Abs(Abs(endagfirst - stagsecond) - 360) < 0.1 Then
                        Union.data.Add(LayerObjectClass.ConstructGraphy(org, r, endagsecond, stagfirst))
                        If linearr Is Nothing Then
                            ReDim linearr(1)
                        Else
                            ReDim Preserve linearr(linearr.Length + 1)
                        End If
                        linearr(linearr.Length - 2) = CType(ps(i - 1), UserPoint).Pt
                        linearr(linearr.Length - 1) = CType(ps(i + 1), UserPoint).Pt
                        ' Entry i+1 has been absorbed by the merge, so it is skipped; the merged
                        ' piece's endpoints come from entries i-1 and i+1.
                        i += 1
                        tmp5 = LayerObjectClass.ConstructGraphy(org, r, endagsecond, stagfirst)
                        Continue For
                    ElseIf Abs(stagfirst - endagsecond) < 0.1 OrElse Abs(Abs(stagfirst - endagsecond) - 360) < 0.1 Then
                        Union.data.Add(LayerObjectClass.ConstructGraphy(org, r, endagfirst, stagsecond))
                        If linearr Is Nothing Then
                            ReDim linearr(1)
                        Else
                            ReDim Preserve linearr(linearr.Length + 1)
                        End If
                        linearr(linearr.Length - 2) = CType(ps(i - 1), UserPoint).Pt
                        linearr(linearr.Length - 1) = CType(ps(i + 1), UserPoint).Pt
                        i += 1
                        tmp5 = LayerObjectClass.ConstructGraphy(org, r, endagfirst, stagsecond)
                        Continue For
                    End If
                End If
            End If
            If tmp2 Is Nothing Then
            End If
            ' A polyline is emitted as a straight segment between the points of entries i-1 and i,
            ' whatever its own vertices are.
            If TypeOf beyondobj Is PolyLineBlock Then
                Union.data.Add(CType(LayerObjectClass.ConstructGraphy(CType(ps(i - 1), UserPoint).Pt, CType(ps(i), UserPoint).Pt), PolyLineBlock))

                If linearr Is Nothing Then
                    ReDim linearr(1)
                Else
                    ReDim Preserve linearr(linearr.Length + 1)
                End If
                linearr(linearr.Length - 2) = CType(ps(i - 1), UserPoint).Pt
                linearr(linearr.Length - 1) = CType(ps(i), UserPoint).Pt
                tmp5 = LayerObjectClass.ConstructGraphy(CType(ps(i - 1), UserPoint).Pt, CType(ps(i), UserPoint).Pt)
                Continue For
            End If
            ' Every other object, including arcs that did not join, is rebuilt as an arc. Its
            ' centre and radius come from its DblMbr, and GetBegEndPtAngle fills stag and endag
            ' from the two entry points.
            Dim stag As Double = 0
            Dim endag As Double = 0

            Dim ptorg As PointDouble = GetOriginPtByMbr(beyondobj.DblMbr)
            GetBegEndPtAngle(CType(ps(i - 1), UserPoint).Pt, CType(ps(i), UserPoint).Pt, beyondobj, stag, endag)

            Union.data.Add(CType(LayerObjectClass.ConstructGraphy(ptorg, GetRadiusByMbr(beyondobj.DblMbr), stag, endag), ArcBlock))


            If linearr Is Nothing Then
                ReDim linearr(1)
            Else
                ReDim Preserve linearr(linearr.Length + 1)
            End If
            linearr(linearr.Length - 2) = CType(ps(i - 1), UserPoint).Pt
            linearr(linearr.Length - 1) = CType(ps(i), UserPoint).Pt
            tmp5 = LayerObjectClass.ConstructGraphy(ptorg, GetRadiusByMbr(beyondobj.DblMbr), stag, endag)
        Next

        ' Closing step: the last entry's object is tried against entry 2's. After a normal finish
        ' i equals ps.Count. If the last pass merged entry ps.Count, the i += 1 plus Next leave i
        ' at ps.Count + 1 (with 5 entries, 4 becomes 6), so the test below skips the close. With
        ' only two entries the loop body never runs, i stays 2, and entry 2 is compared with
        ' itself.
        beyondobj = CadObj.GetObjValue(CType(ps(ps.Count), UserPoint).fNo, CType(ps(ps.Count), UserPoint).fid)
        tmp1 = CadObj.GetObjValue(CType(ps(2), UserPoint).fNo, CType(ps(2), UserPoint).fid)
        If i <= ps.Count AndAlso Not beyondobj Is Nothing AndAlso Not tmp1 Is Nothing Then
            If TypeOf beyondobj Is ArcBlock AndAlso TypeOf tmp1 Is ArcBlock Then
                Dim org As PointDouble = GetOriginPtByMbr(beyondobj.DblMbr)
                Dim r As Double = GetRadiusByMbr(beyondobj.DblMbr)
                Dim endagfirst As Double = 360 - CType(beyondobj, ArcBlock).EndAng
                Dim stagfirst As Double = 360 - CType(beyondobj, ArcBlock).StartAng


                Dim org2 As PointDouble = GetOriginPtByMbr(tmp1.DblMbr)
                Dim r2 As Double = GetRadiusByMbr(tmp1.DblMbr)
                Dim endagsecond As Double = 360 - CType(tmp1, ArcBlock).EndAng
                Dim stagsecond As Double = 360 - CType(tmp1, ArcBlock).StartAng
                If IsSameArc(org, r, 0, 90, org2, r2, 0, 90) Then
                    ' A merged closing arc spans from entry ps.Count-1's point to entry 2's point.
                    ' The method returns right after, since no piece follows.
                    If Abs(endagfirst - stagsecond) < 0.1 OrElse Abs(Abs(endagfirst - stagsecond) - 360) < 0.1 Then
                        Union.data.Add(LayerObjectClass.ConstructGraphy(org, r, endagsecond, stagfirst))
                        If linearr Is Nothing Then
                            ReDim linearr(1)
                        Else
                            ReDim Preserve linearr(linearr.Length + 1)
                        End If
                        linearr(linearr.Length - 2) = CType(ps(i - 1), UserPoint).Pt
                        linearr(linearr.Length - 1) = CType(ps(2), UserPoint).Pt
                        SetDblMbr(linearr, Union.DblMbr)
                        Exit Sub
                    ElseIf Abs(stagfirst - endagsecond) < 0.1 OrElse Abs(Abs(stagfirst - endagsecond) - 360) < 0.1 Then
                        Union.data.Add(LayerObjectClass.ConstructGraphy(org, r, endagfirst, stagsecond))
                        If linearr Is Nothing Then
                            ReDim linearr(1)
                        Else
                            ReDim Preserve linearr(linearr.Length + 1)
                        End If
                        linearr(linearr.Length - 2) = CType(ps(i - 1), UserPoint).Pt
                        linearr(linearr.Length - 1) = CType(ps(2), UserPoint).Pt
                        SetDblMbr(linearr, Union.DblMbr)
                        Exit Sub
                    End If
                End If
            End If
            ' Without a merge, the last entry gets its own piece from entry i-1 to entry i, built
            ' the same way as inside the loop.
            If TypeOf beyondobj Is PolyLineBlock Then
                Union.data.Add(CType(LayerObjectClass.ConstructGraphy(CType(ps(i - 1), UserPoint).Pt, CType(ps(i), UserPoint).Pt), PolyLineBlock))

                If linearr Is Nothing Then
                    ReDim linearr(1)
                Else
                    ReDim Preserve linearr(linearr.Length + 1)
                End If
                linearr(linearr.Length - 2) = CType(ps(i - 1), UserPoint).Pt
                linearr(linearr.Length - 1) = CType(ps(i), UserPoint).Pt
            Else
                Dim stag As Double = 0
                Dim endag As Double = 0

                Dim ptorg As PointDouble = GetOriginPtByMbr(beyondobj.DblMbr)
                GetBegEndPtAngle(CType(ps(i - 1), UserPoint).Pt, CType(ps(i), UserPoint).Pt, beyondobj, stag, endag)

                Union.data.Add(CType(LayerObjectClass.ConstructGraphy(ptorg, GetRadiusByMbr(beyondobj.DblMbr), stag, endag), ArcBlock))


                If linearr Is Nothing Then
                    ReDim linearr(1)
                Else
                    ReDim Preserve linearr(linearr.Length + 1)
                End If
                linearr(linearr.Length - 2) = CType(ps(i - 1), UserPoint).Pt
                linearr(linearr.Length - 1) = CType(ps(i), UserPoint).Pt
            End If

        End If
        ' SetDblMbr receives the collected endpoints, two per emitted piece, together with
        ' Union.DblMbr.
        SetDblMbr(linearr, Union.DblMbr)
    End Sub

    ''' <summary>
    ''' Keeps a running piece, unionobj, that absorbs each following object while UnionTowObj can
    ''' fuse them at the shared entry point. When a fusion fails, the running piece is emitted and
    ''' the next object starts a new run.
    ''' </summary>
    Public Sub UnionPsToUnion(ByVal CadObj As CadLib.CadCore, ByVal Ps As Collection, ByRef Union As UnionBlock) Implements ICloseCADo.UnionPsToUnion
        ' The exit comes before New UnionBlock, so fewer than two entries leave Union exactly as
        ' the caller passed it.
        If Ps.Count < 2 Then Exit Sub
        Union = New UnionBlock

        Dim linearr() As PointDouble = Nothing
        Dim beyondobj As GraphicsBlock = Nothing
        Dim tmp1 As GraphicsBlock = Nothing
        Dim tmp2 As GraphicsBlock = Nothing
        Dim tmp3 As GraphicsBlock = Nothing
        Dim tmp5 As GraphicsBlock = Nothing
        ' The running piece starts from entry 2's object; entry 1 is used only as the closing
        ' point at the end.
        Dim unionobj As GraphicsBlock = CadObj.GetObjValue(CType(Ps(2), UserPoint).fNo, CType(Ps(2), UserPoint).fid)
        Dim i As Integer = 0
        For i = 3 To Ps.Count

            beyondobj = CadObj.GetObjValue(CType(Ps(i), UserPoint).fNo, CType(Ps(i), UserPoint).fid)
            Dim unTow As GraphicsBlock = Nothing


            ' Objects i-1 and i are joined at entry i-1's point, which matters only for line
            ' pieces.
            If UnionTowObj(unionobj, beyondobj, CType(Ps(i - 1), UserPoint).Pt, unTow) Then
                unionobj = unTow
            Else
                ' tmp2 keeps the first run that gets emitted, and that run fills data(1). It is
                ' tried against the last run to close the loop.
                If tmp2 Is Nothing Then
                    tmp2 = unionobj
                End If
                ' An emitted polyline becomes one straight segment between its begin and end
                ' points.
                If TypeOf unionobj Is PolyLineBlock Then
                    Dim pttmp1 As PointDouble
                    Dim pttmp2 As PointDouble
                    unionobj.GetBegEndPoint(pttmp1, pttmp2)
                    Union.data.Add(LayerObjectClass.ConstructGraphy(pttmp1, pttmp2))
                Else
                    Dim ptorg As PointDouble = GetOriginPtByMbr(unionobj.DblMbr)
                    Dim rds As Double = GetRadiusByMbr(unionobj.DblMbr)

                    ' Arcs are rebuilt with the same 360-minus angles, in the same end-then-start
                    ' order that UnionTowObj passes to ConstructGraphy, so emitted and fused arcs
                    ' follow one convention.
                    Dim endagsecond As Double = 360 - CType(unionobj, ArcBlock).EndAng
                    Dim stagsecond As Double = 360 - CType(unionobj, ArcBlock).StartAng
                    Union.data.Add(LayerObjectClass.ConstructGraphy(ptorg, rds, endagsecond, stagsecond))
                End If

                unionobj = beyondobj
            End If
        Next


        ' tmp2 is still Nothing only when nothing was emitted in the loop: every object fused into
        ' one run, or entry 2 was the only object.
        If tmp2 Is Nothing Then
            If TypeOf unionobj Is PolyLineBlock Then
                Dim pttmp1 As PointDouble
                Dim pttmp2 As PointDouble
                unionobj.GetBegEndPoint(pttmp1, pttmp2)
                Union.data.Add(LayerObjectClass.ConstructGraphy(pttmp1, pttmp2))
            Else
                Dim ptorg As PointDouble = GetOriginPtByMbr(unionobj.DblMbr)
                Dim rds As Double = GetRadiusByMbr(unionobj.DblMbr)

                Dim endagsecond As Double = 360 - CType(unionobj, ArcBlock).EndAng
                Dim stagsecond As Double = 360 - CType(unionobj, ArcBlock).StartAng
                Union.data.Add(LayerObjectClass.ConstructGraphy(ptorg, rds, endagsecond, stagsecond))
            End If
        Else
            Dim unionendobj As GraphicsBlock = Nothing
            ' The last run is tried against the first emitted run at entry 1's point. On success
            ' the fused piece is appended and data(1), which held the first run alone, is removed,
            ' so the closed loop has one piece there instead of two.
            If UnionTowObj(unionobj, tmp2, CType(Ps(1), UserPoint).Pt, unionendobj) Then
                unionobj = unionendobj
                If TypeOf unionobj Is PolyLineBlock Then
                    Dim pttmp1 As PointDouble
                    Dim pttmp2 As PointDouble
                    unionobj.GetBegEndPoint(pttmp1, pttmp2)
                    Union.data.Add(LayerObjectClass.ConstructGraphy(pttmp1, pttmp2))
                Else
                    Dim ptorg As PointDouble = GetOriginPtByMbr(unionobj.DblMbr)
                    Dim rds As Double = GetRadiusByMbr(unionobj.DblMbr)

                    Dim endagsecond As Double = 360 - CType(unionobj, ArcBlock).EndAng
                    Dim stagsecond As Double = 360 - CType(unionobj, ArcBlock).StartAng
                    Union.data.Add(LayerObjectClass.ConstructGraphy(ptorg, rds, endagsecond, stagsecond))
                End If
                Union.data.Remove(1)
            Else
                If TypeOf unionobj Is PolyLineBlock Then
                    Dim pttmp1 As PointDouble
                    Dim pttmp2 As PointDouble
                    unionobj.GetBegEndPoint(pttmp1, pttmp2)
                    Union.data.Add(LayerObjectClass.ConstructGraphy(pttmp1, pttmp2))
                Else
                    Dim ptorg As PointDouble = GetOriginPtByMbr(unionobj.DblMbr)
                    Dim rds As Double = GetRadiusByMbr(unionobj.DblMbr)

                    Dim endagsecond As Double = 360 - CType(unionobj, ArcBlock).EndAng
                    Dim stagsecond As Double = 360 - CType(unionobj, ArcBlock).StartAng
                    Union.data.Add(LayerObjectClass.ConstructGraphy(ptorg, rds, endagsecond, stagsecond))
                End If
            End If

        End If
        ' A lone arc whose converted start and end differ by about 0 or 360 degrees (tolerance
        ' 0.5) closes on itself. It is replaced by two half arcs, 0 to 180 and 180 to 360, with
        ' the same centre and radius.
        If Union.data.Count = 1 Then
            Dim onlyobj = CType(Union.data(1), GraphicsBlock)
            If TypeOf onlyobj Is ArcBlock Then
                Dim endagfirst As Double = 360 - CType(onlyobj, ArcBlock).EndAng
                Dim stagfirst As Double = 360 - CType(onlyobj, ArcBlock).StartAng
                If Abs(Abs(stagfirst - endagfirst) - 360) < 0.5 OrElse Abs(stagfirst - endagfirst) < 0.5 Then
                    Union.data.Clear()
                    Dim ptorg As PointDouble = GetOriginPtByMbr(onlyobj.DblMbr)
                    Dim rds As Double = GetRadiusByMbr(onlyobj.DblMbr)
                    Dim objone As ArcBlock = CType(LayerObjectClass.ConstructGraphy(ptorg, rds, 0, 180), ArcBlock)
                    Dim objtwo As ArcBlock = CType(LayerObjectClass.ConstructGraphy(ptorg, rds, 180, 360), ArcBlock)
                    Union.data.Add(objone)
                    Union.data.Add(objtwo)
                End If
            End If
        End If
        ' Runs after the circle split, so it sees the final set of pieces.
        SetUnionDblMbr(Union)
    End Sub
    ''' <summary>
    ''' 角度相同 4个象限来判断
    ''' </summary>
    Public Shared Function IsSameAngle(ByVal Angle1 As Double, ByVal Angle2 As Double) As Boolean
        ' Each angle is shifted by at most one turn, so -30 becomes 330 but -400 only becomes -40,
        ' and 730 only becomes 370.
        If Angle1 < 0 Then
            Angle1 = 360 + Angle1
        End If
        If Angle2 < 0 Then
            Angle2 = 360 + Angle2
        End If
        If Angle1 > 360 Then
            Angle1 = Angle1 - 360
        End If
        If Angle2 > 360 Then
            Angle2 = Angle2 - 360
        End If
        ' True when the angles agree within 0.0001 degrees up to a full or a half turn. So 10 and
        ' 190 count as one line direction, and 0 against 360 passes the second test.
        If Abs(Angle1 - Angle2) < 0.0001 Or Abs(Abs(Angle1 - Angle2) - 360) < 0.0001 Or Abs(Abs(Angle1 - Angle2) - 180) < 0.0001 Or Abs(Abs(Abs(Angle1 - Angle2) - 180) - 360) < 0.0001 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True and sets UnionObj when the two pieces can be fused into one. Otherwise it
    ''' returns False and leaves UnionObj untouched. Only arc-arc and polyline-polyline pairs are
    ''' tried, so mixed types or Nothing give False.
    ''' </summary>
    Public Shared Function UnionTowObj(ByVal Obj1 As GraphicsBlock, ByVal Obj2 As GraphicsBlock, ByVal cpt As PointDouble, ByRef UnionObj As GraphicsBlock) As Boolean
        If TypeOf Obj1 Is ArcBlock AndAlso TypeOf Obj2 Is ArcBlock Then
            Dim org1 As PointDouble = GetOriginPtByMbr(Obj1.DblMbr)
            Dim r1 As Double = GetRadiusByMbr(Obj1.DblMbr)
            Dim endagfirst As Double = 360 - CType(Obj1, ArcBlock).EndAng
            Dim stagfirst As Double = 360 - CType(Obj1, ArcBlock).StartAng

            Dim org2 As PointDouble = GetOriginPtByMbr(Obj2.DblMbr)
            Dim r2 As Double = GetRadiusByMbr(Obj2.DblMbr)
            Dim endagsecond As Double = 360 - CType(Obj2, ArcBlock).EndAng
            Dim stagsecond As Double = 360 - CType(Obj2, ArcBlock).StartAng


            ' cpt plays no part for arcs; the join is found from the converted angles alone.
            If IsSameArc(org1, r1, 0, 90, org2, r2, 0, 90) Then
                If Abs(endagfirst - stagsecond) < 0.1 OrElse Abs(Abs(endagfirst - stagsecond) - 360) < 0.1 Then
                    ' The two ends are also placed with GetExtendPt and must pass IsSamePoint. On
                    ' radius 1000, a 0.1-degree gap still spans about 1.75 units.
                    Dim BegPt = GetExtendPt(org1, endagfirst, r1)
                    Dim EndPt = GetExtendPt(org2, stagsecond, r2)
                    If IsSamePoint(BegPt, EndPt) Then


                        ' The fused arc runs from the second arc's converted end angle to the
                        ' first arc's converted start angle, as in the 210-to-330 example in
                        ' PsTransToUnion.
                        UnionObj = LayerObjectClass.ConstructGraphy(org1, r1, endagsecond, stagfirst)
                        Return True
                    Else

                        Return False
                    End If
                ElseIf Abs(stagfirst - endagsecond) < 0.1 OrElse Abs(Abs(stagfirst - endagsecond) - 360) < 0.1 Then
                    Dim BegPt = GetExtendPt(org1, stagfirst, r1)
                    Dim EndPt = GetExtendPt(org2, endagsecond, r2)
                    If IsSamePoint(BegPt, EndPt) Then

                        ' Mirror case: the fused arc runs from the first arc's converted end angle
                        ' to the second arc's converted start angle.
                        UnionObj = LayerObjectClass.ConstructGraphy(org1, r1, endagfirst, stagsecond)
                        Return True
                    Else

                        Return False
                    End If
                End If
            End If
            Return False
        ElseIf TypeOf Obj1 Is PolyLineBlock AndAlso TypeOf Obj2 Is PolyLineBlock Then
            Dim ptf1 As PointDouble = Nothing
            Dim ptf2 As PointDouble = Nothing
            Obj1.GetBegEndPoint(ptf1, ptf2)
            Dim pts1 As PointDouble = Nothing
            Dim pts2 As PointDouble = Nothing
            Obj2.GetBegEndPoint(pts1, pts2)
            Dim stagfirst As Double = 0
            Dim BasePtOne As PointDouble = Nothing
            Dim PtTmp As PointDouble = Nothing
            ' The end of the first segment that is not on cpt becomes its far end. If the begin
            ' point is not on cpt, the begin point is taken without testing the end point.
            If IsSamePoint(ptf1, cpt) Then
                ' GetLineAngle measures from the far end toward cpt, so both angles point into the
                ' joint.
                stagfirst = GetLineAngle(ptf2, cpt)
                BasePtOne = ptf2
            Else
                stagfirst = GetLineAngle(ptf1, cpt)
                BasePtOne = ptf1
            End If
            Dim stagsecond As Double = 0
            If IsSamePoint(pts1, cpt) Then
                stagsecond = GetLineAngle(pts2, cpt)
                PtTmp = pts2
            Else
                stagsecond = GetLineAngle(pts1, cpt)
                PtTmp = pts1
            End If
            ' For segments that continue each other through cpt, the two angles toward cpt differ
            ' by 180 degrees, which IsSameAngle accepts along with equal angles. Fusion also needs
            ' LayerObjectClass.IsSameAngle1 to return False for the pair.
            If IsSameAngle(stagfirst, stagsecond) Then
                If Not LayerObjectClass.IsSameAngle1(stagfirst, stagsecond) Then
                    ' The fused line runs from the first segment's far end to the second's,
                    ' dropping cpt as a vertex.
                    UnionObj = LayerObjectClass.ConstructGraphy(BasePtOne, PtTmp)
                    Return True
                Else
                    Return False
                End If

            Else
                Return False
            End If
        End If
        Return False
    End Function
End Class
