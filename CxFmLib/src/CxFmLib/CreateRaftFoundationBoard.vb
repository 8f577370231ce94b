' Builds raft foundation boards for the active floor from a settings form. On confirm, the form
' gathers either the floor's brick and core walls or its foundation beams as TempCurve centrelines
' with widths in a grid-indexed BoxManager. It adds short connector curves where members nearly
' meet, turns every curve into a line or arc carrying its width as xdata, and hands them, plus the
' extra polylines collected in IFpolylinelist, to ZenriRen.BoardClass to find closed boundaries.
' Outer boundaries are then drawn as boards sharing one symbol. GetDate must run before
' DrawRFBroad, because it sets the name, thickness, elevations and expansion that the symbol and
' boards use.
Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble
Imports BelneVia
Imports BelneVia.Geometry
Imports BelneVia.Box
Imports CxFmLib.PubModule
Imports ZenriRen.CloseClass
Imports MxDrawXLib
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports DevControlEx


Namespace CxFmLib
Public Class CreateRaftFoundationBoard
    Inherits BelneVia.Command.ExcuteFormCmdBase
#Region "全局变量声明"
    ''' <summary>
    ''' Holds the description panel's expanded height, captured on the first SetingClick call, so
    ''' every later toggle grows or shrinks the form by that same amount.
    ''' </summary>
    Dim mSptHeight As Integer = 0

    ''' <summary>
    ''' Shared fields outlive a single form, so Init pre-fills the name, thickness and expansion
    ''' last used.
    ''' </summary>
    Shared RaftName As String = "RaftBoard"
    Shared ExpendLen As Integer = 0

    ''' <summary>
    ''' Fixed when the form is created; every query, deletion and new board in this form uses this
    ''' floor.
    ''' </summary>
    Dim FirstFloorNum As Integer = m_UiM.ActivityFloor
    ''' <summary>
    ''' Together with the two shared elevation texts, this lets Init restore the previous elevation
    ''' text only when the form reopens on the same floor.
    ''' </summary>
    Shared SharedFloorNum As Integer
    Dim FloorTopLevel As Double = m_UiM.ActivityFloorNode.FloorLevel.TopLevel
    Dim FloorBottomLevel As Double = m_UiM.ActivityFloorNode.FloorLevel.Level
    ''' <summary>
    ''' Both start at the floor bottom. ThickToBottom can read RaftTopElevation before GetDate has
    ''' replaced it.
    ''' </summary>
    Dim RaftTopElevation As Double = FloorBottomLevel
    Dim RaftBottomElevation As Double = FloorBottomLevel
    Shared SharedRaftTopElevation As String
    Shared SharedRaftBottomElevation As String
    ''' <summary>
    ''' Thickness is in millimetres while elevations are in metres; each conversion multiplies the
    ''' elevation by 1000 before subtracting.
    ''' </summary>
    Shared RaftThick As Integer = 200
#End Region

    ''' <summary>
    ''' Wraps a member centreline and its width as an ApiObject so that BoxManager can index and
    ''' filter it by the bounding box of its full-width profile.
    ''' </summary>
    Private Class TempCurve
        Inherits BelneVia.Geometry.ApiObject
        Public Sub New()
            SetApiObjctDefautId()
        End Sub

        Public Width As Double
        Private _Profile As MxDrawPolyline
        Public ReadOnly Property Profile As MxDrawPolyline
            Get
                ' Built lazily, so Width may be set after the first Location assignment, as
                ' GetBeam, GetCoreWall and GetBrickWall do.
                If _Profile Is Nothing Then
                    _Profile = RenraRio.XComponentParam.GetOffsetProfile(Location, Width / 2)
                End If

                Return _Profile
            End Get
        End Property

        Private _Location As MxDrawPolyline
        Public Property Location As MxDrawPolyline
            Get
                Return _Location
            End Get
            Set(ByVal value As MxDrawPolyline)
                ' The first assignment leaves the profile to be built on demand. A later
                ' assignment, such as the one in Reverse, rebuilds it right away with the current
                ' Width.
                If _Location Is Nothing Then
                    _Location = value
                Else
                    _Location = value
                    _Profile = RenraRio.XComponentParam.GetOffsetProfile(Location, Width / 2)
                End If
            End Set
        End Property

        Public ReadOnly Property IsArc As Boolean
            Get
                ' Only the bulge at vertex 0 is checked, so a curve counts as an arc when its
                ' first segment is curved.
                If Location.GetBulgeAt(0) <> 0 Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        Public ReadOnly Property StartPt As MxDrawPoint
            Get
                Return Location.GetStartPoint
            End Get
        End Property

        Public ReadOnly Property EndPt As MxDrawPoint
            Get
                Return Location.GetEndPoint
            End Get
        End Property

        Public Sub Reverse()
            Me.Location = PolylineUtil.Reverse(Location)
        End Sub

        ''' <summary>
        ''' Uses the widened profile rather than the centreline, so box filtering finds members
        ''' whose edges, not only their axes, fall in range.
        ''' </summary>
        Protected Overrides Function GetBoundingBox() As MxDrawPoints
            Return Profile.GetBoundingBox2()
        End Function

        Public Overrides Function Copy(Optional ByVal isDeep As Boolean = False) As ApiObject

        End Function

    End Class

#Region "函数重写"
    ''' <summary>
    '''  命令的主函数
    ''' </summary>
    Protected Overloads Overrides Function Executing(pCadObj As AxMxDrawXLib.AxMxDrawX, ParamArray inargs() As Object) As Boolean
        ' Init fills the controls before the form is shown modelessly over the main window.
        Param.StartPressCategoryTypeExitExcute()
        Param.StartPressFloorExitExcute()
        Init()
        Me.Show(m_UiM.MainForm)
        Return True
    End Function
    Public Overloads Overrides Function GetName() As String
        Return "布置筏形基础板"
    End Function
#End Region

#Region "初始化"
    Private Sub Init()
        m_DbM.CptCadObj.ClearCurrentSelect()
        ' Index 0 selects the first creation way in the list.
        CreateWayComboBoxEdit.SelectedIndex = 0
        RaftNameTextEdit.Text = RaftName
        RaftThickComboBoxEdit.Text = RaftThick
        RaftExpansionComboBoxEdit.Text = ExpendLen

        ' A new floor or no stored text resets the top to this floor's bottom label and derives
        ' the bottom from it. For example, a bottom of -1.500 m with a thickness of 200 gives
        ' (-1500-200)/1000 = -1.700.
        If SharedFloorNum <> FirstFloorNum OrElse SharedRaftTopElevation Is Nothing Then
            RaftElevationComboBoxEdit.Text = "本层           底标高" + Format(FloorBottomLevel, "0.000") + "m"
            RaftbottomComboBoxEdit.Text = Format((FloorBottomLevel * 1000 - RaftThick) / 1000, "0.000")
        Else
            RaftElevationComboBoxEdit.Text = SharedRaftTopElevation
            RaftbottomComboBoxEdit.Text = SharedRaftBottomElevation
        End If
    End Sub
#End Region

#Region "点击确定按键生成筏形基础板"
    Private Sub CreateRaftBoardSimpleButton_Click(sender As Object, e As EventArgs) Handles CreateRaftBoardSimpleButton.Click

        ' Any existing raft boards on this floor must be removed before regenerating. OK deletes
        ' them all; Cancel closes the form and leaves the drawing unchanged.
        Dim ExistRaftBoards = m_DbM.MxDraw.GetXInstace(DrawNameDefine.XComponentRaftFoundationBoard, FirstFloorNum)
        If ExistRaftBoards.Count > 0 Then
            If MsgBox("是否删除已存在的筏形基础板，重新生成？", MsgBoxStyle.OkCancel, "布置筏形基础板") = MsgBoxResult.Ok Then
                m_DbM.MxDraw.ClearByComponentTypeAndFloorId(New List(Of String) From {DrawNameDefine.XComponentRaftFoundationBoard}, New List(Of Integer) From {FirstFloorNum})
            Else
                Me.Close()
                Exit Sub
            End If
        End If

        Me.Close()

        ' The progress display opens before GetDate, which reports the first step.
        SingleProgress.Start(Me)
        GetDate()
        Dim CreateWay As String
        CreateWay = CreateWayComboBoxEdit.Text
        ' The drawing extents are split into 5000-unit boxes so that BoxManager filtering only
        ' checks curves near a given area.
        Dim boardrange As MxDrawXLib.MxDrawPoints = MxCustomMethod.GetMxDbBound(m_DbM.CptCadObj)
        Dim splitBoxs(,) As CxBox = CxBoxUtity.GetSplitBoxs3(boardrange.Item(0), boardrange.Item(1), 5000)
        Dim mgr As BoxManager = New BoxManager(splitBoxs)
        Dim boardProfileCol As New Collection
        ' GetAllLine fills mgr only. ExtensionLine then turns the curves in mgr into entities in
        ' boardProfileCol.
        GetAllLine(CreateWay, mgr, boardProfileCol)

        ExtensionLine(mgr, boardProfileCol, 10)

        ' Nothing to bound a board: no member curves were gathered and no extra polylines were
        ' collected.
        If (boardProfileCol Is Nothing OrElse boardProfileCol.Count = 0) AndAlso (IFpolylinelist Is Nothing OrElse IFpolylinelist.Count = 0) Then
            '没有集合框
            CptcolNothing(CreateWay)
        Else
            ' Boundary finding and drawing both run before the progress display closes. A False
            ' result means no board was created.
            Dim BoardList As List(Of MxDrawPolyline) = GetBoardEages(boardProfileCol)
            Dim ret As Boolean = DrawRFBroad(BoardList)
            SingleProgress.Close()
            If ret Then '布置筏形基础板
                m_DbM.RaiseRecoEnd()
                AlertToolTips.Start(m_UiM.MainForm, "布置筏形基础板", "成功生成筏形基础板！")
            Else
                NoResult(CreateWay)
            End If
        End If
    End Sub
#End Region

    Private Sub CreateRaftFoundationBoard_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Shows a guidance line on how boards are placed from this floor's and the lower floor's
        ' members.
        m_UiM.GuidanceTool.SetInfo("通过识别本楼及下层现有构件布置筏形基础板")

        ' Toggles the description panel once at load; that first call also records the panel's
        ' height.
        DescriptionSimpleButton_Click(Nothing, Nothing)

        ' Focus starts on the confirm button, so Enter confirms right away.
        ActiveControl = CreateRaftBoardSimpleButton

    End Sub

    '#Region "获取筏形基础板参数"
    Private Sub GetDate()
        ' Reads the settings into fields and shared fields; DrawRFBroad and the next Init depend
        ' on them.
        SingleProgress.SetProgress("获取筏形基础板信息", 10)
        RaftName = RaftNameTextEdit.Text
        RaftThick = RaftThickComboBoxEdit.EditValue

        ' The top follows the keyword in the text: the 本层 label means the floor bottom, the 上层
        ' label means the floor top, and any other text is read as a numeric elevation.
        If RaftElevationComboBoxEdit.Text.Contains("本层") Then
            RaftTopElevation = FloorBottomLevel
        ElseIf RaftElevationComboBoxEdit.Text.Contains("上层") Then
            RaftTopElevation = FloorTopLevel
        Else
            RaftTopElevation = RaftElevationComboBoxEdit.EditValue
        End If


        ' The bottom is always derived from the top and the thickness; the bottom box text is only
        ' stored for the next Init. For example, a top of 0.000 and a thickness of 300 give
        ' -0.300.
        RaftBottomElevation = (RaftTopElevation * 1000 - RaftThick) / 1000
        ExpendLen = RaftExpansionComboBoxEdit.EditValue
        SharedRaftTopElevation = RaftElevationComboBoxEdit.Text
        SharedRaftBottomElevation = RaftbottomComboBoxEdit.Text
        SharedFloorNum = FirstFloorNum
    End Sub

    '#Region "获取本层的墙、梁单根线集合"
    Private Sub GetAllLine(CreateWay As String, ByRef mgr As BoxManager, ByRef cptCol As Collection)
        '获取本层的墙、轴线、梁单根线集合
        Select Case CreateWay
            ' CreateWay must match one of these texts exactly; anything else leaves mgr empty.
            ' Walls and foundation beams are the two sources. Gap patching runs before GetIF, so
            ' foundation outlines take no part in it.
            Case "设计参照下层竖构件, 设计参照下层横构件"
                SingleProgress.SetProgress("获取墙体", 20)
                GetBrickWall(mgr)
                GetCoreWall(mgr)
                ReplenishUnintersectedBeamLine(mgr)
            Case "设计参照下层竖构件, 设计参照下层构件"
                SingleProgress.SetProgress("获取墙体、筏形基础", 20)
                GetBrickWall(mgr)
                GetCoreWall(mgr)
                ReplenishUnintersectedBeamLine(mgr)
                GetIF(mgr)
            Case "设计参照下层构件, 设计参照下层横构件"
                SingleProgress.SetProgress("获取筏形基础", 20)
                GetBeam(mgr)
                ReplenishUnintersectedBeamLine(mgr)
            Case "设计参照下层构件"
                SingleProgress.SetProgress("获取基础梁、筏形基础", 20)
                GetBeam(mgr)
                ReplenishUnintersectedBeamLine(mgr)
                GetIF(mgr)
        End Select

    End Sub

    '#Region "补充未相交的集合"
    Private Sub ReplenishUnintersectedBeamLine(ByRef mgr As BoxManager)

        ' Looks for straight members of some width that lie close to another straight member
        ' without their centrelines crossing, and adds connector curves so that BoardClass can
        ' later close the loops.
        For Each cur1 As TempCurve In mgr.GetAll(False)
            ' Members narrower than 1 unit are ignored as the base of a search.
            If cur1.Width < 1 Then
                Continue For
            End If

            Dim bound As MxDrawPolyline = cur1.Profile
            ' The widened search outline also serves as the polygon for the endpoint tests further
            ' down.
            bound = PolylineUtil.ScalePolyline(bound, 2)
            Dim bounds As MxDrawPoints = bound.GetBoundingBox2
            Dim curWidth As Double = cur1.Width
            Dim cols As List(Of ApiObject) = mgr.FiltleByBox(bounds.Item(0), bounds.Item(1))
            ' The filter always returns cur1 itself, so a count of 1 means there are no
            ' neighbours.
            If cols.Count <= 1 Then
                Continue For
            End If

            If cur1.IsArc Then
                '处理弧度线所带来的麻烦
                Continue For
            End If

            For i = 0 To cols.Count - 1
                Dim cur2 As TempCurve = cols(i)
                If cur2 Is cur1 Then
                    Continue For
                End If

                If cur2.IsArc Then
                    '处理弧度所带来的麻烦
                    Continue For
                End If

                ' Coincident members and members whose outlines do not reach cur1's widened
                ' outline are left alone. So are members whose centrelines already intersect,
                ' since they are already joined.
                If GeometryMath.IsSameLine(cur1.StartPt, cur1.EndPt, cur2.StartPt, cur2.EndPt, 1) Then
                    Continue For
                End If

                If Not GeometryMath.IsEntityInserct(cur2.Profile, bound, MCAD_McExtendOption.mcExtendNone, Nothing) Then
                    Continue For
                End If

                If GeometryMath.IsEntityInserct(cur1.Location, cur2.Location, MCAD_McExtendOption.mcExtendNone, Nothing) Then
                    Continue For
                End If

                ' For near-parallel members within a 0.005 tolerance whose outlines overlap, an
                ' endpoint of cur1 that projects onto cur2 at a positive distance is linked to its
                ' foot point through IsColinearLine. Only the start is tried when it projects;
                ' otherwise the end is tried.
                If GeometryMath.IsParallel(cur1.StartPt, cur1.EndPt, cur2.StartPt, cur2.EndPt, 0.005, False) Then
                    If Not GeometryMath.IsEntityInserct(PolylineUtil.ScalePolyline(cur1.Profile, 2), cur2.Profile, MCAD_McExtendOption.mcExtendNone, Nothing) Then
                        Continue For
                    Else
                        If GeometryMath.IsPointProjectOnSegment(cur1.StartPt, cur2.StartPt, cur2.EndPt) Then
                            Dim dis As Double = GeometryMath.GetPointToLineDistance(cur1.StartPt, cur2.StartPt, cur2.EndPt, True)
                            If dis > 0 Then
                                Dim pp As MxDrawPoint = GeometryMath.GetPedalPoint(cur1.StartPt, cur2.StartPt, cur2.EndPt)

                                IsColinearLine(mgr, pp, cur1.StartPt)

                            End If
                        ElseIf GeometryMath.IsPointProjectOnSegment(cur1.EndPt, cur2.StartPt, cur2.EndPt) Then
                            Dim dis As Double = GeometryMath.GetPointToLineDistance(cur1.EndPt, cur2.StartPt, cur2.EndPt, True)
                            If dis > 0 Then
                                Dim pp As MxDrawPoint = GeometryMath.GetPedalPoint(cur1.EndPt, cur2.StartPt, cur2.EndPt)

                                IsColinearLine(mgr, pp, cur1.EndPt)

                            End If
                        End If

                    End If
                End If


                ' Parallel members also reach this check. A cur2 endpoint inside cur1's widened
                ' outline and off cur1's axis gets a connector to its foot on cur1. Here curWidth
                ' is the length limit: with cur1 width 240, an endpoint 120 away gets a 120-long
                ' connector, while one 300 away gets none.
                If GeometryMath.IsEntityInserct(cur1.Profile, cur2.Profile, MCAD_McExtendOption.mcExtendNone, Nothing) Then
                    If PolylineUtil.IsPointInPolygon(cur2.StartPt, bound) Then
                        If GeometryMath.GetPointToLineDistance(cur2.StartPt, cur1.StartPt, cur1.EndPt, True) > 0 Then
                            ' The connector runs from cur2's start to the foot, and at the other
                            ' end from the foot to cur2's end, so it keeps cur2's direction and
                            ' takes cur2's width.
                            CreateTempCurve(mgr, cur2.StartPt, GeometryMath.GetPedalPoint(cur2.StartPt, cur1.StartPt, cur1.EndPt), curWidth, cur2.Width)
                        End If
                    End If

                    If PolylineUtil.IsPointInPolygon(cur2.EndPt, bound) Then
                        If GeometryMath.GetPointToLineDistance(cur2.EndPt, cur1.StartPt, cur1.EndPt, True) > 0 Then
                            CreateTempCurve(mgr, GeometryMath.GetPedalPoint(cur2.EndPt, cur1.StartPt, cur1.EndPt), cur2.EndPt, curWidth, cur2.Width)
                        End If
                    End If

                End If
            Next
        Next

    End Sub

    '#Region "通过CreateTempCurve方法补充筏形基础墙板的集合"
    Private Sub CreateTempCurve(ByRef mgr As BoxManager, ByVal pt1 As MxDrawPoint, ByVal pt2 As MxDrawPoint, Optional distence As Double = 400, Optional width As Double = 0)
        ' Connectors longer than distence or shorter than 1 unit are dropped, so zero-length or
        ' far-reaching links never enter mgr.
        If GeometryMath.CalcDistance(pt1, pt2, False) > distence Then
            Exit Sub
        End If

        If GeometryMath.IsSamePoint(pt1, pt2, 1) Then
            Exit Sub
        End If

        Dim cur As New TempCurve

        cur.Width = width

        ' The segment has only the two points given, so the new curve is straight and IsArc is
        ' False for it.
        Dim loc As MxDrawPolyline = PolylineUtil.NewPolyline({pt1, pt2}, False)

        cur.Location = loc

        mgr.Add(cur)

    End Sub

    ''' <summary>
    ''' Boundary polylines kept outside mgr: foundation outlines from GetIF and connectors with no
    ''' matching member from IsColinearLine. GetBoardEages adds them to the boundary input.
    ''' </summary>
    Dim IFpolylinelist As New List(Of MxDrawPolyline)
    '#Region "制作筏形基础平行线"
    Private Sub IsColinearLine(ByRef mgr As BoxManager, ByVal pt1 As MxDrawPoint, ByVal pt2 As MxDrawPoint)
        Dim isHave As Boolean = False
        For Each cur2 As TempCurve In mgr.GetAll(False)
            If GeometryMath.IsTwoLineColinear(cur2.StartPt, cur2.EndPt, pt1, pt2, 1) Then
                Call CreateTempCurve(mgr, pt1, pt2, distence:=10000, width:=cur2.Width)
                isHave = True
                Exit For
            End If
        Next

        If isHave = False Then
            IFpolylinelist.Add(PolylineUtil.NewPolyline({pt1, pt2}, False))
        End If
    End Sub

    '#Region "获取基础梁"
    Private Sub GetBeam(ByRef mgr As BoxManager)
        ' Each span group of each foundation beam becomes a separate TempCurve, using the span
        ' group's offset location and width.
        Dim CoreWalls = m_DbM.MxDraw.GetXInstace(DrawNameDefine.XComponentFoundationBeam, FirstFloorNum) '基础梁平面布置信息
        For Each Beam As XInstanceFoundationBeam In CoreWalls
            For Each beamsSpanGroup As BeamSpanGroup In Beam.GetBeamSpanGroups()
                Dim geo As New TempCurve
                geo.Location = beamsSpanGroup.GetOffsetLocation()
                geo.Width = beamsSpanGroup.Width
                mgr.Add(geo)
            Next
        Next
    End Sub

    '#Region "获取基础"
    Private Sub GetIF(ByRef mgr As BoxManager)
        ' Independent foundation outlines are added unchanged to IFpolylinelist, not to mgr, so
        ' they skip gap patching.
        Dim RaftFoundationBoards = m_DbM.MxDraw.GetXInstace(DrawNameDefine.XComponentIndependentFoundation, FirstFloorNum)
        For Each RaftFoundationBoard As XInstance In RaftFoundationBoards
            Dim constLine As MxDrawPolyline = RaftFoundationBoard.GetGeometry()
            IFpolylinelist.Add(constLine)
        Next
    End Sub

    '#Region "获取本层的芯墙"
    Private Sub GetCoreWall(ByRef mgr As BoxManager)
        Dim CoreWalls = m_DbM.MxDraw.GetXInstace(DrawNameDefine.XComponentCoreWall, FirstFloorNum) '芯墙平面布置信息
        For Each CoreWall As XInstanceCoreWall In CoreWalls
            Dim geo As New TempCurve

            ' Each core wall contributes its location curve and width as one TempCurve.
            geo.Location = CoreWall.GetLocationCuve

            geo.Width = CoreWall.Width

            mgr.Add(geo)
        Next
    End Sub

    '#Region "获取本层的砖墙"
    Private Sub GetBrickWall(ByRef mgr As BoxManager)
        Dim bricks = m_DbM.MxDraw.GetXInstace(DrawNameDefine.XComponentBrickWall, FirstFloorNum)
        For Each brick As XInstanceBrickWall In bricks
            Dim geo As New TempCurve
            ' Each brick wall contributes its location curve and width as one TempCurve.
            geo.Location = brick.GetLocationCuve

            geo.Width = brick.Width

            mgr.Add(geo)
        Next
    End Sub

    '#Region "延伸线段"
    Private Sub ExtensionLine(ByRef mgr As BoxManager, ByRef cptCol As Collection, Optional ExpendLen As Integer = 10)
        SingleProgress.SetProgress("生成筏形基础板边界", 60)
        For Each cur As TempCurve In mgr.GetAll(False)

            ' The width is stored as xdata on the centreline and on the replacement line, so it
            ' travels with whichever entity goes to the boundary finder.
            cur.Location.SetxDataDouble(DrawNameDefine.XDateWidth, 0, cur.Width)

            If cur.IsArc Then '从dwg文件里面读取进来的圆弧无法直接求出交点，
                cptCol.Add(cur.Location)
            Else
                ' Straight curves become a single line from start to end, keeping only those two
                ' points.
                Dim lineObj As New MxDrawLine()
                lineObj.StartPoint = cur.StartPt
                lineObj.EndPoint = cur.EndPt
                lineObj.SetxDataDouble(DrawNameDefine.XDateWidth, 0, cur.Width)
                cptCol.Add(lineObj)
            End If
        Next
    End Sub

    '#Region "Cptcol为零结束筏形基础板生成"
    Private Sub CptcolNothing(CreateWay As String)
        ' Closes the progress display before the message box so the message is not hidden behind
        ' it.
        SingleProgress.Close()
        Select Case CreateWay
            Case "设计参照下层竖构件, 设计参照下层横构件"
                MsgBox("由于布置方式为：设计参照下层竖构件, 设计参照下层横构件，本层竖构件已参照下层进行布置。" _
                       + vbCrLf + vbCrLf + "不符合布置筏形基础板的条件，程序不执行操作！", MsgBoxStyle.Information, "布置筏形基础板")
            Case "设计参照下层竖构件, 设计参照下层构件"
                MsgBox("由于布置方式为：设计参照下层竖构件, 设计参照下层构件，本层竖构件已参照下层进行布置。" _
                       + vbCrLf + vbCrLf + "不符合布置筏形基础板的条件，程序不执行操作！", MsgBoxStyle.Information, "布置筏形基础板")
            Case "设计参照下层构件, 设计参照下层横构件"
                MsgBox("由于布置方式为：设计参照下层构件, 设计参照下层横构件，本层横构件已参照下层进行布置。" _
                       + vbCrLf + vbCrLf + "不符合布置筏形基础板的条件，程序不执行操作！", MsgBoxStyle.Information, "布置筏形基础板")
            Case "设计参照下层构件"
                MsgBox("由于布置方式为：设计参照下层构件，本层已参照下层进行布置。" _
                       + vbCrLf + vbCrLf + "不符合布置筏形基础板的条件，程序不执行操作！", MsgBoxStyle.Information, "布置筏形基础板")
        End Select

    End Sub

    '#Region "获取板边界"
    Private Function GetBoardEages(boardProfileCol As Collection) As List(Of MxDrawPolyline)

        ' Appends the non-null IFpolylinelist entries after the member entities, then lets
        ' BoardClass.GetBoard build the closed boundary polylines from the mixed collection.
        DoubleProgress.SetProgressCPT("生成筏形基础板边界", (DoubleProgress.GetCurProgressCPT))
        SingleProgress.SetProgress("生成筏形基础板边界", 90)
        For Each obj As MxDrawPolyline In IFpolylinelist
            If obj Is Nothing Then
                Continue For
            End If
            boardProfileCol.Add(obj)
        Next

        Dim LineData As New ZenriRen.BoardClass
        Dim Board As New List(Of MxDrawPolyline)
        Board = LineData.GetBoard(boardProfileCol, True)

        Return Board
    End Function

    '#Region "遍历所有集合框，绘制筏形基础墙板,绘制筏形基础板"
    Private Function DrawRFBroad(listClose As List(Of MxDrawPolyline)) As Boolean
        ' One board symbol holding the name, thickness, elevations and expansion is created once
        ' and shared by every board drawn below.
        Dim OnlyAreaPolygon As List(Of MxDrawPolyline) = ZenriRen.CloseClass.GetMultiMaxArea(listClose)
        Dim Error1Count As Integer = 0
        Dim boardHight As RenraRio.XDbSymble.XSymbleRaftFoundationBoard
        Dim i, k As Integer
        boardHight = m_DbM.MxDraw.CreateXSymbleRaftFoundationBoard(RaftName, FirstFloorNum, RaftThick, RaftTopElevation, RaftBottomElevation, ExpendLen, False)

        i = 0
        ' Removes every polygon contained in another. After a removal k stays put, because the
        ' next item slides into it, and i drops by one when k < i so it still points at the same
        ' polygon. For example, with [A,B,C] where C contains A, at i=2 A is removed, i becomes 1
        ' (still C), and k stays 0 (now B).
        Do While i < OnlyAreaPolygon.Count
            k = 0
            Do Until k >= OnlyAreaPolygon.Count
                If OnlyAreaPolygon(i) Is OnlyAreaPolygon(k) Then
                    k = k + 1
                    Continue Do
                ElseIf PolylineUtil.IsContains(OnlyAreaPolygon(i), OnlyAreaPolygon(k)) Then
                    If k < i Then i = i - 1
                    OnlyAreaPolygon.Remove(OnlyAreaPolygon(k))
                    Continue Do
                End If
                k = k + 1
            Loop
            i = i + 1
        Loop

        For Each polygon In OnlyAreaPolygon

            ' A nonzero expansion passes each polygon through ScalePolyline with ExpendLen before
            ' drawing. Colinear vertices within 1 unit are then merged.
            If ExpendLen <> 0 Then
                polygon = PolylineUtil.ScalePolyline(polygon, ExpendLen)
            End If

            polygon = PolylineUtil.MergeColinearPoint(polygon, 1)

            Dim MxRFBoard As RenraRio.XDbInstance.XInstanceRaftFoundationBoard = RenraRio.DrawXInstance.DrawRFBoard(boardHight, polygon, ExpendLen, Nothing)

            If MxRFBoard Is Nothing Then
                Error1Count += 1 '筏形基础板生成失败错误计数
            End If
        Next

        ' Counts are compared, so an empty polygon list also returns False and leads to the
        ' NoResult message.
        If Error1Count = OnlyAreaPolygon.Count Then
            Return False '筏形基础板生成失败
        End If
        Return True '筏形基础板生成成功
    End Function

    Private Sub NoResult(CreateWay As String)

        ' Each creation way has its own message explaining why the boundaries failed to close.
        Select Case CreateWay
            Case "设计参照下层竖构件, 设计参照下层横构件"
                MsgBox("依然有未封闭的墙板线，现无法通过通用构件集合的循环取面积的方法实现，行在未来的版本中添加独立的布置竖筏形基础板的方法进行弥补，暂时无法为您生成基础板，请期待后续版本。" _
                       , MsgBoxStyle.Information, "布置筏形基础板")
            Case "设计参照下层竖构件, 设计参照下层构件"
                MsgBox("依然有未封闭的筏形基础板边界，可尝试升级筏形基础板布置板边功能，优化空间遮挡问题后生成筏形基础板。" _
                       , MsgBoxStyle.Information, "布置筏形基础板")
            Case "设计参照下层构件, 设计参照下层横构件"
                MsgBox("依然有工形梁底面未布置筏形基础板，考虑项目空间遮挡，可尝试升级筏形基础板布置板边功能优化" _
                       , MsgBoxStyle.Information, "布置筏形基础板")
            Case "设计参照下层构件"
                MsgBox("依然有工形梁底面未布置筏形基础板，考虑项目空间遮挡，可尝试升级筏形基础板布置板边功能优化。" _
                       , MsgBoxStyle.Information, "布置筏形基础板")
        End Select
    End Sub

    '#Region "修改操作描述"
    Private Sub DescriptionSimpleButton_Click(sender As Object, e As EventArgs) Handles DescriptionSimpleButton.Click
        SetingClick(SplitContainer1)
    End Sub

    ''' <summary>
    ''' Collapsing or expanding Panel2 changes the form height by the cached panel height, so the
    ''' rest of the layout keeps its size.
    ''' </summary>
    Public Function SetingClick(spt As SplitContainer) As Boolean
        If mSptHeight = 0 Then
            mSptHeight = spt.Panel2.Height
        End If
        Dim sptHeigth As Integer = spt.Panel2.Height
        If spt.Panel2Collapsed Then
            Me.Height = Me.Height + mSptHeight
            spt.Panel2Collapsed = False
        Else
            spt.Panel2Collapsed = True
            Me.Height = Me.Height - mSptHeight
        End If
        Return True
    End Function

    '#Region "窗口关闭时提示用户操作信息"
    Private Sub CreateRaftFoundationBoard_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        '窗口关闭后需要在信息栏显示信息
        m_UiM.GuidanceTool.SetInfo("")
    End Sub

    Private Sub RaftThickComboBoxEdit_LostFocus(sender As Object, e As EventArgs) Handles RaftThickComboBoxEdit.LostFocus
        ' InStr returns a position, so any minus sign anywhere counts as invalid. Invalid or
        ' non-positive text resets the thickness to 200 and recomputes the bottom from it.
        If Not IsNumeric(RaftThickComboBoxEdit.Text) OrElse InStr(RaftThickComboBoxEdit.Text, "-") Then
            MsgBox("输入的数据非法，只能输入大于0的数值，请重新输入！", MsgBoxStyle.Information, "布置筏形基础板")
            RaftThickComboBoxEdit.Text = 200
            ThickToBottom(200)
            Exit Sub
        Else
            If RaftThickComboBoxEdit.Text <= 0 OrElse RaftThickComboBoxEdit.Text = Nothing Then
                MsgBox("输入的数值应大于0，请重新输入！", MsgBoxStyle.Information, "布置筏形基础板")
                RaftThickComboBoxEdit.Text = 200
                ThickToBottom(200)
                Exit Sub
            Else
                ThickToBottom(RaftThickComboBoxEdit.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' If the top holds the upper-level label, the floor top level is used. Any other keyword
    ''' label uses the stored RaftTopElevation instead. It holds the floor bottom until GetDate runs.
    ''' </summary>
    Private Sub ThickToBottom(i As String)
        ' A numeric top is converted directly. For example, a top of 0.500 and a thickness of 300
        ' give (500-300)/1000 = 0.200.
        If IsNumeric(RaftElevationComboBoxEdit.Text) Then
            RaftbottomComboBoxEdit.Text = Format(((RaftElevationComboBoxEdit.Text * 1000 - i) / 1000), "0.000")
        ElseIf RaftElevationComboBoxEdit.Text.Contains("上层") Then
            RaftbottomComboBoxEdit.Text = Format(((FloorTopLevel * 1000 - i) / 1000), "0.000")
        Else
            RaftbottomComboBoxEdit.Text = Format(((RaftTopElevation * 1000 - i) / 1000), "0.000")
        End If
    End Sub

    Private Sub RaftbottomComboBoxEdit_LostFocus(sender As Object, e As EventArgs) Handles RaftbottomComboBoxEdit.LostFocus
        ' The bottom edit works the other way round: it derives the top from the bottom plus the
        ' thickness, and does nothing while the thickness is unusable.
        If Not IsNumeric(RaftThickComboBoxEdit.Text) OrElse InStr(RaftThickComboBoxEdit.Text, "-") Then
            Exit Sub
        Else
            If RaftThickComboBoxEdit.Text = 0 OrElse RaftThickComboBoxEdit.Text = Nothing Then
                Exit Sub
            Else
                If Not IsNumeric(RaftbottomComboBoxEdit.Text) Then
                    If Not RaftbottomComboBoxEdit.Text.Contains("本层") AndAlso Not RaftbottomComboBoxEdit.Text.Contains("上层") Then '输入错误
                        MsgBox("输入的数据不正确，该数值应为：本层、上层、准确高度值！", MsgBoxStyle.Information, "布置筏形基础板")
                        ResetBottom()
                    Else
                        ' A keyword typed in the bottom box is replaced by the full floor label,
                        ' and the top is set to that level plus the thickness.
                        If RaftbottomComboBoxEdit.Text.Contains("本层") Then
                            RaftbottomComboBoxEdit.Text = "本层           底标高" + Format(FloorBottomLevel, "0.000") + "m"
                            RaftElevationComboBoxEdit.Text = Format(((FloorBottomLevel * 1000 + RaftThickComboBoxEdit.Text) / 1000), "0.000")
                        Else
                            RaftbottomComboBoxEdit.Text = "上层           顶标高" + Format(FloorTopLevel, "0.000") + "m"
                            RaftElevationComboBoxEdit.Text = Format(((FloorTopLevel * 1000 + RaftThickComboBoxEdit.Text) / 1000), "0.000")
                        End If

                    End If
                Else
                    If RaftbottomComboBoxEdit.Text = Nothing Then
                        ResetBottom() '底标高为空，还原
                    Else

                        ' Rounded to 3 decimals first, so the top uses the displayed value. For
                        ' example, -1.7004 becomes -1.700, and with a thickness of 200 the top
                        ' becomes -1.500.
                        RaftbottomComboBoxEdit.Text = Format(Math.Round(CDbl(RaftbottomComboBoxEdit.Text), 3), "0.000")
                        RaftElevationComboBoxEdit.Text = Format(((RaftbottomComboBoxEdit.Text * 1000 + RaftThickComboBoxEdit.Text) / 1000), "0.000")


                    End If

                End If
            End If
        End If

    End Sub

    Private Sub ResetBottom()
        ' Restores the bottom from the top box: a numeric top is used directly, the 本层 label means
        ' the floor bottom, and any other text means the floor top.
        If IsNumeric(RaftElevationComboBoxEdit.Text) Then
            RaftbottomComboBoxEdit.Text = Format(((RaftElevationComboBoxEdit.Text * 1000 - RaftThickComboBoxEdit.Text) / 1000), "0.000")
        Else
            If RaftElevationComboBoxEdit.Text.Contains("本层") Then
                RaftbottomComboBoxEdit.Text = Format(((FloorBottomLevel * 1000 - RaftThickComboBoxEdit.Text) / 1000), "0.000")
            Else
                RaftbottomComboBoxEdit.Text = Format(((FloorTopLevel * 1000 - RaftThickComboBoxEdit.Text) / 1000), "0.000")
            End If

        End If
    End Sub

    Private Sub RaftElevationComboBoxEdit_LostFocus(sender As Object, e As EventArgs) Handles RaftElevationComboBoxEdit.LostFocus

        ' The top box is only normalised while the thickness is a usable nonzero number, because
        ' the bottom is derived from it.
        If Not IsNumeric(RaftThickComboBoxEdit.Text) OrElse InStr(RaftThickComboBoxEdit.Text, "-") Then
            '筏形基础版厚度
            '如果筏形基础版厚度错误
            Exit Sub
        Else
            If RaftThickComboBoxEdit.Text = 0 OrElse RaftThickComboBoxEdit.Text = Nothing Then
                Exit Sub
            Else

                If Not IsNumeric(RaftElevationComboBoxEdit.Text) Then
                    '不是数字
                    If Not RaftElevationComboBoxEdit.Text.Contains("本层") AndAlso Not RaftElevationComboBoxEdit.Text.Contains("上层") Then
                        MsgBox("输入的数据不正确，该数值应为：本层、上层或准确高度值！", MsgBoxStyle.Information, "布置筏形基础板")
                        RaftElevationComboBoxEdit.Text = "本层           底标高" + Format(FloorBottomLevel, "0.000") + "m"
                        RaftbottomComboBoxEdit.Text = Format(((FloorBottomLevel * 1000 - RaftThickComboBoxEdit.Text) / 1000), "0.000")
                    Else
                        If RaftElevationComboBoxEdit.Text.Contains("本层") Then
                            RaftElevationComboBoxEdit.Text = "本层           底标高" + Format(FloorBottomLevel, "0.000") + "m"
                            RaftbottomComboBoxEdit.Text = Format(((FloorBottomLevel * 1000 - RaftThickComboBoxEdit.Text) / 1000), "0.000")
                        Else
                            RaftElevationComboBoxEdit.Text = "上层           顶标高" + Format(FloorTopLevel, "0.000") + "m"
                            RaftbottomComboBoxEdit.Text = Format(((FloorTopLevel * 1000 - RaftThickComboBoxEdit.Text) / 1000), "0.000")
                        End If

                    End If

                    '表示是有输入的
                Else

                    If RaftElevationComboBoxEdit.Text = Nothing Then
                        RaftElevationComboBoxEdit.Text = "本层           底标高" + Format(FloorBottomLevel, "0.000") + "m"
                        RaftbottomComboBoxEdit.Text = Format(((FloorBottomLevel * 1000 - RaftThickComboBoxEdit.Text) / 1000), "0.000")
                    Else
                        '是数字
                        '删除非需要的数子
                        RaftElevationComboBoxEdit.Text = Format(Math.Round(CDbl(RaftElevationComboBoxEdit.Text), 3), "0.000")
                        RaftbottomComboBoxEdit.Text = Format((((RaftElevationComboBoxEdit.Text * 1000) - RaftThickComboBoxEdit.Text) / 1000), "0.000")
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub RaftNameTextEdit_LostFocus(sender As Object, e As EventArgs) Handles RaftNameTextEdit.LostFocus
        ' Names containing characters flagged by RegexClass are replaced with the same default
        ' name the shared field starts with.
        If RegexClass.IsCantainsRvtUserlessChar(RaftNameTextEdit.Text) Then
            MsgBox("暂不支持使用特殊字符命名筏形基础板，请重新输入筏形基础板名称！", MsgBoxStyle.Information, "布置筏形基础板")
            RaftNameTextEdit.Text = "RaftBoard"
        Else
            If RaftNameTextEdit.Text = Nothing Then
                MsgBox("筏形基础板名称不存在，请输入筏形基础板名称！", MsgBoxStyle.Information, "布置筏形基础板")
                RaftNameTextEdit.Text = "RaftBoard"
            End If
        End If
    End Sub

    Private Sub RaftExpansionComboBoxEdit_LostFocus(sender As Object, e As EventArgs) Handles RaftExpansionComboBoxEdit.LostFocus
        ' Non-numeric or negative expansion falls back to 0, which makes DrawRFBroad skip the
        ' polygon scaling.
        If Not IsNumeric(RaftExpansionComboBoxEdit.Text) OrElse CDbl(RaftExpansionComboBoxEdit.Text) < 0 Then
            MsgBox("输入的数据格式错误,该数值应为正数，由于没有延伸，程序将默认为零延伸！", MsgBoxStyle.Information, "布置筏形基础板")
            RaftExpansionComboBoxEdit.Text = 0
        Else
            If RaftExpansionComboBoxEdit.Text = Nothing Then
                RaftExpansionComboBoxEdit.Text = 0
            End If
        End If
    End Sub


    Private Sub RaftNameTextEdit_KeyUp(sender As Object, e As KeyEventArgs) Handles RaftNameTextEdit.KeyUp
        ' Moving focus to the confirm button makes this box's LostFocus check run before the user
        ' confirms.
        If e.KeyValue = Keys.Enter OrElse e.KeyValue = Keys.LineFeed Then
            ActiveControl = CreateRaftBoardSimpleButton
        End If
    End Sub

    Private Sub RaftExpansionComboBoxEdit_KeyUp(sender As Object, e As KeyEventArgs) Handles RaftExpansionComboBoxEdit.KeyUp
        If e.KeyValue = Keys.Enter OrElse e.KeyValue = Keys.LineFeed Then
            ActiveControl = CreateRaftBoardSimpleButton
        End If
    End Sub

    Private Sub RaftElevationComboBoxEdit_KeyUp(sender As Object, e As KeyEventArgs) Handles RaftElevationComboBoxEdit.KeyUp
        If e.KeyValue = Keys.Enter OrElse e.KeyValue = Keys.LineFeed Then
            ActiveControl = CreateRaftBoardSimpleButton
        End If
    End Sub

    Private Sub RaftbottomComboBoxEdit_KeyUp(sender As Object, e As KeyEventArgs) Handles RaftbottomComboBoxEdit.KeyUp
        If e.KeyValue = Keys.Enter OrElse e.KeyValue = Keys.LineFeed Then
            ActiveControl = CreateRaftBoardSimpleButton
        End If
    End Sub

    ''' <summary>
    ''' The same Enter handling for the thickness box lets its validation and bottom recalculation
    ''' finish before confirming.
    ''' </summary>
    Private Sub RaftThickComboBoxEdit_KeyUp(sender As Object, e As KeyEventArgs) Handles RaftThickComboBoxEdit.KeyUp
        If e.KeyValue = Keys.Enter OrElse e.KeyValue = Keys.LineFeed Then
            ActiveControl = CreateRaftBoardSimpleButton
        End If
    End Sub

End Class
End Namespace
