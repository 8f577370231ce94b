' Splits foundation beams and walls at points the user picks in the CAD drawing, and starts the
' pick-replace, alignment and interrupt commands through ExcuteCmdManager. The three interrupt
' routines each run a point-prompt loop. For each pick they find the member, or a piece already
' split from it, that lies under the pick, shorten that piece to the pick and give a copy the
' remainder. They also append the handles of the marker drawn at the pick to the caller's list,
' which EraseSign can later use to remove the markers. After a wall split, DealMcdByWall reassigns
' the doors, windows and holes to each wall piece, while GetArcBulge and IntersectLineAndArc
' supply the arc geometry.
Imports RenraRio
Imports RenraRio.XDbInstance
Imports BelneVia.Command
Imports MxDrawXLib
Imports RaldaZa.MxBase

Namespace CxFmLib
Partial Public Class GeneralFunction

    ''' <summary>
    ''' Explodes the entity and flattens the result into line segments. Polylines are converted to
    ''' lines and then erased, plain lines are kept, and every other exploded entity is erased.
    ''' Returns Nothing rather than an empty list when no line was produced, so callers must test
    ''' for Nothing.
    ''' </summary>
    Private Function GetExplodeObj(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal entityObj As MxDrawEntity) As List(Of MxDrawLine)
        Dim lisExplode As List(Of MxDrawEntity) = MxGraphic.GraphicParameter.ExplodeEntity(pCadObj, entityObj, False)
        Dim lisLine As New List(Of MxDrawLine)
        For Each ent As MxDrawEntity In lisExplode
            If TypeOf ent Is MxDrawPolyline Then
                Dim poly As MxDrawPolyline = CType(ent, MxDrawPolyline)
                Dim lisPolyLines As List(Of MxDrawLine) = MxMath.PolylineUtil.ToLines(CType(ent, MxDrawPolyline))
                For Each lineItem As MxDrawLine In lisPolyLines
                    lisLine.Add(lineItem)
                Next
                poly.Erase()
            ElseIf TypeOf ent Is MxDrawLine Then
                lisLine.Add(CType(ent, MxDrawLine))
            Else
                ent.Erase()
            End If
        Next
        If lisLine.Count > 0 Then
            Return lisLine
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Sorts in place with the SortPts comparer and returns the same list object, so the caller's
    ''' list is reordered too.
    ''' </summary>
    Private Function PtsSort(ByVal lisPt As List(Of MxDrawPoint)) As List(Of MxDrawPoint)
        Dim ptSorter As New SortPts()
        lisPt.Sort(ptSorter)
        Return lisPt
    End Function

    ''' <summary>
    ''' 埋件钉改造子程序
    ''' </summary>
    Public Sub PickReplaceSub()
        m_UiM.GuidanceTool.SetInfo("截面钉改造，请选择需要改造的截面钉...")
        ' The command type is passed with this instance and runs against the drawing held by
        ' m_DbM.CptCadObj; the prompt text is set first so it is showing when the command starts.
        ExcuteCmdManager.Excute(m_DbM.CptCadObj, GetType(PickReplace), Me)
    End Sub

    Public Sub GetAlignment(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal pButton As DevExpress.XtraBars.BarButtonItem)
        ' Unlike PickReplaceSub and GetInterrupt, this launcher and the next run on the control
        ' the caller passes in, and they forward that control and the toolbar button to the
        ' command after Me.
        ExcuteCmdManager.Excute(pCadObj, GetType(Alignment), Me, pCadObj, pButton)
    End Sub

    Public Sub GetAlignments(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal pButton As DevExpress.XtraBars.BarButtonItem)
        ExcuteCmdManager.Excute(pCadObj, GetType(Alignments), Me, pCadObj, pButton)
    End Sub

    Public Sub GetInterrupt()
        ExcuteCmdManager.Excute(m_DbM.CptCadObj, GetType(InterruptFun), Me)
    End Sub

    ''' <summary>
    ''' Lets the user break a foundation beam several times in one call. Each handled pick cuts the
    ''' hit span at the picked point, keeps the spans before it on the original beam, and moves the
    ''' rest into a new beam. Returns True when the prompt ends normally and False when it is
    ''' cancelled.
    ''' </summary>
    Private Function InterruptBaseBeam(pXInstanceBaseBeam As XInstanceBaseBeam, ByRef lisSignStr As List(Of String)) As Boolean
        ' Holds the original beam plus every beam split off during this call, so a later pick can
        ' land on any piece.
        Dim lisAllBeam As New List(Of XInstanceBaseBeam) From {
            pXInstanceBaseBeam
        }
        Dim pDrawPointPrint As New MxDrawUiPrPointClass()
        Dim bOK As Boolean = False
        ' Normal and Cancel end the loop; an Others status is treated as a picked point and
        ' processed, then the user is prompted again.
        Do
            m_UiM.GuidanceTool.SetInfo("请点选需要打断的位置...")
            Dim rtnStatus As MCAD_McUiPrStatus = pDrawPointPrint.go()
            If rtnStatus = MCAD_McUiPrStatus.CadUiPrNormal Then
                bOK = True
                Exit Do
            ElseIf rtnStatus = MCAD_McUiPrStatus.CadUiPrCancel Then
                bOK = False
                Exit Do
            ElseIf rtnStatus = MCAD_McUiPrStatus.CadUiPrOthers Then
                Dim bHandled As Boolean = False
                For Each interInstance In lisAllBeam
                    Dim geo As MxDrawPolyline = interInstance.GetGeometry()
                    ' The outline is enlarged with factor 5.0, so a pick just beside the beam
                    ' still selects it.
                    geo = MxMath.PolylineUtil.ScalePolyline(geo, 5.0)
                    If MxMath.PolylineUtil.IsPointInPolygon(pDrawPointPrint.value, geo) Then ' 多段线周围指定距离
                        Dim minDis As Double = Double.MaxValue
                        Dim inSpanIndex As Integer = -1
                        Dim pTempPtFlag As MxDrawPoint = New MxDrawPoint
                        Dim lisSpans As List(Of XInstanceBaseBeamSpan) = interInstance.GetSpans()
                        ' Picks the span whose location curve comes closest to the picked point;
                        ' pTempPtFlag becomes that closest point and is the exact break position.
                        For j As Integer = 0 To lisSpans.Count - 1
                            Dim dickpt As MxDrawPoint = CType(lisSpans(j), XInstanceCurve).GetLocationCuve.GetClosestPointTo2(pDrawPointPrint.value, False)
                            If dickpt IsNot Nothing Then
                                Dim dbDis As Double = dickpt.DistanceTo(pDrawPointPrint.value)
                                If dbDis < minDis Then
                                    minDis = dbDis
                                    pTempPtFlag = dickpt
                                    inSpanIndex = j
                                End If
                            End If
                        Next
                        If inSpanIndex <> -1 Then ' 找到投点
                            Dim curSpan As XInstanceBaseBeamSpan = lisSpans(inSpanIndex)
                            Dim signAll = DrawPointSign(pTempPtFlag)
                            lisSignStr.AddRange(signAll)
                            Dim newCurveEnt = XComponentParam.CopyComponent(interInstance.GetEntity())
                            Dim newBeam As XInstanceBaseBeam = RenraRio.XElementCreate.CreateAttrBase(m_DbM.CptCadObj, newCurveEnt)
                            ' The new beam gets the hit span and all spans after it. Example: with
                            ' 4 spans and a hit in span 1, it gets 3 spans, while the original
                            ' later keeps 2.
                            newBeam.SetSpanCount(lisSpans.Count - inSpanIndex)
                            Dim newSpan As XInstanceBaseBeamSpan = newBeam.GetSpan(0)
                            ' 插入点的构件线段
                            XComponentParam.SetCurveComponentLocationPoints(newSpan.GetEntity(), pTempPtFlag, curSpan.EndPt, 0)
                            ' A straight span needs no bulge. For an arc span, the bulge is
                            ' recomputed for the shorter arc from the break point to the span's
                            ' end.
                            If curSpan.Bulge <> 0 Then
                                newSpan.Bulge = GetArcBulge(curSpan.StartPt, curSpan.EndPt, pTempPtFlag, curSpan.Bulge)
                            End If
                            newSpan.StartLevelOffset = curSpan.StartLevelOffset
                            newSpan.EndLevelOffset = curSpan.EndLevelOffset
                            newSpan.RightLeftOffset = curSpan.RightLeftOffset
                            newSpan.SituWidth = curSpan.SituWidth
                            newSpan.SituHeight = curSpan.SituHeight
                            ' The piece starting at the break rests on no support, so its start
                            ' support is cleared; its end keeps the original span's end support.
                            newSpan.StartSupportHandle = ""
                            newSpan.EndSupportHandle = curSpan.EndSupportHandle
                            ' 插入点后面的线段
                            Dim newLisSpans As List(Of XInstanceBaseBeamSpan) = newBeam.GetSpans()
                            If newLisSpans.Count > 1 Then
                                For n As Integer = 1 To newLisSpans.Count - 1
                                    Dim lastSpan As XInstanceBaseBeamSpan = newLisSpans(n)
                                    ' New span n copies original span n + inSpanIndex. In the
                                    ' example above, new spans 1 and 2 take original spans 2 and 3
                                    ' with all their offsets, sizes and supports.
                                    XComponentParam.SetCurveComponentLocationPoints(lastSpan.GetEntity(), lisSpans(n + inSpanIndex).StartPt, lisSpans(n + inSpanIndex).EndPt, lisSpans(n + inSpanIndex).Bulge)
                                    lastSpan.StartLevelOffset = lisSpans(n + inSpanIndex).StartLevelOffset
                                    lastSpan.EndLevelOffset = lisSpans(n + inSpanIndex).EndLevelOffset
                                    lastSpan.RightLeftOffset = lisSpans(n + inSpanIndex).RightLeftOffset
                                    lastSpan.SituWidth = lisSpans(n + inSpanIndex).SituWidth
                                    lastSpan.SituHeight = lisSpans(n + inSpanIndex).SituHeight
                                    lastSpan.StartSupportHandle = lisSpans(n + inSpanIndex).StartSupportHandle
                                    lastSpan.EndSupportHandle = lisSpans(n + inSpanIndex).EndSupportHandle
                                Next
                            End If
                            ' The loop is left right after this Add. Continuing a For Each over a
                            ' list that has just been changed would throw.
                            lisAllBeam.Add(newBeam)
                            ' 原线段缩短
                            curSpan.SetEndPt(pTempPtFlag)
                            curSpan.EndSupportHandle = ""
                            ' 删除原线段后面的线段
                            interInstance.SetSpanCount(inSpanIndex + 1)
                            interInstance.GetEntity().AssertWriteEnabled()
                            newBeam.GetEntity().AssertWriteEnabled()
                            bHandled = True
                        End If
                        If bHandled = True Then
                            Exit For
                        End If
                    End If
                Next
                ' Warns only when no beam piece took the pick, including a pick inside an outline
                ' where no span gave a closest point.
                If Not bHandled Then
                    MsgBox("所选处没有基础梁，请重新选择！", vbOKOnly, "警告")
                End If
            End If
        Loop
        Return bOK
    End Function

    ''' <summary>
    ''' 获取弧段的中间bulge
    ''' </summary>
    ''' <param name="firstPt">起点</param>
    ''' <param name="secondPt">终点</param>
    ''' <param name="interPt">插入点</param>
    ''' <param name="oldBulge">原bulge</param>
    ''' <returns></returns>
    Private Function GetArcBulge(firstPt As MxDrawPoint, secondPt As MxDrawPoint, interPt As MxDrawPoint, oldBulge As Double) As Double
        ' Rebuilds the original arc and finds the midpoint of the sub-arc from interPt to
        ' secondPt. The foot of the perpendicular from the centre onto the chord interPt–secondPt
        ' is the chord's midpoint. A ray from the centre through it meets the arc at the sub-arc's
        ' middle.
        Dim lastArc As MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(m_DbM.CptCadObj, firstPt, secondPt, oldBulge)
        Dim pFoot As MxDrawPoint = MxMath.GeometryMath.GetPedalPoint(lastArc.Center, interPt, secondPt)
        Dim crossLine As New MxDrawLine() With {
                .StartPoint = lastArc.Center,
                .EndPoint = pFoot
            }
        Dim lisIns As MxDrawPoints = lastArc.IntersectWith(crossLine, MCAD_McExtendOption.McExtendArcIntArc)
        If lisIns IsNot Nothing Then
            Dim minDis As Double = Double.MaxValue
            Dim inPt As New MxDrawPoint
            ' Of the intersections found, the one closest to the chord midpoint is taken as the
            ' sub-arc's middle point.
            For i As Integer = 0 To lisIns.Count - 1
                If lisIns.Item(i).DistanceTo(pFoot) < minDis Then
                    minDis = lisIns.Item(i).DistanceTo(pFoot)
                    inPt = lisIns.Item(i)
                End If
            Next
            ' A three-point arc through start, middle and end fixes the sub-arc; its start and end
            ' angles give the bulge magnitude.
            Dim constructArc As MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(interPt, inPt, secondPt)
            Dim bulge As Double = MxMath.PolylineUtil.GetBulge(constructArc.StartAngle, constructArc.EndAngle)
            ' The three-point arc loses the turning direction, so the sign is taken from the
            ' original bulge.
            If oldBulge < 0 Then
                bulge = -bulge
            End If
            Return bulge
        Else
            ' Without an intersection the caller receives 0, which makes the new span straight.
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Breaks a straight wall at picked points until the prompt ends. Each handled pick shortens
    ''' the wall piece under it to end at the pick and adds a copy covering the other part. Returns
    ''' True on a normal end and False on cancel.
    ''' </summary>
    Private Function InterruptLineWall(pWall As XInstanceWall, ByRef lisSignStr As List(Of String)) As Boolean
        ' Outline and end points are taken once from the original wall, so every pick is tested
        ' against the whole wall; lisEnt then decides which piece the pick falls on.
        Dim wallPoly As MxDrawPolyline = pWall.GetGeometry()
        Dim cadOnePt As MxDrawPoint = pWall.StartPt
        Dim cadTwoPt As MxDrawPoint = pWall.EndPt
        Dim cusEnt As MxDrawCustomEntity = pWall.GetEntity()
        Dim lisEnt As New List(Of MxDrawCustomEntity) From {
          cusEnt
        }

        Dim pDrawPointPrint As New MxDrawUiPrPointClass()
        Dim bOK As Boolean = False
        Do
            m_UiM.GuidanceTool.SetInfo("请点选需要打断的位置...")
            Dim rtnStatus As MCAD_McUiPrStatus = pDrawPointPrint.go()

            If rtnStatus = MCAD_McUiPrStatus.CadUiPrNormal Then

                bOK = True
                Exit Do

            ElseIf rtnStatus = MCAD_McUiPrStatus.CadUiPrCancel Then

                bOK = False
                Exit Do

            ElseIf rtnStatus = MCAD_McUiPrStatus.CadUiPrOthers Then
                If MxMath.PolylineUtil.IsPointInPolygon(pDrawPointPrint.value, wallPoly) Then ' 多段线周围指定距离
                    ' Picks that project outside the wall's segment, or lie 800 drawing units or
                    ' more from the wall's line, are ignored silently and the user is prompted
                    ' again.
                    If MxMath.GeometryMath.IsPointProjectOnSegment(pDrawPointPrint.value, cadOnePt, cadTwoPt) Then
                        Dim pTempPtFlag As MxDrawPoint = MxMath.GeometryMath.GetPedalPoint(pDrawPointPrint.value, cadOnePt, cadTwoPt)
                        If MxMath.GeometryMath.CalcDistance(pTempPtFlag, pDrawPointPrint.value, False) < 800 Then
                            For Each lineCusEnt As MxDrawCustomEntity In lisEnt
                                Dim lisPt = RenraRio.XComponentParam.GetCurveComponentLocationPoints(lineCusEnt)
                                ' Only the piece whose own segment contains the foot point, within
                                ' a tolerance of 1.0, is split.
                                If MxMath.GeometryMath.IsPointOnLine(pTempPtFlag, lisPt(0), lisPt(1), False, 1.0) Then
                                    Dim signAll = DrawPointSign(pTempPtFlag)
                                    lisSignStr.AddRange(signAll)
                                    ' The existing piece keeps its first point and ends at the
                                    ' break. The copy runs from the piece's second point back to
                                    ' the break, so its direction is reversed.
                                    XComponentParam.SetCurveComponentLocationPoints(lineCusEnt, lisPt(0), pTempPtFlag, 0)
                                    Dim newCurveEnt As MxDrawCustomEntity = XComponentParam.CopyComponent(pWall.GetEntity())
                                    XComponentParam.SetCurveComponentLocationPoints(newCurveEnt, lisPt(1), pTempPtFlag, 0)
                                    lisEnt.Add(newCurveEnt)
                                    ' Both pieces now cover less wall, so their door, window and
                                    ' hole lists are rebuilt.
                                    DealMcdByWall(lineCusEnt)
                                    DealMcdByWall(newCurveEnt)
                                    ' Leaves right after lisEnt.Add, because continuing to
                                    ' enumerate the changed list would throw.
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Else
                    ' Warns only when the pick is outside the wall outline.
                    MsgBox("所选处没有构件线，请重新选择！", vbOKOnly, "警告")
                End If

            End If

        Loop
        Return bOK
    End Function

    ''' <summary>
    ''' Rebuilds the list of door, window and hole handles stored in the wall piece's "cxxexx"
    ''' xdata. Only openings whose insertion point lies inside this piece's profile are kept.
    ''' </summary>
    Private Shared Sub DealMcdByWall(cusEntity As MxDrawCustomEntity)
        Dim lisFindEntity As List(Of MxDrawEntity) = XComponentParam.GetDoorWindowHoleByWall(m_DbM.CptCadObj, cusEntity)
        ' When the lookup returns Nothing, the stored value is left unchanged.
        If lisFindEntity Is Nothing Then
            Return
        End If
        Dim lisMcdHandle As New List(Of String)
        For Each cusMcd In lisFindEntity
            Dim curMcd As MxDrawCustomEntity = CType(cusMcd, MxDrawCustomEntity)
            Dim insPt As MxDrawPoint = XComponentParam.GetPointComponentInsertPt(curMcd)
            Dim rangPoly As MxDrawPolyline = XComponentParam.GetCurveComponentProfle(m_DbM.CptCadObj, cusEntity)
            If MxMath.PolylineUtil.IsPointInPolygon(insPt, rangPoly) Then ' 在范围内
                lisMcdHandle.Add(curMcd.handle)
            End If
        Next
        If lisMcdHandle.Count = 0 Then
            ' An empty string is written when no opening falls inside, so old handles from before
            ' the split do not remain.
            cusEntity.SetxDataString("cxxexx", 0, "")
        Else
            Dim strRet As String = ""
            For Each hd In lisMcdHandle
                strRet &= "," & hd
            Next
            ' Each handle was added with a leading comma, so the first character is removed.
            ' Example: handles 1A and 2B build ",1A,2B", which is stored as "1A,2B".
            strRet = Mid(strRet, 2)
            cusEntity.SetxDataString("cxxexx", 0, strRet)
        End If
    End Sub

    ''' <summary>
    ''' Arc counterpart of InterruptLineWall. A ray from the wall's centre through each pick finds
    ''' the break on the arc, and the hit piece is split into two arcs around that point. Returns
    ''' True on a normal end and False on cancel.
    ''' </summary>
    Private Function InterruptArcWall(pWall As XInstanceWall, ByRef lisSignStr As List(Of String)) As Boolean
        Dim wallPoly As MxDrawPolyline = pWall.GetGeometry()
        Dim cadArc As New MxDrawArc()
        ' The whole wall's arc is built once. It checks that the pick is within 800 drawing units
        ' of the wall before any piece is looked at.
        cadArc = MxGraphic.GraphicConstruct.ConstructArc(m_DbM.CptCadObj, pWall.StartPt, pWall.EndPt, pWall.Bulge)
        Dim cusEnt As MxDrawCustomEntity = pWall.GetEntity()
        Dim lisEnt As New List(Of MxDrawCustomEntity) From {
            cusEnt
        }

        Dim pDrawPointPrint As New MxDrawUiPrPointClass()
        Dim bOK As Boolean = False
        Do
            m_UiM.GuidanceTool.SetInfo("请点选需要打断的位置...")
            Dim rtnStatus As MCAD_McUiPrStatus = pDrawPointPrint.go()

            If rtnStatus = MCAD_McUiPrStatus.CadUiPrNormal Then

                bOK = True
                Exit Do

            ElseIf rtnStatus = MCAD_McUiPrStatus.CadUiPrCancel Then

                bOK = False
                Exit Do

            ElseIf rtnStatus = MCAD_McUiPrStatus.CadUiPrOthers Then
                If MxMath.PolylineUtil.IsPointInPolygon(pDrawPointPrint.value, wallPoly, 1.0) Then ' 多段线周围指定距离
                    Dim ptLine As New MxDrawLine With {
                        .StartPoint = cadArc.Center,
                        .EndPoint = pDrawPointPrint.value
                    }
                    Dim ptInter As MxDrawPoint = IntersectLineAndArc(ptLine, cadArc)
                    If ptInter IsNot Nothing Then
                        If MxMath.GeometryMath.CalcDistance(ptInter, pDrawPointPrint.value, False) < 800 Then
                            For Each lineCusEnt As MxDrawCustomEntity In lisEnt
                                Dim lisPt = RenraRio.XComponentParam.GetCurveComponentLocationPoints(lineCusEnt)
                                Dim bUnge As Double = RenraRio.XComponentParam.GetCurveComponentBulge(lineCusEnt)
                                Dim lineArc As New MxDrawArc
                                lineArc = MxGraphic.GraphicConstruct.ConstructArc(m_DbM.CptCadObj, lisPt(0), lisPt(1), bUnge)
                                ' The ray is intersected with each piece's own arc. Because the
                                ' intersection may fall on the arc's extension, it is kept only if
                                ' it is within 1.0 of the nearest point on the piece itself.
                                Dim pOnArc As MxDrawPoint = IntersectLineAndArc(ptLine, lineArc)
                                If pOnArc IsNot Nothing Then
                                    Dim pNear As MxDrawPoint = lineArc.GetClosestPointTo2(pOnArc, False)
                                    If pNear Is Nothing OrElse pNear.DistanceTo(pOnArc) > 1.0 Then
                                        pOnArc = Nothing
                                    End If
                                End If
                                If pOnArc IsNot Nothing Then
                                    Dim signAll = DrawPointSign(pOnArc)
                                    lisSignStr.AddRange(signAll)
                                    ' 构件线缩短
                                    Dim dbStart As Double = MxMath.GeometryMath.GetLineRadian(lineArc.Center, lisPt(0))
                                    Dim dbOn As Double = MxMath.GeometryMath.GetLineRadian(lineArc.Center, pOnArc)
                                    Dim dbEnd As Double = MxMath.GeometryMath.GetLineRadian(lineArc.Center, lisPt(1))
                                    Dim interArc As New MxDrawArc()
                                    ' Arcs run counterclockwise from start angle to end angle. For
                                    ' a negative bulge (clockwise piece) the angles are passed in
                                    ' reverse, so each new arc covers the piece's own side of the
                                    ' circle and not the rest of the circle.
                                    If bUnge < 0 Then
                                        interArc = MxGraphic.GraphicConstruct.ConstructArc(dbOn, dbStart, lineArc.Center, lineArc.Radius)
                                    Else
                                        interArc = MxGraphic.GraphicConstruct.ConstructArc(dbStart, dbOn, lineArc.Center, lineArc.Radius)
                                    End If
                                    Dim polyInter As MxDrawPolyline = MxMath.PolylineUtil.NewPolyline(interArc)
                                    Dim secondArc As New MxDrawArc()
                                    If bUnge < 0 Then
                                        secondArc = MxGraphic.GraphicConstruct.ConstructArc(dbEnd, dbOn, lineArc.Center, lineArc.Radius)
                                    Else
                                        secondArc = MxGraphic.GraphicConstruct.ConstructArc(dbOn, dbEnd, lineArc.Center, lineArc.Radius)
                                    End If
                                    Dim polySecond As MxDrawPolyline = MxMath.PolylineUtil.NewPolyline(secondArc)
                                    ' The existing entity becomes the start-to-break arc, and a
                                    ' copy of the wall becomes the break-to-end arc.
                                    RenraRio.XComponentParam.SetCurveComponentLocationPoints(lineCusEnt, polyInter)
                                    ' 新构件线
                                    Dim newCurveEnt As MxDrawCustomEntity = XComponentParam.CopyComponent(pWall.GetEntity())
                                    XComponentParam.SetCurveComponentLocationPoints(newCurveEnt, polySecond)
                                    lisEnt.Add(newCurveEnt)
                                    DealMcdByWall(lineCusEnt)
                                    DealMcdByWall(newCurveEnt)
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Else
                    MsgBox("所选处没有构件线，请重新选择！", vbOKOnly, "警告")
                End If

            End If

        Loop
        Return bOK
    End Function

    ''' <summary>
    ''' Erases the marker lines listed by handle, for example those collected by the interrupt
    ''' routines. Handles with no object, or pointing to non-line objects, are skipped, and a
    ''' Nothing list does nothing.
    ''' </summary>
    Private Sub EraseSign(lisSignStr As List(Of String))
        If lisSignStr IsNot Nothing Then
            For Each sign As String In lisSignStr
                If m_DbM.CptCadObj.HandleToObject(sign) IsNot Nothing Then
                    Dim signObj As Object = m_DbM.CptCadObj.HandleToObject(sign)
                    If signObj Is Nothing Then
                        Continue For
                    End If
                    If TypeOf signObj Is MxDrawLine Then
                        Dim line As MxDrawLine = CType(signObj, MxDrawLine)
                        line.Erase()
                    End If
                Else
                    Continue For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' 求解直线与圆弧的交点，取靠近圆弧中部的点
    ''' </summary>
    ''' <param name="line">直线</param>
    ''' <param name="arc">圆弧</param>
    ''' <returns></returns>
    Private Function IntersectLineAndArc(line As MxDrawLine, arc As MxDrawArc) As MxDrawPoint
        ' Resolves how many times the line meets the arc. With no intersection or more than two,
        ' it returns Nothing; a single point is returned as is.
        Dim interPts As MxDrawPoints = arc.IntersectWith(line, MCAD_McExtendOption.McExtendArcIntArc)
        If interPts.Count = 0 Then
            Return Nothing
        ElseIf interPts.Count = 1 Then
            Return interPts.Item(0)
        ElseIf interPts.Count = 2 Then
            Dim arcRandomPt As New MxDrawPoint
            ' The average of the angles is the arc's middle unless the arc crosses angle zero.
            ' Example: a start of 350° and end of 10° average to 180°; adding 180° gives 360°, the
            ' true middle at 0°.
            Dim dbRadians As Double = (arc.StartAngle + arc.EndAngle) / 2
            If arc.StartAngle > arc.EndAngle Then
                dbRadians = dbRadians + Math.PI
            End If
            arcRandomPt.x = arc.Radius * System.Math.Cos(dbRadians) + arc.Center.x
            arcRandomPt.y = arc.Radius * System.Math.Sin(dbRadians) + arc.Center.y
            Dim pInterPt As MxDrawPoint = interPts.Item(0)
            ' Of the two intersections, the one nearer the arc's middle point is returned, which
            ' favours the point on the arc itself over one on its extension.
            If MxMath.GeometryMath.CalcDistance(arcRandomPt, interPts.Item(0), False) >
               MxMath.GeometryMath.CalcDistance(arcRandomPt, interPts.Item(1), False) Then
                pInterPt = interPts.Item(1)
            End If
            Return pInterPt
        Else
            Return Nothing
        End If
    End Function

End Class
End Namespace
