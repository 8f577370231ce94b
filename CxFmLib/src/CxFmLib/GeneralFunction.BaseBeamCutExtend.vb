' Trims or extends a base beam's location so that it meets a boundary line, and uses a picked cut
' point to decide which end or side to change. The beam's polyline is first intersected with the
' line without extension. With no crossing, the end span nearer the cut point is stretched to the
' line. With one crossing, the beam is cut there and the part on the cut point's side is kept.
' Straight spans change only when they meet the line at more than 20 and less than 160 degrees,
' and positive-bulge arc spans are rebuilt from the arc and its two crossings with the line
' extended both ways. When isTime is set, straight spans are left alone and arc results that reach
' past the original arc are returned through tempPolyline instead of written; every other change
' goes through SetCurveComponentLocationPoints and then AssertWriteEnabled on the beam entity.
Imports RaldaZa.NetExtension
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxGraphic
Imports MxDrawXLib
Imports RenraRio
Imports RenraRio.XModelDB
Imports RenraRio.XDbInstance
Imports RenraRio.XComponentParam
Imports RenraRio.XComponentData
Imports CxFmFunctionLibraryDM.SeparatePicture
Imports CxFmFunctionLibrary.XComponentDrawBase

Namespace CxFmLib
Partial Public Class GeneralFunction
    ''' <summary>
    ''' 切割延长基础梁
    ''' </summary>
    Private Sub CutExtendBaseBeam(ByVal pBaseBeam As XInstanceBaseBeam, _
                                  ByVal baseXLine As MxDrawLine, _
                                  ByVal cutPoint As MxDrawPoint, _
                                  Optional ByVal isTime As Boolean = False, _
                                  Optional ByRef tempPolyline As MxDrawPolyline = Nothing)
        ' A beam without spans has nothing to cut or extend, so the method returns before touching
        ' the location curve.
        Dim spans As List(Of XInstanceBaseBeamSpan) = pBaseBeam.GetSpans
        If spans Is Nothing OrElse spans.Count = 0 Then Return
        Dim basePolyline As MxDrawPolyline = pBaseBeam.GetLocationCuve
        ' McExtendNone counts only real crossings. The number found picks the mode: 0 means the
        ' line lies beyond the beam and the beam must be extended to it, and 1 means the beam is
        ' cut at that point. Other counts fall through without any change.
        Dim tempPoints As MxDrawPoints = basePolyline.IntersectWith(baseXLine, MCAD_McExtendOption.McExtendNone)
        Dim tempAng As Double
        Dim inst As XInstanceBaseBeamSpan
        If tempPoints.Count = 0 Then
            If spans.Count = 1 Then
                inst = spans.Item(0)
                ' A bulge of 0 marks a straight span. Spans with a positive bulge are treated as
                ' arcs in the ElseIf branch.
                If inst.Bulge = 0 Then
                    ' A straight span gives no preview polyline, so a call with isTime set ends
                    ' here with tempPolyline unchanged.
                    If isTime Then Return
                    tempAng = MxMath.GeometryMath.GetLineAngle(inst.StartPt, inst.EndPt)
                    Dim baseAng As Double = MxMath.GeometryMath.GetLineAngle(baseXLine.StartPoint, baseXLine.EndPoint)
                    ' The absolute difference is folded by 180 so that opposite directions count
                    ' as the same line. For example, 350 and 10 give 340, which folds to 160. That
                    ' is not below 160, so the span is treated as parallel and left unchanged.
                    Dim shaAng As Double = Math.Abs(tempAng - baseAng)
                    If shaAng > 180 Then
                        shaAng -= 180
                    End If
                    If shaAng > 20 AndAlso shaAng < 160 Then
                        ' With both ends extended, a straight span and a non-parallel line meet in
                        ' exactly one point. Any other result aborts the whole call.
                        tempPoints = inst.GetLocationCuve.IntersectWith(baseXLine, MCAD_McExtendOption.McExtendBoth)
                        If tempPoints Is Nothing OrElse Not (tempPoints.Count = 1) Then Return
                        Dim distance1 As Double = MxMath.GeometryMath.CalcDistance(tempPoints.Item(0), inst.StartPt)
                        Dim distance2 As Double = MxMath.GeometryMath.CalcDistance(tempPoints.Item(0), inst.EndPt)
                        ' The endpoint nearer the crossing is the one moved. For example, if the
                        ' start is 8 away and the end is 2 away, the start is kept and the end is
                        ' placed on the line.
                        If distance1 > distance2 Then
                            SetCurveComponentLocationPoints(inst.GetEntity(), inst.StartPt, tempPoints.Item(0))
                            pBaseBeam.GetEntity().AssertWriteEnabled()
                        Else
                            SetCurveComponentLocationPoints(inst.GetEntity(), tempPoints.Item(0), inst.EndPt)
                            pBaseBeam.GetEntity().AssertWriteEnabled()
                        End If
                    End If
                ElseIf inst.Bulge > 0 Then
                    Dim spanPolyline As MxDrawPolyline = inst.GetLocationCuve
                    ' The span is converted to an arc so its centre, radius and start and end
                    ' angles can be compared with the cut point's direction.
                    Dim tempArc As MxDrawArc = PolylineUtil.ToArc(spanPolyline)
                    Dim tempXPoints As New MxDrawPoints
                    ' The span is intersected with the line extended both ways and the points are
                    ' written into tempXPoints. Unless there are exactly two crossings of the full
                    ' circle, the call ends without changes.
                    GeometryMath.IsEntityInserct(spanPolyline, baseXLine, MCAD_McExtendOption.McExtendBoth, tempXPoints)
                    If tempXPoints Is Nothing OrElse Not (tempXPoints.Count = 2) Then Return
                    ' Arc angles arrive in radians, while GetLineAngle works in degrees, so both
                    ' limits are converted before comparison.
                    Dim minAngle As Double = MxMath.GeometryMath.RadianToAngle(tempArc.StartAngle)
                    Dim maxAngle As Double = MxMath.GeometryMath.RadianToAngle(tempArc.EndAngle)
                    Dim cutAngle As Double = MxMath.GeometryMath.GetLineAngle(tempArc.Center, cutPoint)
                    ' GetHalfAng receives the three angles before the midpoint is taken, so any
                    ' adjustment it makes to them is what the range tests below use.
                    GetHalfAng(minAngle, maxAngle, cutAngle)
                    ' The midpoint splits the arc into a start half and an end half. For example,
                    ' start 0 and end 90 give 45, and a cut angle of 30 picks the start side.
                    Dim halfAngle As Double = (maxAngle + minAngle) / 2
                    ' A three-point arc through both crossings and the span's start traces the
                    ' circle from one crossing to the other. Its start and end points are the
                    ' candidate new ends.
                    Dim extendArc As MxDrawArc = GraphicConstruct.ConstructArc(tempXPoints.Item(0), tempArc.GetStartPoint, tempXPoints.Item(1))
                    Dim resultPolyline As MxDrawPolyline = Nothing
                    ' A cut direction in the start half grows the arc backwards to the first
                    ' crossing. A direction in the end half grows it forward to the second
                    ' crossing. A direction outside both halves leaves resultPolyline empty and
                    ' changes nothing.
                    If minAngle <= cutAngle AndAlso cutAngle <= halfAngle Then
                        resultPolyline = MxMath.PolylineUtil.NewPolyline(extendArc.GetStartPoint, tempArc.GetStartPoint, tempArc.GetEndPoint)
                    ElseIf halfAngle < cutAngle AndAlso cutAngle <= maxAngle Then
                        resultPolyline = MxMath.PolylineUtil.NewPolyline(tempArc.GetStartPoint, tempArc.GetEndPoint, extendArc.GetEndPoint)
                    End If
                    If Not resultPolyline Is Nothing Then
                        ' In preview mode the rebuilt polyline is only handed back through the
                        ' ByRef parameter, and the span entity is not modified.
                        If isTime Then
                            tempPolyline = resultPolyline
                        Else
                            SetCurveComponentLocationPoints(inst.GetEntity(), resultPolyline)
                            pBaseBeam.GetEntity().AssertWriteEnabled()
                        End If
                    End If
                End If
            Else
                ' With several spans, the span whose curve lies closest to the cut point is found.
                ' Ties keep the earlier span because the test is strictly less than.
                Dim distance As Double = Double.MaxValue
                Dim tempDistance As Double
                Dim closestPoint As MxDrawPoint = New MxDrawPoint
                Dim tempPoint2 As MxDrawPoint
                Dim index As Integer = 0
                For i As Integer = 0 To spans.Count - 1
                    ' This is the nearest point on the span's own curve to the cut point. It
                    ' becomes the last vertex of the head polyline below.
                    tempPoint2 = spans.Item(i).GetLocationCuve.GetClosestPointTo2(cutPoint, False)
                    tempDistance = tempPoint2.DistanceTo(cutPoint)
                    If tempDistance < distance Then
                        distance = tempDistance
                        closestPoint = tempPoint2
                        index = i
                    End If
                Next
                ' The head polyline repeats each span's start vertex and bulge up to the closest
                ' span and then stops at the closest point. Its length is therefore the distance
                ' along the beam from its start to the cut position.
                Dim headPolyline As MxDrawPolyline = New MxDrawPolyline
                For i As Integer = 0 To index
                    headPolyline.AddVertexAt(spans.Item(i).StartPt, spans.Item(i).Bulge)
                    If index = i Then
                        headPolyline.AddVertexAt(closestPoint, 0)
                    End If
                Next
                ' If the head is longer than the rest of the beam, the cut point sits nearer the
                ' end, so the last span is extended. Otherwise the first span is. For example, a
                ' total length of 10 with a head of 7 gives 7 > 3, so the last span is used.
                If headPolyline.GetLength2 > basePolyline.GetLength2 - headPolyline.GetLength2 Then
                    inst = spans.Item(spans.Count - 1)
                    If inst.Bulge = 0 Then
                        If isTime Then Return
                        tempAng = MxMath.GeometryMath.GetLineAngle(inst.StartPt, inst.EndPt)
                        Dim baseAng As Double = MxMath.GeometryMath.GetLineAngle(baseXLine.StartPoint, baseXLine.EndPoint)
                        Dim shaAng As Double = Math.Abs(tempAng - baseAng)
                        If shaAng > 180 Then
                            shaAng -= 180
                        End If
                        If shaAng > 20 AndAlso shaAng < 160 Then
                            tempPoints = inst.GetLocationCuve.IntersectWith(baseXLine, MCAD_McExtendOption.McExtendBoth)
                            If tempPoints Is Nothing OrElse Not (tempPoints.Count = 1) Then Return
                            Dim distance1 As Double = MxMath.GeometryMath.CalcDistance(tempPoints.Item(0), inst.StartPt)
                            Dim distance2 As Double = MxMath.GeometryMath.CalcDistance(tempPoints.Item(0), inst.EndPt)
                            ' Only the end of the last span may move here. If the crossing is
                            ' nearer its start, extending would fold the beam back on itself, so
                            ' nothing is done.
                            If distance1 > distance2 Then
                                SetCurveComponentLocationPoints(inst.GetEntity(), inst.StartPt, tempPoints.Item(0))
                                pBaseBeam.GetEntity().AssertWriteEnabled()
                            End If
                        End If
                    ElseIf inst.Bulge > 0 Then
                        Dim spanPolyline As MxDrawPolyline = inst.GetLocationCuve
                        Dim tempArc As MxDrawArc = PolylineUtil.ToArc(spanPolyline)
                        Dim tempXPoints As New MxDrawPoints
                        GeometryMath.IsEntityInserct(spanPolyline, baseXLine, MCAD_McExtendOption.McExtendBoth, tempXPoints)
                        If tempXPoints Is Nothing OrElse Not (tempXPoints.Count = 2) Then Return
                        Dim minAngle As Double = MxMath.GeometryMath.RadianToAngle(tempArc.StartAngle)
                        Dim maxAngle As Double = MxMath.GeometryMath.RadianToAngle(tempArc.EndAngle)
                        Dim cutAngle As Double = MxMath.GeometryMath.GetLineAngle(tempArc.Center, cutPoint)
                        GetHalfAng(minAngle, maxAngle, cutAngle)
                        Dim halfAngle As Double = (maxAngle + minAngle) / 2
                        Dim extendArc As MxDrawArc = GraphicConstruct.ConstructArc(tempXPoints.Item(0), tempArc.GetStartPoint, tempXPoints.Item(1))
                        Dim resultPolyline As MxDrawPolyline = Nothing
                        ' At the beam's end only forward growth past the arc's end point is
                        ' allowed. A cut direction in the start half produces no result.
                        If halfAngle < cutAngle AndAlso cutAngle <= maxAngle Then
                            resultPolyline = MxMath.PolylineUtil.NewPolyline(tempArc.GetStartPoint, tempArc.GetEndPoint, extendArc.GetEndPoint)
                        End If
                        If Not resultPolyline Is Nothing Then
                            If isTime Then
                                tempPolyline = resultPolyline
                            Else
                                SetCurveComponentLocationPoints(inst.GetEntity(), resultPolyline)
                                pBaseBeam.GetEntity().AssertWriteEnabled()
                            End If
                        End If
                    End If
                Else
                    ' The cut point is nearer the beam's start, so only the first span's start may
                    ' be moved.
                    inst = spans.Item(0)
                    If inst.Bulge = 0 Then
                        If isTime Then Return
                        tempAng = MxMath.GeometryMath.GetLineAngle(inst.StartPt, inst.EndPt)
                        Dim baseAng As Double = MxMath.GeometryMath.GetLineAngle(baseXLine.StartPoint, baseXLine.EndPoint)
                        Dim shaAng As Double = Math.Abs(tempAng - baseAng)
                        If shaAng > 180 Then
                            shaAng -= 180
                        End If
                        If shaAng > 20 AndAlso shaAng < 160 Then
                            tempPoints = inst.GetLocationCuve.IntersectWith(baseXLine, MCAD_McExtendOption.McExtendBoth)
                            If tempPoints Is Nothing OrElse Not (tempPoints.Count = 1) Then Return
                            Dim distance1 As Double = MxMath.GeometryMath.CalcDistance(tempPoints.Item(0), inst.StartPt)
                            Dim distance2 As Double = MxMath.GeometryMath.CalcDistance(tempPoints.Item(0), inst.EndPt)
                            ' The start moves to the crossing only when the crossing lies nearer
                            ' the start than the end. In the other case nothing is written.
                            If distance1 < distance2 Then
                                SetCurveComponentLocationPoints(inst.GetEntity(), tempPoints.Item(0), inst.EndPt)
                                pBaseBeam.GetEntity().AssertWriteEnabled()
                            End If
                        End If
                    ElseIf inst.Bulge > 0 Then
                        Dim spanPolyline As MxDrawPolyline = inst.GetLocationCuve
                        Dim tempArc As MxDrawArc = PolylineUtil.ToArc(spanPolyline)
                        Dim tempXPoints As New MxDrawPoints
                        GeometryMath.IsEntityInserct(spanPolyline, baseXLine, MCAD_McExtendOption.McExtendBoth, tempXPoints)
                        If tempXPoints Is Nothing OrElse Not (tempXPoints.Count = 2) Then Return
                        Dim minAngle As Double = MxMath.GeometryMath.RadianToAngle(tempArc.StartAngle)
                        Dim maxAngle As Double = MxMath.GeometryMath.RadianToAngle(tempArc.EndAngle)
                        Dim cutAngle As Double = MxMath.GeometryMath.GetLineAngle(tempArc.Center, cutPoint)
                        GetHalfAng(minAngle, maxAngle, cutAngle)
                        Dim halfAngle As Double = (maxAngle + minAngle) / 2
                        Dim extendArc As MxDrawArc = GraphicConstruct.ConstructArc(tempXPoints.Item(0), tempArc.GetStartPoint, tempXPoints.Item(1))
                        Dim resultPolyline As MxDrawPolyline = Nothing
                        ' Mirroring the last-span case, only backward growth before the arc's
                        ' start is allowed for the first span.
                        If minAngle <= cutAngle AndAlso cutAngle <= halfAngle Then
                            resultPolyline = MxMath.PolylineUtil.NewPolyline(extendArc.GetStartPoint, tempArc.GetStartPoint, tempArc.GetEndPoint)
                        End If
                        If Not resultPolyline Is Nothing Then
                            If isTime Then
                                tempPolyline = resultPolyline
                            Else
                                SetCurveComponentLocationPoints(inst.GetEntity(), resultPolyline)
                                pBaseBeam.GetEntity().AssertWriteEnabled()
                            End If
                        End If
                    End If
                End If
            End If
        ElseIf tempPoints.Count = 1 Then
            ' One real crossing: the beam is cut there, and the side of the line where the cut
            ' point lies decides which part survives.
            If spans.Count = 1 Then
                inst = spans.Item(0)
                If inst.Bulge = 0 Then
                    If isTime Then Return
                    tempAng = MxMath.GeometryMath.GetLineAngle(inst.StartPt, inst.EndPt)
                    Dim baseAng As Double = MxMath.GeometryMath.GetLineAngle(baseXLine.StartPoint, baseXLine.EndPoint)
                    Dim shaAng As Double = Math.Abs(tempAng - baseAng)
                    If shaAng > 180 Then
                        shaAng -= 180
                    End If
                    If shaAng > 20 AndAlso shaAng < 160 Then
                        ' JudgePtOrientation returns a side label for each point relative to the
                        ' line. Equal labels mean the two points lie on the same side.
                        Dim st1 As String = JudgePtOrientation(baseXLine.StartPoint, baseXLine.EndPoint, inst.StartPt)
                        Dim st2 As String = JudgePtOrientation(baseXLine.StartPoint, baseXLine.EndPoint, inst.EndPt)
                        Dim st0 As String = JudgePtOrientation(baseXLine.StartPoint, baseXLine.EndPoint, cutPoint)
                        ' If the start shares the cut point's side, the start is kept and the end
                        ' moves to the crossing. If instead the end shares it, the start moves to
                        ' the crossing. If neither does, nothing changes.
                        If st1 = st0 Then
                            SetCurveComponentLocationPoints(inst.GetEntity(), inst.StartPt, tempPoints.Item(0))
                            pBaseBeam.GetEntity().AssertWriteEnabled()
                        ElseIf st2 = st0 Then
                            SetCurveComponentLocationPoints(inst.GetEntity(), tempPoints.Item(0), inst.EndPt)
                            pBaseBeam.GetEntity().AssertWriteEnabled()
                        End If
                    End If
                ElseIf inst.Bulge > 0 Then
                    Dim spanPolyline As MxDrawPolyline = inst.GetLocationCuve
                    Dim tempArc As MxDrawArc = PolylineUtil.ToArc(spanPolyline)
                    Dim tempXPoints As New MxDrawPoints
                    GeometryMath.IsEntityInserct(spanPolyline, baseXLine, MCAD_McExtendOption.McExtendBoth, tempXPoints)
                    If tempXPoints Is Nothing OrElse Not (tempXPoints.Count = 2) Then Return
                    Dim minAngle As Double = MxMath.GeometryMath.RadianToAngle(tempArc.StartAngle)
                    Dim maxAngle As Double = MxMath.GeometryMath.RadianToAngle(tempArc.EndAngle)
                    Dim cutAngle As Double = MxMath.GeometryMath.GetLineAngle(tempArc.Center, cutPoint)
                    GetHalfAng(minAngle, maxAngle, cutAngle)
                    Dim halfAngle As Double = (maxAngle + minAngle) / 2
                    ' The two extended crossings are sorted so that startAngPoint is the real
                    ' crossing found earlier and endAngPoint is the other one on the circle.
                    Dim startAngPoint As MxDrawPoint = tempXPoints.Item(0)
                    Dim endAngPoint As MxDrawPoint = tempXPoints.Item(1)
                    Dim startAngle As Double = MxMath.GeometryMath.GetLineAngle(tempArc.Center, tempXPoints.Item(0))
                    Dim endAngle As Double = MxMath.GeometryMath.GetLineAngle(tempArc.Center, tempXPoints.Item(1))
                    Dim startArcAngle As Double = startAngle
                    Dim endArcAngle As Double = endAngle
                    ' If the first extended crossing is not the real one, the points and their
                    ' angles are swapped so that startArcAngle always belongs to the real
                    ' crossing.
                    If Not MxMath.GeometryMath.IsSamePoint(tempPoints.Item(0), tempXPoints.Item(0)) Then
                        startAngPoint = tempXPoints.Item(1)
                        endAngPoint = tempXPoints.Item(0)
                        startArcAngle = endAngle
                        endArcAngle = startAngle
                    End If
                    ' The crossing's angle is moved back by 360 when it exceeds the arc's end
                    ' angle, so that it can be compared within the arc's angular range.
                    If startArcAngle > maxAngle Then
                        startArcAngle -= 360
                    End If
                    ' The real crossing splits the arc. Each part gets its own midpoint, which
                    ' separates keeping that part from extending past it.
                    Dim halfStartAngle As Double = (startArcAngle + minAngle) / 2
                    Dim halfEndAngle As Double = (maxAngle + startArcAngle) / 2
                    ' The first range covers cut directions between the arc's start and the
                    ' crossing. The else branch covers the part from the crossing onward.
                    If minAngle <= cutAngle AndAlso cutAngle <= startArcAngle Then
                        ' A cut direction close to the arc's start extends the arc backwards to
                        ' the other crossing. The result is returned as a preview in isTime mode.
                        If minAngle <= cutAngle AndAlso cutAngle <= halfStartAngle Then
                            Dim resultPolyline As MxDrawPolyline = MxMath.PolylineUtil.NewPolyline(endAngPoint, tempArc.GetStartPoint, tempArc.GetEndPoint)
                            If Not resultPolyline Is Nothing Then
                                If isTime Then
                                    tempPolyline = resultPolyline
                                Else
                                    SetCurveComponentLocationPoints(inst.GetEntity(), resultPolyline)
                                    pBaseBeam.GetEntity().AssertWriteEnabled()
                                End If
                            End If
                        ElseIf halfStartAngle < cutAngle AndAlso cutAngle <= maxAngle Then
                            ' A direction further round keeps only the piece from the arc's start
                            ' up to the crossing. It is rebuilt from the centre, radius and the
                            ' two angles converted back to radians.
                            Dim extendArc As MxDrawArc = GraphicConstruct.ConstructArc(GeometryMath.AngleToRadian(minAngle), _
                                                                                       GeometryMath.AngleToRadian(startArcAngle), _
                                                                                       tempArc.Center, _
                                                                                       tempArc.Radius)
                            Dim resultPolyline As MxDrawPolyline = MxMath.PolylineUtil.NewPolyline(extendArc)
                            If Not resultPolyline Is Nothing Then
                                ' This trimmed arc is written only outside preview mode. With
                                ' isTime set, tempPolyline stays untouched.
                                If Not isTime Then
                                    SetCurveComponentLocationPoints(inst.GetEntity(), resultPolyline)
                                    pBaseBeam.GetEntity().AssertWriteEnabled()
                                End If
                            End If
                        End If
                    Else
                        ' Just past the crossing, the piece from the crossing to the arc's end is
                        ' kept.
                        If startArcAngle <= cutAngle AndAlso cutAngle <= halfEndAngle Then
                            Dim extendArc As MxDrawArc = GraphicConstruct.ConstructArc(GeometryMath.AngleToRadian(startArcAngle), _
                                                                                       GeometryMath.AngleToRadian(maxAngle), _
                                                                                       tempArc.Center, _
                                                                                       tempArc.Radius)
                            Dim resultPolyline As MxDrawPolyline = MxMath.PolylineUtil.NewPolyline(extendArc)
                            If Not resultPolyline Is Nothing Then
                                If Not isTime Then
                                    SetCurveComponentLocationPoints(inst.GetEntity(), resultPolyline)
                                    pBaseBeam.GetEntity().AssertWriteEnabled()
                                End If
                            End If
                        ElseIf halfEndAngle < cutAngle AndAlso cutAngle <= maxAngle Then
                            ' Near the arc's end, the arc is extended forward to the other
                            ' crossing, which mirrors the backward case above.
                            Dim resultPolyline As MxDrawPolyline = MxMath.PolylineUtil.NewPolyline(tempArc.GetStartPoint, tempArc.GetEndPoint, endAngPoint)
                            If Not resultPolyline Is Nothing Then
                                If isTime Then
                                    tempPolyline = resultPolyline
                                Else
                                    SetCurveComponentLocationPoints(inst.GetEntity(), resultPolyline)
                                    pBaseBeam.GetEntity().AssertWriteEnabled()
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                ' With several spans, the span containing the crossing is searched for using the
                ' tolerances 5 and 10. If more than one span matches, the last one wins, and if
                ' none matches, the first span is used.
                Dim index As Integer = 0
                For i As Integer = 0 To spans.Count - 1
                    If MxMath.PolylineUtil.IsPointInPolygon(tempPoints.Item(0), spans.Item(i).GetLocationCuve, 5, 10) Then
                        index = i
                    End If
                Next
                inst = spans.Item(index)
                If inst.Bulge = 0 Then
                    If isTime Then Return
                    tempAng = MxMath.GeometryMath.GetLineAngle(inst.StartPt, inst.EndPt)
                    Dim baseAng As Double = MxMath.GeometryMath.GetLineAngle(baseXLine.StartPoint, baseXLine.EndPoint)
                    Dim shaAng As Double = Math.Abs(tempAng - baseAng)
                    If shaAng > 180 Then
                        shaAng -= 180
                    End If
                    If shaAng > 20 AndAlso shaAng < 160 Then
                        Dim st1 As String = JudgePtOrientation(baseXLine.StartPoint, baseXLine.EndPoint, inst.StartPt)
                        Dim st2 As String = JudgePtOrientation(baseXLine.StartPoint, baseXLine.EndPoint, inst.EndPt)
                        Dim st0 As String = JudgePtOrientation(baseXLine.StartPoint, baseXLine.EndPoint, cutPoint)
                        ' The same side test as in the single-span case chooses between keeping
                        ' the spans before the crossing and keeping the spans after it.
                        If st1 = st0 Then
                            '需要直接删除数据
                            SetCurveComponentLocationPoints(inst.GetEntity(), inst.StartPt, tempPoints.Item(0))
                            ' Spans after the cut one are dropped by cutting the count down to
                            ' index + 1, so the trimmed span becomes the last span.
                            pBaseBeam.SetSpanCount(index + 1)
                            pBaseBeam.GetEntity().AssertWriteEnabled()
                        ElseIf st2 = st0 Then
                            ' Spans from the cut one onward are moved down to the front of the
                            ' list. Each read index i + index is never below the write index i, so
                            ' no source is overwritten before it is copied. For example, with 4
                            ' spans and index 2, slot 0 takes span 2 starting at the crossing, and
                            ' slot 1 takes span 3.
                            For i As Integer = 0 To spans.Count - index - 1
                                If i = 0 Then
                                    spans.Item(i).StartPt = tempPoints.Item(0)
                                Else
                                    ' Later copied spans take their original start from their
                                    ' source. Only the first copied span starts at the crossing.
                                    spans.Item(i).StartPt = spans.Item(i + index).StartPt
                                End If
                                spans.Item(i).EndPt = spans.Item(i + index).EndPt
                                spans.Item(i).Bulge = spans.Item(i + index).Bulge
                            Next
                            ' The count drops by index to remove the leftover tail entries, which
                            ' are now duplicates of the moved spans.
                            pBaseBeam.SetSpanCount(spans.Count - index)
                            pBaseBeam.GetEntity().AssertWriteEnabled()
                        End If
                    End If
                End If
            End If
        ElseIf tempPoints.Count = 2 Then
        End If
    End Sub
End Class
End Namespace
