Imports BelneVia.Command
Imports BelneVia.Hook
Imports RenraRio
Imports CxFmFunctionLibraryDM
Imports CxFmToolDM
Imports AlriDor
Imports DevExpress.XtraEditors.Filtering.Templates
Imports MxDrawXLib
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.NetExtension
Imports System.Windows.Forms
Imports ZenriRen

Namespace CxFmLib
Partial Public Class GeneralDrawingMethod
#Region "通用绘图"
    ''' <summary>
    ''' The timer for mouse mover
    ''' </summary>
    Private Shared Timer As New System.Windows.Forms.Timer

    ''' <summary>
    ''' 绘制图元构件(点画、线画、填充画)
    ''' </summary>
    Public Shared Sub PutOnDrawingGeneral(ByVal pDrawingType As Integer, Optional ByVal pName As String = Nothing, Optional ByVal isFirstDraw As Boolean = True)
        ' Any positive BoardIsShow puts the request in board mode, so the axis and component
        ' branches run only when it is zero or below; types 1 to 4 map to board line, arc, circle
        ' and rectangle, and any other type does nothing here.
        If m_UiM.DrawParam.BoardIsShow > 0 Then
            If pDrawingType = 1 Then
                DBoardLine()
            ElseIf pDrawingType = 2 Then
                DBoardArc()
            ElseIf pDrawingType = 3 Then
                ' Circle and rectangle clear BoardLastPt first, so these shapes start with no
                ' stored previous board point.
                m_UiM.DrawParam.BoardLastPt = Nothing
                DBoardCircle()
            ElseIf pDrawingType = 4 Then
                m_UiM.DrawParam.BoardLastPt = Nothing
                DBoardRectangle()
            End If

        Else
            ' In axis mode a Nothing pName keeps the axis name already stored, and type 4 or any
            ' type above 3 does nothing.
            If DrawAxisForm.isOpen Then
                If pName IsNot Nothing Then
                    m_UiM.DrawParam.AxisName = pName
                End If

                If pDrawingType = 1 Then
                    DLine()
                ElseIf pDrawingType = 2 Then
                    DArc()
                ElseIf pDrawingType = 3 Then
                    DCircle()
                End If

            Else
                ' The placement fields are reset only on a first draw; DrawPointCpt passes False
                ' so the mirror, angle and insert index it has just stored survive.
                If isFirstDraw Then
                    m_UiM.DrawParam.PointCptRotateAngle = 0
                    m_UiM.DrawParam.PointCptInsertIndex = 1
                    m_UiM.DrawParam.PointCptPtCount = 0
                    m_UiM.DrawParam.PointCptIsMirror = False
                End If

                ' Each guard returns silently, with no message, when there is no active panel, the
                ' panel is in check mode, or the active node has no symbol.
                If m_UiM Is Nothing Then Return
                If m_UiM.ActivityDockPanal Is Nothing Then Return
                If m_UiM.ActivityDockPanal.IsCheckModel Then Return

                If m_UiM.ActivityCptNode.NewXSymbleOfType Is Nothing Then Return
                If m_UiM.ActivityCptNode.NewXSymbleOfType.myXSymble Is Nothing Then Return

                ' A change of symbol is detected by comparing handles; the new symbol is cached,
                ' and for ParentID 1, 3, 4 or 5 the last curve point is cleared so the next curve
                ' does not join the previous one. With an unchanged symbol, types 3 and 4 still
                ' clear that point.
                If m_UiM.DrawParam.CurrNewXSymbleOfType Is Nothing OrElse m_UiM.ActivityCptNode.NewXSymbleOfType.myXSymble.GetHandle <> m_UiM.DrawParam.CurrNewXSymbleOfType.myXSymble.GetHandle Then
                    m_UiM.DrawParam.CurrNewXSymbleOfType = m_UiM.ActivityCptNode.NewXSymbleOfType
                    If m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 1 OrElse m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 3 OrElse m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 4 OrElse m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 5 Then
                        m_UiM.DrawParam.CurveCptLastPt = Nothing
                    End If

                ElseIf pDrawingType = 3 OrElse pDrawingType = 4 Then
                    m_UiM.DrawParam.CurveCptLastPt = Nothing
                End If

                ' The activity name is matched against localized strings: the first group runs
                ' DrawCurveXElement and the second DrawPointXElement, each receiving pDrawingType
                ' unchanged; an activity in neither group draws nothing.
                Select Case m_UiM.ActivityType
                    Case Is = Language.GetString(2216), Language.GetString(2206), Language.GetString(2222), Language.GetString(2230)
                        ExcuteCmdManager.Excute(m_DbM.CptCadObj, GetType(DrawCurveXElement), pDrawingType)
                    Case Is = Language.GetString(2194), Language.GetString(2182), Language.GetString(2246)
                        ExcuteCmdManager.Excute(m_DbM.CptCadObj, GetType(DrawPointXElement), pDrawingType)
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' 键盘抬起（镜像、插入点切换、旋转）
    ''' </summary>
    Public Shared Sub HookKeyUp2(ByVal e As KeyBoardEventArgs)
        ' J flips the mirror flag, and each key branch then calls UpdateDynWorldDraw so the
        ' preview shows the new state at once.
        If e.KeyCode = Keys.J Then
            If m_UiM.DrawParam.PointCptIsMirror Then
                m_UiM.DrawParam.PointCptIsMirror = False
            Else
                m_UiM.DrawParam.PointCptIsMirror = True
            End If
            MxCustomMethod.UpdateDynWorldDraw(m_DbM.CptCadObj)
        ElseIf e.KeyCode = Keys.F4 Then
            ' F4 steps the insert index through 0 to PointCptPtCount and wraps; with a count of 3
            ' it goes 1, 2, 3, 0, 1, and with a count of 0 it stays at 0.
            m_UiM.DrawParam.PointCptInsertIndex += 1
            If m_UiM.DrawParam.PointCptInsertIndex > m_UiM.DrawParam.PointCptPtCount Then m_UiM.DrawParam.PointCptInsertIndex = 0
            ' The same key also cycles the side value 0, 1, 2, 0, the value the polyline, arc and
            ' hatch helpers read.
            m_UiM.DrawParam.isUpOrCenterOrButton += 1
            If m_UiM.DrawParam.isUpOrCenterOrButton > 2 Then m_UiM.DrawParam.isUpOrCenterOrButton = 0
            MxCustomMethod.UpdateDynWorldDraw(m_DbM.CptCadObj)
        ElseIf e.KeyCode = Keys.Space Then
            ' Space adds a quarter turn and wraps at a full turn, so 270 becomes 360 and then 0.
            m_UiM.DrawParam.PointCptRotateAngle += 90
            If m_UiM.DrawParam.PointCptRotateAngle >= 360 Then
                m_UiM.DrawParam.PointCptRotateAngle -= 360
            End If
            MxCustomMethod.UpdateDynWorldDraw(m_DbM.CptCadObj)
        End If
    End Sub

    ''' <summary>
    ''' Restarts the shared timer, then calls WinAPI.ImitateMouseAction with a Move action and both
    ''' coordinates zero.
    ''' </summary>
    Private Shared Sub Timertick()
        Timer.Start()
        WinAPI.ImitateMouseAction(WinAPI.MouseActionType.Move, 0, 0, False)
    End Sub

    ''' <summary>
    ''' 绘制点构件
    ''' </summary>
    ''' <param name="pRotate"></param>
    ''' <param name="isMirror"></param>
    ''' <param name="pInsertPtIndex"></param>
    Public Shared Sub DrawPointCpt(Optional ByVal isMirror As Boolean = False, Optional ByVal pRotate As Double = 0, Optional ByVal pInsertPtIndex As Integer = 0)
        ' The values are stored before the call, and drawing type 0 matches no board or axis case,
        ' so only the component branch can act on it.
        m_UiM.DrawParam.PointCptIsMirror = isMirror
        m_UiM.DrawParam.PointCptRotateAngle = pRotate
        m_UiM.DrawParam.PointCptInsertIndex = pInsertPtIndex
        PutOnDrawingGeneral(0, , False)
    End Sub


    ''' <summary>
    ''' 绘制曲线构件
    ''' </summary>
    Public Shared Sub DrawCurveCpt(ByVal pDrawStyle As Integer)
        ' The side value is set before dispatch so the curve helpers read it; the current draw
        ' type is passed on as its integer value.
        m_UiM.DrawParam.isUpOrCenterOrButton = pDrawStyle
        PutOnDrawingGeneral(CType(m_UiM.CurrentDrawType, Integer))
    End Sub
    ''' <summary>
    ''' 选择面板边界
    ''' </summary>
    Private Shared Function selMyBoardLine() As MxDrawPolyline
        ' The component control is made current before filtering, since GetAllEntity1 is given no
        ' control to search.
        m_DbM.CptCadObj.MakeCurrentOcx()
        Dim allEntityList As List(Of MxDrawEntity) = GraphicFilter.GetAllEntity1(Language.GetString(8484))
        If allEntityList Is Nothing Then
            MsgBox(Language.GetString(8512), 0, Language.GetString(1268))
            Return Nothing
        End If

        ' The array is sized for every entity found, but only lines and arcs are stored from the
        ' front, so slots at the end stay Nothing when other entity types are present.
        Dim polyCurve(allEntityList.Count - 1) As MxDrawCurve
        Dim index2 As Integer = 0
        For i = 0 To allEntityList.Count - 1

            If TypeOf allEntityList(i) Is MxDrawLine Then
                polyCurve(index2) = CType(allEntityList(i), MxDrawCurve)
                index2 += 1

            ElseIf TypeOf allEntityList(i) Is MxDrawArc Then
                polyCurve(index2) = CType(allEntityList(i), MxDrawCurve)
                index2 += 1
            End If

        Next

        ' GetSingleMaxArea receives the collected lines and arcs, and its result is returned as
        ' the board, which can be Nothing.
        Dim board As MxDrawPolyline = CloseClass.GetSingleMaxArea(polyCurve)

        Return board
    End Function

    ''' <summary>
    ''' 判断放置后是否重合
    ''' </summary>
    ''' <param name="selObj"></param>
    ''' <returns> True重合
    ''' </returns>
    Private Shared Function JudgePutOn(ByVal selObj As MxDrawEntity) As Boolean
        ' The display is refreshed before the profile of the placed entity is read; an entity with
        ' no profile counts as not overlapping.
        m_DbM.CptCadObj.UpdateDisplay()
        Dim linePoly As MxDrawPolyline = XComponentParam.GetComponentProfle(m_DbM.CptCadObj, selObj)
        If linePoly Is Nothing Then Return False
        Dim allEntityList As List(Of MxDrawEntity) = GraphicFilter.GetAllEntity1(Language.GetString(2988) & m_UiM.ActivityFloor & m_UiM.ActivityType, Language.GetString(1286))
        If allEntityList IsNot Nothing Then
            ' Only entities on the active floor and activity are checked, and the placed entity is
            ' skipped by handle; ParentID 0 or 2 reports any intersection, while every other
            ' ParentID reports only a profile identical to the placed one.
            If m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 0 OrElse m_UiM.DrawParam.CurrNewXSymbleOfType.ParentID = 2 Then '非融合构件  
                For Each entity As MxDrawEntity In allEntityList
                    If entity.handle = selObj.handle Then Continue For
                    Dim poly As MxDrawPolyline = XComponentParam.GetComponentProfle(m_DbM.CptCadObj, entity)
                    If poly Is Nothing Then Continue For
                    If MxMath.GeometryMath.IsEntityInserct(linePoly, poly) Then Return True
                Next
            Else '融合构件
                For Each entity As MxDrawEntity In allEntityList
                    If entity.handle = selObj.handle Then Continue For
                    Dim poly As MxDrawPolyline = XComponentParam.GetComponentProfle(m_DbM.CptCadObj, entity)
                    If poly Is Nothing Then Continue For
                    If MxMath.PolylineUtil.IsSamePolyline(linePoly, poly) Then Return True
                Next
            End If
        Else
            Return False
        End If

        Return False
    End Function

    ''' <summary>
    ''' 获取直线轮廓
    ''' </summary>
    Private Shared Function GetLinePolyline(ByVal lisPt As List(Of MxDrawPoint), ByVal pWidth As Integer) As MxDrawPolyline
        ' The last two points form the segment, so the list needs at least two; style 0 takes
        ' bound points 2 and 3 from a half-width offset, style 1 returns the centreline itself,
        ' and style 2 takes points 0 and 1 from the offset on the other side. A width of 200 gives
        ' an offset of 100.
        Dim linePt(1) As MxDrawPoint
        If m_UiM.DrawParam.isUpOrCenterOrButton = 0 Then
            Dim ptList As MxDrawPoints = MxMath.GeometryMath.GetLineBoundPoints(lisPt(lisPt.Count - 2), lisPt(lisPt.Count - 1), pWidth / 2, 0, 0, 0)
            linePt(0) = ptList.Item(2)
            linePt(1) = ptList.Item(3)
        ElseIf m_UiM.DrawParam.isUpOrCenterOrButton = 1 Then
            Dim ptList As MxDrawPoints = MxMath.GeometryMath.GetLineBoundPoints(lisPt(lisPt.Count - 2), lisPt(lisPt.Count - 1), pWidth / 2, 0, pWidth / 2, 0)
            linePt(0) = lisPt(lisPt.Count - 2)
            linePt(1) = lisPt(lisPt.Count - 1)
        ElseIf m_UiM.DrawParam.isUpOrCenterOrButton = 2 Then
            Dim ptList As MxDrawPoints = MxMath.GeometryMath.GetLineBoundPoints(lisPt(lisPt.Count - 2), lisPt(lisPt.Count - 1), 0, 0, pWidth / 2, 0)
            linePt(0) = ptList.Item(0)
            linePt(1) = ptList.Item(1)
        End If
        Dim poly As MxDrawPolyline = MxMath.PolylineUtil.NewPolyline(linePt)

        Return poly
    End Function
    ''' <summary>
    '''获取圆弧轮廓
    ''' </summary>
    Private Shared Function GetArcPolyline(ByVal lisPt As List(Of MxDrawPoint), ByVal pWidth As Integer) As MxDrawPolyline
        ' With more than three points the arc runs through the fourth-last, second-last and last
        ' points; otherwise it uses the third-last, so at least three points are needed.
        ' Orientation always uses the last three points.
        Dim arc As New MxDrawArc
        Dim sign As String = ""
        If lisPt.Count > 3 Then
            arc = GraphicConstruct.ConstructArc(lisPt(lisPt.Count - 4), lisPt(lisPt.Count - 1), lisPt(lisPt.Count - 2))
            sign = JudgePtOrientation(lisPt(lisPt.Count - 3), lisPt(lisPt.Count - 2), lisPt(lisPt.Count - 1))
        Else
            arc = GraphicConstruct.ConstructArc(lisPt(lisPt.Count - 3), lisPt(lisPt.Count - 1), lisPt(lisPt.Count - 2))
            sign = JudgePtOrientation(lisPt(lisPt.Count - 3), lisPt(lisPt.Count - 2), lisPt(lisPt.Count - 1))
        End If

        If arc IsNot Nothing Then
            ' The orientation string decides whether the radius grows or shrinks, with style 2
            ' doing the opposite of style 0; for radius 1000 and width 200, style 0 with the
            ' positive result gives 1100, otherwise 900, and style 1 keeps 1000.
            If m_UiM.DrawParam.isUpOrCenterOrButton = 0 Then
                If sign = Language.GetString(8532) Then
                    arc.Radius = arc.Radius + pWidth / 2
                Else
                    arc.Radius = arc.Radius - pWidth / 2
                End If
            ElseIf m_UiM.DrawParam.isUpOrCenterOrButton = 2 Then
                If sign = Language.GetString(8532) Then
                    arc.Radius = arc.Radius - pWidth / 2
                Else
                    arc.Radius = arc.Radius + pWidth / 2
                End If
            End If
            Return MxMath.PolylineUtil.NewPolyline(arc)
        Else
            Return Nothing
        End If


    End Function

    ''' <summary>
    '''获取线构件Hatch
    ''' </summary>
    Private Shared Function GetLineHatch(ByVal lisPt As List(Of MxDrawPoint), ByVal toPoint As MxDrawPoint, ByVal pWidth As Double) As MxDrawHatch

        ' The band runs from the last picked point to toPoint, and the total width is 2 × pWidth
        ' in every style: with pWidth 100, style 0 puts 200 on one side, style 1 puts 100 on each
        ' side, and style 2 puts 200 on the other side.
        Dim lineBound As MxDrawPoints = New MxDrawPointsClass
        If m_UiM.DrawParam.isUpOrCenterOrButton = 0 Then
            lineBound = MxMath.GeometryMath.GetLineBoundPoints(lisPt(lisPt.Count - 1), toPoint, pWidth * 2, 0, 0, 0)
        ElseIf m_UiM.DrawParam.isUpOrCenterOrButton = 1 Then
            lineBound = MxMath.GeometryMath.GetLineBoundPoints(lisPt(lisPt.Count - 1), toPoint, pWidth, 0, pWidth, 0)
        ElseIf m_UiM.DrawParam.isUpOrCenterOrButton = 2 Then
            lineBound = MxMath.GeometryMath.GetLineBoundPoints(lisPt(lisPt.Count - 1), toPoint, 0, 0, pWidth * 2, 0)
        End If

        Dim lineAreaPoly As MxDrawPolyline = MxMath.PolylineUtil.NewPolyline(lineBound, True)
        Dim dataBuf As MxDrawResbuf = New MxDrawResbufClass

        ' Each vertex is written with its bulge into the result buffer, giving one closed loop for
        ' the hatch boundary.
        For i = 0 To lineAreaPoly.NumVerts - 1
            dataBuf.AddPoint(lineAreaPoly.GetPointAt(i))
            dataBuf.AddDouble(lineAreaPoly.GetBulgeAt(i))
        Next

        Dim lineHatch As MxDrawHatch = New MxDrawHatchClass

        lineHatch.AppendLoop(2, dataBuf) '内部边界
        ' The hatch is made translucent with a value of 150 so the entities under the band stay
        ' visible.
        GraphicEdit.SetHatchTransparency(lineHatch, 150)

        Return lineHatch
    End Function

    ''' <summary>
    ''' 判断点与线关系（负，左；零，上，正，右）
    ''' </summary>
    Public Shared Function JudgePtOrientation(ByVal linePt0 As MxDrawPoint, ByVal linePt1 As MxDrawPoint, ByVal pt As MxDrawPoint) As String

        ' l is the cross product of (linePt1 − linePt0) and (pt − linePt0); it is positive when pt
        ' lies counter-clockwise of the direction from linePt0 to linePt1 in y-up coordinates. For
        ' (0,0) to (1,0) and pt (0,1), l = 1, which gives the string for a positive result.
        Dim l As Double = (linePt0.y - linePt1.y) * pt.x + (linePt1.x - linePt0.x) * pt.y + linePt0.x * linePt1.y - linePt1.x * linePt0.y
        Dim sign As String = String.Empty
        ' Values within 0.0001 of zero count as on the line, so tiny rounding errors do not decide
        ' a side.
        If Math.Abs(l) < 0.0001 Then
            sign = Language.GetString(8538)
        ElseIf l < 0 Then
            sign = Language.GetString(8544)
        ElseIf l > 0 Then
            sign = Language.GetString(8532)
        End If
        Return sign
    End Function


#End Region

    ''' <summary>
    ''' 是否存在同名轴线
    ''' </summary>
    ''' <returns></returns>
    Private Shared Function IsHaveSameAxis() As Boolean
        ' With no axis manager the check reports no duplicate, so drawing goes on.
        Dim axisMgr As AxisManager = AxisManager.CreateAxisManager(m_DbM.CptCadObj)
        If axisMgr Is Nothing Then Return False
        If axisMgr.IsContains(m_UiM.DrawParam.AxisName) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' 绘制线轴
    ''' </summary>
    Private Shared Sub DLine()
        ' An empty axis name or a name already used stops with a message; drawing goes on only
        ' when a running command is found under the axis command name, otherwise nothing happens.
        If m_UiM.DrawParam.AxisName = "" Then
            MsgBox(Language.GetString(8550), 0, Language.GetString(1268))
            Exit Sub
        End If
        If IsHaveSameAxis() Then
            MsgBox(Language.GetString(8576), 0, Language.GetString(1268))
            Exit Sub
        End If
        Dim cmdLine As IExcuteCommand = ExcuteCmdManager.GetRuningExcute(Language.GetString(8596))
        If cmdLine IsNot Nothing Then
            ExcuteCmdManager.DoCommand(New DrawingAxisLine(cmdLine))
        End If
    End Sub

    ''' <summary>
    ''' 绘制弧轴
    ''' </summary>
    Private Shared Sub DArc()
        ' The checks match DLine, but the running command is wrapped in DrawingAxisArc.
        If m_UiM.DrawParam.AxisName = "" Then
            MsgBox(Language.GetString(8550), 0, Language.GetString(1268))
            Exit Sub
        End If
        If IsHaveSameAxis() Then
            MsgBox(Language.GetString(8576), 0, Language.GetString(1268))
            Exit Sub
        End If
        Dim cmdArc As IExcuteCommand = ExcuteCmdManager.GetRuningExcute(Language.GetString(8596))
        If cmdArc IsNot Nothing Then
            ExcuteCmdManager.DoCommand(New DrawingAxisArc(cmdArc))
        End If

    End Sub

    ''' <summary>
    ''' 绘制圆轴
    ''' </summary>
    Private Shared Sub DCircle()
        ' The checks match DLine, but the running command is wrapped in DrawingAxisCircle.
        If m_UiM.DrawParam.AxisName = "" Then
            MsgBox(Language.GetString(8550), 0, Language.GetString(1268))
            Exit Sub
        End If
        If IsHaveSameAxis() Then
            MsgBox(Language.GetString(8576), 0, Language.GetString(1268))
            Exit Sub
        End If

        Dim cmdCircle As IExcuteCommand = ExcuteCmdManager.GetRuningExcute(Language.GetString(8596))
        If cmdCircle IsNot Nothing Then
            ExcuteCmdManager.DoCommand(New DrawingAxisCircle(cmdCircle))
        End If

    End Sub

#Region "绘制面板"
    ''' <summary>
    ''' 面板绘制
    ''' </summary>
    Private Shared Sub DBoardLine()
        ' BoardIsShow values 1 to 5 each choose a running command name to wrap in
        ' DrawingBoardLine; any other value leaves the name empty for the lookup.
        Dim strDrawName As String = ""
        If m_UiM.DrawParam.BoardIsShow = 1 Then
            strDrawName = Language.GetString(8612)
        ElseIf m_UiM.DrawParam.BoardIsShow = 2 Then
            strDrawName = Language.GetString(8622)
        ElseIf m_UiM.DrawParam.BoardIsShow = 3 Then
            strDrawName = Language.GetString(8632)
        ElseIf m_UiM.DrawParam.BoardIsShow = 4 Then
            strDrawName = Language.GetString(8642)
        ElseIf m_UiM.DrawParam.BoardIsShow = 5 Then
            strDrawName = Language.GetString(8656)
        End If
        Dim cmdLine As IExcuteCommand = ExcuteCmdManager.GetRuningExcute(strDrawName)
        If cmdLine IsNot Nothing Then
            ExcuteCmdManager.DoCommand(New DrawingBoardLine(cmdLine))
        End If
    End Sub
#End Region

End Class
End Namespace
