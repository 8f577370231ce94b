' Starts drawing commands for placing components in a drawing and handles their picking and live
' preview. The three DBoard methods find a running command by name and hand it a board arc, circle
' or rectangle sub-command. DrawPointXElement and DrawCurveXElement open a key hook and property
' lookups, then start one placement sub-command chosen by an index argument, and undo that setup
' in OnClosed. PutOnPoint prompts for points in a loop and creates independent foundations,
' columns or door/window holes. Its DynWorldDrawing preview fills in the insertion point and the
' wall handle that the loop then reads.
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.Layer
Imports RenraRio
Imports RenraRio.XDbSymble
Imports RenraRio.XDbInstance
Imports RenraRio.CxEvent
Imports BelneVia.Command
Imports BelneVia.Hook
Imports MxDrawXLib

Namespace CxFmLib
Partial Public Class GeneralDrawingMethod

    ''' <summary>
    ''' Finds the running right-hand board command by name and, if one is running, runs a board-arc
    ''' sub-command under it.
    ''' </summary>
    Private Shared Sub DBoardArc()
        Dim ExcuteCommand As String = ""
        ' BoardIsShow values 1 through 5 all pick the same command name; any other value leaves
        ' the name empty.
        If m_UiM.DrawParam.BoardIsShow = 1 Then
            ExcuteCommand = "开始绘制右手图板弧线"
        ElseIf m_UiM.DrawParam.BoardIsShow = 2 Then
            ExcuteCommand = "开始绘制右手图板弧线"
        ElseIf m_UiM.DrawParam.BoardIsShow = 3 Then
            ExcuteCommand = "开始绘制右手图板弧线"
        ElseIf m_UiM.DrawParam.BoardIsShow = 4 Then
            ExcuteCommand = "开始绘制右手图板弧线"
        ElseIf m_UiM.DrawParam.BoardIsShow = 5 Then
            ExcuteCommand = "开始绘制右手图板弧线"
        End If

        ' The sub-command needs a running parent command, so nothing is started when the lookup
        ' gives Nothing.
        Dim ExcuteCmdOld As IExcuteCommand = ExcuteCmdManager.GetRuningExcute(ExcuteCommand)
        If Not ExcuteCmdOld Is Nothing Then
            ExcuteCmdManager.DoCommand(New DrawingBoardArc(ExcuteCmdOld))
        End If
    End Sub
    ''' <summary>
    ''' Works like DBoardArc, but looks up the board circle command and starts a DrawingBoardCircle
    ''' under it.
    ''' </summary>
    Private Shared Sub DBoardCircle()

        Dim ExcuteCommand As String = ""
        If m_UiM.DrawParam.BoardIsShow = 1 Then
            ExcuteCommand = "开始绘制右手图板圆形"
        ElseIf m_UiM.DrawParam.BoardIsShow = 2 Then
            ExcuteCommand = "开始绘制右手图板圆形"
        ElseIf m_UiM.DrawParam.BoardIsShow = 3 Then
            ExcuteCommand = "开始绘制右手图板圆形"
        ElseIf m_UiM.DrawParam.BoardIsShow = 4 Then
            ExcuteCommand = "开始绘制右手图板圆形"
        ElseIf m_UiM.DrawParam.BoardIsShow = 5 Then
            ExcuteCommand = "开始绘制右手图板圆形"
        End If

        ' Only a command that is already running can be the parent, so the circle sub-command
        ' starts only when one is found.
        Dim ExcuteCmdOld As IExcuteCommand = ExcuteCmdManager.GetRuningExcute(ExcuteCommand)
        If Not ExcuteCmdOld Is Nothing Then
            ExcuteCmdManager.DoCommand(New DrawingBoardCircle(ExcuteCmdOld))
        End If
    End Sub
    ''' <summary>
    ''' Works like DBoardArc, but for the board rectangle command and a DrawingBoardRectangle
    ''' sub-command.
    ''' </summary>
    Private Shared Sub DBoardRectangle()
        Dim ExcuteCommand As String = ""
        If m_UiM.DrawParam.BoardIsShow = 1 Then
            ExcuteCommand = "开始绘制右手图板矩形"
        ElseIf m_UiM.DrawParam.BoardIsShow = 2 Then
            ExcuteCommand = "开始绘制右手图板矩形"
        ElseIf m_UiM.DrawParam.BoardIsShow = 3 Then
            ExcuteCommand = "开始绘制右手图板矩形"
        ElseIf m_UiM.DrawParam.BoardIsShow = 4 Then
            ExcuteCommand = "开始绘制右手图板矩形"
        ElseIf m_UiM.DrawParam.BoardIsShow = 5 Then
            ExcuteCommand = "开始绘制右手图板矩形"
        End If
        ' As in the other board methods, nothing happens when no command with this name is
        ' running.
        Dim ExcuteCmdOld As IExcuteCommand = ExcuteCmdManager.GetRuningExcute(ExcuteCommand)
        If Not ExcuteCmdOld Is Nothing Then
            ExcuteCmdManager.DoCommand(New DrawingBoardRectangle(ExcuteCmdOld))
        End If
    End Sub

    ''' <summary>
    ''' Top-level command for placing a point-type component, named "绘制点构件". It routes the actual
    ''' picking to a PutOn sub-command picked by its first argument.
    ''' </summary>
    Public Class DrawPointXElement
        Inherits ExcuteMixedBase

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Sets the command to exit on Esc, on the execute key, on a floor change and on a category
        ''' change, and starts the drawing tool.
        ''' </summary>
        Protected Overrides Sub InitSetParam(ByVal param As ExcuteCommandInfo)
            MyBase.Param.StartPressEscExitExcute()
            MyBase.Param.StartPressExcuteExitExcute()
            MyBase.Param.StartPressFloorExitExcute()
            MyBase.Param.StartPressCategoryTypeExitExcute()
            MyBase.Param.StartDrawTool()
        End Sub

        ''' <summary>
        ''' Sets up hooks and property panels first, then starts the placement sub-command, so these
        ''' are live while points are picked. inargs must have at least one element, or reading
        ''' inargs(0) throws.
        ''' </summary>
        Protected Overrides Function Executing(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal ParamArray inargs() As Object) As Boolean

            ' OnClosed removes this key hook, so each Executing is paired with one close.
            HookManager.AddChildrenHook(m_UiM.MainForm, New HookKeyDown(AddressOf HookKeyUp2))

            ' Opens the property control for the chosen symbol; OnClosed closes it again.
            CxFmLib.UpdataPropertyControl.Start(m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, True)

            CxFmLib.LookUpAttr.Start(Me, New XElementBase() {m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble})

            ' 0 selects point placement, 1 line, 2 arc, 3 circle and 4 rectangle. Any other value
            ' starts no sub-command, but the method still returns True.
            Dim Index As Integer = CInt(inargs(0))

            If Index = 0 Then
                ExcuteCmdManager.DoCommand(New PutOnPoint(Me), MyBase.Param)
            ElseIf Index = 1 Then
                ExcuteCmdManager.DoCommand(New PutOnLine(Me), MyBase.Param)
            ElseIf Index = 2 Then
                ExcuteCmdManager.DoCommand(New PutOnArc(Me), MyBase.Param)
            ElseIf Index = 3 Then
                ExcuteCmdManager.DoCommand(New PutOnCircle(Me), MyBase.Param)
            ElseIf Index = 4 Then
                ExcuteCmdManager.DoCommand(New PutOnRectangle(Me), MyBase.Param)
            End If

            Return True
        End Function

        Public Overrides Function GetName() As String
            Return "绘制点构件"
        End Function

        ''' <summary>
        ''' Undoes what Executing set up: it removes the key hook and closes the property control.
        ''' </summary>
        Protected Overrides Sub OnClosed()
            HookManager.RemoveChildrenHook(m_UiM.MainForm)

            CxFmLib.UpdataPropertyControl.Close()
        End Sub

    End Class
    ''' <summary>
    ''' Same as DrawPointXElement, but for curved components named "绘制曲面构件". It shows and hides the
    ''' property attribute panel instead of opening the property control.
    ''' </summary>
    Public Class DrawCurveXElement
        Inherits ExcuteMixedBase

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Sets the same exit triggers and drawing tool as DrawPointXElement, called on the passed
        ''' param.
        ''' </summary>
        Protected Overrides Sub InitSetParam(ByVal param As ExcuteCommandInfo)
            param.StartPressEscExitExcute()
            param.StartPressExcuteExitExcute()
            param.StartPressFloorExitExcute()
            param.StartPressCategoryTypeExitExcute()
            param.StartDrawTool()
        End Sub

        Protected Overrides Function Executing(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal ParamArray inargs() As Object) As Boolean

            HookManager.AddChildrenHook(m_UiM.MainForm, New HookKeyDown(AddressOf HookKeyUp2))

            ' Shown here and hidden again in OnClosed.
            m_UiM.ControlManage.SetVisible(AlriDor.EControlName.XElementPropertyAttrControl, True)

            CxFmLib.LookUpAttr.Start(Me, New XElementBase() {m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble})

            ' The index maps to sub-commands the same way as in DrawPointXElement.
            Dim Index As Integer = CInt(inargs(0))

            If Index = 0 Then
                ExcuteCmdManager.DoCommand(New PutOnPoint(Me), MyBase.Param)
            ElseIf Index = 1 Then
                ExcuteCmdManager.DoCommand(New PutOnLine(Me), MyBase.Param)
            ElseIf Index = 2 Then
                ExcuteCmdManager.DoCommand(New PutOnArc(Me), MyBase.Param)
            ElseIf Index = 3 Then
                ExcuteCmdManager.DoCommand(New PutOnCircle(Me), MyBase.Param)
            ElseIf Index = 4 Then
                ExcuteCmdManager.DoCommand(New PutOnRectangle(Me), MyBase.Param)
            End If

            Return True
        End Function

        Public Overrides Function GetName() As String
            Return "绘制曲面构件"
        End Function

        ''' <summary>
        ''' Removes the hook and hides the panel, matching the two setup steps in Executing.
        ''' </summary>
        Protected Overrides Sub OnClosed()
            HookManager.RemoveChildrenHook(m_UiM.MainForm)

            m_UiM.ControlManage.SetVisible(AlriDor.EControlName.XElementPropertyAttrControl, False)

        End Sub

    End Class
    Partial Private Class PutOnPoint
        Inherits ExcuteSingleSubCmdBase
        ''' <summary>
        ''' Handle of the wall under the cursor, set by DynWorldDrawing. CommandRunning reads it to
        ''' attach a door or window; an empty string means no valid wall.
        ''' </summary>
        Private pBrickWallHandle As String = ""
        Public Sub New(ByVal parentExcute As IExcuteCommand)
            MyBase.New(parentExcute, True)
        End Sub
        ''' <summary>
        ''' Prompts for points until an exit state is reported. The symbol's ParentID picks the
        ''' branch: 0 makes independent foundations, 2 makes columns, 7 makes door/window holes in
        ''' walls. Other ParentID values start no prompt loop.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            ' With no symbol chosen there is nothing to place, so the command returns at once.
            If m_UiM.DrawParam.CurrNewXSymbleOfType Is Nothing Then
                Return
            End If

            ' Tracks whether any instance has been placed. AddInstanceEnd is raised with the
            ' entity only the first time, and with empty arguments on exit only if something was
            ' placed.
            Dim IsDraw As Boolean = False

            Dim mcdPoint1 As MxDrawUiPrPoint
            If m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 0 OrElse m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 2 Then
                mcdPoint1 = New MxDrawUiPrPointClass
                mcdPoint1.DynamicInputType = EnumMcDynamicInputType.CirCular
                mcdPoint1.InitUserDraw("点")
                ' Loops until an exit is reported. Prompt results whose exit state is not in the
                ' listed cases just prompt again.
                While True
                    If Not mcdPoint1.go = EnumMcUiPrStatus.McRTNORM Then
                        Select Case MxCustomMethod.GetExitCommandState(m_DbM.CptCadObj)
                            Case Global.RaldaZa.MxBase.MxExitState.ExcuteExit, Global.RaldaZa.MxBase.MxExitState.EscExecuteExit, Global.RaldaZa.MxBase.MxExitState.KeyHookExit, Global.RaldaZa.MxBase.MxExitState.CategoryExit
                                ' A placement was already reported, so exiting reports the end
                                ' with empty event arguments.
                                If IsDraw Then
                                    m_DbM.RaiseAddInstanceEnd(Me, New AddInstanceEndEventArgs)
                                End If

                                Return
                        End Select
                    Else
                        If m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 0 Then
                            Dim iFoundation1 As XInstanceIndependentFoundation = DrawXInstance.DrawIndependentFoundation(m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, insertPt1, m_UiM.DrawParam.PointCptRotateAngle,
                                                    m_UiM.DrawParam.PointCptIsMirror, Nothing)
                            Dim Entity1 As MxDrawEntity = iFoundation1.GetEntity()

                            ' If the new foundation lands on an existing component, a message says
                            ' it cannot be placed there and the entity is erased; the loop keeps
                            ' prompting.
                            If JudgePutOn(Entity1) Then
                                MsgBox("不能放在已有的构件之上", Constants.vbOKOnly, "提示")
                                Entity1.Erase()
                            Else
                                If Not IsDraw Then
                                    m_DbM.RaiseAddInstanceEnd(Me, New AddInstanceEndEventArgs(Entity1))
                                    IsDraw = True
                                End If

                            End If
                        ElseIf m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 2 Then
                            Dim iColunm As XInstanceColumn = DrawXInstance.DrawColunm(m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, insertPt1, m_UiM.DrawParam.PointCptRotateAngle,
                                                     m_UiM.DrawParam.PointCptIsMirror, Nothing)
                            Dim Entity As MxDrawEntity = iColunm.GetEntity()

                            If JudgePutOn(Entity) Then
                                MsgBox("不能放在已有的构件之上", Constants.vbOKOnly, "提示")
                                Entity.Erase()
                            Else
                                If Not IsDraw Then
                                    m_DbM.RaiseAddInstanceEnd(Me, New AddInstanceEndEventArgs(Entity))
                                    IsDraw = True
                                End If
                                ' After a column is accepted, SetClosePole is run on its entity;
                                ' rejected columns are erased before this point.
                                Dim SetClose As New SetClose
                                SetClose.SetClosePole(Entity)
                            End If
                        End If
                    End If

                End While
            End If

            ' Door/window branch. It is reached only when ParentID is not 0 or 2, because that
            ' loop above returns only on exit.
            If m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 7 Then
                ' Insert index 1 makes DynWorldDrawing use the first of the two offset points as
                ' insertPt1.
                m_UiM.DrawParam.PointCptInsertIndex = 1
                mcdPoint1 = New MxDrawUiPrPointClass
                mcdPoint1.DynamicInputType = EnumMcDynamicInputType.CirCular
                mcdPoint1.InitUserDraw("点")
                While True
                    If Not mcdPoint1.go = EnumMcUiPrStatus.McRTNORM Then
                        Select Case MxCustomMethod.GetExitCommandState(m_DbM.CptCadObj)
                            Case Global.RaldaZa.MxBase.MxExitState.ExcuteExit, Global.RaldaZa.MxBase.MxExitState.EscExecuteExit, Global.RaldaZa.MxBase.MxExitState.KeyHookExit, Global.RaldaZa.MxBase.MxExitState.CategoryExit
                                If IsDraw Then
                                    m_DbM.RaiseAddInstanceEnd(Me, New AddInstanceEndEventArgs)
                                End If

                                Return
                        End Select
                    ElseIf pBrickWallHandle <> "" Then
                        Dim geoBrick As MxDrawEntity = m_DbM.CptCadObj.HandleToObject(pBrickWallHandle)
                        Dim arrPts() As MxDrawPoint = XComponentParam.GetCurveComponentLocationPoints(geoBrick)
                        ' Projects insertPt1 onto the line through the wall's first two location
                        ' points, so the hole sits on that line and not at the raw cursor point.
                        Dim pedalPt As MxDrawPoint = MxMath.GeometryMath.GetPedalPoint(insertPt1.x, insertPt1.y, arrPts(0).x, arrPts(0).y, arrPts(1).x, arrPts(1).y)
                        Dim iDoorCpt As XInstanceDoorWindowHole = DrawXInstance.DrawDoorWindowHole(m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, geoBrick.ObjectID, pedalPt, Nothing)
                        Dim Entity As MxDrawEntity = iDoorCpt.GetEntity()

                        ' Same overlap rule as the other branches: the hole is erased if it sits
                        ' on an existing component.
                        If JudgePutOn(Entity) Then
                            MsgBox("不能放在已有的构件之上", Constants.vbOKOnly, "提示")
                            Entity.Erase()
                        Else

                            If Not IsDraw Then
                                m_DbM.RaiseAddInstanceEnd(Me, New AddInstanceEndEventArgs(Entity))
                                IsDraw = True
                            End If
                        End If
                    End If
                End While
            End If
        End Sub
        ''' <summary>
        ''' Live preview run on the control's dynamic-draw event. For ParentID 7 it also sets
        ''' insertPt1 and pBrickWallHandle, which CommandRunning reads after a point is accepted.
        ''' </summary>
        Protected Overrides Sub DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            ' Turns off the UCS icon whenever it is on.
            If MxCadSystemVar.GetBlnSysVar(m_DbM.CptCadObj, Global.RaldaZa.MxBase.MxCadSystemVar.MxblnSysVarName.UCSICON) Then
                MxCadSystemVar.SetBlnSysVar(m_DbM.CptCadObj, Global.RaldaZa.MxBase.MxCadSystemVar.MxblnSysVarName.UCSICON, False)
            End If
            Dim g As MxDrawWorldDraw = e.pWorldDraw

            ' Foundations and columns both preview their geometry at the cursor through DynPoint,
            ' drawn in the colour of their component type.
            If m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 0 Then
                Dim iFoundation As XSymbleIndependentFoundation = m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble
                Dim Geom As MxDrawPolyline = iFoundation.GetGeometry
                Dim sPoint As MxDrawPoint = iFoundation.GetInsertPt()
                Dim ePoint As MxDrawPoint = New MxDrawPointClass
                ePoint.x = e.dX
                ePoint.y = e.dY
                Dim DrawEntity As MxDrawHatch = DynPoint(Geom, sPoint, ePoint)
                ' The colour comes from the "标准构件" colour entry and is packed into one Int32
                ' before drawing.
                Dim CurrGjColor As System.Drawing.Color = m_DbM.SystemDb.GjColor.GetGjColorItemByType("标准构件").GetColor
                g.Color = LayerOperate.ConvertColorToInt32(CurrGjColor.R, CurrGjColor.G, CurrGjColor.B)

                g.DrawEntity(DrawEntity)
            ElseIf m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 2 Then
                Dim iColunm As XSymbleColunm = m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble
                Dim Geom As MxDrawPolyline = iColunm.GetGeometry
                Dim sPoint As MxDrawPoint = iColunm.GetInsertPt()

                Dim ePoint As MxDrawPoint = New MxDrawPointClass
                ePoint.x = e.dX
                ePoint.y = e.dY
                Dim DrawEntity As MxDrawHatch = DynPoint(Geom, sPoint, ePoint)
                Dim CurrGjColor As System.Drawing.Color = m_DbM.SystemDb.GjColor.GetGjColorItemByType("柱节点").GetColor
                g.Color = LayerOperate.ConvertColorToInt32(CurrGjColor.R, CurrGjColor.G, CurrGjColor.B)

                g.DrawEntity(DrawEntity)
            ElseIf m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 7 Then
                ' Set to 2 on every preview frame while a door or window is being placed.
                m_UiM.DrawParam.PointCptPtCount = 2
                ' Builds a comma-separated filter of the two wall layers on the active floor. For
                ' floor 3 this gives "n3-0墙体(粗),n3-0墙体(中)".
                Dim SysLayer As String = "n" & m_UiM.ActivityFloor & "-0墙体(粗)"
                SysLayer &= ",n" & m_UiM.ActivityFloor & "-0墙体(中)"
                Dim iDoorWindowHole As XSymbleDoorWindowHole = m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble
                Dim mousePoint As MxDrawPoint = New MxDrawPointClass
                mousePoint.x = e.dX
                mousePoint.y = e.dY
                ' Gathers wall entities near the cursor with a search value of 150; IsInSide then
                ' picks the one the cursor is in, if any.
                Dim arrEntity As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfPoint(mousePoint, 150, SysLayer, Nothing, False)
                Dim geoBrick As MxDrawEntity = IsInSide(arrEntity, mousePoint)
                Dim IsWindow As Boolean = False
                If TypeOf iDoorWindowHole Is XSymbleWindow Then
                    IsWindow = True
                End If
                Dim OrientPloyline As MxDrawPolyline = New MxDrawPolylineClass
                Dim orientAngle As Double = 0
                ' With a wall under the cursor, the profile uses that wall's width and angle and
                ' the wall's handle is kept.
                If Not geoBrick Is Nothing Then
                    Dim d_BrickWith As Double = XComponentParam.GetCurveComponentWith(m_DbM.CptCadObj, geoBrick.ObjectID)
                    orientAngle = XComponentParam.GetCurveComponentAng(m_DbM.CptCadObj, geoBrick.ObjectID)
                    If IsWindow Then
                        OrientPloyline = CreateGraphy.GetWindowProfile(d_BrickWith, iDoorWindowHole.Width, mousePoint, orientAngle)
                    Else
                        OrientPloyline = CreateGraphy.GetDoorProfile(d_BrickWith, iDoorWindowHole.Width, mousePoint, orientAngle)
                    End If
                    pBrickWallHandle = geoBrick.handle
                Else
                    ' With no wall, the profile uses a default width of 200 and angle 0, and the
                    ' handle is cleared so a click places nothing.
                    If IsWindow Then
                        OrientPloyline = CreateGraphy.GetWindowProfile(200, iDoorWindowHole.Width, mousePoint, orientAngle)
                    Else
                        OrientPloyline = CreateGraphy.GetDoorProfile(200, iDoorWindowHole.Width, mousePoint, orientAngle)
                    End If
                    pBrickWallHandle = ""
                End If

                ' Index 0 inserts at the cursor. Index 1 or 2 picks one of two points offset by
                ' half the hole width along the wall angle: width 900 gives an offset of 450, and
                ' index 2 takes arrPoint(1). The preview profile is moved to match.
                If m_UiM.DrawParam.PointCptInsertIndex = 0 Then

                    insertPt1 = mousePoint
                ElseIf m_UiM.DrawParam.PointCptInsertIndex = 1 OrElse m_UiM.DrawParam.PointCptInsertIndex = 2 Then
                    Dim arrPoint As List(Of MxDrawPoint) = XComponentParam.GetMcdCenterPoints(mousePoint, orientAngle, iDoorWindowHole.Width / 2)
                    insertPt1 = arrPoint(m_UiM.DrawParam.PointCptInsertIndex - 1)
                    OrientPloyline.Move(mousePoint, insertPt1)
                End If


                ' Clears the wall handle if the shifted insertPt1 falls outside the wall's profile
                ' polygon, so CommandRunning will not place the hole there.
                If Not geoBrick Is Nothing Then
                    Dim shpBrick As MxDrawCustomEntity = geoBrick
                    Dim poly As MxDrawPolyline = XComponentParam.GetComponentProfle(m_DbM.CptCadObj, shpBrick)
                    Dim _po As Boolean = MxMath.PolylineUtil.IsPointInPolygon2(insertPt1, poly, 1)
                    If Not _po Then
                        pBrickWallHandle = ""
                    End If

                End If

                ' The door/window outline is drawn in the "门窗" colour entry.
                Dim CurrGjColor As System.Drawing.Color = m_DbM.SystemDb.GjColor.GetGjColorItemByType("门窗").GetColor
                g.Color = LayerOperate.ConvertColorToInt32(CurrGjColor.R, CurrGjColor.G, CurrGjColor.B)

                g.DrawEntity(OrientPloyline)
            End If
        End Sub
    End Class

End Class
End Namespace
