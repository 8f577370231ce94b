' Lets the user place foundation beams, beams, core walls and brick walls in a CAD view by picking
' points, either as arc-shaped chains (PutOnArc) or as point pairs that each yield two arcs
' (PutOnCircle). PutOnArc's CommandRunning collects picks into the shared listPt and builds an
' element whenever an odd count of at least three is reached. Its DynWorldDrawing reads the same
' listPt, the isReturn flag and the up/center/down setting to draw a translucent preview of the
' next segment under the cursor. m_UiM.DrawParam.CurveCptLastPt carries a point across runs, so a
' new run can continue where the last one stopped. Both commands raise AddInstanceEnd once with
' the first entity placed, and once more with empty arguments on exit if anything was placed.
Imports AxMxDrawXLib
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxGraphic
Imports RenraRio
Imports RenraRio.CxEvent
Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble
Imports RenraRio.XDbSymbleGroup
Imports RenraRio.XDbSymbleType
Imports CxFmToolDM.LibC
Imports MxDrawXLib
Imports RaldaZa.MxBase.Layer
Imports BelneVia.Command
Namespace CxFmLib
Partial Public Class GeneralDrawingMethod
#Region "基础构件配置"
#Region "上（下）弧形基础梁"
    Partial Private Class PutOnArc
        Inherits ExcuteSingleSubCmdBase
        ''' <summary>
        ''' Runs the point-picking loop. A single Esc ends the current chain and sets isReturn, so
        ''' the next picked point starts a new list. A second Esc, an Esc with nothing picked, or a
        ''' new-command or keyword exit leaves the command. Any other non-OK exit state falls
        ''' through and prompts again.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            ' Nothing happens without a chosen element type, and only the four parent types tested
            ' below are handled; any other type returns at once.
            If m_UiM.DrawParam.CurrNewXSymbleOfType Is Nothing Then Exit Sub
            Dim returnValue = False
            If m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = GeneralDrawingMethod.XSymbleTypeEnum._xSymbleTypeBeamFoundation OrElse
               m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = GeneralDrawingMethod.XSymbleTypeEnum._xSymbleTypeBeam OrElse
               m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = GeneralDrawingMethod.XSymbleTypeEnum._xSymbleTypeCoreWall OrElse
               m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = GeneralDrawingMethod.XSymbleTypeEnum._XSymbleTypeBrickWall Then
                ' drawCount counts prompts in this run, plus one for a carried-over point. It is 1
                ' only on the first prompt of a run without a carried point, which is when Esc
                ' should leave immediately.
                Dim drawCount As Integer = 0
                ' Seeds the chain with the point where the previous run stopped. With a carried
                ' point the first prompt already sees drawCount = 2, so an Esc there only ends the
                ' chain.
                If m_UiM.DrawParam.CurveCptLastPt IsNot Nothing Then
                    listPt.Add(m_UiM.DrawParam.CurveCptLastPt)
                    drawCount = drawCount + 1
                End If
                Dim myUiPrPoint As New MxDrawUiPrPoint
                myUiPrPoint.DynamicInputType = MCAD_DynamicInputType.McUiDynamicInput_Cartesian
                myUiPrPoint.InitUserDraw("输入弧上点：")
                Do
                    drawCount = drawCount + 1
                    Dim status As MCAD_McUiPrStatus = myUiPrPoint.go
                    ' Called after every prompt, before the status is checked; the Esc branch
                    ' below pairs it with ClosePressEscExitExcute when it only ends the chain.
                    CType(inObjs(0), ExcuteCommandInfo).StartPressEscExitExcute()
                    If status <> MCAD_McUiPrStatus.mcOk Then
                        Dim exitState As MxExitState = MxCustomMethod.GetExitCommandState(m_DbM.CptCadObj)
                        ' These exit states leave at once without clearing CurveCptLastPt, so the
                        ' next run still continues from the last point.
                        If exitState = MxExitState.ExitState_None OrElse exitState = MxExitState.ExitState_NewCommand OrElse exitState = MxExitState.ExitState_KeyWord Then
                            If returnValue = True Then m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs())
                            Return
                        End If
                        ' Esc forgets the carried point so the next run starts fresh, and switches
                        ' orthogonal mode off if it was on.
                        If exitState = MxExitState.ExitState_Esc Then
                            m_UiM.DrawParam.CurveCptLastPt = Nothing
                            If MxCadSystemVar.GetBlnSysVar(m_DbM.CptCadObj, MxCadSystemVar.MxblnSysVarName.ORTHOMODE) = True Then
                                MxCadSystemVar.SetBlnSysVar(m_DbM.CptCadObj, MxCadSystemVar.MxblnSysVarName.ORTHOMODE, False)
                            End If
                            ' A set isReturn means an earlier Esc already ended the chain, so this
                            ' is the second Esc in a row.
                            If isReturn Or drawCount = 1 Then
                                If returnValue = True Then m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs())
                                Return
                            Else
                                CType(inObjs(0), ExcuteCommandInfo).ClosePressEscExitExcute()
                                isReturn = True
                            End If
                        End If
                    Else
                        ' This is the first pick after an Esc-ended chain, so the old points are
                        ' dropped and the new chain is not joined to the old one.
                        If isReturn Then
                            isReturn = False
                            listPt.Clear()
                        End If
                        listPt.Add(myUiPrPoint.value)
                        m_UiM.DrawParam.CurveCptLastPt = myUiPrPoint.value
                        ' Builds an element when the count is odd and at least 3, that is after
                        ' points 3, 5, 7 and so on. Even counts only wait for the next pick while
                        ' the preview shows an arc.
                        If listPt.Count > 2 AndAlso (listPt.Count + 1) Mod 2 = 0 Then
                            '根据Pt创建参数化梁
                            If m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = GeneralDrawingMethod.XSymbleTypeEnum._xSymbleTypeBeamFoundation Then
                                Dim beamFoundationSymb As XSymbleFoundationBeam = CType(m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleFoundationBeam)
                                ' GetArcPolyline turns the whole point list and the full element
                                ' width into a profile. When it returns Nothing, the new point
                                ' stays in listPt and the loop simply prompts again.
                                Dim profile As MxDrawPolyline = GeneralDrawingMethod.GetArcPolyline(listPt, beamFoundationSymb.Width)
                                If profile Is Nothing Then Continue Do
                                ' The second-to-last point becomes the carried point, the same
                                ' point the preview starts from next: listPt(1) after 3 points,
                                ' listPt(3) after 5 points.
                                m_UiM.DrawParam.CurveCptLastPt = listPt.Item(listPt.Count - 2)
                                Dim ent As MxDrawEntity = DrawXInstance.DrawFoundationBeam(beamFoundationSymb, New MxDrawPolyline() {profile}).GetEntity
                                ' An element that overlaps existing ones is erased after a
                                ' warning. The picked point remains in listPt, and CurveCptLastPt
                                ' has already moved.
                                If GeneralDrawingMethod.JudgePutOn(ent) = True Then
                                    MsgBox("图元不能重叠放置！", , "提示")
                                    ent.Erase()
                                    Continue Do
                                End If
                                ' Only the first element placed in this run is reported with its
                                ' entity. The exit paths later send one more event with empty
                                ' arguments.
                                If returnValue = False Then
                                    m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs(ent))
                                    returnValue = True
                                End If
                            ElseIf m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = GeneralDrawingMethod.XSymbleTypeEnum._xSymbleTypeBeam Then
                                Dim beamSymb As XSymbleBeam = CType(m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleBeam)
                                Dim profile As MxDrawPolyline = GeneralDrawingMethod.GetArcPolyline(listPt, beamSymb.Width)
                                If profile Is Nothing Then Continue Do
                                m_UiM.DrawParam.CurveCptLastPt = listPt.Item(listPt.Count - 2)
                                Dim beamIns As XInstanceBeam = DrawXInstance.DrawBeam(beamSymb, New MxDrawPolyline() {profile})
                                Dim ent As MxDrawEntity = beamIns.GetEntity
                                If GeneralDrawingMethod.JudgePutOn(ent) = True Then
                                    MsgBox("图元不能重叠放置！", , "提示")
                                    ent.Erase()
                                    Continue Do
                                End If
                                If returnValue = False Then
                                    m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs(ent))
                                    returnValue = True
                                End If
                                ' Beams, core walls and brick walls get a SetClose pass on the new
                                ' entity after the overlap check; foundation beams do not.
                                Dim write As New SetClose
                                write.SetCloseBeam(ent)
                            ElseIf m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = GeneralDrawingMethod.XSymbleTypeEnum._xSymbleTypeCoreWall Then
                                Dim wallsymb As XSymbleCoreWall = CType(m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleCoreWall)
                                Dim profile As MxDrawPolyline = GeneralDrawingMethod.GetArcPolyline(listPt, wallsymb.Width)
                                If profile Is Nothing Then Continue Do
                                m_UiM.DrawParam.CurveCptLastPt = listPt.Item(listPt.Count - 2)
                                Dim ent As MxDrawEntity = DrawXInstance.DrawCoreWall(wallsymb, profile, Nothing).GetEntity
                                If GeneralDrawingMethod.JudgePutOn(ent) = True Then
                                    MsgBox("图元不能重叠放置！", , "提示")
                                    ent.Erase()
                                    Continue Do
                                End If
                                If returnValue = False Then
                                    m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs(ent))
                                    returnValue = True
                                End If

                                Dim write As New SetClose
                                write.SetCloseCoreWall(ent)
                            ElseIf m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = GeneralDrawingMethod.XSymbleTypeEnum._XSymbleTypeBrickWall Then
                                Dim bricksymb As XSymbleBrickWall = CType(m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleBrickWall)
                                Dim profile As MxDrawPolyline = GeneralDrawingMethod.GetArcPolyline(listPt, bricksymb.Width)
                                If profile Is Nothing Then Continue Do
                                m_UiM.DrawParam.CurveCptLastPt = listPt.Item(listPt.Count - 2)
                                Dim Ins As XInstanceBrickWall = DrawXInstance.DrawBrickWall(bricksymb, profile, Nothing)
                                Dim ent As MxDrawEntity = Ins.GetEntity
                                If GeneralDrawingMethod.JudgePutOn(ent) = True Then
                                    MsgBox("图元不能重叠放置！", , "提示")
                                    ent.Erase()
                                    Continue Do
                                End If
                                If returnValue = False Then
                                    m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs(ent))
                                    returnValue = True
                                End If

                                Dim write As New SetClose
                                write.SetCloseBrickWall(ent)
                            End If
                        End If
                    End If
                Loop
            End If
        End Sub
        ''' <summary>
        ''' Draws the live preview on each cursor move as a translucent hatch, built from listPt,
        ''' the cursor position and the up/center/down setting. It reads state that CommandRunning
        ''' writes, so nothing is shown while isReturn is set or before the first point.
        ''' </summary>
        Protected Overrides Sub DynWorldDrawing(e As _DMxDrawXEvents_DynWorldDrawEvent)
            If m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = GeneralDrawingMethod.XSymbleTypeEnum._xSymbleTypeBeamFoundation OrElse
                  m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = GeneralDrawingMethod.XSymbleTypeEnum._xSymbleTypeBeam OrElse
                  m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = GeneralDrawingMethod.XSymbleTypeEnum._xSymbleTypeCoreWall OrElse
                  m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = GeneralDrawingMethod.XSymbleTypeEnum._XSymbleTypeBrickWall Then
                If isReturn = True Then Return
                If listPt.Count = 0 Then Return
                Dim wordDraw As MxDrawWorldDraw = e.pWorldDraw
                Dim width As Double = 0
                ' Each type takes its preview colour from the system colour table by its type
                ' name. width becomes half the element width, so a 240 wide wall gives width =
                ' 120.
                If m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = XSymbleTypeEnum._xSymbleTypeBeamFoundation Then
                    Dim tmpcolor As Color = m_DbM.SystemDb.GjColor.GetGjColorItemByType("XSymbleFoundationBeam").GetColor
                    wordDraw.Color = LayerOperate.ConvertColorToInt32(tmpcolor.R, tmpcolor.G, tmpcolor.B)
                    Dim beamFoundationSymb As XSymbleFoundationBeam = CType(m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleFoundationBeam)
                    width = beamFoundationSymb.Width / 2
                ElseIf m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = XSymbleTypeEnum._xSymbleTypeBeam Then
                    Dim tmpcolor As Color = m_DbM.SystemDb.GjColor.GetGjColorItemByType("XSymbleBeam").GetColor
                    wordDraw.Color = LayerOperate.ConvertColorToInt32(tmpcolor.R, tmpcolor.G, tmpcolor.B)
                    Dim beamSymb As XSymbleBeam = CType(m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleBeam)
                    width = beamSymb.Width / 2
                ElseIf m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = XSymbleTypeEnum._xSymbleTypeCoreWall Then
                    Dim tmpcolor As Color = m_DbM.SystemDb.GjColor.GetGjColorItemByType("XSymbleCoreWall").GetColor
                    wordDraw.Color = LayerOperate.ConvertColorToInt32(tmpcolor.R, tmpcolor.G, tmpcolor.B)
                    Dim wallsymb As XSymbleCoreWall = CType(m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleCoreWall)
                    width = wallsymb.Width / 2
                ElseIf m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = XSymbleTypeEnum._XSymbleTypeBrickWall Then
                    Dim tmpcolor As Color = m_DbM.SystemDb.GjColor.GetGjColorItemByType("XSymbleBrickWall").GetColor
                    wordDraw.Color = LayerOperate.ConvertColorToInt32(tmpcolor.R, tmpcolor.G, tmpcolor.B)
                    Dim bricksymb As XSymbleBrickWall = CType(m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleBrickWall)
                    width = bricksymb.Width / 2
                End If
                Dim dynamicPt As New MxDrawPoint
                dynamicPt.x = e.dX
                dynamicPt.y = e.dY
                Dim myPtsPl As New MxDrawPolyline
                '外弧
                If (listPt.Count + 2) Mod 2 = 0 Then
                    Dim arc As New MxDrawArc
                    Dim arcOrientation As String = ""
                    ' With 2 points the arc uses listPt(0), cursor, listPt(1). With 4 points it
                    ' uses listPt(1), cursor, listPt(3), starting again at the point stored in
                    ' CurveCptLastPt after the third pick.
                    If listPt.Count = 2 Then
                        arc = GraphicConstruct.ConstructArc(listPt.Item(listPt.Count - 2), dynamicPt, listPt.Item(listPt.Count - 1))
                        arcOrientation = GeneralDrawingMethod.JudgePtOrientation(listPt.Item(listPt.Count - 2), dynamicPt, listPt.Item(listPt.Count - 1))
                    Else
                        arc = GraphicConstruct.ConstructArc(listPt.Item(listPt.Count - 3), dynamicPt, listPt.Item(listPt.Count - 1))
                        arcOrientation = GeneralDrawingMethod.JudgePtOrientation(listPt.Item(listPt.Count - 3), dynamicPt, listPt.Item(listPt.Count - 1))
                    End If
                    ' Without a constructible arc, nothing is drawn this frame.
                    If arc Is Nothing Then Return
                    ' For up or down alignment, the radius shifts by half the width, and the
                    ' direction of the shift depends on whether JudgePtOrientation returns the
                    ' clockwise string. For example, up, clockwise, radius 1000 and width 120 give
                    ' 880. Center alignment leaves the radius as constructed.
                    If m_UiM.DrawParam.isUpOrCenterOrButton = XDbCommon.XUIEnum._eXsymbleUp Then
                        If arcOrientation = "顺时针" Then
                            arc.Radius = arc.Radius - width
                        Else
                            arc.Radius = arc.Radius + width
                        End If
                    ElseIf m_UiM.DrawParam.isUpOrCenterOrButton = XDbCommon.XUIEnum._eXsymbleDown Then
                        If arcOrientation = "顺时针" Then
                            arc.Radius = arc.Radius + width
                        Else
                            arc.Radius = arc.Radius - width
                        End If
                    End If
                    Dim arcPl As MxDrawPolyline = MxMath.PolylineUtil.NewPolyline(arc)
                    ' The arc, converted to a polyline, is offset by the half width to form the
                    ' closed band outline that the hatch fills.
                    myPtsPl = XComponentParam.GetOffsetProfile(arcPl, width)
                ElseIf (listPt.Count + 3) Mod 2 = 0 Then
                    If listPt.Count = 1 Then
                        Dim myPts As New MxDrawPoints
                        If m_UiM.DrawParam.isUpOrCenterOrButton = XDbCommon.XUIEnum._eXsymbleUp Then
                            ' The width arguments put the full width on one side for up, half on
                            ' each side for center, and the full width on the other side for down.
                            ' With width 120 they are (240,0,0,0), (120,0,120,0) or (0,0,240,0).
                            myPts = MxMath.GeometryMath.GetLineBoundPoints(listPt.Item(listPt.Count - 1), dynamicPt, width * 2, 0, 0, 0)
                        ElseIf m_UiM.DrawParam.isUpOrCenterOrButton = XDbCommon.XUIEnum._eXsymbleCenter Then
                            myPts = MxMath.GeometryMath.GetLineBoundPoints(listPt.Item(listPt.Count - 1), dynamicPt, width, 0, width, 0)
                        ElseIf m_UiM.DrawParam.isUpOrCenterOrButton = XDbCommon.XUIEnum._eXsymbleDown Then
                            myPts = MxMath.GeometryMath.GetLineBoundPoints(listPt.Item(listPt.Count - 1), dynamicPt, 0, 0, width * 2, 0)
                        End If
                        myPtsPl = MxMath.PolylineUtil.NewPolyline(myPts, True)
                    Else
                        Dim myPts As New MxDrawPoints
                        If m_UiM.DrawParam.isUpOrCenterOrButton = XDbCommon.XUIEnum._eXsymbleUp Then
                            myPts = MxMath.GeometryMath.GetLineBoundPoints(listPt.Item(listPt.Count - 2), dynamicPt, width * 2, 0, 0, 0)
                        ElseIf m_UiM.DrawParam.isUpOrCenterOrButton = XDbCommon.XUIEnum._eXsymbleCenter Then
                            myPts = MxMath.GeometryMath.GetLineBoundPoints(listPt.Item(listPt.Count - 2), dynamicPt, width, 0, width, 0)
                        ElseIf m_UiM.DrawParam.isUpOrCenterOrButton = XDbCommon.XUIEnum._eXsymbleDown Then
                            myPts = MxMath.GeometryMath.GetLineBoundPoints(listPt.Item(listPt.Count - 2), dynamicPt, 0, 0, width * 2, 0)
                        End If
                        myPtsPl = MxMath.PolylineUtil.NewPolyline(myPts, True)
                    End If
                End If
                ' If the outline helpers yield Nothing, no preview is drawn this frame.
                If myPtsPl Is Nothing Then Return
                ' Each vertex is added as a point followed by its bulge, so the arc segments of
                ' the outline carry over into the hatch boundary.
                Dim resBuf As New MxDrawResbuf
                For i As Integer = 0 To myPtsPl.NumVerts - 1
                    resBuf.AddPoint(myPtsPl.GetPointAt(i))
                    resBuf.AddDouble(myPtsPl.GetBulgeAt(i))
                Next
                Dim pHatch As New MxDrawHatch
                pHatch.AppendLoop(2, resBuf)
                ' Transparency 150 keeps the existing drawing visible under the preview.
                RaldaZa.MxBase.MxGraphic.GraphicEdit.SetHatchTransparency(pHatch, 150)
                wordDraw.DrawEntity(pHatch)
            End If
        End Sub
    End Class
#End Region
#Region "异形基础梁"
    Partial Private Class PutOnCircle
        Inherits ExcuteSingleSubCmdBase
        ''' <summary>
        ''' True when no unpaired point is pending; it decides what a cancelled prompt does.
        ''' </summary>
        Dim isFirst As Boolean = True
        ''' <summary>
        ''' Passed to GetTwoArcByCircle as its width argument; it starts at 0.
        ''' </summary>
        Dim pWidth As Double = 0
        ''' <summary>
        ''' Creates listPt here so the point list exists before the first prompt.
        ''' </summary>
        Sub New(parentExcute As IExcuteCommand)
            MyBase.New(parentExcute)

            ' 此调用是设计器所必需的。
            InitializeComponent()

            ' 在 InitializeComponent() 调用之后添加任何初始化。
            listPt = New List(Of MxDrawPoint)
        End Sub
        ''' <summary>
        ''' Picks points in pairs and hands each completed pair to GetTwoArcByCircle. Each of the
        ''' two returned arcs becomes a separate element of the chosen type. A cancelled prompt
        ''' drops a pending first point, or ends the command when none is pending.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            If m_UiM.DrawParam.CurrNewXSymbleOfType Is Nothing Then Exit Sub
            Dim returnValue = False
            If m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = GeneralDrawingMethod.XSymbleTypeEnum._xSymbleTypeBeamFoundation OrElse
               m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = GeneralDrawingMethod.XSymbleTypeEnum._xSymbleTypeBeam OrElse
               m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = GeneralDrawingMethod.XSymbleTypeEnum._xSymbleTypeCoreWall OrElse
               m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = GeneralDrawingMethod.XSymbleTypeEnum._XSymbleTypeBrickWall Then
                Dim myUiPrPoint As New MxDrawUiPrPoint
                myUiPrPoint.DynamicInputType = MCAD_DynamicInputType.McUiDynamicInput_Cartesian
                myUiPrPoint.InitUserDraw("输入异形梁上点：")
                Do
                    ' Any non-OK prompt result counts as a cancel here; the exit state is not
                    ' inspected.
                    If myUiPrPoint.go = MCAD_McUiPrStatus.mcOk Then
                        listPt.Add(myUiPrPoint.value)
                        ' listPt is not cleared after a successful pair, so pairs are the 1st and
                        ' 2nd points, then the 3rd and 4th, and so on. The last two items are
                        ' always the current pair.
                        If listPt.Count Mod 2 = 0 Then
                            isFirst = True
                            ' The newest point is passed first and the earlier point second.
                            Dim arcList = GetTwoArcByCircle(listPt.Item(listPt.Count - 1), listPt.Item(listPt.Count - 2), pWidth)
                            ' When no circle is obtained, the message is shown and the whole list
                            ' is dropped, which keeps later pairs aligned with even counts.
                            If arcList Is Nothing Then
                                MsgBox("未成功获取外接圆！", , "提示")
                                listPt.Clear()
                            Else
                                ' Each arc gets its own polyline, so the two halves are drawn as
                                ' two independent instances of the same symbol.
                                Dim myPline1 As MxDrawPolyline = MxMath.PolylineUtil.NewPolyline(arcList.Item(0))
                                Dim myPline2 As MxDrawPolyline = MxMath.PolylineUtil.NewPolyline(arcList.Item(1))
                                '根据Arc创建参数化梁
                                If m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = GeneralDrawingMethod.XSymbleTypeEnum._xSymbleTypeBeamFoundation Then
                                    Dim beamFoundationSymb As XSymbleFoundationBeam = CType(m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleFoundationBeam)
                                    Dim beamIns As XInstanceFoundationBeam = DrawXInstance.DrawFoundationBeam(beamFoundationSymb, New MxDrawPolyline() {myPline1})
                                    Dim beamIns2 As XInstanceFoundationBeam = DrawXInstance.DrawFoundationBeam(beamFoundationSymb, New MxDrawPolyline() {myPline2})
                                    ' As in PutOnArc, only the first instance placed in the run is
                                    ' reported with its entity.
                                    If returnValue = False Then
                                        m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs(beamIns.GetEntity()))
                                        returnValue = True
                                    End If
                                ElseIf m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = GeneralDrawingMethod.XSymbleTypeEnum._xSymbleTypeBeam Then
                                    Dim beamSymb As XSymbleBeam = CType(m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleBeam)
                                    Dim beamEnt As MxDrawEntity = DrawXInstance.DrawBeam(beamSymb, New MxDrawPolyline() {myPline1}).GetEntity()
                                    Dim beamEnt2 As MxDrawEntity = DrawXInstance.DrawBeam(beamSymb, New MxDrawPolyline() {myPline2}).GetEntity()
                                    If returnValue = False Then
                                        m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs(beamEnt))
                                        returnValue = True
                                    End If
                                    ' Both new beam entities get SetClose. The wall branches below
                                    ' do the same, but foundation beams do not.
                                    Dim write As New SetClose
                                    write.SetCloseBeam(beamEnt)
                                    write.SetCloseBeam(beamEnt2)
                                ElseIf m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = GeneralDrawingMethod.XSymbleTypeEnum._xSymbleTypeCoreWall Then
                                    Dim wallsymb As XSymbleCoreWall = CType(m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleCoreWall)
                                    Dim wallEnt As MxDrawEntity = DrawXInstance.DrawCoreWall(wallsymb, myPline1, Nothing).GetEntity
                                    Dim wallEnt2 As MxDrawEntity = DrawXInstance.DrawCoreWall(wallsymb, myPline2, Nothing).GetEntity

                                    If returnValue = False Then
                                        m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs(wallEnt))
                                        returnValue = True
                                    End If

                                    Dim write As New SetClose
                                    write.SetCloseCoreWall(wallEnt)
                                    write.SetCloseCoreWall(wallEnt2)
                                ElseIf m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = GeneralDrawingMethod.XSymbleTypeEnum._XSymbleTypeBrickWall Then
                                    Dim bricksymb As XSymbleBrickWall = CType(m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble, XSymbleBrickWall)
                                    Dim brickEnt As MxDrawEntity = DrawXInstance.DrawBrickWall(bricksymb, myPline1, Nothing).GetEntity
                                    Dim brickEnt2 As MxDrawEntity = DrawXInstance.DrawBrickWall(bricksymb, myPline2, Nothing).GetEntity
                                    If returnValue = False Then
                                        m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs(brickEnt))
                                        returnValue = True
                                    End If

                                    Dim write As New SetClose
                                    write.SetCloseBrickWall(brickEnt)
                                    write.SetCloseBrickWall(brickEnt2)
                                End If
                            End If
                        Else
                            ' An odd count means a first point is waiting for its partner.
                            isFirst = False
                        End If
                    Else
                        ' With no pending point, a cancel ends the command and sends one empty
                        ' AddInstanceEnd if anything was placed.
                        If isFirst = True Then
                            If returnValue = True Then m_DbM.RaiseAddInstanceEnd(Me, New RenraRio.CxEvent.AddInstanceEndEventArgs())
                            Return
                        Else
                            ' With a pending point, a cancel discards it along with all earlier
                            ' points, and prompting continues.
                            isFirst = True
                            listPt.Clear()
                        End If
                    End If
                Loop
            End If
        End Sub
    End Class
#End Region
#End Region
End Class
End Namespace
