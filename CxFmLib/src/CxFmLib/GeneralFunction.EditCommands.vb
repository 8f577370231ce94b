' Provides interactive editing commands for a drawing control: move, rotate, delete and mirror of
' selected entities, plus a copy preview. Each command class derives from ExcuteSingleCmdBase and
' receives the drawing control in inObjs(0) and its toolbar button in inObjs(1). The button is
' shown pressed while the command runs and released on each exit path. A command first uses
' entities preselected in the drawing, or otherwise prompts for a selection, and then prompts for
' points. The first point becomes basePt and builds a block reference from the selection;
' DynWorldDrawing clones that block to draw a live preview after StartDynDraw. The next point
' applies the edit, clears the selection and restarts the outer loop until the user cancels.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList
Imports MxDrawXLib
Imports AxMxDrawXLib
Imports RaldaZa.MxBase
Imports RenraRio
Imports BelneVia
Imports RenraRio.CxEvent
Imports BelneVia.Command
Imports CxFmCommon.Tool
Imports RaldaZa.MxBase.CustomAttribute

Namespace CxFmLib
Partial Public Class GeneralFunction

    Partial Private Class CopyFun
        Inherits ExcuteSingleCmdBase
        ''' <summary>
        ''' DynWorldDrawing draws nothing while this point or ConstructBlock is Nothing, so both
        ''' must be set before any preview appears.
        ''' </summary>
        Private basePt As MxDrawPoint '基点
        Private ConstructBlock As MxDrawBlockReference '构造的图块
        ''' <summary>
        ''' 动态绘制
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            ' Dynamic drawing runs on every cursor move, so it returns at once until a base point
            ' and a preview block exist.
            If basePt Is Nothing OrElse ConstructBlock Is Nothing Then Exit Sub
            Dim pt1 As New MxDrawPoint
            pt1.x = e.dX
            pt1.y = e.dY
            ' The stored block is cloned on each frame, so the original stays at basePt and
            ' offsets never build up. With basePt (10,5) and the cursor at (13,9), the clone is
            ' shifted by (3,4).
            Dim ConstructEnt As MxDrawEntity = ConstructBlock.Clone
            ConstructEnt.Move(basePt, pt1)
            Dim wdraw = CType(e.pWorldDraw, MxDrawWorldDraw)
            wdraw.DrawEntity(ConstructEnt)
            ' A guide line from the base point to the cursor shows the current displacement
            ' vector.
            wdraw.DrawLine(basePt.x, basePt.y, pt1.x, pt1.y)
        End Sub

        Public Overrides Function GetName() As String
            Return "fy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1438)"
        End Function
    End Class

    Private Class MoveFun
        Inherits ExcuteSingleCmdBase
        ''' <summary>
        ''' While this is Nothing, the next picked point becomes the base point. Once it is set, the
        ''' next picked point is the destination. It is reset after each move so the following
        ''' selection starts over.
        ''' </summary>
        Private basePt As MxDrawPoint = Nothing '基点
        ''' <summary>
        ''' Replaced when the base point is picked by a block built from the selected entities
        ''' around basePt. DynWorldDrawing moves clones of it to preview the result.
        ''' </summary>
        Private ConstructBlock As New MxDrawBlockReference '构造的图块

        ''' <summary>
        ''' Runs as two nested loops. The outer loop gathers a selection and repeats so several
        ''' groups can be moved. The inner loop collects the base point and then the destination.
        ''' The command ends only through the exit states or a cancelled point prompt, and
        ''' SetButton(pBtn, False) runs first in each case.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ParamArray inObjs() As Object)
            Dim pBtn As BarButtonItem = inObjs(1)
            SetButton(pBtn, True)
            Dim zcmd As AxMxDrawX = inObjs(0)
            ' Enables the dynamic-draw callbacks so DynWorldDrawing is invoked while the point
            ' prompt is active.
            StartDynDraw()
            Do
                m_UiM.GuidanceTool.SetInfo("fy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(37532)")
                Dim sset As MxDrawSelectionSet = New MxDrawSelectionSet
                ' CurrentSelect fills the set with entities already selected before the command.
                ' An interactive selection is requested only when that is empty.
                sset.CurrentSelect(Nothing)
                If sset.Count = 0 Then '没有预设图元则提示用户选择操作图元
                    sset.Select(MCAD_McSelect.ssNormal, Nothing, Nothing, Nothing)
                    ' After the interactive selection, Enter, Esc, right-click or an undefined
                    ' state end the whole command instead of continuing with whatever was picked.
                    Select Case MxCustomMethod.GetExitCommandState(zcmd)
                        Case MxExitState.EnterUp, MxExitState.Esc, MxExitState.Undefined, MxExitState.RightClick
                            SetButton(pBtn, False)
                            Exit Sub
                    End Select
                End If
                ' With nothing selected, the outer loop restarts and prompts for a selection
                ' again.
                If sset Is Nothing OrElse sset.Count = 0 Then
                    Continue Do
                End If
                Dim selectEntsToMove As New List(Of MxDrawEntity) '要移动的图元
                ' Only items that are MxDrawEntity are kept. Any other selected objects are
                ' skipped and never moved.
                For i As Integer = 0 To sset.Count - 1
                    If TypeOf sset.Item(i) Is MxDrawEntity Then
                        Dim pEnt As MxDrawEntity = sset.Item(i)
                        selectEntsToMove.Add(pEnt)
                    End If
                Next
                Dim pPoint As MxDrawUiPrPoint = New MxDrawUiPrPoint
                pPoint.DynamicInputType = 4 '绝对坐标
                pPoint.InitUserDraw("fy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(17576)")
                ' The guidance text switches depending on whether the base point has been picked
                ' yet, so one prompt object serves both stages.
                Do
                    If basePt Is Nothing Then
                        '选择基点
                        m_UiM.GuidanceTool.SetInfo("fy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(37592)")
                    Else
                        '选择移动点
                        m_UiM.GuidanceTool.SetInfo("fy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(37504)")
                    End If
                    ' go() waits for the user. Statuses other than OK and Cancel fall through, and
                    ' the loop prompts again with the same stage.
                    Select Case pPoint.go()
                        Case MCAD_McUiPrStatus.McUiPrCancel
                            SetButton(pBtn, False)
                            Exit Sub
                        Case MCAD_McUiPrStatus.McUiPrOK
                            If basePt Is Nothing Then
                                basePt = pPoint.value
                                ' ConstructBlockReference takes an array, so the list is copied.
                                ' An empty list gives a zero-length array because the upper bound
                                ' is Count - 1 = -1.
                                Dim BaseEnts(selectEntsToMove.Count - 1) As MxDrawEntity
                                For i = 0 To selectEntsToMove.Count - 1
                                    BaseEnts(i) = selectEntsToMove(i)
                                Next
                                ConstructBlock = MxGraphic.GraphicConstruct.ConstructBlockReference(zcmd, BaseEnts, basePt, "", False, False)
                            Else
                                Dim pt As MxDrawPoint = pPoint.value
                                ' Each real entity is translated by the vector from basePt to pt.
                                ' With base (0,0) and pick (5,2), every entity shifts 5 in x and 2
                                ' in y.
                                For Each lEnt As MxDrawEntity In selectEntsToMove
                                    lEnt.Move(basePt, pt)
                                Next
                                ' Clearing basePt stops the preview and returns the inner prompt
                                ' to the base-point stage. Clearing the drawing selection makes
                                ' the next CurrentSelect come back empty, so the user is prompted
                                ' for new entities.
                                basePt = Nothing
                                zcmd.ClearCurrentSelect()
                                Exit Do
                            End If
                    End Select
                Loop
            Loop
        End Sub

        ''' <summary>
        ''' 动态绘制
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            If basePt Is Nothing OrElse ConstructBlock Is Nothing Then Exit Sub
            Dim pt1 As New MxDrawPoint
            pt1.x = e.dX
            pt1.y = e.dY
            Dim ConstructEnt As MxDrawEntity = ConstructBlock.Clone
            ConstructEnt.Move(basePt, pt1)
            Dim wdraw = CType(e.pWorldDraw, MxDrawWorldDraw)
            wdraw.DrawEntity(ConstructEnt)
            wdraw.DrawLine(basePt.x, basePt.y, pt1.x, pt1.y)
        End Sub

        Public Overrides Function GetName() As String
            Return "fy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(37618)"
        End Function
    End Class

    Private Class RotateFun
        Inherits ExcuteSingleCmdBase
        ''' <summary>
        ''' The rotation pivot, which is also the origin of the direction used for the angle. It is
        ''' reset after each rotation.
        ''' </summary>
        Private basePt As MxDrawPoint = Nothing '基点
        Private ConstructBlock As New MxDrawBlockReference '构造的图块

        ''' <summary>
        ''' Follows the same selection and two-pick flow as MoveFun. The second pick defines a
        ''' rotation angle about the base point instead of a destination.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ParamArray inObjs() As Object)
            Dim pBtn As BarButtonItem = inObjs(1)
            SetButton(pBtn, True)
            Dim zcmd As AxMxDrawX = inObjs(0)
            ' Enables the callbacks that let DynWorldDrawing preview the rotation while the second
            ' point is being chosen.
            StartDynDraw()
            Do
                m_UiM.GuidanceTool.SetInfo("fy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(37626)")
                Dim sset As MxDrawSelectionSet = New MxDrawSelectionSet
                ' Preselected entities are used directly. Only an empty preselection leads to the
                ' interactive select and its exit-state check.
                sset.CurrentSelect(Nothing)
                '选择操作图元
                If sset.Count = 0 Then '没有预设图元则提示用户选择操作图元
                    sset.Select(MCAD_McSelect.ssNormal, Nothing, Nothing, Nothing)
                    Select Case MxCustomMethod.GetExitCommandState(zcmd)
                        Case MxExitState.EnterUp, MxExitState.Esc, MxExitState.Undefined, MxExitState.RightClick
                            SetButton(pBtn, False)
                            Exit Sub
                    End Select
                End If
                If sset Is Nothing OrElse sset.Count = 0 Then
                    Continue Do
                End If
                Dim selectEntsToRotate As New List(Of MxDrawEntity) '要旋转的图元
                ' Non-entity items in the selection are ignored, so only MxDrawEntity objects
                ' rotate.
                For i As Integer = 0 To sset.Count - 1
                    If TypeOf sset.Item(i) Is MxDrawEntity Then
                        Dim pEnt As MxDrawEntity = sset.Item(i)
                        selectEntsToRotate.Add(pEnt)
                    End If
                Next
                '选择基点
                Dim pPoint As MxDrawUiPrPoint = New MxDrawUiPrPoint
                pPoint.DynamicInputType = 3 '相对坐标
                pPoint.InitUserDraw("fy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(17576)")
                Do
                    If basePt Is Nothing Then
                        m_UiM.GuidanceTool.SetInfo("fy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(37686)")
                    Else
                        m_UiM.GuidanceTool.SetInfo("fy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(37716)")
                    End If
                    Select Case pPoint.go()
                        Case MCAD_McUiPrStatus.McUiPrCancel
                            SetButton(pBtn, False)
                            Exit Sub
                        Case MCAD_McUiPrStatus.McUiPrOK
                            If basePt Is Nothing Then
                                basePt = pPoint.value
                                ' The entity list is copied into an array for
                                ' ConstructBlockReference, which builds the preview block anchored
                                ' at the pivot.
                                Dim BaseEnts(selectEntsToRotate.Count - 1) As MxDrawEntity
                                For i = 0 To selectEntsToRotate.Count - 1
                                    BaseEnts(i) = selectEntsToRotate(i)
                                Next
                                ConstructBlock = MxGraphic.GraphicConstruct.ConstructBlockReference(zcmd, BaseEnts, basePt, "", False, False)
                            Else
                                Dim pt As MxDrawPoint = pPoint.value
                                ' The angle comes from the line basePt→pt via GetLineRadian, so
                                ' the second pick sets a direction, not a distance.
                                ' DynWorldDrawing uses the same call, so the preview matches the
                                ' final rotation.
                                Dim angle As Double = MxMath.GeometryMath.GetLineRadian(basePt, pt)
                                For Each lEnt As MxDrawEntity In selectEntsToRotate
                                    lEnt.Rotate(basePt, angle)
                                Next
                                ' Resetting the pivot and clearing the selection send the next
                                ' outer iteration back to a fresh selection prompt.
                                basePt = Nothing
                                zcmd.ClearCurrentSelect()
                                Exit Do
                            End If
                    End Select
                Loop
            Loop
        End Sub

        ''' <summary>
        ''' 动态绘制
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            ' No preview is drawn until the pivot has been picked and the preview block built.
            If basePt Is Nothing OrElse ConstructBlock Is Nothing Then Exit Sub

            Dim pt1 As New MxDrawPoint
            pt1.x = e.dX
            pt1.y = e.dY
            ' The angle is recomputed per frame from the pivot to the cursor and applied to a
            ' fresh clone, so rotations never compound between frames.
            Dim angle As Double = MxMath.GeometryMath.GetLineRadian(basePt, pt1)
            Dim ConstructEnt As MxDrawEntity = ConstructBlock.Clone
            ConstructEnt.Rotate(basePt, angle)
            Dim wdraw = CType(e.pWorldDraw, MxDrawWorldDraw)
            wdraw.DrawEntity(ConstructEnt)
            wdraw.DrawLine(basePt.x, basePt.y, pt1.x, pt1.y)
        End Sub

        Public Overrides Function GetName() As String
            Return "fy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(37748)"
        End Function
    End Class

    Private Class DeleteFun
        Inherits ExcuteSingleCmdBase
        Private basePt As MxDrawPoint = Nothing '基点
        Private ConstructBlock As New MxDrawBlockReference '构造的图块

        ''' <summary>
        ''' Has no point stage and no preview. Each pass erases either the preselected entities or a
        ''' newly picked set, then loops. It leaves only through the exit states of an interactive
        ''' selection.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ParamArray inObjs() As Object)
            Dim pBtn As BarButtonItem = inObjs(1)
            SetButton(pBtn, True)
            Dim zcmd As AxMxDrawX = inObjs(0)
            Do
                Dim sset As MxDrawSelectionSet = New MxDrawSelectionSet
                sset.CurrentSelect(Nothing)
                If sset.Count = 0 Then '没有预设图元则提示用户选择操作图元
                    m_UiM.GuidanceTool.SetInfo("fy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(37756)")
                    sset.Select(MCAD_McSelect.ssNormal, Nothing, Nothing, Nothing)
                    Select Case MxCustomMethod.GetExitCommandState(zcmd)
                        Case MxExitState.EnterUp, MxExitState.Esc, MxExitState.Undefined, MxExitState.RightClick
                            ' Before the button is released on exit, an add-instance-end
                            ' notification is raised through m_DbM.
                            m_DbM.RaiseAddInstanceEnd(Me, New AddInstanceEndEventArgs)
                            SetButton(pBtn, False)
                            Exit Sub
                    End Select
                    ' An empty interactive selection simply prompts again.
                    If sset Is Nothing OrElse sset.Count = 0 Then Continue Do
                    For i As Integer = 0 To sset.Count - 1
                        If TypeOf sset.Item(i) Is MxDrawEntity Then
                            Dim pEnt As MxDrawEntity = sset.Item(i)
                            ' Only MxDrawEntity items are erased. Other selected objects are left
                            ' in place.
                            pEnt.Erase()
                        End If
                    Next
                    ' Clearing the selection makes the next pass prompt interactively. The overlay
                    ' update request follows each batch of erasures.
                    zcmd.ClearCurrentSelect()
                    m_DbM.RaiseRequestUpdateDrawingOverlayFrm(Me, New UpdateDrawingOverlayFrmEventArgs, False)
                Else
                    ' The preselected path erases without prompting. Because the selection is then
                    ' cleared, the next pass falls into the interactive branch.
                    For i As Integer = 0 To sset.Count - 1
                        If TypeOf sset.Item(i) Is MxDrawEntity Then
                            Dim pEnt As MxDrawEntity = sset.Item(i)
                            pEnt.Erase()
                        End If
                    Next
                    zcmd.ClearCurrentSelect()
                    m_DbM.RaiseRequestUpdateDrawingOverlayFrm(Me, New UpdateDrawingOverlayFrmEventArgs, False)
                End If
            Loop

        End Sub

        Public Overrides Function GetName() As String
            Return "fy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1468)"
        End Function
    End Class

    Partial Private Class MirroFun
        Inherits ExcuteSingleCmdBase
        ''' <summary>
        ''' The first point of the mirror axis. Picking it also builds the preview block.
        ''' </summary>
        Private basePt As MxDrawPoint = Nothing '基点
        ''' <summary>
        ''' The second point of the mirror axis. The mirror is applied only once both points are set
        ''' and a keyword status arrives.
        ''' </summary>
        Private basePt1 As MxDrawPoint = Nothing '基点
        Private ConstructBlock As New MxDrawBlockReference '构造的图块

        ''' <summary>
        ''' Uses three prompt stages: first axis point, second axis point, then a keyword response
        ''' that applies the mirror. Cancel at any point raises the add-instance-end notification
        ''' and releases the button.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ParamArray inObjs() As Object)
            Dim pBtn As BarButtonItem = inObjs(1)
            SetButton(pBtn, True)
            Dim zcmd As AxMxDrawX = inObjs(0)
            ' Starts dynamic drawing, although this class defines no DynWorldDrawing of its own
            ' here.
            StartDynDraw()
            Do
                m_UiM.GuidanceTool.SetInfo("fy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(37814)")
                Dim sset As MxDrawSelectionSet = New MxDrawSelectionSet
                sset.CurrentSelect(Nothing)
                '选择操作图元
                If sset.Count = 0 Then '没有预设图元则提示用户选择操作图元
                    sset.Select(MCAD_McSelect.ssNormal, Nothing, Nothing, Nothing)
                    Select Case MxCustomMethod.GetExitCommandState(zcmd)
                        Case MxExitState.EnterUp, MxExitState.Esc, MxExitState.Undefined, MxExitState.RightClick
                            m_DbM.RaiseAddInstanceEnd(Me, New AddInstanceEndEventArgs)
                            SetButton(pBtn, False)
                            Exit Sub
                    End Select
                End If
                ' With no entities selected, the outer loop prompts again.
                If sset Is Nothing OrElse sset.Count = 0 Then
                    Continue Do
                End If
                Dim selectEntsToMove As New List(Of MxDrawEntity) '要移动的图元
                For i As Integer = 0 To sset.Count - 1
                    If TypeOf sset.Item(i) Is MxDrawEntity Then
                        Dim pEnt As MxDrawEntity = sset.Item(i)
                        selectEntsToMove.Add(pEnt)
                    End If
                Next
                Dim pPoint As MxDrawUiPrPoint = New MxDrawUiPrPoint
                pPoint.DynamicInputType = 4 '绝对坐标
                pPoint.InitUserDraw("fy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(17576)")
                Do
                    If basePt Is Nothing Then
                        '选择基点
                        m_UiM.GuidanceTool.SetInfo("fy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(37874)")
                    ElseIf basePt1 Is Nothing Then
                        '选择第二点
                        m_UiM.GuidanceTool.SetInfo("fy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(37910)")
                    Else
                        m_UiM.GuidanceTool.SetInfo("fy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(37946)")
                    End If
                    ' The guidance text reflects which axis point is still missing. An OK status
                    ' after both are set changes nothing, so the prompt repeats.
                    Select Case pPoint.go()
                        Case MCAD_McUiPrStatus.McUiPrCancel
                            m_DbM.RaiseAddInstanceEnd(Me, New AddInstanceEndEventArgs)
                            SetButton(pBtn, False)
                            Exit Sub
                        Case MCAD_McUiPrStatus.McUiPrOK
                            If basePt Is Nothing Then
                                basePt = pPoint.value
                                Dim BaseEnts(selectEntsToMove.Count - 1) As MxDrawEntity
                                For i = 0 To selectEntsToMove.Count - 1
                                    BaseEnts(i) = selectEntsToMove(i)
                                Next
                                ConstructBlock = MxGraphic.GraphicConstruct.ConstructBlockReference(zcmd, BaseEnts, basePt, "", False, False)
                            ElseIf basePt1 Is Nothing Then
                                ' Only x and y are copied from the picked point, so the axis is
                                ' built from a new point with those coordinates.
                                basePt1 = New MxDrawPoint
                                basePt1.x = CType(pPoint.value, MxDrawPoint).x
                                basePt1.y = CType(pPoint.value, MxDrawPoint).y
                            End If
                        ' A keyword answer opens a Yes/No dialog. No sets Select0, which mirrors
                        ' copies and keeps the originals. Yes mirrors the selected entities in
                        ' place. Without both axis points, nothing happens and the prompt repeats.
                        Case MCAD_McUiPrStatus.McUiPrKeyWord
                            Dim Select0 As Boolean = False
                            Dim result As DialogResult = MessageBox.Show(m_UiM.MainForm, "fy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(37990)",
                                                                        "fy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1268)", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
                            If (result = DialogResult.No) Then
                                Select0 = True
                            End If
                            If basePt IsNot Nothing AndAlso basePt1 IsNot Nothing Then

                                Dim InstanceList As New List(Of XDbInstance.XInstanceBaseBeam)
                                If Select0 Then
                                    For Each ent As MxDrawEntity In selectEntsToMove
                                        ' Each copy is made with CopyComponent before mirroring,
                                        ' so the source entity is not changed in this branch.
                                        Dim copyent As MxDrawEntity = XComponentParam.CopyComponent(ent)
                                        MxCustomMethod.Mirror(copyent, basePt, basePt1)
                                        ' Each mirrored entity gets its attribute instance from
                                        ' CreateAttrBase. Only results that are XInstanceBaseBeam
                                        ' are collected for the refresh below.
                                        Dim printInstance1 As XDbInstance.XInstance = XElementCreate.CreateAttrBase(zcmd, copyent)
                                        If TypeOf printInstance1 Is XDbInstance.XInstanceBaseBeam Then
                                            InstanceList.Add(printInstance1)
                                        End If
                                    Next
                                Else
                                    For Each ent As MxDrawEntity In selectEntsToMove
                                        MxCustomMethod.Mirror(ent, basePt, basePt1)
                                        Dim printInstance1 As XDbInstance.XInstance = XElementCreate.CreateAttrBase(zcmd, ent)
                                        If TypeOf printInstance1 Is XDbInstance.XInstanceBaseBeam Then
                                            InstanceList.Add(printInstance1)
                                        End If
                                    Next
                                End If

                                ' The refresh runs after all entities are mirrored, once per
                                ' collected beam instance.
                                For Each Instance In InstanceList
                                    Call CustomRebarFun.RefreshZzFun(Instance, False, False)
                                Next

                                ' Both axis points are reset and the selection cleared, so the
                                ' next outer pass starts from entity selection again.
                                basePt = Nothing
                                basePt1 = Nothing
                                zcmd.ClearCurrentSelect()
                                Exit Do
                            End If
                    End Select
                Loop
            Loop
        End Sub
    End Class


End Class
End Namespace
