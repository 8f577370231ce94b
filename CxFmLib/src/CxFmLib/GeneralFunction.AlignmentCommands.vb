' Provides interactive CAD commands nested in GeneralFunction. One places a copied curve component
' beside a straight or arc segment, and one gathers several custom entities of a single component
' type and hands them to a replacement form. Two more align picked entities to a chosen reference
' line. Each command runs a prompt loop driven by MxDraw user-input objects and reacts to OK,
' cancel and end-input results. The alignment commands work in two stages tracked by a handle
' string: the first pick stores a reference line, and a later pick rotates an entity parallel to
' it and moves the entity's base point onto it. Picking and geometry are delegated to
' GeneralFunction helpers (GetTopEntity, GetBaseXline, GetAlignmentData), and AlignmentData
' carries the entity's base point and direction line between them.
Imports BelneVia
Imports RenraRio.XDbInstance
Imports CxFmLibDM.WinformTool
Imports RenraRio
Imports RaldaZa.MxBase

Imports MxDrawXLib

Namespace CxFmLib
    Partial Public Class GeneralFunction

        Private Partial Class Deviation
            Inherits BelneVia.Command.ExcuteMixedBase

            ''' <summary>
            ''' Entity whose location points PyFunWall rewrites. When PyFunWall runs without a
            ''' world-draw it must be an MxDrawCustomEntity, because the final step casts it with
            ''' CType, which throws on any other type.
            ''' </summary>
            Dim copyEntity As MxDrawEntity

            ''' <summary>
            ''' Sets copyEntity's location to a path offset by dis from the segment startPt–endPt,
            ''' on the side where pPoint lies. A zero bulge means a straight segment. Any other
            ''' bulge is treated as an arc through the two points with that bulge. pPolyline is not
            ''' read here.
            ''' </summary>
            Private Sub PyFunWall(ByVal dis As Double, ByVal pPoint As MxDrawPoint, ByVal pPolyline As MxDrawPolyline, ByVal pBugle As Double, startPt As MxDrawPoint, endPt As MxDrawPoint, Optional pDraw As MxDrawWorldDraw = Nothing)
                If pBugle = 0 Then
                    If MxDbOperation.JudgePtOrientation(startPt, endPt, pPoint) = eOrientation.位于曲线左侧 Then
                        ' Left-side case: dis goes in the third offset argument, and returned
                        ' points 0 and 1 become the location. The right-side case puts dis in the
                        ' first argument and takes points 3 then 2, so both the offset slot and
                        ' the point order depend on the side.
                        Dim Pts As MxDrawPoints = MxMath.GeometryMath.GetLineBoundPoints(startPt, endPt, 0, 0, dis, 0)
                        Call RenraRio.XComponentParam.SetCurveComponentLocationPoints(copyEntity, Pts(0), Pts(1), 0)
                    Else
                        Dim Pts As MxDrawPoints = MxMath.GeometryMath.GetLineBoundPoints(startPt, endPt, dis, 0, 0, 0)
                        Call RenraRio.XComponentParam.SetCurveComponentLocationPoints(copyEntity, Pts(3), Pts(2), 0)
                    End If
                Else
                    ' The arc is rebuilt from the endpoints and bulge only to obtain its centre
                    ' and to test which side of the curve pPoint is on.
                    Dim dArc As MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(m_DbM.CptCadObj, startPt, endPt, pBugle)
                    If MxDbOperation.JudgePtOrientation(pPoint, dArc) = eOrientation.位于曲线左侧 Then
                        ' Each endpoint is shifted by dis along its line through the centre (by
                        ' -dis in the other branch). Both endpoints move by the same radial amount
                        ' and the bulge is reused, which keeps the included angle, so the rebuilt
                        ' arc is concentric with the original.
                        Dim newStartPt As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(dArc.Center, startPt, dis)
                        Dim newEndPt As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(dArc.Center, endPt, dis)


                        ' The offset arc is wrapped in a temporary polyline, because curved
                        ' locations are set through the polyline overload of
                        ' SetCurveComponentLocationPoints.
                        Dim newArc As MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(m_DbM.CptCadObj, newStartPt, newEndPt, pBugle)
                        Dim tempPline As MxDrawPolyline = MxMath.PolylineUtil.NewPolyline(newArc)
                        Call RenraRio.XComponentParam.SetCurveComponentLocationPoints(copyEntity, tempPline)
                    Else
                        ' Mirror of the left-side case with -dis, so the endpoints move the
                        ' opposite way along the centre lines.
                        Dim newStartPt As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(dArc.Center, startPt, -dis)
                        Dim newEndPt As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(dArc.Center, endPt, -dis)

                        Dim newArc As MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(m_DbM.CptCadObj, newStartPt, newEndPt, pBugle)
                        Dim tempPline As MxDrawPolyline = MxMath.PolylineUtil.NewPolyline(newArc)
                        Call RenraRio.XComponentParam.SetCurveComponentLocationPoints(copyEntity, tempPline)
                    End If

                End If
                ' AssertWriteEnabled runs only when pDraw is Nothing. pDraw serves no other
                ' purpose in this method.
                If pDraw Is Nothing Then
                    CType(copyEntity, MxDrawCustomEntity).AssertWriteEnabled()
                End If

            End Sub

            ''' <summary>
            ''' Hides the deviation control panel when the command closes, so it does not remain on
            ''' screen afterwards.
            ''' </summary>
            Protected Overrides Sub OnClosed()
                m_UiM.ControlManage.SetVisible(AlriDor.EControlName.CxDevControlEx, False)
            End Sub

            Public Overrides Function GetName() As String
                Return "IdFzTool"
            End Function

            ''' <summary>
            ''' The Param options are set before DoCommand starts this command. The function returns
            ''' True in every case and does not check what DoCommand does.
            ''' </summary>
            Protected Overrides Function Executing(pCadObj As AxMxDrawXLib.AxMxDrawX, ParamArray inargs() As Object) As Boolean
                MyBase.Param.StartPressSameExcuteOnlyRunningCommand()
                MyBase.Param.StartPressEscExitExcute()
                MyBase.Param.StartPressExcuteExitExcute()
                BelneVia.Command.ExcuteCmdManager.DoCommand(Me, True)
                Return True
            End Function
        End Class

        ''' <summary>
        ''' Result of GeneralFunction.GetAlignmentData. basePoint is the pivot for rotation and the
        ''' point moved onto the reference line. baseLine gives the entity's current direction and
        ''' is itself rotated as a probe during alignment. Both fields start as Nothing.
        ''' </summary>
        Private Class AlignmentData
            Public basePoint As MxDrawPoint = Nothing
            Public baseLine As MxDrawLine = Nothing
        End Class

        ''' <summary>
        ''' Orders points ascending by x, then by y, using exact Double equality with no tolerance.
        ''' </summary>
        Private Class SortPts
            Implements System.Collections.Generic.IComparer(Of MxDrawPoint)

            Public Function Compare(ByVal a As MxDrawPoint, ByVal b As MxDrawPoint) As Integer Implements System.Collections.Generic.IComparer(Of MxDrawPoint).Compare
                ' A Nothing on either side counts as equal, so null points never throw here. Or
                ' evaluates both tests before returning.
                If a Is Nothing Or b Is Nothing Then Return 0
                ' Example: (1,5) vs (1,3) has equal x, so y decides and the result is 1. (0,9) vs
                ' (2,0) gives -1 from x alone. (2,4) vs (2,4) gives 0.
                If a.x = b.x Then
                    If a.y = b.y Then
                        '起始点相同 返回0
                        Return 0
                    Else
                        If a.y > b.y Then
                            Return 1
                        Else
                            Return -1
                        End If
                    End If
                Else
                    If a.x > b.x Then
                        Return 1
                    Else
                        Return -1
                    End If
                End If
            End Function
        End Class

#Region "更换部件"
        ''' <summary>
        ''' Multi-pick command that gathers custom entities of one component type and opens the
        ''' FzComponent form with them.
        ''' </summary>
        Private Class PickReplace
            Inherits BelneVia.Command.ExcuteSingleCmdBase

            ''' <summary>
            ''' Loops on entity picks until cancel, or until end of input with at least one entity
            ''' accepted.
            ''' </summary>
            Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
                m_DbM.CptCadObj.ClearCurrentSelect()
                Dim pickObj As MxDrawUiPrEntity = New MxDrawUiPrEntity
                Dim currType As String = ""
                Dim pickCusts As List(Of MxDrawCustomEntity) = New List(Of MxDrawCustomEntity)
                ' Rejected picks do not end the command. Each Continue While simply prompts again,
                ' and the entities already accepted stay in the list.
                While True
                    Select Case pickObj.go
                        Case MCAD_McUiPrStatus.MCAD_UiPr_Cancel
                            ' Cancel removes the highlight from every accepted entity and exits
                            ' without opening the form.
                            For Each cust As MxDrawCustomEntity In pickCusts
                                cust.Highlight(False)
                            Next
                            Return
                        Case MCAD_McUiPrStatus.MCAD_UiPr_OK
                            Dim ent As MxDrawEntity = pickObj.Entity
                            Dim cust As MxDrawCustomEntity = TryCast(ent, MxDrawCustomEntity)
                            ' Only custom entities that XElementCreate can turn into an XInstance
                            ' are considered.
                            If cust Is Nothing Then Continue While

                            Dim instance As XDbInstance.XInstance = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, ent)
                            If instance Is Nothing Then
                                Continue While
                            End If

                            ' The first accepted entity fixes currType, and an empty string means
                            ' nothing has been accepted yet. If that entity's ComponentType is
                            ' itself empty, currType stays empty and the next accepted entity sets
                            ' it instead.
                            If currType = "" Then
                                currType = instance.ComponentType
                            End If

                            ' A pick whose type differs from currType is silently skipped and is
                            ' not highlighted.
                            If instance.ComponentType <> currType Then
                                Continue While
                            End If

                            ' Accepted entities stay highlighted. Picking the same entity again
                            ' adds it to the list a second time.
                            ent.Highlight(True)
                            pickCusts.Add(cust)

                        ' End of input with an empty list falls through and keeps prompting.
                        ' Otherwise the list and type go to a new FzComponent, and the command
                        ' returns with the entities still highlighted.
                        Case MCAD_McUiPrStatus.MCAD_UiPr_EndInput
                            If pickCusts.Count > 0 Then
                                Dim fz As FzComponent = New FzComponent()
                                fz.listCus = pickCusts
                                fz.currType = currType

                                ' The form is placed at the CAD control's top-left corner in
                                ' screen coordinates, shifted 62 pixels down. For a control whose
                                ' origin is at screen (100, 200), the form opens at (100, 262).
                                Dim point As Point = m_DbM.CptCadObj.PointToScreen(Point.Empty)
                                point.Y = point.Y + 62
                                fz.Location = point
                                ' The form is shown modeless and owned by the main form, so the
                                ' command returns right after showing it.
                                fz.Show(m_UiM.MainForm)

                                Return
                            End If
                        Case Else
                    End Select
                End While
            End Sub

            Public Overrides Function GetName() As String
                Return "IdFzTool_Replace"
            End Function
        End Class
#End Region

#Region "水平垂直对齐"
        ''' <summary>
        ''' Two-stage alignment. The first accepted pick sets a reference line, and the next pick
        ''' aligns one entity to it. The reference is then erased and the cycle starts again.
        ''' </summary>
        Private Class Alignment
            Inherits BelneVia.Command.ExcuteSingleCmdBase
            '基线
            Private baseLineHandle As String
            ''' <summary>
            ''' form and pCadObj are copied from inObjs by CommandRunning and are also read by
            ''' DynWorldDrawing.
            ''' </summary>
            Private form As GeneralFunction
            Private pCadObj As AxMxDrawXLib.AxMxDrawX
            ''' <summary>
            ''' inObjs(0) must be the GeneralFunction and inObjs(1) the CAD control. An empty
            ''' baseLineHandle means no reference line is held, and its value decides both the
            ''' guidance message and what an OK pick does.
            ''' </summary>
            Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
                ' Dynamic drawing is started so that DynWorldDrawing can preview candidate lines
                ' under the cursor.
                Me.StartDynDraw()
                form = inObjs(0)
                pCadObj = inObjs(1)
                baseLineHandle = ""
                Dim selectPoint As MxDrawUiPrPoint = New MxDrawUiPrPoint
                selectPoint.DynamicInputType = MCAD_DynamicInputType.MCAD_IncludeDeltaInput
                selectPoint.InitUserDraw("指定一点")
                While True
                    If baseLineHandle = "" Then
                        m_UiM.GuidanceTool.SetInfo("选择要插入的裂缝、拐角或盲窗")
                    Else
                        m_UiM.GuidanceTool.SetInfo("已经拾取基线")
                    End If
                    Select Case selectPoint.go
                        Case MCAD_McUiPrStatus.MCAD_UiPr_Cancel
                            ' Cancel erases the reference line, if any, and ends the command.
                            form.EraseXline(pCadObj, baseLineHandle)
                            Return
                        Case MCAD_McUiPrStatus.MCAD_UiPr_EndInput
                            ' End of input erases the reference line and returns to stage one
                            ' without leaving the loop.
                            form.EraseXline(pCadObj, baseLineHandle)
                            baseLineHandle = ""
                        Case MCAD_McUiPrStatus.MCAD_UiPr_OK
                            If baseLineHandle = "" Then
                                '选择基线
                                Dim tempEnt As MxDrawEntity = form.GetTopEntity(pCadObj, selectPoint.value, 20)
                                If tempEnt Is Nothing Then Continue While
                                ' The same value 20 is passed to GetTopEntity in the preview, and
                                ' False here versus True there is the only difference from the
                                ' preview call. Only the handle is kept, and the line is fetched
                                ' again with HandleToObject when aligning.
                                Dim tempLine = form.GetBaseXline(pCadObj, selectPoint.value, tempEnt, False)
                                If tempLine Is Nothing Then Continue While
                                baseLineHandle = tempLine.handle
                            Else
                                Dim tempEnt As MxDrawEntity = form.GetTopEntity(pCadObj, selectPoint.value, 20)
                                If tempEnt Is Nothing Then Continue While
                                ' Stage two: GetAlignmentData must yield a base point and a
                                ' direction line for the entity, or the pick is ignored and the
                                ' reference line is kept.
                                Dim dataObject As AlignmentData = form.GetAlignmentData(pCadObj, tempEnt, selectPoint.value)
                                If dataObject IsNot Nothing Then
                                    Dim baseLine As MxDrawLine = pCadObj.HandleToObject(baseLineHandle)
                                    ' pedalPt is the foot of the perpendicular from the entity's
                                    ' base point to the reference line.
                                    Dim pedalPt As MxDrawPoint = MxMath.GeometryMath.GetPedalPoint(dataObject.basePoint, baseLine.StartPoint, baseLine.EndPoint)
                                    Dim angle As Double = MxMath.GeometryMath.RadianToAngle(MxMath.GeometryMath.GetLineRadian(baseLine.StartPoint, baseLine.EndPoint))

                                    Dim angle2 As Double = MxMath.GeometryMath.RadianToAngle(MxMath.GeometryMath.GetLineRadian(dataObject.baseLine.StartPoint, dataObject.baseLine.EndPoint))

                                    ' subAngle is the angle between the two directions folded into
                                    ' 0–180 degrees, and otherAngle is its supplement. Rotating by
                                    ' either one, in the right direction, makes the lines
                                    ' parallel. Example: reference at 10°, entity at 40° gives
                                    ' subAngle 30 and otherAngle 150.
                                    Dim subAngle As Double = Math.Abs(angle2 - angle)
                                    If subAngle > 180 Then
                                        subAngle = subAngle - 180
                                    End If

                                    Dim otherAngle As Double = 180 - subAngle

                                    ' The sign of the needed turn is unknown, so the smaller angle
                                    ' is tried on the direction line as a probe. If the probe
                                    ' fails, the needed turn is -subAngle, applied as 360 -
                                    ' subAngle = otherAngle + 180. Example: reference 10°, entity
                                    ' 40°: +30 gives 70°, which is 60° off, so the entity turns
                                    ' 330° (that is, -30°) and ends at 10°.
                                    If subAngle < otherAngle Then
                                        dataObject.baseLine.Rotate(dataObject.basePoint, MxMath.GeometryMath.AngleToRadian(subAngle))
                                        Dim angle3 As Double = MxMath.GeometryMath.RadianToAngle(MxMath.GeometryMath.GetLineRadian(dataObject.baseLine.StartPoint, dataObject.baseLine.EndPoint))
                                        '求绝对角度差
                                        angle3 = Math.Abs(angle3 - angle)

                                        '大于180的部分 求差
                                        If angle3 > 180 Then
                                            ' Folding above 180 makes a result near 360 behave
                                            ' like one near 180. For example, 359 becomes 179 and
                                            ' still counts as parallel.
                                            angle3 = angle3 - 180
                                        End If

                                        '计算角度小于1度 表示平行
                                        If angle3 > -1 And angle3 < 1 Then
                                            ' A result within 1° of parallel or antiparallel means
                                            ' the probe direction was right, so the entity gets
                                            ' the same +subAngle turn.
                                            tempEnt.Rotate(dataObject.basePoint, MxMath.GeometryMath.AngleToRadian(subAngle))
                                        ElseIf angle3 > 179 And angle3 < 181 Then
                                            tempEnt.Rotate(dataObject.basePoint, MxMath.GeometryMath.AngleToRadian(subAngle))
                                        Else
                                            '图块方向和基线角度相差 大于1 小于179 旋转后和基线垂直

                                            tempEnt.Rotate(dataObject.basePoint, MxMath.GeometryMath.AngleToRadian(otherAngle + 180))

                                        End If
                                    Else
                                        ' Mirror case that probes with otherAngle. When the probe
                                        ' fails, the entity turns subAngle + 180, which equals 360
                                        ' - otherAngle. Example: reference 0°, entity 100°:
                                        ' subAngle 100, otherAngle 80. Turning +80 gives 180°,
                                        ' which counts as antiparallel, so the entity turns 80°.
                                        dataObject.baseLine.Rotate(dataObject.basePoint, MxMath.GeometryMath.AngleToRadian(otherAngle))
                                        Dim angle3 As Double = MxMath.GeometryMath.RadianToAngle(MxMath.GeometryMath.GetLineRadian(dataObject.baseLine.StartPoint, dataObject.baseLine.EndPoint))
                                        '求绝对角度差
                                        angle3 = Math.Abs(angle3 - angle)
                                        '大于180的部分 求差
                                        If angle3 > 180 Then
                                            angle3 = angle3 - 180
                                        End If

                                        '计算角度小于1度 表示平行
                                        If angle3 > -1 And angle3 < 1 Then
                                            tempEnt.Rotate(dataObject.basePoint, MxMath.GeometryMath.AngleToRadian(otherAngle))
                                        ElseIf angle3 > 179 And angle3 < 181 Then
                                            tempEnt.Rotate(dataObject.basePoint, MxMath.GeometryMath.AngleToRadian(otherAngle))
                                        Else
                                            '图块方向和基线角度相差 大于1 小于179 旋转后和基线垂直

                                            tempEnt.Rotate(dataObject.basePoint, MxMath.GeometryMath.AngleToRadian(subAngle + 180))

                                        End If

                                    End If

                                    ' The rotation was about basePoint, so that point did not move
                                    ' and pedalPt is still valid. Moving basePoint to pedalPt puts
                                    ' it on the reference line.
                                    tempEnt.Move(dataObject.basePoint, pedalPt)
                                    ' Erasing the reference and clearing the handle sends the next
                                    ' pick back to stage one.
                                    form.EraseXline(pCadObj, baseLineHandle)
                                    baseLineHandle = ""
                                Else

                                    Continue While
                                End If
                            End If
                        Case Else

                    End Select
                End While
            End Sub

            ''' <summary>
            ''' Runs on each cursor move. The reference-line candidate of the entity under the
            ''' cursor is cloned and drawn through pWorldDraw only; the clone is not added to the
            ''' drawing here. Both branches do the same work, so the preview looks the same whether
            ''' or not a reference is held.
            ''' </summary>
            Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
                Dim dynPoint As MxDrawPoint = New MxDrawPoint
                dynPoint.x = e.dX
                dynPoint.y = e.dY
                If baseLineHandle = "" Then
                    Dim tempEnt As MxDrawEntity = form.GetTopEntity(pCadObj, dynPoint, 20)
                    If tempEnt Is Nothing Then Return
                    Dim tempLine = form.GetBaseXline(pCadObj, dynPoint, tempEnt, True)
                    If Not tempLine Is Nothing Then
                        Dim line2 As MxDrawMcDbObject = tempLine.Clone()
                        Dim line As MxDrawEntity = line2
                        line.Lineweight = MCAD_LWEIGHT.MCAD_LW_30

                        Dim newColr As MxDrawMcCmColor = New MxDrawMcCmColor
                        ' The RGB yellow is set on a colour object only to read its colour index,
                        ' because SetColorIndex takes an index.
                        newColr.SetRGB(255, 255, 0)
                        Dim draw As MxDrawWorldDraw = e.pWorldDraw
                        draw.SetColorIndex(newColr.colorIndex)
                        draw.DrawEntity(line)
                    End If
                Else

                    Dim tempEnt As MxDrawEntity = form.GetTopEntity(pCadObj, dynPoint, 20)
                    If tempEnt Is Nothing Then Return
                    Dim tempLine = form.GetBaseXline(pCadObj, dynPoint, tempEnt, True)
                    If Not tempLine Is Nothing Then
                        Dim line2 As MxDrawMcDbObject = tempLine.Clone()
                        Dim line As MxDrawEntity = line2
                        line.Lineweight = MCAD_LWEIGHT.MCAD_LW_30

                        Dim newColr As MxDrawMcCmColor = New MxDrawMcCmColor
                        newColr.SetRGB(255, 255, 0)
                        Dim draw As MxDrawWorldDraw = e.pWorldDraw
                        draw.SetColorIndex(newColr.colorIndex)
                        draw.DrawEntity(line)
                    End If

                End If
            End Sub

            Public Overrides Function GetName() As String
                Return "IdFzTool_Alignment"
            End Function
        End Class
        Private Partial Class Alignments
            Inherits BelneVia.Command.ExcuteSingleCmdBase
            '基线
            Private baseLineHandle As String
            Private form As GeneralFunction
            Private pCadObj As AxMxDrawXLib.AxMxDrawX
            ''' <summary>
            ''' Same two-stage flow as Alignment, except that the reference line is kept after an
            ''' entity is aligned. Each further pick aligns another entity to it until end of input
            ''' or cancel erases it.
            ''' </summary>
            Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
                Me.StartDynDraw()
                form = inObjs(0)
                pCadObj = inObjs(1)
                baseLineHandle = ""
                Dim selectPoint As MxDrawUiPrPoint = New MxDrawUiPrPoint
                selectPoint.DynamicInputType = MCAD_DynamicInputType.MCAD_IncludeDeltaInput
                selectPoint.InitUserDraw("指定一点")
                While True
                    If baseLineHandle = "" Then
                        m_UiM.GuidanceTool.SetInfo("选择要插入的裂缝、拐角或盲窗")
                    Else
                        m_UiM.GuidanceTool.SetInfo("已经拾取基线")
                    End If
                    Select Case selectPoint.go
                        Case MCAD_McUiPrStatus.MCAD_UiPr_Cancel
                            form.EraseXline(pCadObj, baseLineHandle)
                            Return
                        Case MCAD_McUiPrStatus.MCAD_UiPr_EndInput
                            form.EraseXline(pCadObj, baseLineHandle)
                            baseLineHandle = ""
                        Case MCAD_McUiPrStatus.MCAD_UiPr_OK
                            If baseLineHandle = "" Then
                                '选择基线
                                Dim tempEnt As MxDrawEntity = form.GetTopEntity(pCadObj, selectPoint.value, 20)
                                If tempEnt Is Nothing Then Continue While
                                Dim tempLine = form.GetBaseXline(pCadObj, selectPoint.value, tempEnt, False)
                                If tempLine Is Nothing Then Continue While
                                baseLineHandle = tempLine.handle
                            Else
                                Dim tempEnt As MxDrawEntity = form.GetTopEntity(pCadObj, selectPoint.value, 20)
                                If tempEnt Is Nothing Then Continue While
                                Dim dataObject As AlignmentData = form.GetAlignmentData(pCadObj, tempEnt, selectPoint.value)
                                If dataObject IsNot Nothing Then
                                    Dim baseLine As MxDrawLine = pCadObj.HandleToObject(baseLineHandle)
                                    Dim pedalPt As MxDrawPoint = MxMath.GeometryMath.GetPedalPoint(dataObject.basePoint, baseLine.StartPoint, baseLine.EndPoint)
                                    Dim angle As Double = MxMath.GeometryMath.RadianToAngle(MxMath.GeometryMath.GetLineRadian(baseLine.StartPoint, baseLine.EndPoint))

                                    Dim angle2 As Double = MxMath.GeometryMath.RadianToAngle(MxMath.GeometryMath.GetLineRadian(dataObject.baseLine.StartPoint, dataObject.baseLine.EndPoint))

                                    ' Same angle folding and probe-and-reverse rotation as in
                                    ' Alignment, with the same 1° tolerance.
                                    Dim subAngle As Double = Math.Abs(angle2 - angle)
                                    If subAngle > 180 Then
                                        subAngle = subAngle - 180
                                    End If

                                    Dim otherAngle As Double = 180 - subAngle

                                    If subAngle < otherAngle Then
                                        dataObject.baseLine.Rotate(dataObject.basePoint, MxMath.GeometryMath.AngleToRadian(subAngle))
                                        Dim angle3 As Double = MxMath.GeometryMath.RadianToAngle(MxMath.GeometryMath.GetLineRadian(dataObject.baseLine.StartPoint, dataObject.baseLine.EndPoint))
                                        '求绝对角度差
                                        angle3 = Math.Abs(angle3 - angle)

                                        '大于180的部分 求差
                                        If angle3 > 180 Then
                                            angle3 = angle3 - 180
                                        End If

                                        '计算角度小于1度 表示平行
                                        If angle3 > -1 And angle3 < 1 Then
                                            tempEnt.Rotate(dataObject.basePoint, MxMath.GeometryMath.AngleToRadian(subAngle))
                                        ElseIf angle3 > 179 And angle3 < 181 Then
                                            tempEnt.Rotate(dataObject.basePoint, MxMath.GeometryMath.AngleToRadian(subAngle))
                                        Else
                                            '图块方向和基线角度相差 大于1 小于179 旋转后和基线垂直

                                            tempEnt.Rotate(dataObject.basePoint, MxMath.GeometryMath.AngleToRadian(otherAngle + 180))

                                        End If
                                    Else
                                        dataObject.baseLine.Rotate(dataObject.basePoint, MxMath.GeometryMath.AngleToRadian(otherAngle))
                                        Dim angle3 As Double = MxMath.GeometryMath.RadianToAngle(MxMath.GeometryMath.GetLineRadian(dataObject.baseLine.StartPoint, dataObject.baseLine.EndPoint))
                                        '求绝对角度差
                                        angle3 = Math.Abs(angle3 - angle)
                                        '大于180的部分 求差
                                        If angle3 > 180 Then
                                            angle3 = angle3 - 180
                                        End If

                                        '计算角度小于1度 表示平行
                                        If angle3 > -1 And angle3 < 1 Then
                                            tempEnt.Rotate(dataObject.basePoint, MxMath.GeometryMath.AngleToRadian(otherAngle))
                                        ElseIf angle3 > 179 And angle3 < 181 Then
                                            tempEnt.Rotate(dataObject.basePoint, MxMath.GeometryMath.AngleToRadian(otherAngle))
                                        Else
                                            '图块方向和基线角度相差 大于1 小于179 旋转后和基线垂直

                                            tempEnt.Rotate(dataObject.basePoint, MxMath.GeometryMath.AngleToRadian(subAngle + 180))

                                        End If

                                    End If

                                    ' No erase or handle reset follows, unlike in Alignment, so
                                    ' the reference line stays in force for the next pick.
                                    tempEnt.Move(dataObject.basePoint, pedalPt)
                                Else

                                    Continue While
                                End If
                            End If
                        Case Else
                    End Select
                End While
            End Sub
        End Class
#End Region

    End Class
End Namespace
