' Interactive drawing sub-commands for axes and boards, plus helpers that turn a rectangle into
' edge polylines and a hatch. Each command keeps the points picked so far in a listPt field.
' CommandRunning fills that list through an MxDrawUiPrPoint loop, and DynWorldDrawing reads the
' same list to preview from the last pick to the cursor, so the count in the list decides both
' when geometry is built and when a preview appears. The axis-line command passes two picks to
' AxisHandle.DrawAxis and raises an add-instance event. The arc and circle commands build geometry
' from three or two picks. The board-line command chains segments and stores its last point in the
' shared draw parameters, so a later run resumes from it.
Imports BelneVia.Command
Imports BelneVia.Command.CmdParam
Imports CxFmCommon.Layer
Imports RenraRio
Imports AlriDor
Imports MxDrawXLib
Imports CadLib
Imports RenraRio.CxEvent
Imports BelneVia
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxGraphic
Imports CxFmCommon.Const
Imports RenraRio.Walls
Imports ZenriRen


Namespace CxFmLib
    Partial Public Class GeneralDrawingMethod

        Partial Private Class PutOnRectangle
            Inherits ExcuteSingleSubCmdBase

            ''' <summary>
            ''' Treats startPt and endPt as opposite corners of an axis-aligned rectangle, turns its
            ''' edges into two-point polylines shifted according to isUpOrCenterOrButton, and
            ''' returns them. It returns Nothing unless exactly one edge (degenerate input) or all
            ''' four edges produced a polyline.
            ''' </summary>
            Private Function GetlistLineByRectangle(ByVal startPt As MxDrawPoint, ByVal endPt As MxDrawPoint, ByVal halfWidth As Double) As List(Of MxDrawPolyline)
                Dim lineStartPt = New MxDrawPoint
                Dim lineEndPt = New MxDrawPoint
                Dim lineStartPt1 = New MxDrawPoint
                Dim lineEndPt1 = New MxDrawPoint
                ' Every non-degenerate branch gives the same corner order: top-left, bottom-left,
                ' bottom-right, top-right. For example, start (10,0) and end (0,5) give
                ' lineStartPt (0,5), lineEndPt (0,0), lineStartPt1 (10,0) and lineEndPt1 (10,5),
                ' and start (0,0) with end (10,5) gives the same four points. So the edges always
                ' run down the left side first and go counter-clockwise.
                If (startPt.y < endPt.y) Then
                    If (startPt.x > endPt.x) Then
                        lineStartPt.x = endPt.x
                        lineStartPt.y = endPt.y
                        lineEndPt.x = endPt.x
                        lineEndPt.y = startPt.y
                        lineStartPt1.x = startPt.x
                        lineStartPt1.y = startPt.y
                        lineEndPt1.x = startPt.x
                        lineEndPt1.y = endPt.y
                    ElseIf (startPt.x < endPt.x) Then
                        lineStartPt.x = startPt.x
                        lineStartPt.y = endPt.y
                        lineEndPt.x = startPt.x
                        lineEndPt.y = startPt.y
                        lineStartPt1.x = endPt.x
                        lineStartPt1.y = startPt.y
                        lineEndPt1.x = endPt.x
                        lineEndPt1.y = endPt.y
                    Else
                        ' With equal x, the corners collapse to the picked segment itself.
                        ' lineStartPt1 and lineEndPt1 stay unset, which is fine because the
                        ' single-edge path below never reads them.
                        lineStartPt.x = startPt.x
                        lineStartPt.y = startPt.y
                        lineEndPt.x = endPt.x
                        lineEndPt.y = endPt.y
                    End If
                ElseIf startPt.y > endPt.y Then
                    If (startPt.x > endPt.x) Then
                        lineStartPt.x = endPt.x
                        lineStartPt.y = startPt.y
                        lineEndPt.x = endPt.x
                        lineEndPt.y = endPt.y
                        lineStartPt1.x = startPt.x
                        lineStartPt1.y = endPt.y
                        lineEndPt1.x = startPt.x
                        lineEndPt1.y = startPt.y
                    ElseIf (startPt.x < endPt.x) Then
                        lineStartPt.x = startPt.x
                        lineStartPt.y = startPt.y
                        lineEndPt.x = startPt.x
                        lineEndPt.y = endPt.y
                        lineStartPt1.x = endPt.x
                        lineStartPt1.y = endPt.y
                        lineEndPt1.x = endPt.x
                        lineEndPt1.y = startPt.y
                    Else
                        ' Same degenerate handling as above for a vertical pick when startPt is
                        ' above endPt.
                        lineStartPt.x = startPt.x
                        lineStartPt.y = startPt.y
                        lineEndPt.x = endPt.x
                        lineEndPt.y = endPt.y
                    End If
                Else
                    ' Equal y values (a horizontal pick) also keep the segment as picked.
                    lineStartPt.x = startPt.x
                    lineStartPt.y = startPt.y
                    lineEndPt.x = endPt.x
                    lineEndPt.y = endPt.y
                End If

                Dim tempList1 = New List(Of MxDrawLine)

                ' A pick that shares an x or y value spans no area, so it becomes one edge instead
                ' of four.
                If (startPt.x = endPt.x) OrElse (startPt.y = endPt.y) Then
                    Dim line = New MxDrawLine
                    line.StartPoint = lineStartPt
                    line.EndPoint = lineEndPt
                    tempList1.Add(line)
                Else
                    ' The four edges chain end-to-start around the corners in the order fixed
                    ' above, closing back at lineStartPt.
                    Dim line = New MxDrawLine
                    Dim linePt1 = New MxDrawLine
                    Dim linePt2 = New MxDrawLine
                    Dim linePt3 = New MxDrawLine
                    line.StartPoint = lineStartPt
                    line.EndPoint = lineEndPt
                    linePt1.StartPoint = lineEndPt
                    linePt1.EndPoint = lineStartPt1
                    linePt2.StartPoint = lineStartPt1
                    linePt2.EndPoint = lineEndPt1
                    linePt3.StartPoint = lineEndPt1
                    linePt3.EndPoint = lineStartPt
                    tempList1.Add(line)
                    tempList1.Add(linePt1)
                    tempList1.Add(linePt2)
                    tempList1.Add(linePt3)
                End If

                Dim resultList As New List(Of MxDrawPolyline)
                For Each lineObj In tempList1
                    ' Two points per edge, and each edge becomes its own open polyline.
                    Dim ptArr(1) As MxDrawPoint
                    ' Mode 1 keeps the edge unchanged. Modes 0 and 2 pass halfWidth to
                    ' GetLineBoundPoints in different argument positions and keep a different pair
                    ' of the returned points, so the edge is shifted away from the picked line.
                    ' Any other mode value leaves ptArr unfilled.
                    If (m_UiM.DrawParam.isUpOrCenterOrButton = 0) Then ' 中线
                        Dim oldRect = MxMath.GeometryMath.GetLineBoundPoints(lineObj.StartPoint, lineObj.EndPoint, halfWidth, 0, 0, 0)
                        ptArr(0) = oldRect.Item(2)
                        ptArr(1) = oldRect.Item(3)
                    ElseIf (m_UiM.DrawParam.isUpOrCenterOrButton = 1) Then ' 上表面
                        ptArr(0) = lineObj.StartPoint
                        ptArr(1) = lineObj.EndPoint
                    ElseIf (m_UiM.DrawParam.isUpOrCenterOrButton = 2) Then
                        Dim oldRect = MxMath.GeometryMath.GetLineBoundPoints(lineObj.StartPoint, lineObj.EndPoint, 0, 0, halfWidth, 0)
                        ptArr(0) = oldRect.Item(0)
                        ptArr(1) = oldRect.Item(1)
                    End If
                    Dim polylineObj = PolylineUtil.NewPolyline(ptArr, False)
                    ' Edges for which NewPolyline returns Nothing are dropped, which lowers the
                    ' count checked below.
                    If polylineObj IsNot Nothing Then resultList.Add(polylineObj)

                Next

                ' A partial result, such as three of four edges, is rejected as a whole.
                If resultList.Count = 1 OrElse resultList.Count = 4 Then
                    Return resultList
                Else
                    Return Nothing
                End If
            End Function

            ''' <summary>
            ''' Builds a single-loop hatch whose boundary follows the polyline's vertices and then
            ''' gives it a transparency of 150.
            ''' </summary>
            Private Function GetHatch(ByVal drawPolyline As MxDrawPolyline) As MxDrawHatch
                Dim pViewEntBoundary As MxDrawResbuf = New MxDrawResbuf()
                For i As Integer = 0 To drawPolyline.NumVerts - 1
                    ' Each vertex is written together with its bulge, so arc segments of the
                    ' polyline stay curved in the hatch boundary.
                    pViewEntBoundary.AddPoint(drawPolyline.GetPointAt(i))
                    pViewEntBoundary.AddDouble(drawPolyline.GetBulgeAt(i))
                Next
                Dim hatch As MxDrawHatch = New MxDrawHatch()
                ' The boundary goes in as one loop with type 2.
                hatch.AppendLoop(2, pViewEntBoundary)
                GraphicEdit.SetHatchTransparency(hatch, 150)
                Return hatch
            End Function

        End Class

        ''' <summary>
        ''' Draws one axis from two picked points and then ends.
        ''' </summary>
        Private Class DrawingAxisLine '绘制轴线
            Inherits BelneVia.Command.ExcuteSingleSubCmdBase
            ''' <summary>
            ''' Points picked so far; CommandRunning appends to it, and DynWorldDrawing reads its
            ''' count to decide whether to preview.
            ''' </summary>
            Private listPt As List(Of MxDrawPoint)
            Public Sub New(ByVal parentExcute As BelneVia.Command.IExcuteCommand)
                MyBase.New(parentExcute, True)
                listPt = New List(Of MxDrawPoint)
            End Sub
            Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)

                Dim pt As MxDrawUiPrPoint = New MxDrawUiPrPoint
                pt.DynamicInputType = MCAD_DynamicInputType.MCAD_Dyn_XY
                pt.InitUserDraw("选择空间直线的起点和终点")
                ' Picking continues only while the prompt returns data; cancelling before the
                ' second pick ends the command without drawing.
                While pt.go() = MCAD_McUiPrStatus.K_DataIn
                    listPt.Add(pt.value)
                    Dim intColu As Integer = listPt.Count Mod 2
                    ' Reaching an even count means the last two picks form a pair; returning right
                    ' after means one command run draws one axis.
                    If (listPt.Count > 1) AndAlso (intColu = 0) Then

                        ' The axis takes the current AxisName, is shown with its end display on,
                        ' and starts with no interval dimensions.
                        Dim axis As RenraRio.XDbInstance.XInstanceAxis = AxisHandle.DrawAxis(listPt(listPt.Count - 2), listPt(listPt.Count - 1), m_UiM.DrawParam.AxisName, RenraRio.XDbInstance.EndShow.Show, New List(Of XDbInstance.AxisIntervalDim))
                        If (axis IsNot Nothing) Then
                            ' Listeners are told about the new entity only when DrawAxis returned
                            ' an axis.
                            m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs(axis.GetEntity))
                        End If
                        Return
                    End If
                End While

            End Sub

            Protected Overrides Sub DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)


                ' (Count + 1) Mod 2 is zero when the count is odd, i.e. one start point is waiting
                ' for its end. For example, a count of 1 gives 2 Mod 2 = 0, so a rubber-band line
                ' is drawn from that point to the cursor.
                Dim intColu As Integer = (listPt.Count + 1) Mod 2
                If (listPt.Count > 0) AndAlso (intColu = 0) Then
                    Dim pt1 As MxDrawPoint = listPt(listPt.Count - 1)
                    Dim pt2 As MxDrawPoint = New MxDrawPoint
                    pt2.x = e.dX
                    pt2.y = e.dY
                    Dim line As MxDrawLine = New MxDrawLine
                    line.StartPoint = pt1
                    line.EndPoint = pt2
                    ' The preview uses colour index 2 and a 0.30 mm lineweight; it is only drawn
                    ' for the frame and never added to the drawing.
                    line.Lineweight = MCAD_LWEIGHT.MCAD_LWEIGHT_0_30mm
                    Dim wd As MxDrawWorldDraw = e.pWorldDraw
                    wd.SetColorIndex(2)
                    wd.DrawEntity(line)

                End If

            End Sub

        End Class

        ''' <summary>
        ''' Builds an arc from three picks and then ends.
        ''' </summary>
        Public Class DrawingAxisArc '绘制轴线
            Inherits BelneVia.Command.ExcuteSingleSubCmdBase
            Private listPt As List(Of MxDrawPoint)
            Public Sub New(ByVal parentExcute As BelneVia.Command.IExcuteCommand)
                MyBase.New(parentExcute, True)
                listPt = New List(Of MxDrawPoint)
            End Sub
            Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)

                Dim pt As MxDrawUiPrPoint = New MxDrawUiPrPoint
                pt.DynamicInputType = MCAD_DynamicInputType.MCAD_Dyn_NoDyn
                pt.InitUserDraw("选择圆弧的起点")
                While pt.go() = MCAD_McUiPrStatus.K_DataIn
                    listPt.Add(pt.value)
                    Dim intColu As Integer = listPt.Count Mod 3
                    ' On every third pick the last three points are used, with the newest pick
                    ' passed as the middle argument. This matches the preview, where the cursor
                    ' fills that slot.
                    If (intColu = 0) Then
                        Dim arc = GraphicConstruct.ConstructArc(listPt(listPt.Count - 3), listPt(listPt.Count - 1), listPt(listPt.Count - 2))
                        Return
                    End If
                End While

            End Sub

            Protected Overrides Sub DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)

                ' (Count + 1) Mod 3 is zero when two points have been picked. For example, a count
                ' of 2 gives 3 Mod 3 = 0, so the preview arc runs through the first pick, the
                ' cursor and the second pick.
                Dim intColu As Integer = (listPt.Count + 1) Mod 3
                If (listPt.Count > 0) AndAlso (intColu = 0) Then
                    Dim cenPoint As MxDrawPoint = listPt(listPt.Count - 2)
                    If cenPoint Is Nothing Then Return

                    Dim rightPt As MxDrawPoint = listPt(listPt.Count - 1)
                    If rightPt Is Nothing Then Return

                    Dim wd As MxDrawWorldDraw = e.pWorldDraw
                    wd.DrawArc2(cenPoint.x, cenPoint.y, e.dX, e.dY, rightPt.x, rightPt.y)
                End If

            End Sub

        End Class

        ''' <summary>
        ''' Builds a circle from a centre pick and a radius pick, then ends.
        ''' </summary>
        Private Class DrawingAxisCircle '绘制轴线
            Inherits BelneVia.Command.ExcuteSingleSubCmdBase
            Private listPt As List(Of MxDrawPoint)
            Public Sub New(ByVal parentExcute As BelneVia.Command.IExcuteCommand)
                MyBase.New(parentExcute, True)
                listPt = New List(Of MxDrawPoint)
            End Sub
            Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
                Dim pt As MxDrawUiPrPoint = New MxDrawUiPrPoint
                pt.DynamicInputType = MCAD_DynamicInputType.MCAD_Dyn_XY
                pt.InitUserDraw("选择圆的中心点和半径点")
                While pt.go() = MCAD_McUiPrStatus.K_DataIn
                    listPt.Add(pt.value)
                    Dim intColu As Integer = listPt.Count Mod 2
                    ' An even count means a centre and its radius point are both present; the
                    ' radius is the distance between them.
                    If (intColu = 0) Then
                        Dim Radius As Double = MxMath.GeometryMath.CalcDistance(listPt(listPt.Count - 2), listPt(listPt.Count - 1), False)
                        Dim Circle = GraphicConstruct.ConstructCircle(listPt(listPt.Count - 2), Radius)
                        Return
                    End If
                End While

            End Sub

            Protected Overrides Sub DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)

                ' An odd count means only the centre is known, so the preview radius is the
                ' distance from it to the cursor. For example, a centre at (0,0) and the cursor at
                ' (3,4) give a radius of 5.
                Dim intColu As Integer = listPt.Count Mod 2
                If (listPt.Count > 0) AndAlso (intColu <> 0) Then
                    Dim wd As MxDrawWorldDraw = e.pWorldDraw
                    Dim dcX As Double = listPt(listPt.Count - 1).x - e.dX
                    Dim dcY As Double = listPt(listPt.Count - 1).y - e.dY
                    Dim Radius As Double = Math.Sqrt(Math.Pow(dcX, 2) + Math.Pow(dcY, 2))
                    wd.DrawCircle(listPt(listPt.Count - 1).x, listPt(listPt.Count - 1).y, Radius)
                End If

            End Sub

        End Class

        ''' <summary>
        ''' Draws a chain of board segments, one between each pair of consecutive picks, until the
        ''' user stops.
        ''' </summary>
        Public Class DrawingBoardLine
            Inherits BelneVia.Command.ExcuteSingleSubCmdBase
            ''' <summary>
            ''' Preview and segment colour; it keeps the default colour from the constructor when
            ''' BoardIsShow is none of 1 to 5.
            ''' </summary>
            Dim pColor As MxDrawMcCmColor
            Dim listPt As List(Of MxDrawPoint)
            Public Sub New(ByVal parentExcute As BelneVia.Command.IExcuteCommand)
                MyBase.New(parentExcute, True)
                pColor = New MxDrawMcCmColor()
                listPt = New List(Of MxDrawPoint)
            End Sub
            Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
                ' The toolbar button is shown checked while the command runs, and every exit path
                ' below sets it back to Default.
                m_UiM.BarItemManage.SetButtonStyle("m_btNewBoard", DevExpress.XtraBars.BarButtonStyle.Check)
                ' BoardIsShow picks both the segment colour and the guidance prompt; values 2, 3
                ' and 5 share the same colour.
                If (m_UiM.DrawParam.BoardIsShow = 1) Then
                    pColor = m_DbM.MxDraw.GetColorByComponentType(255, 255, 255)
                    m_UiM.GuidanceTool.SetInfo("选择板的起点")

                ElseIf (m_UiM.DrawParam.BoardIsShow = 2) OrElse (m_UiM.DrawParam.BoardIsShow = 3) Then '竖板与横板
                    pColor = m_DbM.MxDraw.GetColorByComponentType(255, 0, 255)
                    m_UiM.GuidanceTool.SetInfo("选择板中线的起点")
                ElseIf (m_UiM.DrawParam.BoardIsShow = 4) Then
                    pColor = m_DbM.MxDraw.GetColorByComponentType(128, 128, 128)
                    m_UiM.GuidanceTool.SetInfo("选择板边轮廓的起点")
                ElseIf (m_UiM.DrawParam.BoardIsShow = 5) Then
                    pColor = m_DbM.MxDraw.GetColorByComponentType(255, 0, 255)
                    m_UiM.GuidanceTool.SetInfo("选择板边中线的起点")
                End If

                ' Seeding the list with the stored last point makes the first new pick draw a
                ' segment that continues the previous run's chain.
                If (m_UiM.DrawParam.BoardLastPt IsNot Nothing) Then listPt.Add(m_UiM.DrawParam.BoardLastPt)

                Dim pt As MxDrawUiPrPoint = New MxDrawUiPrPoint
                pt.DynamicInputType = MCAD_DynamicInputType.MCAD_Dyn_XY
                pt.InitUserDraw("选择空间直线的起点和终点")
                Do
                    While pt.go() = MCAD_McUiPrStatus.K_DataIn
                        listPt.Add(pt.value)
                        ' The latest pick is stored in the shared draw parameters so a later run
                        ' can resume from it.
                        m_UiM.DrawParam.BoardLastPt = pt.value

                        ' From the second point on, each pick draws one segment from the previous
                        ' point to the new one.
                        If (listPt.Count > 1) Then
                            m_DbM.MxDraw.DrawCustomCurve(listPt(listPt.Count - 2), listPt(listPt.Count - 1), 0, pColor)
                        End If
                    End While

                    ' The exit state decides whether a stop ends the command or only breaks the
                    ' current chain.
                    Dim resStatus = MxCustomMethod.GetExitCommandState(m_DbM.CptCadObj)
                    ' Ctrl+C forgets the stored point. With points still in the list it only
                    ' clears them and resumes picking a fresh chain, so a second Ctrl+C with an
                    ' empty list ends the command.
                    If (resStatus = MxExitState.PressCtrlC) Then '退出命令
                        m_UiM.DrawParam.BoardLastPt = Nothing
                        If listPt.Count = 0 Then
                            m_UiM.BarItemManage.SetButtonStyle("m_btNewBoard", DevExpress.XtraBars.BarButtonStyle.Default)
                            Return
                        Else
                            listPt.Clear()
                            Continue Do
                        End If
                    End If
                    ' Any other way of leaving the prompt ends the command but keeps BoardLastPt,
                    ' so the next run continues from it.
                    m_UiM.BarItemManage.SetButtonStyle("m_btNewBoard", DevExpress.XtraBars.BarButtonStyle.Default)
                    Return
                Loop
            End Sub

            Protected Overrides Sub DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
                ' Preview line from the last point (including a seeded BoardLastPt) to the cursor,
                ' drawn in the board colour converted to an RGB integer.
                If (listPt.Count > 0) Then
                    Dim pt1 As MxDrawPoint = listPt(listPt.Count - 1)
                    Dim pt2 As MxDrawPoint = New MxDrawPoint
                    pt2.x = e.dX
                    pt2.y = e.dY
                    Dim line As MxDrawLine = New MxDrawLine
                    line.StartPoint = pt1
                    line.EndPoint = pt2
                    line.Lineweight = MCAD_LWEIGHT.MCAD_LWEIGHT_0_30mm
                    Dim wd As MxDrawWorldDraw = e.pWorldDraw
                    wd.Color = RaldaZa.MxBase.Layer.LayerOperate.ConvertColorToInt32(pColor.GetRed, pColor.GetGreen, pColor.GetBlue)
                    wd.DrawEntity(line)
                End If

            End Sub

        End Class

        Partial Public Class DrawingBoardArc
            Inherits BelneVia.Command.ExcuteSingleSubCmdBase
            ''' <summary>
            ''' Colour and picked points, set up in the same way as in DrawingBoardLine.
            ''' </summary>
            Dim pColor As MxDrawMcCmColor
            Dim listPt As List(Of MxDrawPoint)

            ''' <summary>
            ''' Like the other commands, passes True to the base constructor and starts with a
            ''' default colour and an empty point list.
            ''' </summary>
            Public Sub New(ByVal parentExcute As BelneVia.Command.IExcuteCommand)
                MyBase.New(parentExcute, True)
                pColor = New MxDrawMcCmColor()
                listPt = New List(Of MxDrawPoint)
            End Sub
        End Class

    End Class
End Namespace
