' Static helpers start the CAD editing commands (move, copy, rotate, delete, mirror and a base
' move) through ExcuteCmdManager, and SetButton tints a toolbar button to show whether it is
' checked. The nested Deviation command offsets a beam or wall component: CommandRunning shows the
' curve tool panel, takes one block-category custom entity from the current selection or a prompt,
' copies it, and then asks for a point. In graphical mode DynWorldDrawing calls PyFun1 on each
' cursor move while isGraphic is set, measuring the cursor's distance to the location curve and
' previewing the offset copy with a dimension and a translucent hatch. In parametric mode the
' typed distance goes through PyFun2. Both routes end in PyFunBeam or PyFunWall, and the original
' is erased unless the copy toggle is on; the fields carry the picked entity and mode between loop
' passes and draw events.
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxGraphic
Imports BelneVia
Imports RenraRio
Imports RenraRio.XDbInstance
Imports CxFmFunctionLibraryDM
Imports CxFmToolDM
Imports AlriDor
Imports CxToolEx
Imports DevExpress.XtraBars

Imports AxMxDrawXLib
Imports MxDrawXLib
Imports BelneVia.Command

Namespace CxFmLib
Partial Public Class GeneralFunction

    ''' <summary>
    ''' The control is passed twice, once as the target ExcuteCmdManager runs on and once inside the
    ''' argument list with the button; what the command does with them depends on the command type
    ''' given.
    ''' </summary>
    Public Shared Sub GetMoveBase(pCadObj As AxMxDrawX, pButton As BarButtonItem)
        ExcuteCmdManager.Excute(pCadObj, GetType(MoveBase), pCadObj, pButton)
    End Sub
    Public Shared Sub GetCopy(pCadObj As AxMxDrawX, pButton As BarButtonItem)
        ExcuteCmdManager.Excute(pCadObj, GetType(CopyFun), pCadObj, pButton)
    End Sub
    Public Shared Sub GetMove(pCadObj As AxMxDrawX, pButton As BarButtonItem)
        ExcuteCmdManager.Excute(pCadObj, GetType(MoveFun), pCadObj, pButton)
    End Sub

    Public Shared Sub GetRotate(pCadObj As AxMxDrawX, pButton As BarButtonItem)
        ExcuteCmdManager.Excute(pCadObj, GetType(RotateFun), pCadObj, pButton)
    End Sub

    Public Shared Sub GetDelete(pCadObj As AxMxDrawX, pButton As BarButtonItem)
        ExcuteCmdManager.Excute(pCadObj, GetType(DeleteFun), pCadObj, pButton)
    End Sub
    Public Shared Sub GetMirro(pCadObj As AxMxDrawX, pButton As BarButtonItem)
        ExcuteCmdManager.Excute(pCadObj, GetType(MirroFun), pCadObj,pButton)
    End Sub

    ''' <summary>
    ''' A Nothing button is ignored, so callers may pass none; unchecked sets plain white rather
    ''' than restoring whatever color the button had before.
    ''' </summary>
    Public Shared Sub SetButton(pButtom As BarButtonItem,IsCheck As Boolean)
        If pButtom Is Nothing Then Return
        If IsCheck Then
            pButtom.ItemAppearance.Normal.BackColor = Color.LightSteelBlue
        Else
            pButtom.ItemAppearance.Normal.BackColor = Color.White
        End If
    End Sub


    Partial Private Class Deviation
        Inherits ExcuteMixedBase

        ''' <summary>
        ''' True only while the graphical point prompt is waiting, so DynWorldDrawing previews only
        ''' during that prompt.
        ''' </summary>
        Private isGraphic As Boolean
        ''' <summary>
        ''' Set once a block entity is accepted, which stops the outer loop from asking for a pick
        ''' again; it is reset after each finished offset so the next cycle picks a new entity.
        ''' </summary>
        Private haveCus As Boolean
        ''' <summary>
        ''' The original picked entity: its location curve gives the offset distance and direction,
        ''' and it is erased unless copy mode is on.
        ''' </summary>
        Private pyEntity As MxDrawEntity

        ''' <summary>
        ''' Both flags start False so the first run begins with entity selection and no preview.
        ''' </summary>
        Public Sub New()
            m_sName = "Deviation"
            isGraphic = False
            haveCus = False
        End Sub

        ''' <summary>
        ''' The outer loop repeats pick-then-offset cycles with no exit condition of its own; only
        ''' the Exit Sub paths on cancel or exit-state checks end the command.
        ''' </summary>
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            '设置控件显示
            m_UiM.ControlManage.SetVisible(EControlName.CurveToolControl, True)

            Do
                If haveCus = False Then
                    Do
                        Dim ss = New MxDrawSelectionSet
                        ' Exactly one preselected entity is used directly; zero or several
                        ' preselected entities fall through to an interactive pick.
                        ss.CurrentSelect()
                        If ss.Count <> 1 Then
                            Dim ue = New MxDrawUiPrEntity With {.DynamicInputType = MCAD_DynamicInputType.MCAD_DynamicInputType_On}
                            ue.InitUserDraw("请拾取一个偏心对象或点击鼠标右键:")
                            m_UiM.GuidanceTool.SetInfo("请拾取一个偏心对象或点击鼠标右键:")
                            ' go blocks until the user picks an entity or cancels with the right
                            ' mouse button.
                            Dim status As MCAD_McUiPrStatus = ue.go()
                            If status = MCAD_McUiPrStatus.MCAD_McUiPrStatus_RET_CANCEL Then
                                ' Either way the command ends on cancel, but the curve tool panel
                                ' is hidden only when the exit state reports AllSuccess.
                                Dim exitCommandState = MxCustomMethod.GetExitCommandState(m_DbM.CptCadObj)
                                If exitCommandState = MxExitState.AllSuccess Then
                                    m_UiM.ControlManage.SetVisible(EControlName.CurveToolControl, False)
                                    Exit Sub
                                Else
                                    Exit Sub
                                End If
                            ElseIf status = MCAD_McUiPrStatus.MCAD_McUiPrStatus_RET_OK Then
                                ' Only custom entities of Block category are accepted; curve and
                                ' hatch categories get a message and the pick repeats, while other
                                ' categories and non-custom entities repeat silently.
                                If TypeOf ue.Entity Is MxDrawCustomEntity Then
                                    Dim cusEntity = CType(ue.Entity, MxDrawCustomEntity)
                                    Dim [type] = XComponentParam.GetComponentGraphyCategory(cusEntity)
                                    If [type] = EComponentGraphyCategory.Curve Then
                                        MsgBox("请选择一个偏心对象, 当前选择的是曲线类对象!",, "提示")
                                    ElseIf [type] = EComponentGraphyCategory.Block Then
                                        pyEntity = ue.Entity
                                        haveCus = True
                                        Exit Do
                                    ElseIf [type] = EComponentGraphyCategory.Hatch Then
                                        MsgBox("请选择一个偏心对象, 当前选择的是曲线类对象!",, "提示")
                                    Else
                                    End If

                                Else
                                End If
                            Else
                            End If
                        Else
                            ' The preselected entity gets the same Block-only filter as an
                            ' interactive pick.
                            If TypeOf ss.Item(0) Is MxDrawCustomEntity Then
                                Dim cusEntity = CType(ss.Item(0), MxDrawCustomEntity)
                                Dim [type] = XComponentParam.GetComponentGraphyCategory(cusEntity)
                                If [type] = EComponentGraphyCategory.Curve Then
                                    MsgBox("请选择一个偏心对象, 当前选择的是曲线类对象!",, "提示")
                                ElseIf [type] = EComponentGraphyCategory.Block Then
                                    pyEntity = ss.Item(0)
                                    haveCus = True
                                    '清空选择集
                                    m_DbM.CptCadObj.ClearCurrentSelect()
                                    Exit Do
                                ElseIf [type] = EComponentGraphyCategory.Hatch Then
                                    MsgBox("请选择一个偏心对象, 当前选择的是曲线类对象!",, "提示")
                                Else
                                End If
                            Else
                            End If
                            ' Clearing the selection after a rejection makes the next pass prompt;
                            ' otherwise CurrentSelect would read the same rejected entity again
                            ' and the inner loop would keep rejecting it.
                            m_DbM.CptCadObj.ClearCurrentSelect()
                        End If
                    Loop
                End If

                '获得实体,复制实体到原位置下
                copyEntity = XComponentParam.CopyComponent(pyEntity)

                ' The mode is read from the toolbar at the start of every cycle, so switching it
                ' takes effect on the next offset.
                If CBool(GeneralFunctionBarUi.BtnPyGraphical.EditValue) Then '图形截取
                    m_UiM.GuidanceTool.SetInfo("请选择图形偏心间距:")
                    ' Set before go so the cursor-move events raised during the prompt draw the
                    ' preview.
                    isGraphic = True

                    Dim ue = New MxDrawUiPrPoint With {.DynamicInputType = MCAD_DynamicInputType.MCAD_DynamicInputType_Only}
                    ue.InitUserDraw("偏心间距")
                    Do
                        Dim status As MCAD_McUiPrStatus = ue.go()
                        '   点击鼠标左键后,删除前基体
                        If status = MCAD_McUiPrStatus.MCAD_McUiPrStatus_RET_OK Then
                            Dim pPoint As MxDrawPoint = ue.value()
                            ' Cleared before the final PyFun1 so later draw events stop
                            ' previewing; calling PyFun1 without a draw object applies the offset
                            ' to the copy without drawing the dimension or hatch.
                            isGraphic = False
                            PyFun1(pPoint)
                            ' With BtnPyCopy checked the original stays and the result is an extra
                            ' offset copy; unchecked, only the offset copy remains.
                            If Not CBool(GeneralFunctionBarUi.BtnPyCopy.EditValue) Then
                                pyEntity.Erase()
                            End If
                            ' Resetting here sends the outer loop back to selection for the next
                            ' offset.
                            haveCus = False
                            Exit Do
                        ElseIf status = MCAD_McUiPrStatus.MCAD_McUiPrStatus_RET_CANCEL Then
                            '删除拷贝的基体
                            copyEntity.Erase()

                            ' The copy is erased before the exit check so a cancelled offset
                            ' leaves no duplicate behind.
                            Dim exitCommandState = MxCustomMethod.GetExitCommandState(m_DbM.CptCadObj)
                            If exitCommandState = MxExitState.AllSuccess Then
                                haveCus = False
                                '关闭控件显示
                                m_UiM.ControlManage.SetVisible(EControlName.CurveToolControl, False)
                            End If
                            ' Other statuses from go fall through to the empty branch and the
                            ' prompt is simply repeated.
                            Exit Sub
                        Else
                            '   动态数据
                        End If
                    Loop
                Else    '参数化
                    ' In this mode the clicked point only chooses the side of the offset; the
                    ' distance comes from the BtnPyEdit text.
                    m_UiM.GuidanceTool.SetInfo("请选择偏心的方向:")
                    isGraphic = False

                    Dim ue = New MxDrawUiPrPoint With {.DynamicInputType = MCAD_DynamicInputType.MCAD_DynamicInputType_Only}
                    ue.InitUserDraw("偏心间距")
                    Do
                        Dim status As MCAD_McUiPrStatus = ue.go()
                        '   点击鼠标左键后,删除前基体
                        If status = MCAD_McUiPrStatus.MCAD_McUiPrStatus_RET_OK Then
                            Dim pPoint As MxDrawPoint = ue.value()

                            '提交参数  gH - gH
                            Dim dis As String = GeneralFunctionBarUi.BtnPyEdit.EditValue
                            ' Empty text cancels this offset by erasing the copy and keeping the
                            ' original; otherwise CDbl converts the text, and for example "200"
                            ' with a point left of a beam offsets 200 toward that side.
                            ' Non-numeric text makes CDbl raise an exception.
                            If dis <> "" Then
                                PyFun2(CDbl(dis), pPoint)
                                If Not CBool(GeneralFunctionBarUi.BtnPyCopy.EditValue) Then
                                    pyEntity.Erase()
                                End If
                            Else
                                copyEntity.Erase()
                            End If
                            ' Whether or not a distance was given, the cycle ends here and the
                            ' outer loop picks a new entity.
                            haveCus = False
                            Exit Do
                        ElseIf status = MCAD_McUiPrStatus.MCAD_McUiPrStatus_RET_CANCEL Then
                            '删除拷贝的基体
                            copyEntity.Erase()

                            Dim exitCommandState = MxCustomMethod.GetExitCommandState(m_DbM.CptCadObj)
                            If exitCommandState = MxExitState.AllSuccess Then
                                haveCus = False
                                '关闭控件显示
                                m_UiM.ControlManage.SetVisible(EControlName.CurveToolControl, False)
                            End If
                            Exit Sub
                        Else
                            '   动态数据
                        End If
                    Loop
                End If
            Loop
        End Sub

        'world
        '动态绘制
        Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            ' Draw events outside the graphical prompt are ignored; the cursor position is rebuilt
            ' from the event's dX and dY.
            If isGraphic = True Then
                Dim pWorldDraw As MxDrawWorldDraw = CType(e.pWorldDraw, MxDrawWorldDraw)
                Dim point As MxDrawPoint = New MxDrawPoint
                point.x = e.dX
                point.y = e.dY
                PyFun1(point, pWorldDraw)
            End If
        End Sub

        '动态绘制
        Private Sub PyFun1(pPoint As MxDrawPoint, Optional pDraw As MxDrawWorldDraw = Nothing)
            ' The distance is the gap between the point and the closest point on the component's
            ' location curve; for a cursor at (0,300) over a beam curve along y=0, pPoint1 is
            ' (0,0) and dis is 300.
            Dim pattr = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, pyEntity)
            Dim pPoint1 As MxDrawPoint = New MxDrawPoint
            '1、曲线类的偏心
            If TypeOf pattr Is XInstanceFoundationBeam Then  'foundationBeamInstance
                Dim temp = CType(pattr, XInstanceFoundationBeam)
                Dim pPolyline As MxDrawPolyline = temp.GetLocationCuve()
                pPoint1 = pPolyline.GetClosestPointTo2(pPoint, True)
                Dim dis = pPoint1.DistanceTo(pPoint)
                PyFunBeam(dis, pPoint, pPolyline, pDraw)

            ElseIf TypeOf pattr Is XInstanceBeam Then  'beamInstance
                Dim temp = CType(pattr, XInstanceBeam)
                Dim pPolyline As MxDrawPolyline = temp.GetLocationCuve()
                pPoint1 = pPolyline.GetClosestPointTo2(pPoint, True)
                Dim dis = pPoint1.DistanceTo(pPoint)
                PyFunBeam(dis, pPoint, pPolyline, pDraw)

            ElseIf TypeOf pattr Is XInstanceCoreWall Then ' CoreWall
                Dim temp = CType(pattr, XInstanceCoreWall)
                Dim pPolyline As MxDrawPolyline = temp.GetLocationCuve()
                pPoint1 = pPolyline.GetClosestPointTo2(pPoint, True)
                Dim dis = pPoint1.DistanceTo(pPoint)
                ' Walls pass their bulge and end points on to PyFunWall in addition to the curve.
                PyFunWall(dis, pPoint, pPolyline, temp.Bulge, temp.StartPt, temp.EndPt, pDraw)

            ElseIf TypeOf pattr Is XInstanceBrickWall Then  'BrickWall
                Dim temp = CType(pattr, XInstanceBrickWall)
                Dim pPolyline As MxDrawPolyline = temp.GetLocationCuve()
                pPoint1 = pPolyline.GetClosestPointTo2(pPoint, True)
                Dim dis = pPoint1.DistanceTo(pPoint)
                PyFunWall(dis, pPoint, pPolyline, temp.Bulge, temp.StartPt, temp.EndPt, pDraw)

            Else

            End If
            ' Only the preview path draws the dimension and hatch; the commit call from
            ' CommandRunning has no draw object.
            If pDraw IsNot Nothing Then
                '绘制间距标注 
                Dim dpoint = GeometryMath.GetCenterPoint(pPoint, pPoint1)
                ' The aligned dimension runs from the closest curve point to the cursor with its
                ' text at their midpoint; it is drawn into the dynamic preview and then erased so
                ' it does not stay in the drawing.
                Dim dimId = m_DbM.CptCadObj.DrawDimAligned(pPoint1.x, pPoint1.y, pPoint.x, pPoint.y, dpoint.x, dpoint.y)
                Dim dimEntity As MxDrawDimAligned = m_DbM.CptCadObj.ObjectIdToObject(dimId)
                pDraw.DrawEntity(dimEntity)
                dimEntity.Erase()

                ' Each of the four supported categories sets the preview color from its configured
                ' color entry; any other category keeps the current draw color.
                Dim code = RenraRio.XComponentParam.GetComponentType(m_DbM.CptCadObj, pyEntity.ObjectID)
                If code = ECategoryCode.g_FoundationBeam Then
                    pDraw.SetColorIndex(BelneVia.ColorClass.GetMxColorByColor(m_DbM.SystemDb.GjColor.GetGjColorItemByType(code).GetColor).colorIndex)
                ElseIf code = ECategoryCode.g_Beam Then
                    pDraw.SetColorIndex(BelneVia.ColorClass.GetMxColorByColor(m_DbM.SystemDb.GjColor.GetGjColorItemByType(code).GetColor).colorIndex)
                ElseIf code = ECategoryCode.g_CoreWall Then
                    pDraw.SetColorIndex(BelneVia.ColorClass.GetMxColorByColor(m_DbM.SystemDb.GjColor.GetGjColorItemByType(code).GetColor).colorIndex)
                ElseIf code = ECategoryCode.g_BrickWall Then
                    pDraw.SetColorIndex(BelneVia.ColorClass.GetMxColorByColor(m_DbM.SystemDb.GjColor.GetGjColorItemByType(code).GetColor).colorIndex)
                End If

                '绘制填充
                Dim oAttr = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, copyEntity)
                ' The hatch is built from the copy's geometry after the offset routine has moved
                ' it, so it outlines the offset position.
                Dim pPolyline = oAttr.GetGeometry
                Dim Hrb As MxDrawResbuf
                Dim plHatch As MxDrawHatch
                Hrb = New MxDrawResbuf
                ' Each vertex adds its point followed by its bulge, so curved edges of the outline
                ' are kept in the hatch loop.
                For H As Integer = 0 To pPolyline.NumVerts - 1
                    Hrb.AddPoint(pPolyline.GetPointAt(H))
                    Hrb.AddDouble(pPolyline.GetBulgeAt(H))
                Next
                plHatch = New MxDrawHatch
                plHatch.AppendLoop(2, Hrb)
                ' Transparency 150 keeps the drawing under the preview visible.
                MxGraphic.GraphicEdit.SetHatchTransparency(plHatch, 150)
                pDraw.DrawEntity(plHatch)
            End If


        End Sub

        '提交参数  gH - gH
        Private Sub PyFun2(dis As Double, pPoint As MxDrawPoint)
            ' Same type dispatch as PyFun1 but with the typed distance, and never with a draw
            ' object, so nothing is previewed.
            Dim pattr = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, pyEntity)
            If TypeOf pattr Is XInstanceFoundationBeam Then  'foundationBeamInstance
                Dim temp = CType(pattr, XInstanceFoundationBeam)
                Dim pPolyline As MxDrawPolyline = temp.GetLocationCuve()
                PyFunBeam(dis, pPoint, pPolyline)

            ElseIf TypeOf pattr Is XInstanceBeam Then  'beamInstance
                Dim temp = CType(pattr, XInstanceBeam)
                Dim pPolyline As MxDrawPolyline = temp.GetLocationCuve()
                PyFunBeam(dis, pPoint, pPolyline)

            ElseIf TypeOf pattr Is XInstanceCoreWall Then ' CoreWall
                Dim temp = CType(pattr, XInstanceCoreWall)
                Dim pPolyline As MxDrawPolyline = temp.GetLocationCuve()
                PyFunWall(dis, pPoint, pPolyline, temp.Bulge, temp.StartPt, temp.EndPt)

            ElseIf TypeOf pattr Is XInstanceBrickWall Then  'BrickWall
                Dim temp = CType(pattr, XInstanceBrickWall)
                Dim pPolyline As MxDrawPolyline = temp.GetLocationCuve()
                PyFunWall(dis, pPoint, pPolyline, temp.Bulge, temp.StartPt, temp.EndPt)

            Else

            End If
        End Sub


        '4、梁的偏心
        Private Sub PyFunBeam(dis As Double, pPoint As MxDrawPoint, pPolyline As MxDrawPolyline, Optional pDraw As MxDrawWorldDraw = Nothing)
            ' The offset is written to the copy's spans, not the original, so the original stays
            ' intact until CommandRunning decides whether to erase it.
            Dim oAttr = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, copyEntity)
            Dim beam = CType(oAttr, XInstanceBaseBeam)

            ' For an arc beam only span 0 is rewritten, and its bulge is reused so the new arc
            ' keeps its sweep.
            If PolylineUtil.IsArc(pPolyline) Then 'arc
                Dim pSpan = beam.GetSpan(0)
                Dim pArc = PolylineUtil.ToArc(pPolyline)
                ' An inward point moves both end points along their center lines by dis, an
                ' outward point by -dis.
                If MxDbOperation.JudgePtOrientation(pPoint, pArc) = "内" Then '向内偏
                    Dim stPoint = GeometryMath.GetExtendPoint(pArc.Center, pArc.GetStartPoint, dis)
                    Dim endPoint = GeometryMath.GetExtendPoint(pArc.Center, pArc.GetEndPoint, dis)
                    Dim newArc = GraphicConstruct.ConstructArc(m_DbM.CptCadObj, stPoint, endPoint, pSpan.Bulge)
                    Dim newPolyline = PolylineUtil.NewPolyline(newArc)
                    XComponentParam.SetCurveComponentLocationPoints(pSpan.GetEntity, newPolyline)

                Else '向外偏
                    Dim stPoint = GeometryMath.GetExtendPoint(pArc.Center, pArc.GetStartPoint, -dis)
                    Dim endPoint = GeometryMath.GetExtendPoint(pArc.Center, pArc.GetEndPoint, -dis)
                    Dim newArc = GraphicConstruct.ConstructArc(m_DbM.CptCadObj, stPoint, endPoint, pSpan.Bulge)
                    Dim newPolyline = PolylineUtil.NewPolyline(newArc)
                    XComponentParam.SetCurveComponentLocationPoints(pSpan.GetEntity, newPolyline)

                End If

            Else
                ' The offset polyline is read two vertices at a time, each pair giving one span in
                ' order: four vertices give spans 0 and 1. A Nothing result leaves the copy
                ' unchanged.
                Dim newPolyline = PolylineUtil.OfferSet(pPolyline, pPoint, dis)
                If newPolyline IsNot Nothing Then
                    Dim s As Integer = 0
                    For i As Integer = 0 To newPolyline.NumVerts - 1 Step 2
                        Dim stPoint = newPolyline.GetPointAt(i)
                        Dim stBulge = newPolyline.GetBulgeAt(i)
                        Dim endPoint = newPolyline.GetPointAt(i + 1)
                        'arc
                        If stBulge <> 0 Then
                            ' A nonzero bulge on the pair's first vertex makes the span an arc; if
                            ' the arc cannot be built that span is left as it was, but s still
                            ' advances so later pairs stay matched to their spans.
                            Dim arc = GraphicConstruct.ConstructArc(m_DbM.CptCadObj, stPoint, endPoint, stBulge)
                            If arc IsNot Nothing Then ' arc
                                XComponentParam.SetCurveComponentLocationPoints(beam.GetSpan(s).GetEntity, PolylineUtil.NewPolyline(arc))
                            End If
                        Else
                            XComponentParam.SetCurveComponentLocationPoints(beam.GetSpan(s).GetEntity, stPoint, endPoint, 0.0)
                        End If
                        s += 1
                    Next
                End If
            End If

            ' AssertWriteEnabled runs only on the commit path; preview calls skip it.
            If pDraw Is Nothing Then
                beam.GetEntity.AssertWriteEnabled()
            End If
        End Sub


    End Class
End Class
End Namespace
