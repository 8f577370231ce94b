' Drawing-board commands let the user click out arcs, circles and rectangles on the drawing
' control and commit them as custom curves in a colour chosen from the board mode. Each command
' sets its toolbar button to checked style, loops on a point prompt until the prompt fails or is
' cancelled, and puts the button back to default style on the way out. Clicked points build up in
' the command's listPt. Both CommandRunning and the DynWorldDrawing preview read that list's count
' and parity to decide what to draw, so the two must agree on how many clicks make one shape. The
' arc command also passes its chain end to later runs through DrawParam.BoardLastPt.
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.Layer
Imports BelneVia.Command

Namespace CxFmLib
Partial Public Class GeneralDrawingMethod

#Region "画板-圆弧"

    ''' <summary>
    ''' 画板功能-圆弧
    ''' </summary>
    Partial Public Class DrawingBoardArc
        Inherits ExcuteSingleSubCmdBase


        ''' <summary>
        ''' 命令执行
        ''' </summary>
        ''' <param name="inObjs">调用命令时传递的参数，不同命令，参数不一样</param>
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            ' The button stays in checked style while the prompt loop runs; each exit path below
            ' sets it back to Default.
            m_UiM.BarItemManage.SetButtonStyle(Uid._7.Bar36, DevExpress.XtraBars.BarButtonStyle.Check)
            ' Board mode picks the stroke colour and the guidance text: 1 gives white, 2, 3 and 5
            ' give magenta, and 4 gives grey. Any other value leaves pColor as it was and shows no
            ' new message.
            If m_UiM.DrawParam.BoardIsShow = 1 Then
                pColor = m_DbM.MxDraw.GetColorByComponentType(255, 255, 255)
                m_UiM.GuidanceTool.SetInfo(Uid._5.Mesg50)
            ElseIf m_UiM.DrawParam.BoardIsShow = 2 Or m_UiM.DrawParam.BoardIsShow = 3 Then
                pColor = m_DbM.MxDraw.GetColorByComponentType(255, 0, 255)
                m_UiM.GuidanceTool.SetInfo(Uid._5.Mesg132)
            ElseIf m_UiM.DrawParam.BoardIsShow = 4 Then
                pColor = m_DbM.MxDraw.GetColorByComponentType(128, 128, 128)
                m_UiM.GuidanceTool.SetInfo(Uid._5.Mesg218)
            ElseIf m_UiM.DrawParam.BoardIsShow = 5 Then
                pColor = m_DbM.MxDraw.GetColorByComponentType(255, 0, 255)
                m_UiM.GuidanceTool.SetInfo(Uid._5.Mesg316)
            End If
            ' A point kept from an earlier run becomes the first point, so the new arc chain
            ' carries on from where the last one stopped.
            If m_UiM.DrawParam.BoardLastPt IsNot Nothing Then
                listPt.Add(m_UiM.DrawParam.BoardLastPt)
            End If
            Dim pUiPrPoint As MxDrawXLib.MxDrawUiPrPoint = New MxDrawXLib.MxDrawUiPrPoint
            pUiPrPoint.DynamicInputType = MxDrawXLib.MCAD_DynamicInputType.mcDynInputNone
            pUiPrPoint.InitUserDraw(Uid._5.Mesg106)
            Do
                ' A non-OK status is split by exit state: a break cancels the current chain, and
                ' any other status ends the command.
                If pUiPrPoint.go() <> MxDrawXLib.MCAD_McUiPrStatus.MXDRAW_PROMPTSTATUS_OK Then
                    Dim ExitState As MxExitState = MxCustomMethod.GetExitCommandState(m_DbM.CptCadObj)
                    ' The first break with points collected only clears them and keeps prompting,
                    ' which starts a fresh chain with no carried point; a break with an empty list
                    ' ends the command. BoardLastPt is cleared either way, so the next run does
                    ' not resume the abandoned chain.
                    If ExitState = MxExitState.BreakCommand Then
                        m_UiM.DrawParam.BoardLastPt = Nothing
                        If listPt.Count = 0 Then
                            m_UiM.BarItemManage.SetButtonStyle(Uid._7.Bar36, DevExpress.XtraBars.BarButtonStyle.Default)
                            Exit Sub
                        Else
                            listPt.Clear()
                        End If
                        Continue Do
                    End If
                    m_UiM.BarItemManage.SetButtonStyle(Uid._7.Bar36, DevExpress.XtraBars.BarButtonStyle.Default)
                    Exit Sub
                End If
                ' Each click is stored as the resume point; when an arc completes, the code below
                ' replaces it with the arc's far end.
                listPt.Add(pUiPrPoint.value())
                m_UiM.DrawParam.BoardLastPt = pUiPrPoint.value()
                ' The first arc needs three clicks and each later arc needs two more, so arcs are
                ' committed at counts 3, 5, 7 and so on, where (count + 1) Mod 2 is 0. At count 4
                ' the click is only stored.
                If listPt.Count > 2 Then
                    Dim bz As Integer = (listPt.Count + 1) Mod 2
                    ' For the first arc, clicks 1, 3 and 2 are passed in that order, so the third
                    ' click is the middle argument and the second click is the last. Example:
                    ' clicks A, B, C give ConstructArc(A, C, B), and B becomes the resume point.
                    If listPt.Count = 3 Then
                        m_UiM.DrawParam.BoardLastPt = listPt(listPt.Count - 2)
                        Dim pArc As MxDrawXLib.MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(listPt(listPt.Count - 3), listPt(listPt.Count - 1), listPt(listPt.Count - 2))
                        ' The arc is committed only when ConstructArc returns an object; its start
                        ' point, end point and a bulge from its angles turn it into one curve
                        ' segment.
                        If pArc IsNot Nothing Then
                            Dim dBulge = MxMath.PolylineUtil.GetBulge(pArc.StartAngle, pArc.EndAngle)
                            m_DbM.MxDraw.DrawCustomCurve(pArc.GetStartPoint, pArc.GetEndPoint, dBulge, pColor)
                        End If
                    ElseIf bz = 0 Then
                        m_UiM.DrawParam.BoardLastPt = listPt(listPt.Count - 2)
                        Dim pArc As MxDrawXLib.MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(listPt(listPt.Count - 4), listPt(listPt.Count - 1), listPt(listPt.Count - 2))
                        If pArc IsNot Nothing Then
                            Dim dBulge = MxMath.PolylineUtil.GetBulge(pArc.StartAngle, pArc.EndAngle)
                            m_DbM.MxDraw.DrawCustomCurve(pArc.GetStartPoint, pArc.GetEndPoint, dBulge, pColor)
                        End If
                    End If
                End If
            Loop
        End Sub


        ''' <summary>
        ''' 动态绘制鼠标移动中，确定当前的点，获取当前点，将要绘制的线或者框
        ''' </summary>
        ''' <param name="e">事件参数</param>
        Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            ' The preview follows the click logic. An odd count shows a straight rubber-band line
            ' from the current chain end to the cursor. An even count shows the arc the next click
            ' would finish, with the cursor in the middle argument slot.
            If listPt.Count > 0 Then
                Dim bz As Integer = listPt.Count Mod 2
                Dim vPoint As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
                vPoint.x = e.dX
                vPoint.y = e.dY
                If bz <> 0 Then
                    Dim vcPoint As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
                    ' With one point, the chain end is that point. From three points on, it is the
                    ' second-to-last point, which is the last arc's far end: index 1 at count 3
                    ' and index 3 at count 5.
                    If listPt.Count > 2 Then
                        vcPoint = listPt(listPt.Count - 2)
                    Else
                        vcPoint = listPt(listPt.Count - 1)
                    End If
                    Dim pLine = New MxDrawXLib.MxDrawLine
                    pLine.StartPoint = vcPoint
                    pLine.EndPoint = vPoint
                    pLine.Lineweight = 30
                    Dim worldDraw As MxDrawXLib.MxDrawWorldDraw = e.pWorldDraw
                    ' The board colour is turned into the integer form the world-draw context
                    ' takes, and the preview uses lineweight 30.
                    worldDraw.Color = LayerOperate.ConvertColorToInt32(pColor.GetRed(), pColor.GetGreen(), pColor.GetBlue())
                    worldDraw.DrawEntity(pLine)
                Else
                    ' At count 2 the previewed arc runs from the first click to the second. At 4,
                    ' 6 and so on it runs from the chain end at count - 3 to the latest click.
                    If listPt.Count = 2 Then
                        Dim pArc As MxDrawXLib.MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(listPt(listPt.Count - 2), vPoint, listPt(listPt.Count - 1))
                        If pArc IsNot Nothing Then
                            pArc.Lineweight = 30
                            Dim worldDraw As MxDrawXLib.MxDrawWorldDraw = e.pWorldDraw
                            worldDraw.Color = LayerOperate.ConvertColorToInt32(pColor.GetRed(), pColor.GetGreen(), pColor.GetBlue())
                            worldDraw.DrawEntity(pArc)
                        End If
                    Else
                        Dim pArc As MxDrawXLib.MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(listPt(listPt.Count - 3), vPoint, listPt(listPt.Count - 1))
                        If pArc IsNot Nothing Then
                            pArc.Lineweight = 30
                            Dim worldDraw As MxDrawXLib.MxDrawWorldDraw = e.pWorldDraw
                            worldDraw.Color = LayerOperate.ConvertColorToInt32(pColor.GetRed(), pColor.GetGreen(), pColor.GetBlue())
                            worldDraw.DrawEntity(pArc)
                        End If
                    End If

                End If

            End If
        End Sub

    End Class
#End Region

#Region "画板-圆"

    ''' <summary>
    ''' 画板功能-圆
    ''' </summary>
    Public Class DrawingBoardCircle
        Inherits ExcuteSingleSubCmdBase

        ''' <summary>
        ''' 颜色
        ''' </summary>
        Dim pColor As MxDrawXLib.MxDrawMcCmColor
        ''' <summary>
        ''' 记录点
        ''' </summary>
        Dim listPt As List(Of MxDrawXLib.MxDrawPoint)

        ''' <summary>
        ''' 画板功能-圆
        ''' </summary>
        ''' <param name="parentExcute"></param>
        Public Sub New(ByVal parentExcute As IExcuteCommand)
            ' Each command starts with its own empty point list and a blank colour, which
            ' CommandRunning replaces according to the board mode.
            MyBase.New(parentExcute, True)

            pColor = New MxDrawXLib.MxDrawMcCmColor
            listPt = New List(Of MxDrawXLib.MxDrawPoint)
        End Sub
        ''' <summary>
        ''' 命令执行
        ''' </summary>
        ''' <param name="inObjs">调用命令时传递的参数，不同命令，参数不一样</param>
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            m_UiM.BarItemManage.SetButtonStyle(Uid._7.Bar33, DevExpress.XtraBars.BarButtonStyle.Check)
            If m_UiM.DrawParam.BoardIsShow = 1 Then
                pColor = m_DbM.MxDraw.GetColorByComponentType(255, 255, 255)
                m_UiM.GuidanceTool.SetInfo(Uid._5.Mesg50)
            ElseIf m_UiM.DrawParam.BoardIsShow = 2 Or m_UiM.DrawParam.BoardIsShow = 3 Then
                pColor = m_DbM.MxDraw.GetColorByComponentType(255, 0, 255)
                m_UiM.GuidanceTool.SetInfo(Uid._5.Mesg132)
            ElseIf m_UiM.DrawParam.BoardIsShow = 4 Then
                pColor = m_DbM.MxDraw.GetColorByComponentType(128, 128, 128)
                m_UiM.GuidanceTool.SetInfo(Uid._5.Mesg218)
            ElseIf m_UiM.DrawParam.BoardIsShow = 5 Then
                pColor = m_DbM.MxDraw.GetColorByComponentType(255, 0, 255)
                m_UiM.GuidanceTool.SetInfo(Uid._5.Mesg316)
            End If
            Dim pUiPrPoint As MxDrawXLib.MxDrawUiPrPoint = New MxDrawXLib.MxDrawUiPrPoint
            pUiPrPoint.DynamicInputType = MxDrawXLib.MCAD_DynamicInputType.mcDynInputDistance
            pUiPrPoint.InitUserDraw(Uid._5.Mesg98)
            ' Any non-OK prompt status ends the loop. Clicks come in pairs, centre first and then
            ' a point on the rim, and listPt is never cleared, so parity alone tells which click
            ' is which.
            Do While (pUiPrPoint.go() = MxDrawXLib.MCAD_McUiPrStatus.MXDRAW_PROMPTSTATUS_OK)
                listPt.Add(pUiPrPoint.value())
                Dim bz As Integer = listPt.Count Mod 2
                If bz = 0 Then
                    Dim radio As Double
                    ' The radius is the distance from the centre (count - 2) to the rim click
                    ' (count - 1). Example: centre (0,0) and rim (3,4) give 5, so the four
                    ' quadrant points are left (-5,0), bottom (0,-5), right (5,0) and top (0,5).
                    radio = MxMath.GeometryMath.CalcDistance(listPt(listPt.Count - 2), listPt(listPt.Count - 1), False)
                    Dim vPoint1 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
                    Dim vPoint2 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
                    Dim vPoint3 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
                    Dim vPoint4 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
                    vPoint1.x = listPt(listPt.Count - 2).x - radio
                    vPoint1.y = listPt(listPt.Count - 2).y
                    vPoint2.x = listPt(listPt.Count - 2).x
                    vPoint2.y = listPt(listPt.Count - 2).y - radio
                    vPoint3.x = listPt(listPt.Count - 2).x + radio
                    vPoint3.y = listPt(listPt.Count - 2).y
                    vPoint4.x = listPt(listPt.Count - 2).x
                    vPoint4.y = listPt(listPt.Count - 2).y + radio
                    ' The circle is committed as two half-circle segments, each with distinct
                    ' endpoints: top, left, bottom for the left half, and bottom, right, top for
                    ' the right half.
                    Dim pArc As MxDrawXLib.MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(vPoint4, vPoint1, vPoint2)
                    If pArc IsNot Nothing Then
                        m_DbM.MxDraw.DrawCustomCurve(pArc.GetStartPoint, pArc.GetEndPoint, MxMath.PolylineUtil.GetBulge(pArc.StartAngle, pArc.EndAngle), pColor)
                    End If
                    Dim pArcc As MxDrawXLib.MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(vPoint2, vPoint3, vPoint4)
                    If pArcc IsNot Nothing Then
                        m_DbM.MxDraw.DrawCustomCurve(pArcc.GetStartPoint, pArcc.GetEndPoint, MxMath.PolylineUtil.GetBulge(pArcc.StartAngle, pArcc.EndAngle), pColor)
                    End If
                End If

            Loop
            ' This line is reached on any non-OK status, including cancel, so the button returns
            ' to Default style.
            m_UiM.BarItemManage.SetButtonStyle(Uid._7.Bar33, DevExpress.XtraBars.BarButtonStyle.Default)


        End Sub

        ''' <summary>
        ''' 动态绘制鼠标移动中，确定当前的点，获取当前点，将要绘制的线或者框
        ''' </summary>
        ''' <param name="e">事件参数</param>
        Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            ' A rubber-band circle is shown only after a centre click (odd count). It is centred
            ' on that point, with the cursor on its rim.
            Dim bz As Integer = listPt.Count Mod 2
            If listPt.Count > 0 AndAlso bz <> 0 Then
                Dim vPoint As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
                vPoint.x = e.dX
                vPoint.y = e.dY
                Dim dblDis = MxMath.GeometryMath.CalcDistance(listPt(listPt.Count - 1), vPoint, False)
                Dim pCircle = MxGraphic.GraphicConstruct.ConstructCircle(listPt(listPt.Count - 1), dblDis)
                pCircle.Lineweight = 30

                Dim worldDraw As MxDrawXLib.MxDrawWorldDraw = e.pWorldDraw
                worldDraw.Color = LayerOperate.ConvertColorToInt32(pColor.GetRed(), pColor.GetGreen(), pColor.GetBlue())
                worldDraw.DrawEntity(pCircle)
            End If


        End Sub

    End Class
#End Region

#Region "画板-矩形"

    ''' <summary>
    ''' 画板功能-矩形
    ''' </summary>
    Public Class DrawingBoardRectangle
        Inherits ExcuteSingleSubCmdBase

        ''' <summary>
        ''' 颜色
        ''' </summary>
        Dim pColor As MxDrawXLib.MxDrawMcCmColor
        ''' <summary>
        ''' 记录点
        ''' </summary>
        Dim listPt As List(Of MxDrawXLib.MxDrawPoint)

        ''' <summary>
        ''' 画板功能-矩形
        ''' </summary>
        ''' <param name="parentExcute"></param>
        Public Sub New(ByVal parentExcute As IExcuteCommand)
            MyBase.New(parentExcute, True)

            pColor = New MxDrawXLib.MxDrawMcCmColor
            listPt = New List(Of MxDrawXLib.MxDrawPoint)
        End Sub
        ''' <summary>
        ''' 命令执行
        ''' </summary>
        ''' <param name="inObjs">调用命令时传递的参数，不同命令，参数不一样</param>
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            ' The colour and guidance text are chosen from the board mode in the same way as in
            ' the other board commands.
            m_UiM.BarItemManage.SetButtonStyle(Uid._7.Bar32, DevExpress.XtraBars.BarButtonStyle.Check)
            If m_UiM.DrawParam.BoardIsShow = 1 Then
                pColor = m_DbM.MxDraw.GetColorByComponentType(255, 255, 255)
                m_UiM.GuidanceTool.SetInfo(Uid._5.Mesg50)
            ElseIf m_UiM.DrawParam.BoardIsShow = 2 Or m_UiM.DrawParam.BoardIsShow = 3 Then
                pColor = m_DbM.MxDraw.GetColorByComponentType(255, 0, 255)
                m_UiM.GuidanceTool.SetInfo(Uid._5.Mesg132)
            ElseIf m_UiM.DrawParam.BoardIsShow = 4 Then
                pColor = m_DbM.MxDraw.GetColorByComponentType(128, 128, 128)
                m_UiM.GuidanceTool.SetInfo(Uid._5.Mesg218)
            ElseIf m_UiM.DrawParam.BoardIsShow = 5 Then
                pColor = m_DbM.MxDraw.GetColorByComponentType(255, 0, 255)
                m_UiM.GuidanceTool.SetInfo(Uid._5.Mesg316)
            End If
            Dim pUiPrPoint As MxDrawXLib.MxDrawUiPrPoint = New MxDrawXLib.MxDrawUiPrPoint
            pUiPrPoint.DynamicInputType = MxDrawXLib.MCAD_DynamicInputType.mcDynInputDistance
            pUiPrPoint.InitUserDraw(Uid._5.Mesg12)
            ' Clicks come in pairs of opposite corners, and an even count completes a rectangle.
            Do While (pUiPrPoint.go() = MxDrawXLib.MCAD_McUiPrStatus.MXDRAW_PROMPTSTATUS_OK)
                listPt.Add(pUiPrPoint.value())
                Dim bz As Integer = listPt.Count Mod 2
                If bz = 0 Then
                    Dim vPoint1 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
                    Dim vPoint2 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
                    ' The other two corners are built by swapping coordinates between the pair.
                    ' Example: (0,0) and (4,2) give vPoint1 (0,2) and vPoint2 (4,0). The four
                    ' straight segments, each with bulge 0, then join each clicked corner to both
                    ' of these.
                    vPoint1.x = listPt(listPt.Count - 2).x
                    vPoint1.y = listPt(listPt.Count - 1).y
                    vPoint2.x = listPt(listPt.Count - 1).x
                    vPoint2.y = listPt(listPt.Count - 2).y
                    m_DbM.MxDraw.DrawCustomCurve(listPt(listPt.Count - 2), vPoint1, 0, pColor)
                    m_DbM.MxDraw.DrawCustomCurve(listPt(listPt.Count - 2), vPoint2, 0, pColor)
                    m_DbM.MxDraw.DrawCustomCurve(listPt(listPt.Count - 1), vPoint1, 0, pColor)
                    m_DbM.MxDraw.DrawCustomCurve(listPt(listPt.Count - 1), vPoint2, 0, pColor)
                End If
            Loop
            m_UiM.BarItemManage.SetButtonStyle(Uid._7.Bar32, DevExpress.XtraBars.BarButtonStyle.Default)

        End Sub

        ''' <summary>
        ''' 动态绘制鼠标移动中，确定当前的点，获取当前点，将要绘制的线或者框
        ''' </summary>
        ''' <param name="e">事件参数</param>
        Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            ' After the first corner, the preview is a four-point polyline through the fixed
            ' corner, (corner x, cursor y), the cursor and (cursor x, corner y).
            Dim bz As Integer = listPt.Count Mod 2
            If listPt.Count > 0 AndAlso bz <> 0 Then
                Dim vPoint As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
                vPoint.x = e.dX
                vPoint.y = e.dY
                Dim vPoint2 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
                Dim vPoint3 As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
                vPoint2.x = listPt(listPt.Count - 1).x
                vPoint2.y = vPoint.y
                vPoint3.x = vPoint.x
                vPoint3.y = listPt(listPt.Count - 1).y
                Dim aPoints As List(Of MxDrawXLib.MxDrawPoint) = New List(Of MxDrawXLib.MxDrawPoint)
                aPoints.Add(listPt(listPt.Count - 1))
                aPoints.Add(vPoint2)
                aPoints.Add(vPoint)
                aPoints.Add(vPoint3)
                ' True closes the polyline, so the fourth edge back to the fixed corner is also
                ' drawn.
                Dim pRecltangle = MxMath.PolylineUtil.NewPolyline(aPoints.ToArray(), True)
                pRecltangle.Lineweight = 30

                Dim worldDraw As MxDrawXLib.MxDrawWorldDraw = e.pWorldDraw
                worldDraw.Color = LayerOperate.ConvertColorToInt32(pColor.GetRed(), pColor.GetGreen(), pColor.GetBlue())
                worldDraw.DrawEntity(pRecltangle)

            End If
        End Sub

    End Class
#End Region
End Class
End Namespace
