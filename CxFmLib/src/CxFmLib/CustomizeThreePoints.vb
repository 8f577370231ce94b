' Turns selected slab and base-plate boards into sloped ramps that are defined by three elevation
' points. CommandRunning collects boards from the pre-selection or from clicks, and
' GetXSymbleParameter highlights each one. The boards are then edited either as one new slope or,
' for boards already saved as ramps, as groups of boards that share the same three points. The
' point picks, the typed elevations and the on-screen markers live in ThreePointList and txtList,
' which DynWorldDrawing also reads. Three valid points yield TiltAxis, radian and PositiveAngle,
' which saveInf writes onto every board before the command returns to board selection.
Imports Microsoft.VisualBasic.Devices
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxGraphic.GraphicConstruct
Imports RaldaZa.MxBase.Layer.LayerOperate
Imports BelneVia
Imports BelneVia.Command
Imports CxFmCommon.PubModule
Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble
Imports CxFmCommon.Message
Imports CxFmCommon.Entity
Imports CxFmCommon.Topology
Imports CxFmCommon.Customized.ConstructBoard
Imports CxFmCommon.Customized.ConstructWall
Imports RenraRio
Imports RenraRio.Linq
Imports RenraRio.Linq.Customized.CustomizeThreePointsLinq
Imports AlriDor
Imports RenraRio.BaseDataHouse
Imports MxDrawXLib
Imports RaldaZa.MxBase.MxGraphic
Imports RenraRio.Customized
Imports BelneVia.Box
Imports RenraRio.XAddIn
Namespace CxFmLib
''' <summary>
''' The fields below are shared by CommandRunning, DynWorldDrawing and saveInf, so they carry the
''' state of one slope from picking to saving. The command resets them between slopes by clearing
''' txtList and ThreePointList and setting radian back to 1.
''' </summary>
Public Class CustomizeThreePoints
    Inherits ExcuteSingleCmdBase

    ''' <summary>
    ''' Holds one board taken into the command. plHandle is the highlight outline that
    ''' GetXSymbleParameter drew, and ErasePl removes it. pEntityHandle is compared against later
    ''' picks to reject a board that is already in the list. pBoard is the instance that saveInf
    ''' writes the slope onto.
    ''' </summary>
    Private Class XSymbleParameter
        Public plHandle As String = ""
        Public pEntityHandle As String = ""
        Public pBoard As XDbInstance.XInstance = Nothing
        Public pXSymble As XDbSymble.XSymble = Nothing
        Public pCustomEntity As MxDrawCustomEntity = Nothing
        Public Ptlist As New List(Of MxDrawPoint)
        ''' <summary>
        ''' Stays 0 for a board that was already a ramp when it was picked, because
        ''' GetXSymbleParameter sets it only for non-ramps. CommandRunning treats only entries with
        ''' Top = 0 and CreateWay 2 as existing ramps.
        ''' </summary>
        Public Top As Double
    End Class
    ' 标高
    Private TopElevation As Double = m_UiM.ActivityFloorNode.FloorLevel.TopLevel
    Private ButtonElevation As Double = m_UiM.ActivityFloorNode.FloorLevel.Level
    ' 多个坡道的集合
    Private listXSymbleParameter As List(Of XSymbleParameter) = New List(Of XSymbleParameter)
    ' 坡道轴线
    Private TiltAxis As New MxDrawLine
    ' 坡道轴线上的标高点
    Public valpt As New Dictionary(Of String, List(Of List(Of MxDrawPoint)))
    ' 每个坡道上的标高点集合
    Public ThreePointList As New Dictionary(Of MxDrawPoint, Double)
    ''' <summary>
    ''' Lists the markers now drawn on screen, one per picked point, each with a circle, two cross
    ''' lines and an elevation text. getTextPoint and DynWorldDrawing search it. Every exit path
    ''' erases each marker's entities before the list is cleared, so entries must not be dropped
    ''' without erasing them.
    ''' </summary>
    Public txtList As New List(Of TxtPoint)
    Private BoardType As String

    ' 正对点的识别弧度与坡的弧度
    Private radian As Double = 0
    Public nextPt As MxDrawPoint = Nothing
    ''' <summary>
    ''' Set when three points are solved. It is the GetLineAngle direction that runs from the higher
    ''' side of TiltAxis to the lower side. saveInf compares each board's interior-to-axis direction
    ''' with it to choose the sign of that board's slope.
    ''' </summary>
    Private PositiveAngle As Double = 0
    ''' <summary>
    ''' Yes builds one slope across all the selected boards, and No re-edits each saved ramp group
    ''' from its stored points. DynWorldDrawing also branches on this value, so it is set before the
    ''' point prompt starts.
    ''' </summary>
    Private Msgresult As MsgBoxResult = MsgBoxResult.Yes '是否需要按照坡道的边线绘制
    ''' <summary>
    ''' One entry form is reused for every point. Start places it with a point and a default text.
    ''' In the single-slope branch, its Visible flag shows whether a picked point is still waiting
    ''' for a value.
    ''' </summary>
    Private InputForm As InputPointElevation = New InputPointElevation

    ''' <summary>
    ''' Becomes False once a pre-selected board is accepted. The first selection pass then skips the
    ''' prompt and acts as if a keyword had been pressed. The keyword handler sets it back to True,
    ''' so every later pass prompts the user.
    ''' </summary>
    Private newlistIsNull As Boolean = True
    ''' <summary>
    ''' Runs the whole command as a loop around the label TopOfSelectSymble. Each pass either adds a
    ''' clicked board or, on a keyword, solves and saves a slope for the collected boards, and then
    ''' jumps back to the label. The method returns only when the user cancels one of the prompts
    ''' (status MCAD_UIPR_NORMAL), and it first erases its highlights and markers and restores the
    ''' toolbar button.
    ''' </summary>
    Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
        Param.StartPressCategoryTypeExitExcute()
        Param.StartPressFloorExitExcute()

        ' The board type uses the floor's bottom level, and every other active type uses the top
        ' level. Example: with Level 0.0 and TopLevel 3.6, boards get a level of 0.0 and base
        ' plates get 3.6.
        BoardType = m_UiM.ActivityType
        '判断按钮标高
        Dim level As Double
        If BoardType = my.UnitAPI.Board.BoardType Then
            level = ButtonElevation
        Else
            level = TopElevation
        End If
        m_UiM.BarItemManage.SetButtonStyle(TheName, DevExpress.XtraBars.BarButtonStyle.DropDown)

        '定义预览框
        Dim pCustomizeThreePointsPreview As CustomizeThreePointsPreview = New CustomizeThreePointsPreview()
        ' The preview window opens only when the shared IsVisible flag is set. Every cancel path
        ' calls Close on it.
        If CustomizeThreePointsPreview.IsVisible Then

            pCustomizeThreePointsPreview.Show(m_UiM.MainForm)

        End If

        Dim pPr As New MxDrawUiPrPoint
        ' This local list hides the class field of the same name. Everything in this method,
        ' including the calls to ErasePl and saveInf, therefore works on the local list.
        Dim listXSymbleParameter As New List(Of XSymbleParameter)
        Dim listXSymbl As New List(Of XSymbleParameter)
        '选择斜坡板或者基础板
        Dim pSelectionSet As New MxDrawSelectionSet()
        ' Picks up whatever the user had selected before the command started. Only entities whose
        ' component type is Board or BasePlate, and which yield an attribute instance, become
        ' parameters. They go to listXSymbl, not straight into the working list.
        pSelectionSet.CurrentSelect(Nothing)
        Dim listEntity As New List(Of MxDrawEntity)
        For index As Integer = 0 To pSelectionSet.Count - 1
            Dim pEntity As MxDrawEntity = TryCast(pSelectionSet.Item(index), MxDrawEntity)
            If pEntity IsNot Nothing Then
                Dim componentType As String = RenraRio.XComponentParam.GetComponentType(m_DbM.CptCadObj, pEntity.ObjectID)
                If componentType = my.UnitAPI.Board.BoardType OrElse componentType = my.UnitAPI.BasePlate.BasePlateType Then
                    Dim pXInstanceBase As XDbInstance.XInstance = RenraRio.XElementCreate.CreateAttrBase(m_DbM.CptCadObj, pSelectionSet.Item(index))
                    If pXInstanceBase IsNot Nothing Then '2022.2.25修改
                        For Each subItem As XSymbleParameter In listXSymbleParameter
                            If subItem IsNot Nothing AndAlso pEntity.handle = subItem.pEntityHandle Then
                                Continue For
                            End If
                        Next
                        ' Besides building the parameter, this call draws the board's highlight
                        ' outline. Any entry kept here must therefore later reach ErasePl.
                        Dim m_XsymbleParameter As XSymbleParameter = GetXSymbleParameter(pEntity)
                        If m_XsymbleParameter IsNot Nothing Then
                            listXSymbl.Add(m_XsymbleParameter)
                            newlistIsNull = False
                        End If
                    End If


                End If
            End If
        Next
' Every finished pass jumps back here, including a saved slope and a new board click. The command
' therefore keeps asking for boards until it is cancelled.
TopOfSelectSymble:
        '选择板
        m_UiM.GuidanceTool.SetInfo("选择板")

        Dim status As MCAD_McUiPrStatus

        ' Pre-selected boards skip the prompt. The status is forced to KEYWORD, so they go
        ' straight to slope editing as the working list.
        If newlistIsNull Then
            status = pPr.go()
        Else
            status = MCAD_McUiPrStatus.MCAD_UIPR_KEYWORD
            listXSymbleParameter = listXSymbl
        End If


        ' In this command MCAD_UIPR_NORMAL is handled as a cancel. Highlights are erased, the
        ' preview is closed and the button's dropdown style is removed before leaving.
        If status = MCAD_McUiPrStatus.MCAD_UIPR_NORMAL Then
            '取消

            ErasePl(listXSymbleParameter)
            pCustomizeThreePointsPreview.Close()
            m_UiM.BarItemManage.SetButtonStyle(TheName, DevExpress.XtraBars.BarButtonStyle.Default)
            Exit Sub
        ElseIf status = MCAD_McUiPrStatus.MCAD_UIPR_KEYWORD Then

            ' Resets the flag, so the pre-selection shortcut above is used only on the first pass.
            If newlistIsNull = False Then

                newlistIsNull = True
            End If
            If listXSymbleParameter.Count <> 0 Then
                Dim count As Integer = 0
                Dim clist As New List(Of List(Of XSymbleParameter))
                ' Counts and groups the boards that are already ramps: Top left at 0, and
                ' CreateWay 2, which is the value saveInf writes. The cast follows the component
                ' type: Board type maps to the raft foundation instance and any other type to the
                ' plain board instance. If every board qualifies, count equals the list size.
                For Each subXSymbleParameter As XSymbleParameter In listXSymbleParameter
                    If subXSymbleParameter.Top = 0 Then

                        If subXSymbleParameter.pBoard.ComponentType = my.UnitAPI.Board.BoardType Then
                            Dim pXInstanceBoard As XDbInstance.XInstanceRaftFoundationBoard = subXSymbleParameter.pBoard
                            If pXInstanceBoard.CreateWay = 2 Then

                                count += 1
                                ContrastRamp(clist, subXSymbleParameter)
                            End If
                        Else
                            Dim pXInstanceBoard As XDbInstance.XInstanceBoard = subXSymbleParameter.pBoard
                            If pXInstanceBoard.CreateWay = 2 Then

                                count += 1
                                ContrastRamp(clist, subXSymbleParameter)
                            End If
                        End If
                    End If
                Next

                ' Turns on the dynamic drawing that DynWorldDrawing handles. The second prompt
                ' accepts only points and feeds the cursor position to that drawing.
                StartDynDraw()

                Dim pPr2 As New MxDrawUiPrPoint
                pPr2.DynamicInputType = MCAD_DynamicInputType.MCAD_DynamicInputOnlyPoint
                pPr2.InitUserDraw(MyDrawFloor.Point)

                Dim textPoint As MxDrawPoint = New MxDrawPoint '点击的
                Dim mxpointedtext As New Dictionary(Of MxDrawText, String)
                '是否需要按照多个坡道的边框绘制
                If count = listXSymbleParameter.Count Then
                    ' The user gets this choice only when every selected board is an existing
                    ' ramp. Any new board forces Yes, which merges all boards into one new slope.
                    ' Answering No edits each stored ramp group separately.
                    Msgresult = MsgBox("按照各个坡道的边线绘制？" & Chr(13) & Chr(10) & "请选择", vbYesNo, common.title)
                Else
                    Msgresult = MsgBoxResult.Yes
                End If
                If Msgresult = MsgBoxResult.No Then
                    ' Holds the handles of the temporary group outlines from drawOurLine.
                    ' EraseHandle removes them on cancel and after each group.
                    Dim listhandle As New List(Of String) '现存的辅助线句柄 便于清除

                    ' Each group is handled on its own. The group's outlines and its three stored
                    ' points with their elevations are drawn, and then the loop runs until the
                    ' user has entered three valid points for it.
                    For Each subList As List(Of XSymbleParameter) In clist
                        listhandle = drawOurLine(subList)
                        DrawThreePt(subList)
                        Do
                            '输入有效点
                            m_UiM.GuidanceTool.SetInfo("请输入点" & ThreePointList.Count + 1 & "个标高点")
                            status = pPr2.go
                            ' A cancel here erases this group's markers, the board highlights and
                            ' the group outlines, and closes both forms before leaving the
                            ' command.
                            If status = MCAD_McUiPrStatus.MCAD_UIPR_NORMAL Then
                                '取消
                                For Each sub1TxtPoint As TxtPoint In txtList
                                    sub1TxtPoint.DrawCl.Erase()
                                    sub1TxtPoint.DrawLine1.Erase()
                                    sub1TxtPoint.DrawLine2.Erase()
                                    sub1TxtPoint.DrawText.Erase()

                                Next

                                ErasePl(listXSymbleParameter)
                                pCustomizeThreePointsPreview.Close()
                                InputForm.Close()
                                EraseHandle(listhandle)
                                m_UiM.BarItemManage.SetButtonStyle(TheName, DevExpress.XtraBars.BarButtonStyle.Default)
                                Exit Sub
                            ElseIf status = MCAD_McUiPrStatus.MCAD_UIPR_KEYWORD Then
                                ' A keyword before any label has been picked is skipped, because
                                ' no point exists yet to take the typed value.
                                If mxpointedtext Is Nothing OrElse mxpointedtext.Count = 0 Then
                                    Continue Do
                                End If


                                ' A non-numeric or empty entry is refused. The form text is put
                                ' back to the current label at textPoint, so the stored elevation
                                ' stays as it was.
                                If Not IsNumeric(InputForm.Elevation) Then
                                    MsgBox("请输入数值", MsgBoxStyle.OkOnly, common.title)

                                    For Each Entry As TxtPoint In txtList
                                        If IsSamePoint(Entry.DrawText.Position, textPoint, 0.1) Then
                                            InputForm.TextEdit1.Text = Entry.DrawText.TextString
                                            Exit For
                                        End If
                                    Next

                                    Continue Do
                                ElseIf InputForm.Elevation = Nothing Then
                                    MsgBox("不能为空值", MsgBoxStyle.OkOnly, common.title)

                                    For Each Entry As TxtPoint In txtList
                                        If IsSamePoint(Entry.DrawText.Position, textPoint, 0.1) Then
                                            InputForm.TextEdit1.Text = Entry.DrawText.TextString
                                            Exit For
                                        End If
                                    Next
                                    Continue Do
                                End If

                                Dim extextPoint As MxDrawPoint = New MxDrawPoint '拾取点的临时变量
                                Dim exextString As String = "" '拾取文本的临时变量
                                ' Redraws the label at textPoint with the typed value and records
                                ' the label after it in txtList, wrapping from the last label to
                                ' index 0. Example: with three labels, editing index 2 makes index
                                ' 0 the next label the form moves to.
                                For floorIndex As Integer = 0 To txtList.Count - 1

                                    If IsSamePoint(txtList(floorIndex).DrawText.Position, textPoint, 0.1) Then
                                        txtList(floorIndex).DrawText.Erase()
                                        txtList(floorIndex).DrawText = m_DbM.CptCadObj.ObjectIdToObject(m_DbM.CptCadObj.DrawText(textPoint.x, textPoint.y, InputForm.Elevation, 150, 0, 0, 0))
                                        If floorIndex + 1 = txtList.Count Then '判断时候拾取的是非最后一个文字点

                                            extextPoint = txtList(0).DrawText.Position
                                            exextString = txtList(0).DrawText.TextString
                                        Else
                                            extextPoint = txtList(floorIndex + 1).DrawText.Position
                                            exextString = txtList(floorIndex + 1).DrawText.TextString
                                        End If
                                    End If
                                Next

                                ' Keeps at most one value per location. Any key within 0.1 of
                                ' textPoint is removed before the new value is added, so editing a
                                ' label twice replaces its value instead of adding a fourth point.
                                For Each subpt As KeyValuePair(Of MxDrawPoint, Double) In ThreePointList
                                    If IsSamePoint(subpt.Key, textPoint, 0.1) Then
                                        ThreePointList.Remove(subpt.Key)
                                        Exit For

                                    End If
                                Next
                                ThreePointList.Add(textPoint, InputForm.Elevation)
                                ' With fewer than three values, the form moves to the next label
                                ' and uses its current text as the default. Confirming repeatedly
                                ' therefore steps through the labels in order.
                                If ThreePointList.Count > 2 Then
                                    InputForm.Visible = False
                                Else
                                    textPoint = extextPoint

                                    InputForm.Start(m_DbM.CptCadObj, extextPoint, exextString)

                                End If


                            ElseIf status = MCAD_McUiPrStatus.MCAD_UIPR_POINT Then
                                ' Looks only at this command's labels inside a 200 by 200 window
                                ' around the click. The nearest one becomes the label being
                                ' edited.
                                mxpointedtext = getTextPoint(pPr2.value, txtList, 100)


                                If mxpointedtext Is Nothing OrElse mxpointedtext.Count = 0 Then
                                    Continue Do
                                End If
                                textPoint = mxpointedtext.First().Key.Position
                                Dim addSamepoint As List(Of List(Of MxDrawPoint)) = New List(Of List(Of MxDrawPoint))
                                Dim Symbool As Boolean = False
                                Dim samePt As MxDrawPoint = New MxDrawPoint
                                Dim sameText As String = ""

                                ' The last label within 0.1 of the picked position wins. The form
                                ' then opens on that label's point and text.
                                For Each pt As TxtPoint In txtList
                                    If IsSamePoint(pt.DrawText.Position, textPoint, 0.1) Then
                                        samePt = pt.DrawText.Position
                                        sameText = pt.DrawText.TextString
                                    End If
                                Next

                                InputForm.Start(m_DbM.CptCadObj, samePt, sameText)

                            End If

                            ' Solves the slope once three values exist. The values are sorted by
                            ' elevation, so SortDic(0) is the lowest point and SortDic(2) the
                            ' highest. pythagorean is the plan distance between those two points.
                            ' level is rounded to three decimals because it is later compared with
                            ' the typed values using =.
                            If ThreePointList.Count = 3 Then
                                level = Math.Round(level, 3)
                                Dim SortDic As List(Of KeyValuePair(Of MxDrawPoint, Double)) = ThreePointList.OrderBy(Function(entry) entry.Value).ToList()
                                Dim centerLinePline As MxDrawPolyline = New MxDrawPolyline()
                                Dim InstertPoint As MxDrawPoint = New MxDrawPoint
                                Dim pythagorean As Double = CalcDistance(SortDic(0).Key, SortDic(2).Key, False)
                                ' Three equal elevations give no direction of slope. The value at
                                ' textPoint is removed and the form reopens there with that
                                ' label's old text, so only that point needs to be entered again.
                                If SortDic(0).Value = SortDic(1).Value AndAlso SortDic(0).Value = SortDic(2).Value Then '高程相同
                                    MsgBox("请重新输入三个符合条件的三个点", MsgBoxStyle.OkOnly, common.title)
                                    Dim oldElevation As String = "" '标高冲突点
                                    For Each dicPair As KeyValuePair(Of MxDrawPoint, Double) In ThreePointList
                                        If IsSamePoint(dicPair.Key, textPoint, 0.1) Then
                                            '旧标高
                                            For Each subPt As TxtPoint In txtList
                                                If IsSamePoint(subPt.DrawPt, textPoint, 0.1) Then
                                                    oldElevation = subPt.DrawText.TextString
                                                    Exit For
                                                End If
                                            Next


                                            ThreePointList.Remove(dicPair.Key)

                                            Exit For
                                        End If
                                    Next
                                    InputForm.Start(m_DbM.CptCadObj, textPoint, oldElevation)
                                Else

                                    ' Three points that lie on one line, within 0.001, cannot fix
                                    ' a sloped plane, so that case goes to the rejection branch
                                    ' further down.
                                    If Not IsTwoLineColinear(SortDic(0).Key, SortDic(1).Key, SortDic(1).Key, SortDic(2).Key, 0.001) Then
                                        ' Finds a line of equal elevation first. If two points
                                        ' share a value, the line runs through them. Otherwise it
                                        ' runs from the middle point to the spot that has the
                                        ' middle elevation on the segment from the lowest point to
                                        ' the highest.
                                        If SortDic(0).Value = SortDic(1).Value Then
                                            centerLinePline = PolylineUtil.NewPolyline({SortDic(0).Key, SortDic(1).Key}, False)
                                        ElseIf SortDic(1).Value = SortDic(2).Value Then
                                            centerLinePline = PolylineUtil.NewPolyline({SortDic(1).Key, SortDic(2).Key}, False)
                                        ElseIf SortDic(0).Value = SortDic(2).Value Then
                                            centerLinePline = PolylineUtil.NewPolyline({SortDic(0).Key, SortDic(2).Key}, False)
                                        Else

                                            ' Example: elevations 1.0, 1.5 and 3.0 give a rate of
                                            ' (3.0 - 1.5) / (3.0 - 1.0) = 0.75. The offset passed
                                            ' along the lowest-to-highest line is therefore -0.75
                                            ' times pythagorean.
                                            Dim rate As Double = (SortDic(2).Value - SortDic(1).Value) / (SortDic(2).Value - SortDic(0).Value)
                                            Dim mpoint As MxDrawPoint = GetExtendPoint(SortDic(0).Key, SortDic(2).Key, -pythagorean * rate)
                                            centerLinePline = PolylineUtil.NewPolyline({SortDic(1).Key, mpoint}, False)
                                        End If


                                        ' The equal-elevation line is then shifted, keeping its
                                        ' direction, until it passes through the point at the
                                        ' reference level, so it becomes the axis where the slope
                                        ' meets level. When one picked point already sits exactly
                                        ' at level, that point is the anchor, and the other two
                                        ' points go into dic.
                                        If ThreePointList.Values.Contains(level) Then
                                            Dim dic As New Dictionary(Of MxDrawPoint, Double) '取得已知标高点的其他两点(标高相同)
                                            For Each entriy As KeyValuePair(Of MxDrawPoint, Double) In SortDic
                                                If entriy.Value = level Then
                                                    InstertPoint = entriy.Key
                                                Else
                                                    dic.Add(entriy.Key, entriy.Value)
                                                End If

                                            Next
                                            centerLinePline = PolylineUtil.OfferSet(centerLinePline, InstertPoint, GeometryMath.GetPointToLineDistance(InstertPoint, centerLinePline.GetStartPoint, centerLinePline.GetEndPoint, True))
                                            ' The slope value is the height difference times 1000
                                            ' divided by the plan distance from a point to the
                                            ' shifted axis. Example: a point 1.2 above level that
                                            ' lies 2400 from the axis gives 1.2 * 1000 / 2400 =
                                            ' 0.5.
                                            radian = (Math.Abs(dic.First.Value - level) * 1000) / (GeometryMath.GetPointToLineDistance(dic.First.Key, centerLinePline.GetStartPoint(), centerLinePline.GetEndPoint(), True))
                                            '获取判定方向
                                            If dic.First.Value > level Then
                                                ' Both branches make PositiveAngle point from the
                                                ' higher side to the lower side. It runs from a
                                                ' point above level to its foot on the axis, or from
                                                ' the foot to a point below level.
                                                PositiveAngle = GetLineAngle(dic.First.Key, GetPedalPoint(dic.First.Key, centerLinePline.GetStartPoint, centerLinePline.GetEndPoint))

                                            Else
                                                PositiveAngle = GetLineAngle(GetPedalPoint(dic.First.Key, centerLinePline.GetStartPoint, centerLinePline.GetEndPoint), dic.First.Key)
                                            End If
                                        ElseIf ThreePointList.Values.Max < level Then
                                            ' Here all three points lie below level, so a positive
                                            ' offset is used along the lowest-to-highest line to
                                            ' reach the level elevation. Example: elevations 0,
                                            ' 0.5 and 1.0 with level 1.5 give a rate of (1.5 -
                                            ' 1.0) / (1.0 - 0) = 0.5.
                                            Dim rate As Double = (level - SortDic(2).Value) / (SortDic(2).Value - SortDic(0).Value)
                                            InstertPoint = GetExtendPoint(SortDic(0).Key, SortDic(2).Key, pythagorean * rate)
                                            centerLinePline = PolylineUtil.OfferSet(centerLinePline, InstertPoint, GeometryMath.GetPointToLineDistance(InstertPoint, centerLinePline.GetStartPoint, centerLinePline.GetEndPoint, True))
                                            radian = ((level - SortDic(0).Value) * 1000) / (GeometryMath.GetPointToLineDistance(SortDic(0).Key, centerLinePline.GetStartPoint(), centerLinePline.GetEndPoint(), True))
                                            PositiveAngle = GetLineAngle(GetPedalPoint(SortDic(0).Key, centerLinePline.GetStartPoint, centerLinePline.GetEndPoint), SortDic(0).Key)


                                            ' Kept positive. saveInf decides the sign for each
                                            ' board by comparing that board's direction with
                                            ' PositiveAngle.
                                            radian = Math.Abs(radian)
                                        ElseIf ThreePointList.Values.Min > level Then
                                            '按照高程 点 角度 的方式求解坡度
                                            Dim rate As Double = (SortDic(0).Value - level) / (SortDic(2).Value - SortDic(0).Value)
                                            ' Here all three points lie above level, so the line
                                            ' runs from the highest point toward the lowest, and
                                            ' the slope is measured from the highest point.
                                            ' Example: elevations 2.0, 2.5 and 3.0 with level 1.0
                                            ' give a rate of (2.0 - 1.0) / (3.0 - 2.0) = 1.0.
                                            InstertPoint = GetExtendPoint(SortDic(2).Key, SortDic(0).Key, pythagorean * rate)
                                            centerLinePline = PolylineUtil.OfferSet(centerLinePline, InstertPoint, GeometryMath.GetPointToLineDistance(InstertPoint, centerLinePline.GetStartPoint, centerLinePline.GetEndPoint, True))
                                            radian = ((SortDic(2).Value - level) * 1000) / (GeometryMath.GetPointToLineDistance(SortDic(2).Key, centerLinePline.GetStartPoint(), centerLinePline.GetEndPoint(), True))
                                            PositiveAngle = GetLineAngle(SortDic(2).Key, GetPedalPoint(SortDic(2).Key, centerLinePline.GetStartPoint, centerLinePline.GetEndPoint))


                                        Else
                                            ' Here level falls between the lowest and highest
                                            ' values. rate is the share of the span that lies
                                            ' below the highest value. Example: elevations 0, 1
                                            ' and 4 with level 3 give a rate of (4 - 3) / (4 - 0)
                                            ' = 0.25.
                                            Dim rate As Double = (SortDic(2).Value - level) / (SortDic(2).Value - SortDic(0).Value)
                                            InstertPoint = GetExtendPoint(SortDic(0).Key, SortDic(2).Key, -pythagorean * rate)
                                            centerLinePline = PolylineUtil.OfferSet(centerLinePline, InstertPoint, GeometryMath.GetPointToLineDistance(InstertPoint, centerLinePline.GetStartPoint, centerLinePline.GetEndPoint, True))
                                            radian = ((SortDic(2).Value - level) * 1000) / (GeometryMath.GetPointToLineDistance(SortDic(2).Key, centerLinePline.GetStartPoint(), centerLinePline.GetEndPoint(), True))
                                            PositiveAngle = GetLineAngle(SortDic(2).Key, GetPedalPoint(SortDic(2).Key, centerLinePline.GetStartPoint, centerLinePline.GetEndPoint))

                                        End If


                                        ' TiltAxis now holds the line at the reference level.
                                        ' Together with radian and PositiveAngle, it is what
                                        ' saveInf reads for each board of the group.
                                        TiltAxis.StartPoint = centerLinePline.GetStartPoint() '绘制出轴线
                                        TiltAxis.EndPoint = centerLinePline.GetEndPoint()
                                        InputForm.Visible = False
                                        Exit Do
                                    Else

                                        ' The collinear case gets the same treatment as three
                                        ' equal values. The value at textPoint is dropped and
                                        ' re-entered from the form.
                                        MsgBox("请重新输入三个符合条件的三个点", MsgBoxStyle.OkOnly, common.title)
                                        Dim oldElevation As String = "" '标高冲突点
                                        For Each dicPair As KeyValuePair(Of MxDrawPoint, Double) In ThreePointList
                                            If IsSamePoint(dicPair.Key, textPoint, 0.1) Then
                                                '旧标高
                                                For Each subPt As TxtPoint In txtList
                                                    If IsSamePoint(subPt.DrawPt, textPoint, 0.1) Then
                                                        oldElevation = subPt.DrawText.TextString
                                                        Exit For
                                                    End If
                                                Next


                                                ThreePointList.Remove(dicPair.Key)

                                                Exit For
                                            End If
                                        Next
                                        InputForm.Start(m_DbM.CptCadObj, textPoint, oldElevation)

                                    End If

                                End If
                            Else

                            End If
                        Loop
                        ' Every board in the group gets the same axis, slope and three points. The
                        ' markers, the point dictionary and the group outlines are then cleared,
                        ' and radian goes back to 1, so the next group starts from empty state.
                        For Each Board As XSymbleParameter In subList
                            saveInf(Board)
                        Next

                        '擦除辅助信息

                        For Each Entry As TxtPoint In txtList
                            Entry.DrawCl.Erase()
                            Entry.DrawLine1.Erase()
                            Entry.DrawLine2.Erase()
                            Entry.DrawText.Erase()

                        Next
                        txtList.Clear()
                        ThreePointList.Clear()
                        EraseHandle(listhandle)
                        listhandle.Clear()

                        radian = 1
                        nextPt = Nothing
                    Next
                    ' Runs after all groups are done. The form is hidden and the board highlights
                    ' are removed, and the loop then returns to board selection.
                    InputForm.Visible = False
                    ErasePl(listXSymbleParameter)
                    listXSymbleParameter.Clear()
                Else '绘制一个整的坡
                    ' Single-slope mode. Each point is clicked freely, its value is typed into the
                    ' form, and the loop ends once three valid points are solved.
                    Do
                        '输入有效点
                        m_UiM.GuidanceTool.SetInfo("请输入坡的第" & ThreePointList.Count + 1 & "个标高点")
                        status = pPr2.go
                        ' A cancel here erases every marker and highlight and closes both forms.
                        ' Unlike the group mode, there are no group outlines to erase.
                        If status = MCAD_McUiPrStatus.MCAD_UIPR_NORMAL Then
                            '取消

                            For Each sub1TxtPoint As TxtPoint In txtList
                                sub1TxtPoint.DrawCl.Erase()
                                sub1TxtPoint.DrawLine1.Erase()
                                sub1TxtPoint.DrawLine2.Erase()
                                sub1TxtPoint.DrawText.Erase()

                            Next

                            ErasePl(listXSymbleParameter)
                            pCustomizeThreePointsPreview.Close()
                            InputForm.Close()
                            m_UiM.BarItemManage.SetButtonStyle(TheName, DevExpress.XtraBars.BarButtonStyle.Default)
                            Exit Sub
                        ElseIf status = MCAD_McUiPrStatus.MCAD_UIPR_KEYWORD Then
                            ' The keyword counts only while the form is open from a point click.
                            ' Otherwise no point is waiting for a value.
                            If Not InputForm.Visible Then
                                Continue Do
                            End If
                            ' A bad entry resets the form text to the reference level, so the next
                            ' attempt starts from a number.
                            If Not IsNumeric(InputForm.Elevation) Then
                                MsgBox("请输入数值", MsgBoxStyle.OkOnly, common.title)
                                InputForm.TextEdit1.Text = level  '避免输入下一个坐标的时候为空
                                Continue Do

                            ElseIf InputForm.Elevation = Nothing Then
                                MsgBox("不能为空值", MsgBoxStyle.OkOnly, common.title)
                                InputForm.TextEdit1.Text = level
                                Continue Do
                            End If


                            ' Rounded to three decimals, so 1.23456 becomes 1.235. This lets it be
                            ' compared with the rounded level using =.
                            Dim valuelev As Double = InputForm.Elevation
                            valuelev = Math.Round(valuelev, 3)

                            ' If textPoint already has a value, both its dictionary entry and its
                            ' whole marker are removed before the new value is stored.
                            For Each dicPair As KeyValuePair(Of MxDrawPoint, Double) In ThreePointList
                                If IsSamePoint(dicPair.Key, textPoint, 0.1) Then
                                    '对应高程点

                                    For Each subPt As TxtPoint In txtList
                                        If IsSamePoint(subPt.DrawPt, textPoint, 0.1) Then


                                            subPt.DrawCl.Erase()
                                            subPt.DrawLine1.Erase()
                                            subPt.DrawLine2.Erase()
                                            subPt.DrawText.Erase()
                                            txtList.Remove(subPt)
                                            Exit For
                                        End If
                                    Next
                                    ThreePointList.Remove(dicPair.Key)

                                    Exit For
                                End If
                            Next

                            ' Attaches the elevation text to the marker left by the click. The
                            ' high draw order keeps the text above the board drawing.
                            For Each subPt As TxtPoint In txtList
                                If IsSamePoint(subPt.DrawPt, textPoint, 0.1) Then

                                    subPt.DrawText = m_DbM.CptCadObj.ObjectIdToObject(m_DbM.CptCadObj.DrawText(textPoint.x, textPoint.y, valuelev, 150, 0, 0, 0))
                                    m_DbM.CptCadObj.SetEntityDrawOrder(subPt.DrawText.ObjectID, 5000000)
                                    Exit For
                                End If
                            Next

                            ' The dictionary key is the point that the form was started with, and
                            ' the value is the rounded elevation.
                            ThreePointList.Add(InputForm.mPt, valuelev)

                            ' The form is hidden either way. With fewer than three values, the
                            ' loop goes back for another click.
                            If ThreePointList.Count > 2 Then
                                InputForm.Visible = False
                            Else
                                InputForm.Visible = False
                                Continue Do

                            End If
                        ElseIf status = MCAD_McUiPrStatus.MCAD_UIPR_POINT Then


                            ' A marker whose text has no Database never had a value confirmed. Its
                            ' circle and lines are erased before the next click. Only the first
                            ' such marker is removed, which is enough because each click leaves at
                            ' most one.
                            For Each item As TxtPoint In txtList
                                If item.DrawText.Database Is Nothing Then
                                    item.DrawCl.Erase()
                                    item.DrawLine1.Erase()
                                    item.DrawLine2.Erase()
                                    txtList.Remove(item)
                                    Exit For
                                End If
                            Next
                            textPoint = pPr2.value()
                            ' The form opens at the click with the reference level as the default
                            ' value.
                            InputForm.Start(m_DbM.CptCadObj, textPoint, level)

                            ' The marker is made of two diagonals of a 200 by 200 square centred
                            ' on the click, plus a circle of radius 141.4 (100 * 1.414), which
                            ' passes close to the square's corners.
                            Dim radius As Double = 100

                            Dim clickp1 As New MxDrawPoint
                            Dim clickp2 As New MxDrawPoint
                            Dim clickp3 As New MxDrawPoint
                            Dim clickp4 As New MxDrawPoint
                            clickp1.x = textPoint.x - radius
                            clickp1.y = textPoint.y + radius
                            clickp2.x = textPoint.x + radius
                            clickp2.y = textPoint.y - radius
                            clickp3.x = textPoint.x + radius
                            clickp3.y = textPoint.y + radius
                            clickp4.x = textPoint.x - radius
                            clickp4.y = textPoint.y - radius

                            Dim circle As MxDrawCircle = m_DbM.CptCadObj.ObjectIdToObject(m_DbM.CptCadObj.DrawCircle(textPoint.x, textPoint.y, radius * 1.414))
                            Dim line As MxDrawLine = m_DbM.CptCadObj.ObjectIdToObject(m_DbM.CptCadObj.DrawLine(clickp1.x, clickp1.y, clickp2.x, clickp2.y))
                            Dim line2 As MxDrawLine = m_DbM.CptCadObj.ObjectIdToObject(m_DbM.CptCadObj.DrawLine(clickp3.x, clickp3.y, clickp4.x, clickp4.y))

                            Dim mxcolor As New MxDrawMcCmColor
                            mxcolor.SetRGB(255, 0, 0)


                            circle.TrueColor = mxcolor
                            line.TrueColor = mxcolor
                            line2.TrueColor = mxcolor

                            circle.Lineweight = MCAD_LWEIGHT.MCAD_LWEIGHT_0_15MM
                            line.Lineweight = MCAD_LWEIGHT.MCAD_LWEIGHT_0_15MM
                            line2.Lineweight = MCAD_LWEIGHT.MCAD_LWEIGHT_0_15MM

                            m_DbM.CptCadObj.SetEntityDrawOrder(circle.ObjectID, 5000000)
                            m_DbM.CptCadObj.SetEntityDrawOrder(line.ObjectID, 5000000)
                            m_DbM.CptCadObj.SetEntityDrawOrder(line2.ObjectID, 5000000)

                            ' Added without a value. A confirmed keyword later gives it DrawText,
                            ' and until then it counts as unconfirmed (see the check above).
                            Dim systemText As New TxtPoint
                            systemText.DrawPt = textPoint
                            systemText.DrawCl = circle
                            systemText.DrawLine1 = line
                            systemText.DrawLine2 = line2
                            txtList.Add(systemText)
                        End If
                        If ThreePointList.Count = 3 Then

                            level = Math.Round(level, 3)
                            Dim SortDic As List(Of KeyValuePair(Of MxDrawPoint, Double)) = ThreePointList.OrderBy(Function(entry) entry.Value).ToList()
                            Dim centerLinePline As MxDrawPolyline = New MxDrawPolyline()
                            Dim InstertPoint As MxDrawPoint = New MxDrawPoint
                            Dim pythagorean As Double = CalcDistance(SortDic(0).Key, SortDic(2).Key, False)
                            ' In this mode a rejected point loses both its marker and its value,
                            ' so the user must click it again rather than retype it.
                            If SortDic(0).Value = SortDic(1).Value AndAlso SortDic(0).Value = SortDic(2).Value Then '水平
                                MsgBox("请重新输入三个符合条件的三个点", MsgBoxStyle.OkOnly, common.title)
                                For Each dicPair As KeyValuePair(Of MxDrawPoint, Double) In ThreePointList
                                    If IsSamePoint(dicPair.Key, textPoint, 0.1) Then
                                        '旧标高
                                        For Each subPt As TxtPoint In txtList
                                            If IsSamePoint(subPt.DrawPt, textPoint, 0.1) Then

                                                subPt.DrawCl.Erase()
                                                subPt.DrawLine1.Erase()
                                                subPt.DrawLine2.Erase()
                                                subPt.DrawText.Erase()
                                                txtList.Remove(subPt)
                                                Exit For
                                            End If
                                        Next
                                        ThreePointList.Remove(dicPair.Key)
                                        Exit For
                                    End If
                                Next
                            Else
                                ' Same construction of the level line and the slope as in the
                                ' group mode, followed by the same four reference-level cases.
                                If Not IsTwoLineColinear(SortDic(0).Key, SortDic(1).Key, SortDic(1).Key, SortDic(2).Key, 0.001) Then
                                    If SortDic(0).Value = SortDic(1).Value Then
                                        centerLinePline = PolylineUtil.NewPolyline({SortDic(0).Key, SortDic(1).Key}, False)
                                    ElseIf SortDic(1).Value = SortDic(2).Value Then
                                        centerLinePline = PolylineUtil.NewPolyline({SortDic(1).Key, SortDic(2).Key}, False)
                                    ElseIf SortDic(0).Value = SortDic(2).Value Then
                                        centerLinePline = PolylineUtil.NewPolyline({SortDic(0).Key, SortDic(2).Key}, False)

                                    Else

                                        Dim rate As Double = (SortDic(2).Value - SortDic(1).Value) / (SortDic(2).Value - SortDic(0).Value)
                                        Dim mpoint As MxDrawPoint = GetExtendPoint(SortDic(0).Key, SortDic(2).Key, -pythagorean * rate)
                                        centerLinePline = PolylineUtil.NewPolyline({SortDic(1).Key, mpoint}, False)

                                    End If

                                    If ThreePointList.Values.Contains(level) Then
                                        Dim dic As New Dictionary(Of MxDrawPoint, Double) '取得已知标高点的其他两点(标高相同)
                                        For Each entriy As KeyValuePair(Of MxDrawPoint, Double) In SortDic
                                            If entriy.Value = level Then
                                                InstertPoint = entriy.Key
                                            Else
                                                dic.Add(entriy.Key, entriy.Value)
                                            End If

                                        Next
                                        centerLinePline = PolylineUtil.OfferSet(centerLinePline, InstertPoint, GeometryMath.GetPointToLineDistance(InstertPoint, centerLinePline.GetStartPoint, centerLinePline.GetEndPoint, True))
                                        radian = (Math.Abs(dic.First.Value - level) * 1000) / (GeometryMath.GetPointToLineDistance(dic.First.Key, centerLinePline.GetStartPoint(), centerLinePline.GetEndPoint(), True))
                                        '获取判定方向
                                        If dic.First.Value > level Then
                                            PositiveAngle = GetLineAngle(dic.First.Key, GetPedalPoint(dic.First.Key, centerLinePline.GetStartPoint, centerLinePline.GetEndPoint))

                                        Else
                                            PositiveAngle = GetLineAngle(GetPedalPoint(dic.First.Key, centerLinePline.GetStartPoint, centerLinePline.GetEndPoint), dic.First.Key)

                                        End If
                                    ElseIf ThreePointList.Values.Max < level Then
                                        Dim rate As Double = (level - SortDic(2).Value) / (SortDic(2).Value - SortDic(0).Value)
                                        InstertPoint = GetExtendPoint(SortDic(0).Key, SortDic(2).Key, pythagorean * rate)
                                        centerLinePline = PolylineUtil.OfferSet(centerLinePline, InstertPoint, GeometryMath.GetPointToLineDistance(InstertPoint, centerLinePline.GetStartPoint, centerLinePline.GetEndPoint, True))
                                        radian = ((level - SortDic(0).Value) * 1000) / (GeometryMath.GetPointToLineDistance(SortDic(0).Key, centerLinePline.GetStartPoint(), centerLinePline.GetEndPoint(), True))
                                        PositiveAngle = GetLineAngle(GetPedalPoint(SortDic(0).Key, centerLinePline.GetStartPoint, centerLinePline.GetEndPoint), SortDic(0).Key)
                                        radian = Math.Abs(radian)
                                    ElseIf ThreePointList.Values.Min > level Then
                                        '按照高程 点 角度 的方式求解坡度
                                        Dim rate As Double = (SortDic(0).Value - level) / (SortDic(2).Value - SortDic(0).Value)
                                        InstertPoint = GetExtendPoint(SortDic(2).Key, SortDic(0).Key, pythagorean * rate)
                                        centerLinePline = PolylineUtil.OfferSet(centerLinePline, InstertPoint, GeometryMath.GetPointToLineDistance(InstertPoint, centerLinePline.GetStartPoint, centerLinePline.GetEndPoint, True))
                                        radian = ((SortDic(2).Value - level) * 1000) / (GeometryMath.GetPointToLineDistance(SortDic(2).Key, centerLinePline.GetStartPoint(), centerLinePline.GetEndPoint(), True))
                                        PositiveAngle = GetLineAngle(SortDic(2).Key, GetPedalPoint(SortDic(2).Key, centerLinePline.GetStartPoint, centerLinePline.GetEndPoint))
                                    Else
                                        Dim rate As Double = (SortDic(2).Value - level) / (SortDic(2).Value - SortDic(0).Value)
                                        InstertPoint = GetExtendPoint(SortDic(0).Key, SortDic(2).Key, -pythagorean * rate)
                                        centerLinePline = PolylineUtil.OfferSet(centerLinePline, InstertPoint, GeometryMath.GetPointToLineDistance(InstertPoint, centerLinePline.GetStartPoint, centerLinePline.GetEndPoint, True))
                                        radian = ((SortDic(2).Value - level) * 1000) / (GeometryMath.GetPointToLineDistance(SortDic(2).Key, centerLinePline.GetStartPoint(), centerLinePline.GetEndPoint(), True))
                                        PositiveAngle = GetLineAngle(SortDic(2).Key, GetPedalPoint(SortDic(2).Key, centerLinePline.GetStartPoint, centerLinePline.GetEndPoint))

                                    End If

                                    TiltAxis.StartPoint = centerLinePline.GetStartPoint() '绘制出轴线
                                    TiltAxis.EndPoint = centerLinePline.GetEndPoint()
                                    InputForm.Visible = False
                                    Exit Do
                                Else
                                    ' Three collinear points are refused. The marker and value at
                                    ' the last point are removed so that point can be placed
                                    ' again.
                                    MsgBox("请重新输入三个符合条件的三个点", MsgBoxStyle.OkOnly, common.title)
                                    For Each dicPair As KeyValuePair(Of MxDrawPoint, Double) In ThreePointList
                                        If IsSamePoint(dicPair.Key, textPoint, 0.1) Then
                                            '旧标高
                                            For Each subPt As TxtPoint In txtList
                                                If IsSamePoint(subPt.DrawPt, textPoint, 0.1) Then

                                                    subPt.DrawCl.Erase()
                                                    subPt.DrawLine1.Erase()
                                                    subPt.DrawLine2.Erase()
                                                    subPt.DrawText.Erase()
                                                    txtList.Remove(subPt)
                                                    Exit For
                                                End If
                                            Next
                                            ThreePointList.Remove(dicPair.Key)
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        Else

                        End If
                    Loop

                    ' All collected boards form one slope here, so they all share the same axis,
                    ' slope value and three points.
                    For Each Board As XSymbleParameter In listXSymbleParameter
                        saveInf(Board)
                    Next
                    For Each Entry As TxtPoint In txtList
                        Entry.DrawCl.Erase()
                        Entry.DrawLine1.Erase()
                        Entry.DrawLine2.Erase()
                        Entry.DrawText.Erase()
                    Next
                    txtList.Clear()
                    ErasePl(listXSymbleParameter)
                    listXSymbleParameter.Clear()
                    ThreePointList.Clear()
                    ' Resets the slope value for the next pass, after the markers, the point
                    ' dictionary and the highlights have been cleared.
                    radian = 1

                End If
            End If
        ElseIf status = MCAD_McUiPrStatus.MCAD_UIPR_POINT Then
            ' A click while selecting boards searches a square around the click, of size 1000 for
            ' base plates and 2000 otherwise.
            Dim clickPoint As MxDrawPoint = pPr.value()
            Dim box As New BelneVia.Box.CxBox(clickPoint, 1000)
            ' Any active type other than base plate switches BoardType to the board type. The
            ' switch then holds for every later click in this run.
            If BoardType <> my.UnitAPI.BasePlate.BasePlateType Then

                BoardType = my.UnitAPI.Board.BoardType

                box = New BelneVia.Box.CxBox(clickPoint, 2000)

            End If
            '选择斜坡板或者基础板
            Dim listInstance As List(Of XDbInstance.XInstance) = m_DbM.MxDraw.GetXInstaceByBox(BoardType, m_UiM.ActivityFloor, box, RaldaZa.MxBase.MxFilterStyle.BelongSpaceAndOverSpace)
            If listInstance IsNot Nothing AndAlso listInstance.Count > 0 Then
                For index As Integer = 0 To listInstance.Count - 1
                    Dim pPly As MxDrawPolyline = listInstance(index).GetGeometry()

                    ' The board is taken only when the click lies inside its outline, with a
                    ' tolerance of 1.
                    If PolylineUtil.IsPointInPolygon2(clickPoint, pPly, 1) Then
                        Dim pXInstanceBase As XDbInstance.XInstance = listInstance(index)
                        If pXInstanceBase Is Nothing Then
                            Exit For
                        End If
                        Dim CptType As String = pXInstanceBase.ComponentType


                        If CptType = my.UnitAPI.Board.BoardType OrElse CptType = my.UnitAPI.BasePlate.BasePlateType Then
                            ' A board that is already in the list is ignored, and the prompt
                            ' starts over without adding it twice.
                            For Each subItem As XSymbleParameter In listXSymbleParameter
                                If subItem IsNot Nothing AndAlso pXInstanceBase.GetEntity().handle = subItem.pEntityHandle Then
                                    GoTo TopOfSelectSymble
                                End If
                            Next

                            Dim m_XsymbleParameter As XSymbleParameter = GetXSymbleParameter(pXInstanceBase.GetEntity())
                            If m_XsymbleParameter IsNot Nothing Then
                                listXSymbleParameter.Add(m_XsymbleParameter)
                            End If
                        Else
                            ' Shown when the instance found under the click is neither a board nor
                            ' a base plate.
                            MsgBox("拾取的不是一个板", MsgBoxStyle.OkOnly, common.title)
                        End If
                    End If
                Next

            End If

        End If

        ' The selection prompt runs again after every pass that does not cancel.
        GoTo TopOfSelectSymble

    End Sub
    ' 对整个坡道下的三点进行绘制且标高
    Private Sub DrawThreePt(ByVal p1 As List(Of XSymbleParameter))

        ' Only the first board is read. ContrastRamp groups boards whose three stored points
        ' match, so the first board's points and levels stand for the whole group.
        If p1.First.pXSymble.ComponentType = my.UnitAPI.Board.BoardType Then
            Dim board As XDbInstance.XInstanceRaftFoundationBoard = p1.First.pBoard


            DrawPt(board.PtFirst, board.LevelFirst)
            DrawPt(board.PtSecond, board.LevelSecond)
            DrawPt(board.PtThird, board.LevelThird)
        Else
            Dim board As XDbInstance.XInstanceBoard = p1.First.pBoard


            DrawPt(board.PtFirst, board.LevelFirst)
            DrawPt(board.PtSecond, board.LevelSecond)
            DrawPt(board.PtThird, board.LevelThird)
        End If
    End Sub
    ''' <summary>
    ''' Draws a red marker with the same shape as the click marker in the single-slope mode, plus a
    ''' text showing the level. It then adds the marker to txtList, so getTextPoint and the erase
    ''' loops find it.
    ''' </summary>
    Private Sub DrawPt(ByVal inputpt As MxDrawPoint, ByVal level As Double)
        Dim radius As Double = 100

        Dim clickp1 As New MxDrawPoint
        Dim clickp2 As New MxDrawPoint
        Dim clickp3 As New MxDrawPoint
        Dim clickp4 As New MxDrawPoint
        clickp1.x = inputpt.x - radius
        clickp1.y = inputpt.y + radius
        clickp2.x = inputpt.x + radius
        clickp2.y = inputpt.y - radius
        clickp3.x = inputpt.x + radius
        clickp3.y = inputpt.y + radius
        clickp4.x = inputpt.x - radius
        clickp4.y = inputpt.y - radius

        Dim circle As MxDrawCircle = m_DbM.CptCadObj.ObjectIdToObject(m_DbM.CptCadObj.DrawCircle(inputpt.x, inputpt.y, radius * 1.414))
        Dim line As MxDrawLine = m_DbM.CptCadObj.ObjectIdToObject(m_DbM.CptCadObj.DrawLine(clickp1.x, clickp1.y, clickp2.x, clickp2.y))
        Dim line2 As MxDrawLine = m_DbM.CptCadObj.ObjectIdToObject(m_DbM.CptCadObj.DrawLine(clickp3.x, clickp3.y, clickp4.x, clickp4.y))

        Dim mxcolor As New MxDrawMcCmColor
        mxcolor.SetRGB(255, 0, 0)


        circle.TrueColor = mxcolor
        line.TrueColor = mxcolor
        line2.TrueColor = mxcolor

        circle.Lineweight = MCAD_LWEIGHT.MCAD_LWEIGHT_0_15MM
        line.Lineweight = MCAD_LWEIGHT.MCAD_LWEIGHT_0_15MM
        line2.Lineweight = MCAD_LWEIGHT.MCAD_LWEIGHT_0_15MM

        m_DbM.CptCadObj.SetEntityDrawOrder(circle.ObjectID, 5000000)
        m_DbM.CptCadObj.SetEntityDrawOrder(line.ObjectID, 5000000)
        m_DbM.CptCadObj.SetEntityDrawOrder(line2.ObjectID, 5000000)

        Dim systemText As New TxtPoint
        systemText.DrawPt = inputpt
        systemText.DrawCl = circle
        systemText.DrawLine1 = line
        systemText.DrawLine2 = line2
        systemText.DrawText = m_DbM.CptCadObj.ObjectIdToObject(m_DbM.CptCadObj.DrawText(inputpt.x, inputpt.y, CStr(level), 150, 0, 0, 0))
        txtList.Add(systemText)
    End Sub
    '绘制某个坡道的辅助线
    Private Function drawOurLine(ByVal p1 As List(Of XSymbleParameter)) As List(Of String)
        ' Draws a closed copy of each board's outline at a 0.50 mm line weight. It returns their
        ' handles so EraseHandle can remove them once the group is done.
        Dim listHandle As List(Of String) = New List(Of String)
        For Each Entry As XSymbleParameter In p1
            Dim mxPolyline As MxDrawPolyline
            mxPolyline = Entry.pBoard.GetGeometry()
            mxPolyline.IsClosedStatus = True
            mxPolyline = m_DbM.CptCadObj.ObjectIdToObject(m_DbM.CptCadObj.DrawEntity(mxPolyline))
            mxPolyline.TrueColor = m_DbM.MxDraw.GetColorByComponentType(255, 255, 0)
            mxPolyline.Lineweight = MCAD_LWEIGHT.MCAD_LWEIGHT_0_50MM
            listHandle.Add(mxPolyline.handle)
        Next
        Return listHandle
    End Function
    ''' <summary>
    ''' Erases the outline behind each handle in the list, skipping entries that are Nothing.
    ''' </summary>
    Private Sub EraseHandle(ByVal listHandle As List(Of String))
        For Each hd As String In listHandle
            If hd IsNot Nothing Then
                Dim mxpline As MxDrawPolyline = m_DbM.CptCadObj.HandleToObject(hd)
                mxpline.Erase()
            End If
        Next
    End Sub


    ''' <summary>
    ''' 提取某个点附近区域所有的标高点
    ''' </summary>
    ''' <param name="pPoint">某点</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getTextPoint(ByVal pPoint As MxDrawPoint, ByVal txtList As List(Of TxtPoint), Optional ByVal range As Integer = 20) As Dictionary(Of MxDrawText, String)
        ' Builds a square of side 2 * range around pPoint. The callers here pass 100, which gives
        ' a 200 by 200 square.
        Dim minPt As New MxDrawPoint  '创建的界址
        Dim maxpt As New MxDrawPoint
        minPt.x = pPoint.x - range
        minPt.y = pPoint.y - range
        maxpt.x = pPoint.x + range
        maxpt.y = pPoint.y + range


        '获取边界以外的多段线
        Dim pSelectionSet As New MxDrawSelectionSet()
        ' Window selection takes the entities that lie inside the square. Among them, only texts
        ' that belong to a txtList marker are kept, matched by handle.
        pSelectionSet.Select(MCAD_McSelect.MCAD_Window, minPt, maxpt, Nothing)
        Dim dic As New Dictionary(Of MxDrawText, String)
        For i As Integer = 0 To pSelectionSet.Count - 1

            If TypeOf pSelectionSet.Item(i) Is MxDrawText Then
                For Each subTxtPt As TxtPoint In txtList
                    If pSelectionSet.Item(i).handle = subTxtPt.DrawText.handle Then
                        dic.Add(subTxtPt.DrawText, subTxtPt.DrawText.TextString)
                    End If
                Next


            End If
        Next

        ' Returns Nothing when no marker text is found. With several matches, only the one whose
        ' alignment point is nearest to pPoint is returned, so the caller always gets at most one
        ' entry.
        If dic.Count = 0 Then
            Return Nothing
        ElseIf dic.Count > 1 Then
            Dim withoutLineDistance As Double = Double.MaxValue
            Dim resultDic As New Dictionary(Of MxDrawText, String)
            For Each Entry In dic
                Dim distence As Double = GeometryMath.CalcDistance(Entry.Key.AlignmentPoint, pPoint, False)
                If distence < withoutLineDistance Then
                    withoutLineDistance = distence
                    resultDic.Clear()
                    resultDic.Add(Entry.Key, Entry.Value)
                End If
            Next
            Return resultDic
        Else
            Return dic
        End If

    End Function
    '判断是不是已有坡道
    Private Sub ContrastRamp(ByVal CusRampList As List(Of List(Of XSymbleParameter)), ByVal pXSymbleParameter As XSymbleParameter)

        ' Puts the board into the first group that has a member with the same three stored points,
        ' each within 0.01. If no group matches, it starts a new group. The casts follow each
        ' board's component type, the same way as in CommandRunning.
        For Each subCustomRamp As List(Of XSymbleParameter) In CusRampList
            For Each subXSymbleParameter As XSymbleParameter In subCustomRamp
                '同类型进行计算
                If pXSymbleParameter.pXSymble.ComponentType = my.UnitAPI.Board.BoardType Then
                    Dim pFirstBoard As XDbInstance.XInstanceRaftFoundationBoard = pXSymbleParameter.pBoard
                    If subXSymbleParameter.pXSymble.ComponentType = my.UnitAPI.Board.BoardType Then
                        Dim pOtherBoard As XDbInstance.XInstanceRaftFoundationBoard = subXSymbleParameter.pBoard
                        If IsSamePoint(pFirstBoard.PtFirst, pOtherBoard.PtFirst, 0.01) AndAlso IsSamePoint(pFirstBoard.PtSecond, pOtherBoard.PtSecond, 0.01) AndAlso IsSamePoint(pFirstBoard.PtThird, pOtherBoard.PtThird, 0.01) Then
                            subCustomRamp.Add(pXSymbleParameter)
                            Exit Sub
                        End If
                    Else
                        Dim pOtherBoard As XDbInstance.XInstanceBoard = subXSymbleParameter.pBoard
                        If IsSamePoint(pFirstBoard.PtFirst, pOtherBoard.PtFirst, 0.01) AndAlso IsSamePoint(pFirstBoard.PtSecond, pOtherBoard.PtSecond, 0.01) AndAlso IsSamePoint(pFirstBoard.PtThird, pOtherBoard.PtThird, 0.01) Then
                            subCustomRamp.Add(pXSymbleParameter)
                            Exit Sub
                        End If
                    End If
                Else
                    Dim pFirstBoard As XDbInstance.XInstanceBoard = pXSymbleParameter.pBoard
                    If subXSymbleParameter.pXSymble.ComponentType = my.UnitAPI.Board.BoardType Then
                        Dim pOtherBoard As XDbInstance.XInstanceRaftFoundationBoard = subXSymbleParameter.pBoard
                        If IsSamePoint(pFirstBoard.PtFirst, pOtherBoard.PtFirst, 0.01) AndAlso IsSamePoint(pFirstBoard.PtSecond, pOtherBoard.PtSecond, 0.01) AndAlso IsSamePoint(pFirstBoard.PtThird, pOtherBoard.PtThird, 0.01) Then
                            subCustomRamp.Add(pXSymbleParameter)
                            Exit Sub
                        End If
                    Else
                        Dim pOtherBoard As XDbInstance.XInstanceBoard = subXSymbleParameter.pBoard
                        If IsSamePoint(pFirstBoard.PtFirst, pOtherBoard.PtFirst, 0.01) AndAlso IsSamePoint(pFirstBoard.PtSecond, pOtherBoard.PtSecond, 0.01) AndAlso IsSamePoint(pFirstBoard.PtThird, pOtherBoard.PtThird, 0.01) Then
                            subCustomRamp.Add(pXSymbleParameter)
                            Exit Sub
                        End If
                    End If
                End If

            Next
        Next
        Dim newRamp As List(Of XSymbleParameter) = New List(Of XSymbleParameter)
        newRamp.Add(pXSymbleParameter)
        CusRampList.Add(newRamp)
    End Sub

    ''' <summary>
    ''' Writes the solved slope onto one board. It finds the board's crossing points on a line at
    ''' right angles to TiltAxis, signs the slope by which side of the axis the board lies on, and
    ''' stores the arrow, the axis, the three points, CreateWay 2 and IsRamp.
    ''' </summary>
    Private Sub saveInf(ByVal Board As XSymbleParameter)
        If Board.pBoard.ComponentType = my.UnitAPI.Board.BoardType Then
            Dim pBoard As XDbInstance.XInstanceRaftFoundationBoard = Board.pBoard
            Dim minplinePt As MxDrawPolyline = pBoard.GetGeometry()
            '计算多边形内部的点
            Dim interiorPt As MxDrawPoint = PolylineUtil.GetPolylineInnerPt(minplinePt)

            '计算内部点映射到轴线的垂点

            Dim pedalPoint As MxDrawPoint = GeometryMath.GetPedalPoint(interiorPt, TiltAxis.StartPoint, TiltAxis.EndPoint)
            Dim extPoint As MxDrawPoints
            ' If the interior point sits on the axis, within 1, it cannot define a direction to
            ' the axis. The point is used as the foot, and the interior point is moved onto a
            ' short line through it at right angles to the axis.
            If IsPointOnLine(interiorPt, TiltAxis.StartPoint, TiltAxis.EndPoint, True, 1) Then
                pedalPoint = interiorPt
                Dim PedestrianL() As MxDrawPoint = GetPedalLine(interiorPt, GetLineRadian(TiltAxis.StartPoint, TiltAxis.EndPoint), 10, 10)
                interiorPt = PedestrianL(1)

            Else
                pedalPoint = GetPedalPoint(interiorPt, TiltAxis.StartPoint, TiltAxis.EndPoint)
            End If
            ' Intersects the board outline with the line through the interior point and its foot
            ' on the axis, extended past both points.
            extPoint = PolylineUtil.GetIntersectPointWithLine(minplinePt, interiorPt, pedalPoint, True)

            Dim pnear As MxDrawPoint = New MxDrawPoint
            Dim pfar As MxDrawPoint = New MxDrawPoint
            Dim ArrowLenNear As Double = Double.MaxValue
            Dim ArrowLenFar As Double = Double.MaxValue
            ' Of the crossings, pnear is the closest one in the direction from the interior point
            ' toward the axis. pfar is the closest one in the opposite direction. Each comparison
            ' uses an angle tolerance of 1.
            Dim AngleLine As Double = GeometryMath.GetLineAngle(interiorPt, pedalPoint)
            For i As Integer = 0 To extPoint.Count - 1
                Dim distance As Double = GeometryMath.CalcDistance(extPoint.Item(i), interiorPt, False)
                If IsSameAngle(GeometryMath.GetLineAngle(extPoint.Item(i), interiorPt), AngleLine, 1) Then
                    If distance < ArrowLenFar Then
                        ArrowLenFar = distance
                        pfar = extPoint.Item(i)
                    End If

                End If

                If IsSameAngle(GeometryMath.GetLineAngle(interiorPt, extPoint.Item(i)), AngleLine, 1) Then
                    If distance < ArrowLenNear Then
                        ArrowLenNear = distance
                        pnear = extPoint.Item(i)
                    End If

                End If
            Next

            '箭头的长度
            Dim excur As Double = GeometryMath.CalcDistance(pfar, pnear, False) * 0.1
            ' The slope is positive when heading from the board toward the axis runs downhill
            ' along PositiveAngle, which means the board lies on the higher side of the line at
            ' the reference level. Otherwise the slope is negative.
            If IsSameAngle(GeometryMath.GetLineAngle(interiorPt, pedalPoint), PositiveAngle, 1) Then
                pBoard.Radian = radian
            Else
                pBoard.Radian = -radian
            End If

            ' The sign decides which of pnear and pfar is the arrow's start. Both ends are pulled
            ' along the pnear–pfar line by excur, which is a tenth of their distance. Example:
            ' crossings 3000 apart give an excur of 300.
            If pBoard.Radian < 0 Then
                pBoard.ArrowSpt = GeometryMath.GetExtendPoint(pfar, pnear, -excur)
                pBoard.ArrowEpt = GeometryMath.GetExtendPoint(pnear, pfar, -excur)
            Else
                pBoard.ArrowSpt = GeometryMath.GetExtendPoint(pnear, pfar, -excur)
                pBoard.ArrowEpt = GeometryMath.GetExtendPoint(pfar, pnear, -excur)
            End If

            pBoard.ArrowtoAxisSpt = pfar
            pBoard.ArrowtoAxisEpt = pedalPoint
            pBoard.PositiveAngle = PositiveAngle
            pBoard.AxisSpt = TiltAxis.GetStartPoint()
            pBoard.AxisEpt = TiltAxis.GetEndPoint()
            ' The points and levels are stored in the dictionary's enumeration order, not sorted
            ' by elevation. DrawThreePt and ContrastRamp later read them back from these fields.
            pBoard.PtFirst = ThreePointList.Keys.ToList.Item(0)
            pBoard.PtSecond = ThreePointList.Keys.ToList.Item(1)
            pBoard.PtThird = ThreePointList.Keys.ToList.Item(2)
            pBoard.LevelFirst = ThreePointList.Values.ToList.Item(0)
            pBoard.LevelSecond = ThreePointList.Values.ToList.Item(1)
            pBoard.LevelThird = ThreePointList.Values.ToList.Item(2)
            ' These two values are what mark the board as an existing ramp the next time it is
            ' selected (see the CreateWay 2 check and the Top rule).
            pBoard.CreateWay = 2
            pBoard.IsRamp = True


        Else
            ' Same steps for the plain board instance, which is used for every component type
            ' other than the raft foundation board type.
            Dim pBoard As XDbInstance.XInstanceBoard = Board.pBoard
            Dim minplinePt As MxDrawPolyline = pBoard.GetGeometry()
            '计算多边形内部的点
            Dim interiorPt As MxDrawPoint = PolylineUtil.GetPolylineInnerPt(minplinePt)

            '计算内部点映射到轴线的垂点

            Dim pedalPoint As MxDrawPoint = GeometryMath.GetPedalPoint(interiorPt, TiltAxis.StartPoint, TiltAxis.EndPoint)
            Dim extPoint As MxDrawPoints
            If IsPointOnLine(interiorPt, TiltAxis.StartPoint, TiltAxis.EndPoint, True, 1) Then
                pedalPoint = interiorPt
                Dim PedestrianL() As MxDrawPoint = GetPedalLine(interiorPt, GetLineRadian(TiltAxis.StartPoint, TiltAxis.EndPoint), 10, 10)
                interiorPt = PedestrianL(1)

            Else
                pedalPoint = GetPedalPoint(interiorPt, TiltAxis.StartPoint, TiltAxis.EndPoint)
            End If

            extPoint = PolylineUtil.GetIntersectPointWithLine(minplinePt, interiorPt, pedalPoint, True)

            Dim pnear As MxDrawPoint = New MxDrawPoint
            Dim pfar As MxDrawPoint = New MxDrawPoint
            Dim ArrowLenNear As Double = Double.MaxValue
            Dim ArrowLenFar As Double = Double.MaxValue
            Dim AngleLine As Double = GeometryMath.GetLineAngle(interiorPt, pedalPoint)
            For i As Integer = 0 To extPoint.Count - 1
                Dim distance As Double = GeometryMath.CalcDistance(extPoint.Item(i), interiorPt, False)
                If IsSameAngle(GeometryMath.GetLineAngle(extPoint.Item(i), interiorPt), AngleLine, 1) Then
                    If distance < ArrowLenFar Then
                        ArrowLenFar = distance
                        pfar = extPoint.Item(i)
                    End If

                End If

                If IsSameAngle(GeometryMath.GetLineAngle(interiorPt, extPoint.Item(i)), AngleLine, 1) Then
                    If distance < ArrowLenNear Then
                        ArrowLenNear = distance
                        pnear = extPoint.Item(i)
                    End If

                End If
            Next

            '箭头的长度
            Dim excur As Double = GeometryMath.CalcDistance(pfar, pnear, False) * 0.1
            If IsSameAngle(GeometryMath.GetLineAngle(interiorPt, pedalPoint), PositiveAngle, 1) Then
                pBoard.Radian = radian
            Else
                pBoard.Radian = -radian
            End If

            If pBoard.Radian < 0 Then
                pBoard.ArrowSpt = GeometryMath.GetExtendPoint(pfar, pnear, -excur)
                pBoard.ArrowEpt = GeometryMath.GetExtendPoint(pnear, pfar, -excur)
            Else
                pBoard.ArrowSpt = GeometryMath.GetExtendPoint(pnear, pfar, -excur)
                pBoard.ArrowEpt = GeometryMath.GetExtendPoint(pfar, pnear, -excur)
            End If

            pBoard.ArrowtoAxisSpt = pfar
            pBoard.ArrowtoAxisEpt = pedalPoint
            pBoard.PositiveAngle = PositiveAngle
            pBoard.AxisSpt = TiltAxis.GetStartPoint()
            pBoard.AxisEpt = TiltAxis.GetEndPoint()
            pBoard.PtFirst = ThreePointList.Keys.ToList.Item(0)
            pBoard.PtSecond = ThreePointList.Keys.ToList.Item(1)
            pBoard.PtThird = ThreePointList.Keys.ToList.Item(2)
            pBoard.LevelFirst = ThreePointList.Values.ToList.Item(0)
            pBoard.LevelSecond = ThreePointList.Values.ToList.Item(1)
            pBoard.LevelThird = ThreePointList.Values.ToList.Item(2)
            pBoard.CreateWay = 2
            pBoard.IsRamp = True


        End If

    End Sub 'saveInf  


    '擦除多段线
    Private Sub ErasePl(ByVal listXSymbleParameter As List(Of XSymbleParameter))
        ' Erases the highlight outline that GetXSymbleParameter drew for each entry. Entries
        ' without an outline handle are skipped.
        If listXSymbleParameter.Count > 0 Then
            For Each pParameter As XSymbleParameter In listXSymbleParameter
                If pParameter IsNot Nothing AndAlso pParameter.plHandle <> "" Then
                    Dim plentity As MxDrawPolyline = m_DbM.CptCadObj.HandleToObject(pParameter.plHandle)
                    plentity.Erase()
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs while a point is being picked. In Yes mode it draws a red circle and cross at the
    ''' cursor, the same shape as the placed markers. In No mode it draws the nearest marker label
    ''' in yellow while fewer than three values are set.
    ''' </summary>
    Protected Overrides Sub DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
        Dim drawPt As MxDrawPoint = New MxDrawPoint
        If Msgresult = MsgBoxResult.Yes Then
            drawPt.x = e.dX
            drawPt.y = e.dY
            Dim pwdraw As MxDrawWorldDraw = e.pWorldDraw
            Dim radius As Double = 100

            Dim clickp1 As New MxDrawPoint
            Dim clickp2 As New MxDrawPoint
            Dim clickp3 As New MxDrawPoint
            Dim clickp4 As New MxDrawPoint
            clickp1.x = drawPt.x - radius
            clickp1.y = drawPt.y + radius
            clickp2.x = drawPt.x + radius
            clickp2.y = drawPt.y - radius
            clickp3.x = drawPt.x + radius
            clickp3.y = drawPt.y + radius
            clickp4.x = drawPt.x - radius
            clickp4.y = drawPt.y - radius


            '绘制十字
            Dim MysymbolCl As MxDrawCircle = RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructCircle(drawPt, radius * 1.414)
            Dim MysymbolLine1 As MxDrawLine = RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructLine(clickp1, clickp2)
            Dim MysymbolLine2 As MxDrawLine = RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructLine(clickp3, clickp4)


            '修改颜色为红色 
            pwdraw.Color = RaldaZa.MxBase.Layer.LayerOperate.ConvertColorToInt32(255, 0, 0)

            MysymbolCl.Lineweight = MCAD_LWEIGHT.MCAD_LWEIGHT_0_15MM
            MysymbolLine1.Lineweight = MCAD_LWEIGHT.MCAD_LWEIGHT_0_15MM
            MysymbolLine2.Lineweight = MCAD_LWEIGHT.MCAD_LWEIGHT_0_15MM

            pwdraw.DrawEntity(MysymbolCl)
            pwdraw.DrawEntity(MysymbolLine1)
            pwdraw.DrawEntity(MysymbolLine2)
        Else
            drawPt.x = e.dX
            drawPt.y = e.dY

            ' A clone of the nearest label is drawn, so the label itself in the drawing is never
            ' changed by the highlight.
            If ThreePointList.Count < 3 Then
                Dim mxpointedtext As Dictionary(Of MxDrawText, String) = getTextPoint(drawPt, txtList, 100)
                If mxpointedtext IsNot Nothing Then
                    Dim entCopy As MxDrawMcDbObject = mxpointedtext.First.Key.Clone
                    Dim ent As MxDrawEntity = entCopy
                    Dim mxcolor As New MxDrawMcCmColor
                    mxcolor.SetRGB(255, 255, 0)
                    Dim pwdraw As MxDrawWorldDraw = e.pWorldDraw
                    pwdraw.SetColorIndex(mxcolor.colorIndex)
                    pwdraw.DrawEntity(ent)
                End If
            End If
        End If
    End Sub

    '根据坡道类型判断为那个类型
    Private Function GetXSymbleParameter(ByVal pEntity As MxDrawEntity) As XSymbleParameter

        ' Only custom entities are accepted. For a board symbol the instance must be a base plate,
        ' and for a raft foundation symbol it must be a board. In either case the board also needs
        ' a profile, or the method returns Nothing.
        If TypeOf pEntity Is MxDrawCustomEntity Then
            Dim m_XSymbleParameter As New XSymbleParameter()

            Dim blockName As String = RenraRio.XComponentParam.GetBlockName(m_DbM.CptCadObj, pEntity.ObjectID)
            Dim pXSymble As XDbSymble.XSymble = m_DbM.MxDraw.HandleToXSymble(blockName)

            If pXSymble IsNot Nothing Then
                If TypeOf pXSymble Is XDbSymble.XSymbleBoard Then
                    Dim pXinstance As XDbInstance.XInstance = RenraRio.XElementCreate.CreateAttrBase(m_DbM.CptCadObj, pEntity)
                    If pXinstance IsNot Nothing Then
                        If pXinstance.ComponentType = my.UnitAPI.BasePlate.BasePlateType Then

                            Dim pPolyline As MxDrawPolyline = RenraRio.XComponentParam.GetBoardProfile(pXinstance.GetEntity())
                            If pPolyline IsNot Nothing Then

                                ' Profile points are read under keys numbered 1 to count here. The
                                ' raft branch below numbers them 0 to count - 1.
                                Dim count As Integer = pXinstance.GetEntity().GetLong(my.UnitAPI.CustomizedProductData.PtCount)
                                Dim pBoard As XDbInstance.XInstanceBoard
                                For pointIndex As Integer = 1 To count
                                    m_XSymbleParameter.Ptlist.Add(pXinstance.GetEntity().GetPoint(MyDrawFloor.Point & pointIndex))
                                Next

                                pPolyline.IsClosedStatus = True
                                ' The profile is drawn as a magenta-tinted outline at a 0.50 mm
                                ' line weight. Its handle is kept in plHandle so that ErasePl can
                                ' remove it.
                                pPolyline = m_DbM.CptCadObj.ObjectIdToObject(m_DbM.CptCadObj.DrawEntity(pPolyline))
                                pPolyline.TrueColor = m_DbM.MxDraw.GetColorByComponentType(255, 0, 255)
                                pPolyline.Lineweight = MCAD_LWEIGHT.MCAD_LWEIGHT_0_50MM


                                m_XSymbleParameter.pXSymble = pXSymble
                                m_XSymbleParameter.pEntityHandle = pEntity.handle
                                m_XSymbleParameter.pBoard = pXinstance
                                m_XSymbleParameter.plHandle = pPolyline.handle
                                m_XSymbleParameter.pCustomEntity = pEntity
                                pBoard = pXinstance
                                ' Non-ramp base plates get the top level plus their offset as Top.
                                ' Ramps keep 0, which marks them as existing ramps.
                                If Not pBoard.IsRamp Then
                                    m_XSymbleParameter.Top = TopElevation + pBoard.Offset
                                End If


                                Return m_XSymbleParameter
                            End If
                        End If

                    End If

                ElseIf TypeOf pXSymble Is XDbSymble.XSymbleRaftFoundationBoard Then
                    Dim pXinstance As XDbInstance.XInstance = RenraRio.XElementCreate.CreateAttrBase(m_DbM.CptCadObj, pEntity)
                    If pXinstance IsNot Nothing Then
                        If pXinstance.ComponentType = my.UnitAPI.Board.BoardType Then
                            Dim pPolyline As MxDrawPolyline = RenraRio.XComponentParam.GetBoardProfile(pXinstance.GetEntity())
                            If pPolyline IsNot Nothing Then
                                Dim count As Integer = pXinstance.GetEntity().GetLong(my.UnitAPI.CustomizedProductData.PtCount)
                                Dim pPlint As XDbInstance.XInstanceRaftFoundationBoard
                                For pointIndex As Integer = 0 To count - 1
                                    m_XSymbleParameter.Ptlist.Add(pXinstance.GetEntity().GetPoint(MyDrawFloor.Point & pointIndex))
                                Next

                                pPolyline.IsClosedStatus = True
                                pPolyline = m_DbM.CptCadObj.ObjectIdToObject(m_DbM.CptCadObj.DrawEntity(pPolyline))
                                pPolyline.TrueColor = m_DbM.MxDraw.GetColorByComponentType(255, 0, 255)
                                pPolyline.Lineweight = MCAD_LWEIGHT.MCAD_LWEIGHT_0_50MM


                                m_XSymbleParameter.pXSymble = pXSymble
                                m_XSymbleParameter.pEntityHandle = pEntity.handle
                                m_XSymbleParameter.pBoard = pXinstance
                                m_XSymbleParameter.plHandle = pPolyline.handle
                                m_XSymbleParameter.pCustomEntity = pEntity

                                pPlint = pXinstance
                                If Not pPlint.IsRamp Then
                                    ' Non-ramp raft boards take their raft top elevation as Top.
                                    ' Ramps keep 0.
                                    m_XSymbleParameter.Top = pPlint.RaftTopElevation
                                End If
                                Return m_XSymbleParameter
                            End If

                        End If

                    End If

                End If

            End If
        End If
        Return Nothing

    End Function

    Public Overrides Function GetName() As String
        Return TheName
    End Function
    ''' <summary>
    ''' Groups one on-screen point marker. DrawPt is the point used for matching within 0.1, and
    ''' DrawText shows the elevation and stays a blank, undrawn text until a value is confirmed.
    ''' DrawCl, DrawLine1 and DrawLine2 are the circle and cross that every cleanup erases.
    ''' </summary>
    Public Class TxtPoint
        Public DrawPt As New MxDrawPoint
        Public DrawText As New MxDrawText
        Public DrawCl As New MxDrawCircle
        Public DrawLine1 As New MxDrawLine
        Public DrawLine2 As New MxDrawLine
        Public Oldlevel As String
    End Class

End Class
End Namespace
