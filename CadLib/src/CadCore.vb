''' <summary>
''' Wraps a MapFileCoreLib.MIGraphy engine (CoreObj) and binds it to a WinForms panel. Panel mouse,
''' keyboard, paint and resize events become engine calls, and are raised again to the host as
''' Component* events. SetGraphyObj or SetImpGraphyObj must run first: it creates the Graphics,
''' sizes the engine and builds the hidden TipTool text box that the input handlers check.
''' ClosePanel, BindPanel and ReBindPanel later detach, reattach or move those handlers. Layer and
''' object edits run under lockObj, and object edits raise ComponentGJDelete and ComponentGJChange.
''' Selection arrays and the three parallel trace arrays are shared state that callers read after
''' each event.
''' </summary>
Public Class CadCore
    ''' <summary>
    ''' Engine that every wrapper delegates to; Map_Closing sets it to Nothing, and Map_Resize and
    ''' Resize check for that before using it.
    ''' </summary>
    Private CoreObj As New MapFileCoreLib.MIGraphy
    ''' <summary>
    ''' Its g member is recreated from the panel handle on setup, on rebinding and on each nonzero
    ''' resize; Map_MouseMove also reads its edit bounds to add a clip region.
    ''' </summary>
    Public g As New ExtGraphics
    Public PanelDraw As System.Windows.Forms.Panel
    Private PanelForm As System.Windows.Forms.Form
    Public MainForm As System.Windows.Forms.Form
    Public statusTip As System.Windows.Forms.ToolStripStatusLabel
    Public statusNumTip As System.Windows.Forms.ToolStripStatusLabel
    Private offsetXText As System.Windows.Forms.ToolStripTextBox
    Private offsetYText As System.Windows.Forms.ToolStripTextBox
    Private redoMenu As System.Windows.Forms.ToolStripMenuItem
    Private undoMenu As System.Windows.Forms.ToolStripMenuItem
    Private redoButton As System.Windows.Forms.ToolStripButton
    Private undoButton As System.Windows.Forms.ToolStripButton

    Private LastLocation As New PointDouble          ' 记录上一次鼠标左键点击位置
    Private CurPosition As New PointDouble           ' 记录当前鼠标左键点击位置（在移动图幅时需要）
    Private GraphyWidth As Integer                    ' 控件的宽度
    Private GraphyHeight As Integer                   ' 控件的高度
    ''' <summary>
    ''' Layer numbers tested by IsCPTFno and IsOpenCPTFno; Collection.Contains takes a string key,
    ''' so each number must be added with its decimal text as key.
    ''' </summary>
    Public fnosColl As Collection = Nothing
    Public in3DState As Boolean = False
    ''' <summary>
    ''' SelectFno and SelectFid are parallel: index i of both describes the same selected object,
    ''' and both are Nothing when nothing is selected.
    ''' </summary>
    Public SelectFno As Int32() = Nothing                 ' 已选中的对象的FNO
    Public SelectFid As Int32() = Nothing                 ' 已选中的对象的FID
    ''' <summary>
    ''' TraceSrc, TraceOri and TraceReal hold the same vertices in three coordinate systems;
    ''' GetTracePS and Map_MouseClick resize all three together so their lengths match.
    ''' </summary>
    Public TraceSrc As Point() = Nothing                  ' 跟踪的图形节点（画面坐标）
    Public TraceOri As Point() = Nothing                  ' 跟踪的图形节点（原始数据坐标）
    Public TraceReal As PointDouble() = Nothing           ' 跟踪的图形节点（实际坐标）
    ''' <summary>
    ''' Maps "fno|colorID" keys to packed RGB integers, filled by AddLayerColor and read by
    ''' GetLayerColor.
    ''' </summary>
    Private PenColor As New Collection
    Public CurTool As ToolInfo              ' 当前选中的工具
    Public DataChanged As Boolean = False   ' 数据是否更改
    Public CurPaper As Int32                ' 当前纸张ID
    Private TipTool As New TipsClass         ' 提示类
    Private thisCursor As CursorType = CursorType.DefCursor   ' 当前指针类型
    ''' <summary>
    ''' firstSrcPos, firstOriPos and firstRealPos keep the first trace vertex seen while sketching
    ''' with the default tool; the magnet branch of Map_MouseClick appends them as the second
    ''' vertex.
    ''' </summary>
    Private firstSrcPos As Point
    Private firstOriPos As Point
    Private firstRealPos As PointDouble
    ''' <summary>
    ''' Set when Map_PreviewKeyDown forwards an arrow key, cleared by the next Validating event.
    ''' </summary>
    Private arrowKeyPress As Boolean = False
    Public proc3D As New Info3D
    ''' <summary>
    ''' One-shot timer armed by SetGraphyObj.
    ''' </summary>
    Private dog As System.Timers.Timer
    Private defSysPath As String
    ''' <summary>
    ''' Monitor lock around engine calls that change layers, objects, selection, filters, paper or
    ''' history; Monitor is re-entrant on one thread, so DelLayer can call DelMapFile, which enters
    ''' it again.
    ''' </summary>
    Private lockObj As New Object
    ''' <summary>
    ''' Fids gathered by GetOpenCPTNum, each keyed by its own value so it appears only once.
    ''' </summary>
    Private CPTNumCol As New Collection
    Public threadLock As Object = New Object()
    Private LockC As Integer = 0
    Private IsLeftclick As Boolean = False

    ''' <summary>
    ''' Raised by EnterTextValue with the two strings passed to it.
    ''' </summary>
    Public Event ComponentTextEnter(ByVal Value1 As String, ByVal Value2 As String)
    Public Event ComponentDClick(ByVal X As Integer, ByVal Y As Integer, ByRef ret As Boolean)   ' 鼠标双击
    Public Event ComponentLeftClick(ByVal X As Integer, ByVal Y As Integer, ByRef ret As Boolean)       ' 鼠标点击
    Public Event ComponentRightClick(ByVal X As Integer, ByVal Y As Integer, ByRef ret As Boolean)       ' 鼠标点击
    Public Event ComponentMouseMove(ByVal X As Integer, ByVal Y As Integer, ByRef ret As Boolean)       ' 鼠标移动
    Public Event ComponentMouseUp(ByVal X As Integer, ByVal Y As Integer, ByRef ret As Boolean)
    Public Event ComponentKeyPress(ByVal key As Integer)
    ''' <summary>
    ''' Raised from Map_MouseDown after a Ctrl press, when the engine reports a layer number other
    ''' than -1.
    ''' </summary>
    Public Event CancelSelected(ByVal fno As Integer, ByVal fid As Integer)
    ''' <summary>
    ''' Object edits raise ComponentGJDelete first and then ComponentGJChange, so a listener can
    ''' drop the old object before rebuilding it.
    ''' </summary>
    Public Event ComponentGJChange(ByVal Cno As Integer, ByVal Fid As Integer)  ' 要素发生变化
    Public Event ComponentGJDelete(ByVal Cno As Integer, ByVal Fid As Integer)  ' 要素删除
    ''' <summary>
    ''' Raised by Repaint only when in3DState is set and RepaintType is not 2.
    ''' </summary>
    Public Event ComponentReShow3D()
    Public Sub Lock()
        LockC += 1
    End Sub
    Public Sub UnLock()
        LockC -= 1
    End Sub

    ''' <summary>
    ''' The engine stores this and the following capture switches as integers: the setter writes 1
    ''' for on and 2 for off, and the getter treats any value other than 1 as off.
    ''' </summary>
    Public Property FocusCaptured() As Boolean ' 是否可以捕捉Focus点
        Get
            If CoreObj.FocusCaptured = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value Then
                CoreObj.FocusCaptured = 1
            Else
                CoreObj.FocusCaptured = 2
            End If
        End Set
    End Property

    Public Property AxisCaptured() As Boolean ' 是否可以捕捉坐标轴
        Get
            If CoreObj.AxisCaptured = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value Then
                CoreObj.AxisCaptured = 1
            Else
                CoreObj.AxisCaptured = 2
            End If
        End Set
    End Property

    Public Property LineCaptured() As Boolean
        Get
            If CoreObj.LineCaptured = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value Then
                CoreObj.LineCaptured = 1
            Else
                CoreObj.LineCaptured = 2
            End If
        End Set
    End Property

    Public Property CrossCaptured() As Boolean ' 是否可以捕捉网格十字
        Get
            If CoreObj.CrossCaptured = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value Then
                CoreObj.CrossCaptured = 1
            Else
                CoreObj.CrossCaptured = 2
            End If
        End Set
    End Property


    Public Property UprightCaptured() As Boolean ' 是否可以捕捉正线
        Get
            If CoreObj.uprightCaptured = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value Then
                CoreObj.uprightCaptured = 1
            Else
                CoreObj.uprightCaptured = 2
            End If
        End Set
    End Property

    Public Property MediaPtCaptured() As Boolean
        Get
            If CoreObj.mediaPtCaptured = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value Then
                CoreObj.mediaPtCaptured = 1
            Else
                CoreObj.mediaPtCaptured = 2
            End If
        End Set
    End Property


    ''' <summary>
    ''' Unlike the capture switches, off is written as 0 here; the getter still only tests for 1.
    ''' </summary>
    Public Property MoveEnable() As Boolean ' 是否允许移动数据
        Get
            If CoreObj.MoveEnable = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value Then
                CoreObj.MoveEnable = 1
            Else
                CoreObj.MoveEnable = 0
            End If
        End Set
    End Property

    ''' <summary>
    ''' Compared with MouseAction values in Map_MouseClick and Map_MouseUp to tell which action the
    ''' engine is in.
    ''' </summary>
    Public ReadOnly Property MouseFunc() As Integer ' 鼠标功能
        Get
            Return CoreObj.MouseFunc
        End Get
    End Property

    ''' <summary>
    ''' Keeps the two offset boxes that Map_MouseDown reads and limits their typing to signed
    ''' decimals; both must be non-Nothing, because AddHandler on a Nothing event source throws.
    ''' </summary>
    Public Sub SetOffset(ByRef TextX As System.Windows.Forms.ToolStripTextBox, ByRef TextY As System.Windows.Forms.ToolStripTextBox)
        offsetXText = TextX
        offsetYText = TextY
        AddHandler offsetXText.KeyPress, AddressOf TextKeyPress
        AddHandler offsetYText.KeyPress, AddressOf TextKeyPress
    End Sub

    ''' <summary>
    ''' Rejects a key by replacing it with Chr(0). A minus is kept only at the start and only once.
    ''' A point is kept only once, never in empty text and never right after a lone minus. Any other
    ''' non-digit except backspace (ChrW(8)) is rejected. E.g. in "-", typing "." is rejected; in
    ''' "-3" it is kept.
    ''' </summary>
    Private Sub TextKeyPress(sender As Object, e As KeyPressEventArgs)
        Dim textObj As System.Windows.Forms.ToolStripTextBox = sender

        If e.KeyChar = "-" Then
            ' SelectionStart > 0 means the caret is not at the start, so a minus there would not
            ' lead the number.
            If textObj.SelectionStart > 0 OrElse textObj.Text.IndexOf("-") >= 0 Then
                e.KeyChar = Chr(0)
            End If
        ElseIf e.KeyChar = "." Then
            If textObj.Text.IndexOf(".") < 0 Then
                If textObj.Text.Length = 0 Then
                    e.KeyChar = Chr(0)
                ElseIf textObj.Text.Substring(0, 1) = "-" Then
                    If textObj.Text.Length = 1 Then
                        e.KeyChar = Chr(0)
                    End If
                End If
            Else
                e.KeyChar = Chr(0)
            End If
        ElseIf e.KeyChar < "0" OrElse e.KeyChar > "9" Then
            If Not e.KeyChar = ChrW(8) Then
                e.KeyChar = Chr(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends AddValidLayer(-1) before the layer numbers in ValidFno, then assigns the tool. The
    ''' cursor becomes the default one only for DefTool and the cross for any other tool;
    ''' SetFormCursor then shows the hand for the pan tool instead.
    ''' </summary>
    Public Sub SetTool(ByVal tool As ToolInfo, Optional ByVal ValidFno() As Int32 = Nothing, Optional ByVal clearSelected As Boolean = True)  ' 设置当前工具
        CurTool = tool
        CoreObj.AddValidLayer(-1) '说明是逻辑
        If Not (ValidFno Is Nothing) Then
            For i = 0 To ValidFno.Length - 1
                CoreObj.AddValidLayer(ValidFno(i))
            Next
        End If
        CoreObj.Tool = tool
        If clearSelected Then
            ' Passing 1 is what ClearSelected sends when asked to repaint.
            CoreObj.ClearSelected(1)
        End If

        If tool = ToolInfo.DefTool Then
            thisCursor = CursorType.DefCursor
        Else
            thisCursor = CursorType.CrossCursor
        End If
        SetFormCursor()
        ' Focus returns to the panel so later keys reach Map_PreviewKeyDown and Map_KeyPress.
        PanelDraw.Focus()
    End Sub

    Public Sub SetTipInfo(ByVal UserTip As TipType, ByVal TipLabel As String, ByVal TipValue As String) ' 设置提示信息（一般在按下ESC后恢复时触发）
        ' The form is focused afterwards, when one was given to SetGraphyObj or SetImpGraphyObj.
        TipTool.SetTipInfo(UserTip, TipLabel, TipValue)
        If Not (PanelForm Is Nothing) Then
            PanelForm.Focus()
        End If
    End Sub


    ''' <summary>
    ''' Reattaches the panel handlers and sets engine panel status 1 before repainting. AddHandler
    ''' does not remove an earlier handler, so this must follow ClosePanel; otherwise each handler
    ''' would run twice per event. KeyUp is not reattached here.
    ''' </summary>
    Public Sub BindPanel() ' 将窗体绑定到Core
        AddHandler PanelDraw.MouseEnter, AddressOf Map_MouseEnter
        AddHandler PanelDraw.MouseClick, AddressOf Map_MouseClick
        AddHandler PanelDraw.MouseDoubleClick, AddressOf Map_MouseDClick
        AddHandler PanelDraw.MouseDown, AddressOf Map_MouseDown
        AddHandler PanelDraw.MouseMove, AddressOf Map_MouseMove
        AddHandler PanelDraw.MouseUp, AddressOf Map_MouseUp
        AddHandler PanelDraw.MouseWheel, AddressOf Map_MouseWheel
        AddHandler PanelDraw.Paint, AddressOf Map_Paint
        AddHandler PanelDraw.Resize, AddressOf Map_Resize
        AddHandler PanelDraw.PreviewKeyDown, AddressOf Map_PreviewKeyDown
        AddHandler PanelDraw.KeyPress, AddressOf Map_KeyPress
        AddHandler PanelDraw.Validating, AddressOf Validating
        CoreObj.SetPanelStatus(1)
        Repaint(1)
    End Sub

    ''' <summary>
    ''' Moves the handlers from the current panel to panelObj. The Graphics is rebuilt for the new
    ''' handle, and the engine gets that handle and the new size before the repaint.
    ''' </summary>
    Public Sub ReBindPanel(ByRef panelObj As System.Windows.Forms.Panel)
        RemoveHandler PanelDraw.MouseEnter, AddressOf Map_MouseEnter
        RemoveHandler PanelDraw.MouseClick, AddressOf Map_MouseClick
        RemoveHandler PanelDraw.MouseDoubleClick, AddressOf Map_MouseDClick
        RemoveHandler PanelDraw.MouseDown, AddressOf Map_MouseDown
        RemoveHandler PanelDraw.MouseMove, AddressOf Map_MouseMove
        RemoveHandler PanelDraw.MouseUp, AddressOf Map_MouseUp
        RemoveHandler PanelDraw.MouseWheel, AddressOf Map_MouseWheel
        RemoveHandler PanelDraw.Paint, AddressOf Map_Paint
        RemoveHandler PanelDraw.Resize, AddressOf Map_Resize
        RemoveHandler PanelDraw.PreviewKeyDown, AddressOf Map_PreviewKeyDown
        RemoveHandler PanelDraw.KeyPress, AddressOf Map_KeyPress
        RemoveHandler PanelDraw.Validating, AddressOf Validating

        ' The handlers must be removed before this assignment; afterwards PanelDraw no longer
        ' refers to the old panel, so they could not be detached.
        PanelDraw = panelObj
        If Not (g Is Nothing) Then
            ' The old Graphics is tied to the old window handle, so it is disposed and recreated
            ' from the new one.
            g.g.Dispose()
            g.g = Nothing
            g.g = Graphics.FromHwnd(PanelDraw.Handle)
        End If
        CoreObj.FormHandle = PanelDraw.Handle
        GraphyWidth = PanelDraw.Width
        GraphyHeight = PanelDraw.Height
        CoreObj.Resize(GraphyWidth, GraphyHeight)

        AddHandler PanelDraw.MouseEnter, AddressOf Map_MouseEnter
        AddHandler PanelDraw.MouseClick, AddressOf Map_MouseClick
        AddHandler PanelDraw.MouseDoubleClick, AddressOf Map_MouseDClick
        AddHandler PanelDraw.MouseDown, AddressOf Map_MouseDown
        AddHandler PanelDraw.MouseMove, AddressOf Map_MouseMove
        AddHandler PanelDraw.MouseUp, AddressOf Map_MouseUp
        AddHandler PanelDraw.MouseWheel, AddressOf Map_MouseWheel
        AddHandler PanelDraw.Paint, AddressOf Map_Paint
        AddHandler PanelDraw.Resize, AddressOf Map_Resize
        AddHandler PanelDraw.PreviewKeyDown, AddressOf Map_PreviewKeyDown
        AddHandler PanelDraw.KeyPress, AddressOf Map_KeyPress
        AddHandler PanelDraw.Validating, AddressOf Validating

        CoreObj.SetPanelStatus(1)
        Repaint(1)
    End Sub


    Public Sub ClosePanel()
        ' Detaches the same handlers that BindPanel attaches and sets engine panel status 0; the
        ' Graphics and the TipTool text box stay in place.
        RemoveHandler PanelDraw.MouseEnter, AddressOf Map_MouseEnter
        RemoveHandler PanelDraw.MouseClick, AddressOf Map_MouseClick
        RemoveHandler PanelDraw.MouseDoubleClick, AddressOf Map_MouseDClick
        RemoveHandler PanelDraw.MouseDown, AddressOf Map_MouseDown
        RemoveHandler PanelDraw.MouseMove, AddressOf Map_MouseMove
        RemoveHandler PanelDraw.MouseUp, AddressOf Map_MouseUp
        RemoveHandler PanelDraw.MouseWheel, AddressOf Map_MouseWheel
        RemoveHandler PanelDraw.Paint, AddressOf Map_Paint
        RemoveHandler PanelDraw.Resize, AddressOf Map_Resize
        RemoveHandler PanelDraw.PreviewKeyDown, AddressOf Map_PreviewKeyDown
        RemoveHandler PanelDraw.KeyPress, AddressOf Map_KeyPress
        RemoveHandler PanelDraw.Validating, AddressOf Validating

        CoreObj.SetPanelStatus(0)
    End Sub

    ''' <summary>
    ''' Binds the panel and form, sizes the engine from the panel's client area, sets AppMode 2 and
    ''' attaches every input handler. It then builds the hidden TipTool text box and starts the
    ''' timer. Returns False after showing a message if any step throws; steps done before the
    ''' failure stay in place.
    ''' </summary>
    Public Function SetGraphyObj(ByRef MainFrom As System.Windows.Forms.Form, ByRef GraphyPanel As System.Windows.Forms.Panel, Optional YAxisDirect As Integer = -1) As Boolean ' 设置绘图控件
        Try
            PanelDraw = GraphyPanel
            PanelForm = MainFrom
            GraphyPanel.BackColor = System.Drawing.Color.Black
            g.g = Graphics.FromHwnd(PanelDraw.Handle)
            ' YAxisDirect, -1 by default, is passed to the engine unchanged.
            CoreObj.YAxis = YAxisDirect
            GraphyWidth = GraphyPanel.ClientSize.Width
            GraphyHeight = GraphyPanel.ClientSize.Height
            CoreObj.Width = GraphyWidth
            CoreObj.Height = GraphyHeight
            CoreObj.FormHandle = PanelDraw.Handle
            ' Map_MouseMove, Map_MouseUp, Map_Paint, RefreshShow and Repaint act only when the
            ' engine's AppMode equals AppMode.Draw.
            CoreObj.AppMode = 2
            AddHandler PanelDraw.MouseEnter, AddressOf Map_MouseEnter
            AddHandler PanelDraw.MouseClick, AddressOf Map_MouseClick
            AddHandler PanelDraw.MouseDoubleClick, AddressOf Map_MouseDClick
            AddHandler PanelDraw.MouseDown, AddressOf Map_MouseDown
            AddHandler PanelDraw.MouseMove, AddressOf Map_MouseMove
            AddHandler PanelDraw.MouseUp, AddressOf Map_MouseUp
            AddHandler PanelDraw.MouseWheel, AddressOf Map_MouseWheel
            AddHandler PanelDraw.Paint, AddressOf Map_Paint
            AddHandler PanelDraw.Resize, AddressOf Map_Resize
            AddHandler PanelDraw.PreviewKeyDown, AddressOf Map_PreviewKeyDown
            AddHandler PanelDraw.KeyPress, AddressOf Map_KeyPress
            AddHandler PanelDraw.KeyUp, AddressOf Map_KeyUp
            AddHandler PanelDraw.Validating, AddressOf Validating
            ' Map_Closing, and so the save on close, is wired only when a form was passed.
            If Not (PanelForm Is Nothing) Then
                AddHandler PanelForm.FormClosing, AddressOf Map_Closing
            End If
            SetFormCursor()
            ' Every mouse handler reads TipTool.TextValue.Visible, so the text box must exist
            ' before the first event arrives. It starts hidden, borderless, 80 by 15 pixels, with
            ' IME closed, as a child of the panel.
            TipTool.Init(Me, CoreObj) ' 初始化提示类
            TipTool.TextValue = New System.Windows.Forms.TextBox
            TipTool.TextValue.Visible = False
            TipTool.TextValue.BorderStyle = BorderStyle.None
            TipTool.TextValue.Width = 80
            TipTool.TextValue.Height = 15
            TipTool.TextValue.ImeMode = System.Windows.Forms.ImeMode.Close
            PanelDraw.Controls.Add(TipTool.TextValue)
            ' Key presses in the box go to TipTool, Tab is handled by Text_PreviewKeyDown, and
            ' losing focus hides the box.
            AddHandler TipTool.TextValue.KeyPress, AddressOf TipTool.Text_KeyPress
            AddHandler TipTool.TextValue.PreviewKeyDown, AddressOf Text_PreviewKeyDown
            AddHandler TipTool.TextValue.LostFocus, AddressOf Text_LostFocus

            ' Interval 1000 * 180 ms is 180 seconds. With AutoReset False, Elapsed fires once.
            ' System.Timers raises it on a thread-pool thread, not the UI thread.
            dog = New System.Timers.Timer()
            dog.Interval = 1000 * 180
            dog.AutoReset = False
            AddHandler dog.Elapsed, AddressOf DogTime
            dog.Enabled = True
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same setup as SetGraphyObj, but YAxis is fixed at -1 and AppMode is 4, with no FormClosing
    ''' handler and no timer.
    ''' </summary>
    Public Function SetImpGraphyObj(ByRef MainFrom As System.Windows.Forms.Form, ByRef GraphyPanel As System.Windows.Forms.Panel) As Boolean ' 设置绘图控件
        Try
            PanelDraw = GraphyPanel
            PanelForm = MainFrom
            GraphyPanel.BackColor = System.Drawing.Color.Black
            g.g = Graphics.FromHwnd(PanelDraw.Handle)
            CoreObj.YAxis = -1
            GraphyWidth = GraphyPanel.ClientSize.Width
            GraphyHeight = GraphyPanel.ClientSize.Height
            CoreObj.Width = GraphyWidth
            CoreObj.Height = GraphyHeight
            CoreObj.FormHandle = PanelDraw.Handle
            CoreObj.AppMode = 4
            AddHandler PanelDraw.MouseEnter, AddressOf Map_MouseEnter
            AddHandler PanelDraw.MouseClick, AddressOf Map_MouseClick
            AddHandler PanelDraw.MouseDoubleClick, AddressOf Map_MouseDClick
            AddHandler PanelDraw.MouseDown, AddressOf Map_MouseDown
            AddHandler PanelDraw.MouseMove, AddressOf Map_MouseMove
            AddHandler PanelDraw.MouseUp, AddressOf Map_MouseUp
            AddHandler PanelDraw.MouseWheel, AddressOf Map_MouseWheel
            AddHandler PanelDraw.Paint, AddressOf Map_Paint
            AddHandler PanelDraw.Resize, AddressOf Map_Resize
            AddHandler PanelDraw.PreviewKeyDown, AddressOf Map_PreviewKeyDown
            AddHandler PanelDraw.KeyPress, AddressOf Map_KeyPress
            AddHandler PanelDraw.KeyUp, AddressOf Map_KeyUp
            AddHandler PanelDraw.Validating, AddressOf Validating
            SetFormCursor()
            TipTool.Init(Me, CoreObj) ' 初始化提示类
            TipTool.TextValue = New System.Windows.Forms.TextBox
            TipTool.TextValue.Visible = False
            TipTool.TextValue.BorderStyle = BorderStyle.None
            TipTool.TextValue.Width = 80
            TipTool.TextValue.Height = 15
            TipTool.TextValue.ImeMode = System.Windows.Forms.ImeMode.Close
            PanelDraw.Controls.Add(TipTool.TextValue)
            AddHandler TipTool.TextValue.KeyPress, AddressOf TipTool.Text_KeyPress
            AddHandler TipTool.TextValue.PreviewKeyDown, AddressOf Text_PreviewKeyDown
            AddHandler TipTool.TextValue.LostFocus, AddressOf Text_LostFocus
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
    End Function
    Public Function OpenMapSpace(ByVal FileName As String) As Boolean ' 打开一个地图空间
        ' Any engine exception becomes False with no message.
        Try
            CoreObj.OpenMapSpace(FileName, Nothing)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns False without calling the engine when the file does not exist; engine errors show a
    ''' message box and return False. AfterFno -1 is passed through unchanged.
    ''' </summary>
    Public Function AddLayer(ByVal FileName As String, ByVal AliasName As String, ByVal FNO As Integer, Optional AfterFno As Integer = -1) As Boolean ' 增加图层
        System.Threading.Monitor.Enter(lockObj)
        Try
            If Not IO.File.Exists(FileName) Then
                Return False
            Else
                CoreObj.AddLayer(FileName, AliasName, FNO, AfterFno)
            End If
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
    End Function
    ''' <summary>
    ''' Packs the colour as R*65536+G*256+B; the Byte operands widen to Integer because 256 is an
    ''' Integer literal. E.g. (255,128,0) gives 16711680+32768+0 = 16744448. The engine receives the
    ''' resource block every call, but PenColor keeps only the first colour given for an fno and
    ''' ColorID pair.
    ''' </summary>
    Public Sub AddLayerColor(ByVal FNO As Integer, ByVal ColorID As Integer, ByVal R As Byte, ByVal G As Byte, ByVal B As Byte, Optional Width As Integer = 1) ' 增加图层
        System.Threading.Monitor.Enter(lockObj)
        Try
            CoreObj.AddResourceBlock(FNO, 1, Width, 1, 1, R * 256 * 256 + G * 256 + B, 0)
            If Not PenColor.Contains(FNO.ToString + "|" + ColorID.ToString) Then
                PenColor.Add(R * 256 * 256 + G * 256 + B, FNO.ToString + "|" + ColorID.ToString)
            End If
        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the packed colour stored by AddLayerColor, or 0 when the pair was never registered;
    ''' 0 is also the packed value of pure black.
    ''' </summary>
    Public Function GetLayerColor(ByVal fno As Integer, ByVal pencode As Integer) As Integer
        If PenColor.Contains(fno.ToString + "|" + pencode.ToString) Then
            Return PenColor(fno.ToString + "|" + pencode.ToString)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Fore and back colours are packed as in AddLayerColor; nothing is recorded in PenColor.
    ''' </summary>
    Public Sub AddLayerBrush(ByVal FNO As Integer, ByVal BrushID As Integer, ByVal Pattern As Byte, ByVal ForeR As Byte, ByVal ForeG As Byte, ByVal ForeB As Byte, ByVal BackR As Byte, ByVal BackG As Byte, ByVal BackB As Byte) ' 增加图层
        System.Threading.Monitor.Enter(lockObj)
        Try
            CoreObj.AddResourceBlock(FNO, 2, 1, Pattern, 1, ForeR * 256 * 256 + ForeG * 256 + ForeB, BackR * 256 * 256 + BackG * 256 + BackB)
        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
    End Sub

    ''' <summary>
    ''' Upper-cases the path, strips ".DAT" and deletes whichever of the five companion files exist
    ''' beside it. E.g. "ROAD.DAT" removes ROAD.BRJ, ROAD.DIJ, ROAD.FUJ, ROAD.WZJ and ROAD.NXJ; the
    ''' .DAT file itself is kept.
    ''' </summary>
    Private Function DelMapFile(ByVal FileName As String) As Boolean ' 删除指定文件
        FileName = FileName.ToUpper
        System.Threading.Monitor.Enter(lockObj)
        Try
            If FileName.Contains(".DAT") Then
                FileName = FileName.Replace(".DAT", "")
                If IO.File.Exists(FileName + ".BRJ") Then
                    IO.File.Delete(FileName + ".BRJ")
                End If
                If IO.File.Exists(FileName + ".DIJ") Then
                    IO.File.Delete(FileName + ".DIJ")
                End If
                If IO.File.Exists(FileName + ".FUJ") Then
                    IO.File.Delete(FileName + ".FUJ")
                End If
                If IO.File.Exists(FileName + ".WZJ") Then
                    IO.File.Delete(FileName + ".WZJ")
                End If
                If IO.File.Exists(FileName + ".NXJ") Then
                    IO.File.Delete(FileName + ".NXJ")
                End If
            Else
                FileName = FileName.Replace(".dat", "")
                If IO.File.Exists(FileName + ".brj") Then
                    IO.File.Delete(FileName + ".brj")
                End If
                If IO.File.Exists(FileName + ".dij") Then
                    IO.File.Delete(FileName + ".dij")
                End If
                If IO.File.Exists(FileName + ".fuj") Then
                    IO.File.Delete(FileName + ".fuj")
                End If
                If IO.File.Exists(FileName + ".wzj") Then
                    IO.File.Delete(FileName + ".wzj")
                End If
            End If
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try

    End Function

    ''' <summary>
    ''' The engine returns the layer's file name through the ByRef FileName, which DelMapFile uses
    ''' when DelFile is set. Engine errors return False silently; a DelMapFile failure shows its own
    ''' message but this still returns True.
    ''' </summary>
    Public Function DelLayer(ByVal AlaisName As String, Optional DelFile As Boolean = False) As Boolean ' 删除图层
        System.Threading.Monitor.Enter(lockObj)
        Try
            Dim FileName As String = ""
            CoreObj.DelLayer(AlaisName, FileName)
            If DelFile Then
                DelMapFile(FileName)
            End If
            Return True
        Catch ex As Exception
            Return False
        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
    End Function

    ''' <summary>
    ''' File removal is left to the engine, which receives 1 when DelFile is set and 0 otherwise.
    ''' </summary>
    Public Function DelLayer(ByVal FNO As Integer, Optional DelFile As Boolean = False) As Boolean ' 删除图层
        System.Threading.Monitor.Enter(lockObj)
        Try
            If DelFile Then
                CoreObj.DelLayerByFno(FNO, 1)
            Else
                CoreObj.DelLayerByFno(FNO, 0)
            End If
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
    End Function

    ''' <summary>
    ''' Calls the engine only while UnDoEnabled is 1, and returns True even when nothing was undone;
    ''' False means an exception. Button state is refreshed by Undo_Click, not here.
    ''' </summary>
    Public Function UnDo() As Boolean ' 撤销
        System.Threading.Monitor.Enter(lockObj)
        Try
            If CoreObj.UnDoEnabled = 1 Then
                CoreObj.UnDo()
            End If
            Return True
        Catch ex As Exception
            Return False
        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors UnDo: acts only while ReDoEnabled is 1, True unless an exception occurs.
    ''' </summary>
    Public Function ReDo() As Boolean ' 恢复
        System.Threading.Monitor.Enter(lockObj)
        Try
            If CoreObj.ReDoEnabled = 1 Then
                CoreObj.ReDo()
            End If
            Return True
        Catch ex As Exception
            Return False
        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
    End Function

    ''' <summary>
    ''' Saves the engine data, then the 3D data. DataChanged is cleared between the two, so a 3D
    ''' failure still leaves it False. RefreshRedo runs after the lock is released and only on
    ''' success, since the Catch returns early.
    ''' </summary>
    Public Function Save() As Boolean ' 保存数据
        System.Threading.Monitor.Enter(lockObj)
        Try
            CoreObj.Save()
            DataChanged = False
            proc3D.Save()
        Catch ex As Exception
            Return False
        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
        RefreshRedo()
        Return True
    End Function

    ''' <summary>
    ''' Discards engine edits, then 3D edits, clearing DataChanged; errors return False without a
    ''' message.
    ''' </summary>
    Public Function Cancel() As Boolean ' 取消修改
        System.Threading.Monitor.Enter(lockObj)
        Try
            CoreObj.Cancel()
            DataChanged = False
            proc3D.Cancel()
            Return True
        Catch ex As Exception
            Return False
        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
    End Function

    ''' <summary>
    ''' Ignored while the input box is showing; the engine handles the double click before
    ''' ComponentDClick is raised.
    ''' </summary>
    Private Sub Map_MouseDClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim ret As Boolean
        If TipTool.TextValue.Visible Then
            Exit Sub
        End If
        CoreObj.MouseDClick(e.X, e.Y)
        RaiseEvent ComponentDClick(e.X, e.Y, ret)
    End Sub

    ''' <summary>
    ''' Always returns True.
    ''' </summary>
    Public Function EnterTextValue(ByVal Value1 As String, ByVal Value2 As String) As Boolean
        RaiseEvent ComponentTextEnter(Value1, Value2)
        Return True
    End Function

    ''' <summary>
    ''' Passes the click to the engine, then updates the trace arrays according to the tool and
    ''' mouse action. ComponentLeftClick or ComponentRightClick is raised for every case except
    ''' default-tool sketching.
    ''' </summary>
    Private Sub Map_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim ret As Boolean
        If TipTool.TextValue.Visible Then
            Exit Sub
        End If
        ' Vertex count before the click, read with OnlyNum for ObjectSplit only, so the trace
        ' arrays are not rebuilt yet.
        Dim traceNumBeforeClick As Integer
        If CoreObj.Tool = ToolInfo.ObjectCut Then ' 截断打断图形时禁止移动窗体
            If PanelForm IsNot Nothing Then
                PanelForm.Enabled = False
            End If
        End If
        If CoreObj.Tool = ToolInfo.ObjectSplit Then
            traceNumBeforeClick = GetTracePS(True)
        End If
        ' The Finally re-enables the form even if the engine throws; it runs for every tool, so
        ' the form is always enabled afterwards.
        Try
            CoreObj.MouseClick(e.Button, e.X, e.Y)
        Finally
            If PanelForm IsNot Nothing Then
                PanelForm.Enabled = True
            End If
        End Try
        ' While sketching with the default tool, the first trace vertex is remembered for a later
        ' magnet step, and no click event is raised.
        If CoreObj.Tool = ToolInfo.DefTool AndAlso CoreObj.MouseFunc = MouseAction.Sketch Then
            If TraceSrc IsNot Nothing AndAlso TraceSrc.Length > 0 Then
                firstSrcPos = TraceSrc(0)
                firstOriPos = TraceOri(0)
                firstRealPos = TraceReal(0)
            End If
        Else
            ' Grows the three arrays to two entries, keeping the first and putting the remembered
            ' sketch vertex second; ReDim Preserve also works when an array is Nothing.
            If CoreObj.Tool = ToolInfo.DefTool AndAlso CoreObj.MouseFunc = MouseAction.Magnet Then
                ReDim Preserve TraceSrc(1)
                ReDim Preserve TraceOri(1)
                ReDim Preserve TraceReal(1)
                TraceSrc(1) = firstSrcPos
                TraceOri(1) = firstOriPos
                TraceReal(1) = firstRealPos
            Else
                ' The trace is rebuilt from the engine. For ObjectBreak, or for ObjectSplit when
                ' exactly one vertex existed before the click, the last vertex is dropped from all
                ' three arrays. E.g. length 3 becomes 2, and length 1 becomes empty.
                GetTracePS()
                ' The Length > 0 test keeps the upper bound from reaching -2, which ReDim would
                ' reject.
                If ((CoreObj.Tool = ToolInfo.ObjectSplit AndAlso traceNumBeforeClick = 1) OrElse CoreObj.Tool = ToolInfo.ObjectBreak) AndAlso TraceSrc.Length > 0 Then
                    ReDim Preserve TraceSrc(TraceSrc.Length - 2)
                    ReDim Preserve TraceOri(TraceOri.Length - 2)
                    ReDim Preserve TraceReal(TraceReal.Length - 2)
                End If

            End If
            ' A middle-button click raises neither event.
            If e.Button = MouseButtons.Left Then
                RaiseEvent ComponentLeftClick(e.X, e.Y, ret)
            ElseIf e.Button = MouseButtons.Right Then
                RaiseEvent ComponentRightClick(e.X, e.Y, ret)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Passes the press to the engine with the Ctrl state and any typed offsets, then reports a
    ''' Ctrl deselection.
    ''' </summary>
    Private Sub Map_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim outCtrl As Boolean
        If TipTool.TextValue.Visible Then
            Exit Sub
        End If
        ' A press on an unfocused panel only takes focus and never reaches the engine, so the
        ' first click after focus was elsewhere is dropped.
        If Not PanelDraw.Focused Then
            PanelDraw.Focus()   ' 获得焦点
            Exit Sub
        End If
        outCtrl = False
        ' Equality with Keys.Control means Ctrl alone; Ctrl together with Shift or Alt does not
        ' count.
        If System.Windows.Forms.Control.ModifierKeys = Keys.Control Then
            outCtrl = True
        End If
        If e.Button = MouseButtons.Middle Then
            PanelDraw.Cursor = System.Windows.Forms.Cursors.Hand
        End If
        If outCtrl Then
            CoreObj.ctrlKey = 1
        Else
            CoreObj.ctrlKey = 0
        End If
        ' Typed offsets reach the engine just before MouseDown, and both boxes are cleared just
        ' after, so an offset applies to one press only. An empty box sends nothing.
        If Not offsetXText Is Nothing Then         ' 需要偏移量（上方文本框中输入）
            If Not Trim(offsetXText.Text) = "" Then
                CoreObj.offsetX = offsetXText.Text
            End If
            If Not Trim(offsetYText.Text) = "" Then
                CoreObj.offsetY = offsetYText.Text
            End If
        End If
        CoreObj.MouseDown(e.Button, e.X, e.Y)
        If Not offsetXText Is Nothing Then
            offsetXText.Text = ""
            offsetYText.Text = ""
        End If
        ' After the engine handled a Ctrl press, GetCtrlFid names the object affected; a layer
        ' number of -1 means none, and CancelSelected is raised otherwise.
        If outCtrl Then
            Dim fno As Integer
            Dim fid As Integer
            CoreObj.GetCtrlFid(fno, fid)
            If fno <> -1 Then
                RaiseEvent CancelSelected(fno, fid)
            End If
        End If
    End Sub
    Private Sub Map_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Runs only in draw mode with the input box hidden. An edit recorded by the graphics
        ' wrapper turns its bounding box into an engine clip region. The tip follows the cursor,
        ' and the trace arrays are re-read. The wrapper's clip is reset before ComponentMouseMove
        ' is raised.
        If CoreObj.AppMode = AppMode.Draw Then
            Dim RetValue As Boolean
            If TipTool.TextValue.Visible Then
                Exit Sub
            End If

            If g.HaveEdit Then
                CoreObj.AddClip(g.MinX, g.MinY, g.MaxX, g.MaxY)
            End If

            TipTool.MouseMoving(e.Location)

            GetTracePS()

            RetValue = False
            g.ResetClip()
            RaiseEvent ComponentMouseMove(e.X, e.Y, RetValue)
        End If
    End Sub
    Private Sub Map_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim ret As Boolean
        If CoreObj.AppMode = AppMode.Draw Then
            If TipTool.TextValue.Visible Then
                Exit Sub
            End If
            ' In the CutRect action the form cursor is restored before the engine sees the
            ' release.
            If CoreObj.MouseFunc = MouseAction.CutRect Then
                SetFormCursor()
            End If
            CoreObj.MouseUp(e.Button, e.X, e.Y)
            RaiseEvent ComponentMouseUp(e.X, e.Y, ret)
        End If
    End Sub

    ''' <summary>
    ''' Passes the wheel delta to the engine, then raises ComponentMouseMove rather than a separate
    ''' wheel event, so listeners see a wheel step as a move at that point.
    ''' </summary>
    Private Sub Map_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim ret As Boolean
        If TipTool.TextValue.Visible Then
            Exit Sub
        End If

        CoreObj.MouseWheel(e.X, e.Y, e.Delta)
        RaiseEvent ComponentMouseMove(e.X, e.Y, ret)
    End Sub
    ''' <summary>
    ''' Simulates one wheel step at the panel centre: ZoomIn sends delta -12, otherwise +12. Unlike
    ''' Map_MouseWheel, no ComponentMouseMove is raised.
    ''' </summary>
    Public Sub Zoom(ByVal ZoomIn As Boolean)
        If ZoomIn Then
            CoreObj.MouseWheel(PanelDraw.Width / 2, PanelDraw.Height / 2, -12)
        Else
            CoreObj.MouseWheel(PanelDraw.Width / 2, PanelDraw.Height / 2, 12)
        End If
    End Sub

    Public Sub ViewAll(ByRef fnos As Integer())
        CoreObj.ViewAll(fnos)
    End Sub

    Private Sub Map_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' The key goes to the engine and ComponentKeyPress in three cases: no tip is active, Enter
        ' (ChrW(13)) is pressed while the input box is hidden, or TipTool.KeyPress returns False.
        ' OrElse short-circuits, so TipTool.KeyPress runs only when the first two tests fail.
        If TipTool.CurType = TipType.NoTip OrElse (e.KeyChar = ChrW(13) AndAlso (TipTool.TextValue Is Nothing OrElse Not TipTool.TextValue.Visible)) OrElse Not TipTool.KeyPress(e.KeyChar) Then
            CoreObj.KeyPress(AscW(e.KeyChar))
            RaiseEvent ComponentKeyPress(AscW(e.KeyChar))
        End If
    End Sub
    Private Sub Map_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    End Sub

    Private Sub Map_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)
        ' While a tip is active only Left and Right reach it, as the character whose code equals
        ' the key code; other keys are left to Map_KeyPress.
        If Not TipTool.CurType = TipType.NoTip Then
            If e.KeyCode = Keys.Left OrElse e.KeyCode = Keys.Right Then
                TipTool.KeyPress(ChrW(e.KeyCode))
            End If
        ElseIf e.KeyValue >= 37 AndAlso e.KeyValue <= 40 Then
            CoreObj.KeyPress(e.KeyValue)
            arrowKeyPress = True
        End If
    End Sub

    ''' <summary>
    ''' Cancelling validation stops focus from leaving the panel; the flag is cleared, so only the
    ''' first validation after an arrow key is cancelled.
    ''' </summary>
    Private Sub Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        If arrowKeyPress Then
            e.Cancel = True
            arrowKeyPress = False
        End If
    End Sub

    ''' <summary>
    ''' Repaints through the engine in mode 2, the same call RefreshShow makes; the PaintEventArgs
    ''' are not used.
    ''' </summary>
    Private Sub Map_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        If CoreObj.AppMode = AppMode.Draw Then
            CoreObj.MapPaint(2)
        End If
    End Sub

    ''' <summary>
    ''' Saves, then drops the engine so later Map_Resize calls skip it. A failed save returns False,
    ''' which is ignored here, and closing goes on.
    ''' </summary>
    Private Sub Map_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        Save()
        CoreObj = Nothing
    End Sub

    Private Sub Map_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A zero client width or height, as when the window is minimized, skips the update so the
        ' engine never gets a zero size.
        If Not (PanelDraw.ClientSize.Width = 0 OrElse PanelDraw.ClientSize.Height = 0) Then
            GraphyWidth = PanelDraw.ClientSize.Width
            GraphyHeight = PanelDraw.ClientSize.Height
            If Not (g Is Nothing) Then
                g.g.Dispose()
                g.g = Nothing
                g.g = Graphics.FromHwnd(PanelDraw.Handle)
            End If
            If Not (CoreObj Is Nothing) Then
                CoreObj.FormHandle = PanelDraw.Handle
                CoreObj.Resize(GraphyWidth, GraphyHeight)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Public twin of Map_Resize for callers that change the panel size without a Resize event.
    ''' </summary>
    Public Sub Resize()
        If Not (PanelDraw.ClientSize.Width = 0 OrElse PanelDraw.ClientSize.Height = 0) Then
            GraphyWidth = PanelDraw.ClientSize.Width
            GraphyHeight = PanelDraw.ClientSize.Height
            If Not (g Is Nothing) Then
                g.g.Dispose()
                g.g = Nothing
                g.g = Graphics.FromHwnd(PanelDraw.Handle)
            End If
            If Not (CoreObj Is Nothing) Then
                CoreObj.FormHandle = PanelDraw.Handle
                CoreObj.Resize(GraphyWidth, GraphyHeight)
            End If
        End If
    End Sub

    ''' <summary>
    ''' If the form lacks focus, the form is focused; otherwise the panel takes focus unless the
    ''' input box is showing, so typing into the box is not interrupted.
    ''' </summary>
    Private Sub Map_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        If PanelForm IsNot Nothing Then
            If Not PanelForm.ContainsFocus Then
                PanelForm.Focus()
            Else
                If Not TipTool.TextValue.Visible Then
                    PanelDraw.Focus()
                End If
            End If
        End If
    End Sub

    Private Sub Text_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)
        ' Tab in the input box is passed to TipTool only for the current-position tip.
        If e.KeyCode = Keys.Tab AndAlso TipTool.CurType = TipType.CurPosTip Then
            TipTool.TabKeyPress()
        End If
    End Sub

    ''' <summary>
    ''' Hiding the box on lost focus lets panel input resume, since the mouse handlers return early
    ''' while it is visible.
    ''' </summary>
    Private Sub Text_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        TipTool.TextValue.Visible = False
    End Sub

    Private Sub SetFormCursor()
        ' The pan tool always gets the hand cursor, whatever thisCursor holds. Cursor(Type, String)
        ' loads an embedded resource from this type's assembly, scoped to its namespace, so
        ' the .cur files must stay embedded under these names.
        If CoreObj.Tool = ToolInfo.PanTool Then
            PanelDraw.Cursor = System.Windows.Forms.Cursors.Hand
        Else
            Select Case thisCursor
                Case CursorType.DefCursor
                    PanelDraw.Cursor = New System.Windows.Forms.Cursor(Me.GetType(), "cursors.defCur.cur")
                Case CursorType.CrossCursor
                    PanelDraw.Cursor = New System.Windows.Forms.Cursor(Me.GetType(), "cursors.crossCur.cur")
                Case CursorType.RectCursor
                    PanelDraw.Cursor = New System.Windows.Forms.Cursor(Me.GetType(), "cursors.cut.cur")
                Case CursorType.RotateCursor
                    PanelDraw.Cursor = New System.Windows.Forms.Cursor(Me.GetType(), "cursors.rotate.cur")
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Unlike SetFormCursor, this applies the chosen cursor even under the pan tool. It stores the
    ''' choice in thisCursor, which SetFormCursor reuses until SetTool overwrites it. A value
    ''' outside the four cases leaves the cursor unchanged.
    ''' </summary>
    Public Sub SetCursor(ByVal curCursor As CursorType)
        thisCursor = curCursor
        Select Case curCursor
            Case CursorType.DefCursor
                PanelDraw.Cursor = New System.Windows.Forms.Cursor(Me.GetType(), "cursors.defCur.cur")
            Case CursorType.CrossCursor
                PanelDraw.Cursor = New System.Windows.Forms.Cursor(Me.GetType(), "cursors.crossCur.cur")
            Case CursorType.RectCursor
                PanelDraw.Cursor = New System.Windows.Forms.Cursor(Me.GetType(), "cursors.cut.cur")
            Case CursorType.RotateCursor
                PanelDraw.Cursor = New System.Windows.Forms.Cursor(Me.GetType(), "cursors.rotate.cur")
        End Select
    End Sub

    ''' <summary>
    ''' Copies the three template files into new files named after Name, overwriting any existing
    ''' ones; the data copy gets a lowercase .dat extension.
    ''' </summary>
    Public Sub CreateLayerFile(ByVal DataPath As String, ByVal Name As String) ' 创建一个新的图层
        System.Threading.Monitor.Enter(lockObj)
        Try
            IO.File.Copy(DataPath + "\默认数据.emp", DataPath + Name + ".emp", True)
            IO.File.Copy(DataPath + "\默认数据.eml", DataPath + Name + ".eml", True)
            IO.File.Copy(DataPath + "\默认数据.DAT", DataPath + Name + ".dat", True)
        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
    End Sub

    ''' <summary>
    ''' Final argument 1 reads the engine's layer parameters into the ByRef arguments. Numeric
    ''' fields go straight into layer; flags go through locals and become True only when 1. Unlike
    ''' SetLayerInfo, no lock is taken.
    ''' </summary>
    Public Sub GetLayerInfo(ByVal FNO As Int32, ByRef layer As GLayer)
        Dim IsSelect, IsVisiable, IsWriteable, IsCaptured, IsDataNeeded, IsUseLayerStyle, IsNeedLabel, IsLabelOverlap As Integer
        CoreObj.OperateLayerParam(FNO, IsSelect, IsVisiable, IsWriteable, IsCaptured, layer.MaxScale, layer.MinScale, IsDataNeeded, IsUseLayerStyle, _
                                  layer.GraphyPenColor, layer.GraphyPenWidth, layer.BrushPattern, layer.BrushForeColor, layer.BrushBackColor, _
                                  layer.GraphyFont, layer.GraphySymbol, layer.GraphySize, layer.GraphyFontColor, IsNeedLabel, IsLabelOverlap, _
                                  layer.LabelColor, layer.LabelField, layer.LabelFont, layer.LabelSize, layer.LabelMinView, 1)
        layer.Selected = IIf(IsSelect = 1, True, False)
        layer.Visiable = IIf(IsVisiable = 1, True, False)
        layer.Writeable = IIf(IsWriteable = 1, True, False)
        layer.Captured = IIf(IsCaptured = 1, True, False)
        layer.DataNeeded = IIf(IsDataNeeded = 1, True, False)
        layer.UseLayerStyle = IIf(IsUseLayerStyle = 1, True, False)
        layer.NeedLabel = IIf(IsNeedLabel = 1, True, False)
        layer.LabelOverlap = IIf(IsLabelOverlap = 1, True, False)
    End Sub

    ''' <summary>
    ''' Flags are encoded 1 for True and 2 for False, matching the capture properties; final
    ''' argument 2 writes them with the other layer fields.
    ''' </summary>
    Public Sub SetLayerInfo(ByVal FNO As Int32, ByRef layer As GLayer)
        Dim IsSelect, IsVisiable, IsWriteable, IsCaptured, IsDataNeeded, IsUseLayerStyle, IsNeedLabel, IsLabelOverlap As Integer
        IsSelect = IIf(layer.Selected, 1, 2)
        IsVisiable = IIf(layer.Visiable, 1, 2)
        IsWriteable = IIf(layer.Writeable, 1, 2)
        IsCaptured = IIf(layer.Captured, 1, 2)
        IsDataNeeded = IIf(layer.DataNeeded, 1, 2)
        IsUseLayerStyle = IIf(layer.UseLayerStyle, 1, 2)
        IsNeedLabel = IIf(layer.NeedLabel, 1, 2)
        IsLabelOverlap = IIf(layer.LabelOverlap, 1, 2)
        System.Threading.Monitor.Enter(lockObj)
        Try
            CoreObj.OperateLayerParam(FNO, IsSelect, IsVisiable, IsWriteable, IsCaptured, layer.MaxScale, layer.MinScale, IsDataNeeded, IsUseLayerStyle _
                                      , layer.GraphyPenColor, layer.GraphyPenWidth, layer.BrushPattern, layer.BrushForeColor, layer.BrushBackColor _
                                      , layer.GraphyFont, layer.GraphySymbol, layer.GraphySize, layer.GraphyFontColor, IsNeedLabel, IsLabelOverlap _
                                      , layer.LabelColor, layer.LabelField, layer.LabelFont, layer.LabelSize, layer.LabelMinView, 2)
        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
    End Sub

    ''' <summary>
    ''' The engine returns fno and fid pairs flattened into one array, split here into SelectFno and
    ''' SelectFid. Skipped while in3DState, when SelectedObjIn3D sets the selection instead.
    ''' </summary>
    Public Sub GetSelectedObj() ' 得到已经被选中的对象
        Dim Selected As Object = Nothing
        Dim Ret(), Num As Integer
        If in3DState Then
            Exit Sub
        End If
        CoreObj.GetSelectedObj(Selected)
        Ret = Selected
        If Ret Is Nothing Then
            SelectFno = Nothing
            SelectFid = Nothing
        Else
            ' E.g. [3, 17, 3, 42] has length 4, so Num = 1 and the selection is (3,17) and (3,42).
            Num = CInt(Ret.Length / 2) - 1
            ReDim SelectFno(Num)
            ReDim SelectFid(Num)
            For i = 0 To Num
                SelectFno(i) = Ret(i * 2)
                SelectFid(i) = Ret(i * 2 + 1)
            Next
        End If
        Ret = Nothing
    End Sub

    Public Sub SelectedObjIn3D(ByVal Fno As Integer, ByVal Fid As Integer) ' 从3d编辑获得选中的对象
        ' Fid 0 means nothing is selected in the 3D view.
        If Fid = 0 Then
            SelectFno = Nothing
            SelectFid = Nothing
        Else
            ReDim SelectFno(0)
            ReDim SelectFid(0)
            SelectFno(0) = Fno
            SelectFid(0) = Fid
        End If
    End Sub

    ''' <summary>
    ''' Writes into the existing arrays without resizing them, so SelectFno and SelectFid must
    ''' already hold at least Fids.Length entries.
    ''' </summary>
    Public Sub SelectedObjIn3D(ByVal Fno() As Integer, ByVal Fids() As Integer) ' 从3d编辑获得选中的对象
        For i = 0 To Fids.Length - 1
            SelectFno(i) = Fno(i)
            SelectFid(i) = Fids(i)
        Next
    End Sub


    ''' <summary>
    ''' -1 defaults are passed on unchanged; this sends 0 as the final engine argument, and
    ''' SelectLayerGraphyF sends 1.
    ''' </summary>
    Public Sub SelectLayerGraphy(ByVal x As Integer, ByVal y As Integer, Optional ByVal fno As Integer = -1, Optional ByVal pencode As Integer = -1, Optional ByVal x2 As Integer = -1, Optional ByVal y2 As Integer = -1)      ' 选中图形
        CoreObj.SelectLayerGraphy(x, y, fno, pencode, x2, y2, 0)
    End Sub
    Public Sub SelectLayerGraphyF(ByVal x As Integer, ByVal y As Integer, Optional ByVal fno As Integer = -1, Optional ByVal pencode As Integer = -1, Optional ByVal x2 As Integer = -1, Optional ByVal y2 As Integer = -1)      ' 选中图形
        CoreObj.SelectLayerGraphy(x, y, fno, pencode, x2, y2, 1)
    End Sub

    Public Sub GetCapturePT(ByVal x As Integer, ByVal y As Integer)       ' 得到鼠标点
        CoreObj.GetCapturePT(x, y)
    End Sub

    ''' <summary>
    ''' The engine returns Num screen-coordinate pairs followed by Num file-coordinate pairs. E.g.
    ''' Num = 2: PS(0..3) holds screen x,y,x,y and PS(4..7) holds file x,y,x,y. Real coordinates are
    ''' converted from the file ones. With OnlyNum, only the count is returned and the arrays are
    ''' untouched. Num = 0 leaves three empty arrays, since ReDim to -1 gives length zero.
    ''' </summary>
    Public Function GetTracePS(Optional ByVal OnlyNum As Boolean = False) As Integer    ' 得到跟踪的图形的顶点（画面坐标）
        Dim ret As Object = Nothing
        Dim PS(), I, Num As Integer
        CoreObj.GetTracePS(Num, ret)
        PS = ret
        If OnlyNum Then
            GetTracePS = Num
        Else
            ReDim TraceSrc(Num - 1)
            ReDim TraceOri(Num - 1)
            ReDim TraceReal(Num - 1)
            For I = 0 To Num - 1
                TraceSrc(I).X = PS(I * 2)
                TraceSrc(I).Y = PS(I * 2 + 1)
                TraceOri(I).X = PS(Num * 2 + I * 2)
                TraceOri(I).Y = PS(Num * 2 + I * 2 + 1)
                CoreObj.FileToReal(TraceOri(I).X, TraceOri(I).Y, TraceReal(I).X, TraceReal(I).Y) '取得实际坐标
            Next
            GetTracePS = Num
        End If

    End Function


    Public Sub SelectAllObjs(ByVal fno As Integer) ' 选中一个图层中的所有对象
        CoreObj.SelectAllObj(fno)
    End Sub

    ''' <summary>
    ''' Lets an existing block read itself from the engine, using a record that is discarded
    ''' afterwards.
    ''' </summary>
    Public Function GetObjValue(ByRef obj As GraphicsBlock, ByVal fno As Int32, ByVal fid As Int32) As Boolean ' 得到对象中具体的值
        Dim rec As New GraphyRec()
        Return obj.Read(CoreObj, fno, fid, rec)
    End Function

    ''' <summary>
    ''' Delegates to the record-taking overload with a fresh record, which is discarded.
    ''' </summary>
    Public Function GetObjValue(ByVal fno As Int32, ByVal fid As Int32) As GraphicsBlock ' 得到对象中具体的值
        Dim rec As New GraphyRec()
        Return GetObjValue(fno, fid, rec)
    End Function


    Public Function GetObjValue(ByRef obj As GraphicsBlock, ByVal fno As Int32, ByVal fid As Int32, ByRef rec As GraphyRec) As Boolean ' 得到对象中具体的值
        Return obj.Read(CoreObj, fno, fid, rec)
    End Function

    ''' <summary>
    ''' The engine fills caption, type and status into rec and returns a type code with the raw
    ''' values. The code picks the GraphicsBlock subclass, which then parses those values.
    ''' </summary>
    Public Function GetObjValue(ByVal fno As Int32, ByVal fid As Int32, ByRef rec As GraphyRec) As GraphicsBlock ' 得到对象中具体的值
        Dim vals() As Double = Nothing
        Dim ObjType As Integer = 0
        Dim Ret As GraphicsBlock = Nothing
        Dim ret1 As Object = Nothing
        CoreObj.GetObj(fno, fid, rec.caption, rec.type, rec.status, ObjType, ret1)
        vals = ret1
        Select Case ObjType
            Case GraphyType.Line
                Ret = New LineBlock()
            Case GraphyType.PolyLine
                Ret = New PolyLineExBlock()
            Case GraphyType.Arc
                Ret = New ArcExBlock()
            Case GraphyType.Point
                Ret = New TextObjectBlock()
            Case GraphyType.Rect
                Ret = New RectBlock()
            Case GraphyType.Circle
                Ret = New EllipseBlock()
            Case GraphyType.TTFPoint
                Ret = New TrueTypePointBlock()
            Case GraphyType.MultiLine
                Ret = New PolyLineBlock()
            Case GraphyType.MultiArc
                Ret = New ArcBlock()
            ' Area and Capital both map to UnionBlock.
            Case GraphyType.Area
                Ret = New UnionBlock()
            Case GraphyType.Capital
                Ret = New UnionBlock()
        End Select
        ' An unknown type code returns Nothing and leaves rec.fid as it was.
        If Not (Ret Is Nothing) Then
            Ret.Read(CoreObj, vals)
            rec.fid = fid
        End If
        vals = Nothing
        Return Ret
    End Function


    ''' <summary>
    ''' Always returns True; the record fields are whatever the engine writes.
    ''' </summary>
    Public Function GetRecByfid(ByVal fno As Integer, ByVal fid As Int32, ByRef rec As GraphyRec) As Boolean  ' 通过FID得到信息
        CoreObj.GetRec(fno, fid, rec.caption, rec.type, rec.status)
        rec.fid = fid
        Return True
    End Function
    ''' <summary>
    ''' The engine receives 1 to repaint and 0 to leave the view as is; RemoveSelected uses the same
    ''' encoding.
    ''' </summary>
    Public Sub AppendSelected(ByVal fno As Integer, ByVal fid As Integer, Optional ByVal repaint As Boolean = True)    ' 修改对象的选择状态为“选择”
        System.Threading.Monitor.Enter(lockObj)
        Try
            If repaint Then
                CoreObj.AppendSelected(fno, fid, 1)
            Else
                CoreObj.AppendSelected(fno, fid, 0)
            End If
        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
    End Sub

    Public Sub RemoveSelected(ByVal fno As Integer, ByVal fid As Integer, Optional ByVal repaint As Boolean = True)
        System.Threading.Monitor.Enter(lockObj)
        Try
            If repaint Then
                CoreObj.RemoveSelected(fno, fid, 1)
            Else
                CoreObj.RemoveSelected(fno, fid, 0)
            End If
        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
    End Sub

    ''' <summary>
    ''' Compares the layer number without its paper part, e.g. 300015 is tested as 15.
    ''' </summary>
    Private Function IsCPTFno(fno As Integer) As Boolean
        If fnosColl Is Nothing Then
            Return False
        Else
            Dim RealFno As Integer = GetFNO(fno) '实际图层号
            If fnosColl.Contains(RealFno) Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    Private Function IsOpenCPTFno(fno As Integer) As Boolean
        If fnosColl Is Nothing Then
            Return False
        End If

        Dim RealFno As Integer = GetFNO(fno) '实际图层号
        ' Layers 202 and 802 never count, even when listed in fnosColl.
        If RealFno = 202 Or RealFno = 802 Then
            Return False
        End If

        If fnosColl.Contains(RealFno) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Strips the paper part packed by GetRealFno: 300015 gives 15. VB Mod keeps the dividend's
    ''' sign, so -5 gives -5, then 100000 + -5 = 99995.
    ''' </summary>
    Private Function GetFNO(fno As Integer) As Integer
        If fno < 0 Then
            fno = fno Mod 100000
            fno = 100000 + fno
            Return fno
        Else
            Return fno Mod 100000  '取得实际图层号
        End If
    End Function

    ''' <summary>
    ''' DataChanged is set before the values are checked, so it stays True even when GetValues
    ''' returns Nothing and this returns False. The Finally releases the lock on every return.
    ''' </summary>
    Public Function AppendObject(ByVal fno As Integer, ByRef obj As GraphicsBlock, ByRef rec As GraphyRec) As Boolean ' 在图层中增加对象
        Dim vals As Object
        System.Threading.Monitor.Enter(lockObj)
        Try
            DataChanged = True
            vals = obj.GetValues
            If vals Is Nothing Then
                Return False
            End If
            CoreObj.AddObj(obj.ObjCode, fno, rec.fid, rec.caption, rec.type, rec.status, obj.PenCode, obj.PatternCode, vals)
            RaiseEvent ComponentGJChange(fno, rec.fid)
            Return True
        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
    End Function

    ''' <summary>
    ''' Raises delete then change to refresh one object; there is no Return, so the result is always
    ''' False.
    ''' </summary>
    Public Function ReShowObjectIn3D(ByVal fno As Integer, ByVal fid As Integer) As Boolean
        RaiseEvent ComponentGJDelete(fno, fid)
        RaiseEvent ComponentGJChange(fno, fid)
    End Function

    ''' <summary>
    ''' Marks data changed, deletes through the engine and raises ComponentGJDelete.
    ''' </summary>
    Public Function DeleteObject(ByVal fno As Integer, ByVal fid As Integer) As Boolean ' 删除图层中的对象
        System.Threading.Monitor.Enter(lockObj)
        Try
            DataChanged = True
            CoreObj.DelObj(fno, fid)
            RaiseEvent ComponentGJDelete(fno, fid)
            Return True
        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
    End Function

    ''' <summary>
    ''' Adds every fid of an open layer to CPTNumCol, skipping fids already present.
    ''' </summary>
    Public Sub GetOpenCPTNum(ByVal fno As Integer)
        If IsOpenCPTFno(fno) Then
            Dim fids(), j As Integer
            fids = Nothing
            GetAllObjs(fno, fids)
            If Not fids Is Nothing Then
                For j = 0 To fids.Length - 1
                    If Not CPTNumCol.Contains(fids(j)) Then
                        CPTNumCol.Add(fids(j), fids(j))
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records the fid for the 3D side and passes -1 for pen and pattern to the engine. Events are
    ''' raised delete first, then change. An exception shows a message and returns the default
    ''' False.
    ''' </summary>
    Public Function EditObject(ByVal fno As Integer, ByVal fid As Integer, ByRef obj As GraphicsBlock, ByRef rec As GraphyRec) As Boolean ' 编辑图层中某一个对象的值
        Dim vals As Object
        System.Threading.Monitor.Enter(lockObj)
        Try
            DataChanged = True
            proc3D.AddEditFid(fid)
            vals = obj.GetValues
            If vals Is Nothing Then
                Return False
            End If

            CoreObj.EditObj(obj.ObjCode, fno, rec.fid, EditType.PenCode, rec.caption, rec.type, rec.status, vals, -1, -1)
            RaiseEvent ComponentGJDelete(fno, fid)
            RaiseEvent ComponentGJChange(fno, fid)
            Return True

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
    End Function

    ''' <summary>
    ''' Same as EditObject, but the block's own pen and pattern codes are sent. There is no Catch,
    ''' so exceptions reach the caller after the lock is released.
    ''' </summary>
    Public Function EditObjectWithStyle(ByVal fno As Integer, ByVal fid As Integer, ByRef obj As GraphicsBlock, ByRef rec As GraphyRec) As Boolean ' 编辑图层中某一个对象的值
        Dim vals As Object
        System.Threading.Monitor.Enter(lockObj)
        Try
            DataChanged = True
            proc3D.AddEditFid(fid)
            vals = obj.GetValues
            If vals Is Nothing Then
                Return False
            End If
            CoreObj.EditObj(obj.ObjCode, fno, rec.fid, EditType.PenCode, rec.caption, rec.type, rec.status, vals, obj.PenCode, obj.PatternCode)
            RaiseEvent ComponentGJDelete(fno, fid)
            RaiseEvent ComponentGJChange(fno, fid)
            Return True

        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
    End Function

    ''' <summary>
    ''' Raises the delete and change pair without touching the engine, for edits made elsewhere.
    ''' </summary>
    Public Sub EditObjectOther(ByVal fno As Integer, ByVal fid As Integer)
        RaiseEvent ComponentGJDelete(fno, fid)
        RaiseEvent ComponentGJChange(fno, fid)
    End Sub

    ''' <summary>
    ''' fid is set to Nothing first and stays Nothing when the engine returns nothing; otherwise the
    ''' engine's array is copied element by element into Int32.
    ''' </summary>
    Public Sub GetAllObjs(ByVal fno As Integer, ByRef fid() As Int32)
        Dim ret As Object = Nothing
        Dim temp() As Int32 = Nothing
        fid = Nothing
        CoreObj.GetAllObj(fno, ret)
        temp = ret
        If Not temp Is Nothing Then
            ReDim fid(temp.Length - 1)
            For I = 0 To temp.Length - 1
                fid(I) = temp(I)
            Next
            temp = Nothing
        End If
    End Sub

    ' 通过某个字段得到所有满足条件的fid
    Public Sub GetFidsByField(ByVal fno As Integer, ByRef fids() As Int32, ByVal fieldId As Int32, ByVal fieldValue As Int32)
        ' The engine's Object result is assigned directly, so it must be an Int32 array or
        ' Nothing.
        Dim vals As Object = Nothing
        CoreObj.GetObjByField(fno, vals, fieldId, fieldValue)
        fids = vals
    End Sub
    Public Sub GetFidsByPenCode(ByVal fno As Integer, ByVal pencode As Integer, ByRef fids() As Int32)
        Dim vals As Object = Nothing
        CoreObj.GetFidsByPenCode(fno, pencode, vals)
        fids = vals
    End Sub

    ''' <summary>
    ''' Pen code -1 is passed on unchanged.
    ''' </summary>
    Public Function GetLayerObj(ByVal fno As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByRef fids() As Int32, Optional OnlyCmpMbr As Boolean = True) As Boolean    ' 得到一个层中指定区域的元素
        Return GetLayerObjWithPen(fno, -1, x1, y1, x2, y2, fids, OnlyCmpMbr)
    End Function
    ''' <summary>
    ''' OnlyCmpMbr True sends 0 and False sends 1. The engine returns pairs, and only the second of
    ''' each pair is kept as a fid; e.g. [5, 11, 5, 12] gives fids 11 and 12. Returns False, leaving
    ''' fids untouched, when the engine returns Nothing.
    ''' </summary>
    Public Function GetLayerObjWithPen(ByVal fno As Int32, ByVal pencode As Int32, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByRef fids() As Integer, Optional OnlyCmpMbr As Boolean = True) As Boolean    ' 得到一个层中指定区域的元素
        Dim vals() As Integer = Nothing
        Dim vals1 As Object = Nothing
        Dim num As Integer
        Dim isCmp = 1
        If OnlyCmpMbr Then
            isCmp = 0
        End If
        CoreObj.GetLayerObj(fno, pencode, x1, y1, x2, y2, isCmp, vals1)
        If vals1 Is Nothing Then
            Return False
        Else
            vals = vals1
            num = CInt(vals.Length / 2) - 1
            ReDim fids(num)
            For i = 0 To num
                fids(i) = vals(i * 2 + 1)
            Next
            vals = Nothing
            Return True
        End If
    End Function
    Public Function HaveLayer(ByVal fno As Integer) As Boolean ' 判断一个层是否已经加入数据空间
        Dim Ret As Integer
        CoreObj.HaveLayer(fno, Ret)
        ' True only when the engine reports 1.
        Return IIf(Ret = 1, True, False)
    End Function

    ''' <summary>
    ''' Converts panel pixels to real coordinates through the engine.
    ''' </summary>
    Public Function SrcToReal(ByVal SrcPoint As Point) As PointDouble   ' 画面坐标转实际坐标
        Dim rPoint As New PointDouble
        CoreObj.SrcToReal(SrcPoint.X, SrcPoint.Y, rPoint.X, rPoint.Y)
        Return rPoint
    End Function
    ''' <summary>
    ''' The engine yields whole-pixel values, so the returned PointDouble holds integers;
    ''' RealToSrcInt returns the same values as a Point.
    ''' </summary>
    Public Function RealToSrc(ByVal rPoint As PointDouble) As PointDouble   ' 实际坐标转画面坐标
        Dim SrcPoint As New PointDouble
        Dim SrcX As Integer, SrcY As Integer
        CoreObj.RealToSrc(rPoint.X, rPoint.Y, SrcX, SrcY)
        SrcPoint.X = SrcX
        SrcPoint.Y = SrcY
        Return SrcPoint
    End Function

    Public Function RealToSrcInt(ByVal rPoint As PointDouble) As Point   ' 实际坐标转画面坐标
        Dim SrcPoint As New Point
        CoreObj.RealToSrc(rPoint.X, rPoint.Y, SrcPoint.X, SrcPoint.Y)
        Return SrcPoint
    End Function


    ''' <summary>
    ''' Converts real coordinates to the integer file coordinates used in the data.
    ''' </summary>
    Public Function RealToFile(ByVal rPoint As PointDouble) As Point   ' 实际坐标转原始数据坐标
        Dim SrcPoint As New Point
        CoreObj.RealToFile(rPoint.X, rPoint.Y, SrcPoint.X, SrcPoint.Y)
        Return SrcPoint
    End Function


    ''' <summary>
    ''' The same conversion GetTracePS applies to each traced vertex.
    ''' </summary>
    Public Function FileToReal(ByVal rPoint As Point) As PointDouble   ' 原始数据坐标转实际坐标
        Dim SrcPoint As New PointDouble
        CoreObj.FileToReal(rPoint.X, rPoint.Y, SrcPoint.X, SrcPoint.Y)
        Return SrcPoint
    End Function


    Public Sub ResetTracePS()    ' 重新设置边界选择点，不能同时进行两个图形边界的绘制与选择
        CoreObj.ResetTrace()
    End Sub

    ''' <summary>
    ''' Any exception is swallowed. SelectFno and SelectFid are cleared only after the engine call
    ''' returns, so a failure leaves them as they were.
    ''' </summary>
    Public Sub ClearSelected(Optional ByVal repaint As Boolean = True)  ' 清除所有选中的状态的对象
        System.Threading.Monitor.Enter(lockObj)
        Try
            If repaint Then
                CoreObj.ClearSelected(1)
            Else
                CoreObj.ClearSelected(0)
            End If
            SelectFno = Nothing
            SelectFid = Nothing
        Catch ex As Exception

        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
    End Sub

    ' 重新开始一个操作步骤
    Public Sub NewStep()
        ' RefreshRedo runs after the lock is released so the undo and redo controls reflect the
        ' new step.
        System.Threading.Monitor.Enter(lockObj)
        Try
            CoreObj.NewStep()
        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
        RefreshRedo()
    End Sub
    Public Sub SetGraphyPattern(ByVal fno As Integer, ByVal fid As Integer, ByVal patternCode As Integer) ' 设置图形的画刷
        ' Codes below 1 are ignored without calling the engine; SetGraphyColor applies the same
        ' rule.
        If patternCode >= 1 Then
            System.Threading.Monitor.Enter(lockObj)
            Try
                CoreObj.SetObjPattern(fno, fid, patternCode)
            Finally
                System.Threading.Monitor.Exit(lockObj)
            End Try
        End If
    End Sub

    Public Sub SetGraphyColor(ByVal fno As Integer, ByVal fid As Integer, ByVal colorCode As Integer) ' 设置图形的颜色
        If colorCode >= 1 Then
            System.Threading.Monitor.Enter(lockObj)
            Try
                CoreObj.SetObjColor(fno, fid, colorCode)
            Finally
                System.Threading.Monitor.Exit(lockObj)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Repaints in mode 2 without notifying the 3D side; Repaint uses mode 1.
    ''' </summary>
    Public Sub RefreshShow()
        If CoreObj.AppMode = AppMode.Draw Then
            CoreObj.MapPaint(2)
        End If
    End Sub

    ''' <summary>
    ''' Repaints in mode 1 and raises ComponentReShow3D while in3DState, unless RepaintType is 2.
    ''' </summary>
    Public Sub Repaint(Optional ByVal RepaintType As Integer = 1)
        If CoreObj.AppMode = AppMode.Draw Then
            CoreObj.MapPaint(1)
            If in3DState AndAlso Not RepaintType = 2 Then
                RaiseEvent ComponentReShow3D()
            End If

        End If
    End Sub

    Public Sub GetLayerFilter(ByVal fno As Integer, ByRef Filters() As Integer)                                    ' 得到图层的过滤条件
        Dim vals As Object = Nothing
        ' Mode 2 reads the filter list from the engine.
        CoreObj.OptLayerFilter(fno, 2, vals)
        Filters = vals
    End Sub

    ''' <summary>
    ''' Mode 0 is sent when visible is True and mode 1 otherwise.
    ''' </summary>
    Public Sub SetLayerFilter(ByVal fno As Integer, ByRef Filters() As Integer, Optional ByVal visible As Boolean = False)                   ' 设置图层的过滤条件
        Dim vals As Object
        vals = Filters
        System.Threading.Monitor.Enter(lockObj)
        Try
            If visible Then
                CoreObj.OptLayerFilter(fno, 0, vals)
            Else
                CoreObj.OptLayerFilter(fno, 1, vals)
            End If
        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
    End Sub

    Public Sub SetCurPaperID(ByVal PaperID As Integer)       ' 设置纸张ID
        System.Threading.Monitor.Enter(lockObj)
        Try
            ' CurPaper is kept locally because GetRealFno uses it to build layer numbers.
            CurPaper = PaperID
            CoreObj.PaperID = PaperID
        Finally
            System.Threading.Monitor.Exit(lockObj)
        End Try
    End Sub

    Public Sub GetCloseAreaByPoint(FNOs() As Integer, pt As Point, ByRef CloseGraphy() As GraphicsBlock)   ' 得到指定点所在的所有闭合区域
        ' A new CloseArea helper is built for each call of these area methods and is given this
        ' instance and the engine.
        Dim obj As New CloseArea
        obj.Init(Me, CoreObj)
        obj.GetCloseAreaByPoint(FNOs, pt, CloseGraphy)
    End Sub

    Public Sub GetInnerArea(ByVal FNOs() As Integer, ByRef CloseGraphy() As GraphicsBlock) ' 得到内部闭合区域
        Dim obj As New CloseArea
        obj.Init(Me, CoreObj)
        obj.GetInnerArea(FNOs, CloseGraphy)
    End Sub

    Public Sub GetOuterArea(ByVal FNOs() As Integer, ByRef CloseGraphy() As GraphicsBlock) ' 得到外部闭合区域
        Dim obj As New CloseArea
        obj.Init(Me, CoreObj)
        obj.GetOuterArea(FNOs, CloseGraphy)
    End Sub

    Public Sub GetOuterFnoFid(ByVal FNOs() As Integer, ByRef ResultFnoFid() As CloseFnoFid) ' 得到外部闭合区域的fno fid
        Dim obj As New CloseArea
        obj.Init(Me, CoreObj)
        obj.GetOuterFnoFid(FNOs, ResultFnoFid)
    End Sub


    Public Function IsLayerEmpty(ByVal fno As Integer) As Boolean ' 模型空间中是否存在对象
        Dim Ret As Integer
        CoreObj.IsLayerEmpty(fno, Ret)
        ' True only when the engine reports 1; LocateGraphy uses the same rule.
        If Ret = 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Packs the paper ID above the layer number: CurPaper 3 and fno 15 give 300015.
    ''' </summary>
    Public Function GetRealFno(ByVal fno As Integer) As Integer                 ' 根据fno得到实际的fno
        Return CurPaper * 100000 + fno
    End Function
    Public Function GetRealFno(ByVal PaperID As Integer, ByVal fno As Integer) As Integer                 ' 根据fno得到实际的fno
        Return PaperID * 100000 + fno
    End Function
    ''' <summary>
    ''' Keeps srcFno's paper part and swaps the layer: 300015 with fno 20 gives 3*100000+20 =
    ''' 300020.
    ''' </summary>
    Public Function ReplacFno(ByVal srcFno As Integer, ByVal fno As Integer) As Integer                 ' 根据fno得到实际的fno
        Return (srcFno \ 100000) * 100000 + fno
    End Function

    ''' <summary>
    ''' Does nothing until the host assigns statusTip.
    ''' </summary>
    Public Sub SetStatusTip(ByVal tip As String)
        If statusTip IsNot Nothing Then
            statusTip.Text = tip
        End If
    End Sub

    Public Function LocateGraphy(ByVal fno As Integer, ByVal fid As Integer) As Boolean     ' 定位某一个图形/注记
        Dim Ret As Integer
        CoreObj.LocateGraphyObj(fno, fid, Ret)
        If Ret = 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The default centre and scale go to the engine unchanged when no arguments are given.
    ''' </summary>
    Public Sub SetCurView(Optional ByVal x As Double = 5000000, Optional ByVal y As Double = 5000000, Optional ByVal scale As Double = 0.03125)  ' 设置当前视图
        CoreObj.SetCurView(x, y, scale)
    End Sub
    Public Sub GetCurView(ByRef x As Double, ByRef y As Double, ByRef scale As Double)  ' 得到当前视图信息
        CoreObj.GetCurView(x, y, scale)
    End Sub

    Public Sub GetInputValue(ByRef val1 As String, ByRef val2 As String)  ' 得到输入框的值（用于恢复坐标和长度）
        TipTool.GetInputValue(val1, val2)
    End Sub

    Public Function IsRunning() As Boolean
    End Function

    Private Sub DogTime(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
    End Sub

    ''' <summary>
    ''' Wires both menu items and both buttons to the shared undo and redo handlers, then sets their
    ''' enabled state. All four must be non-Nothing, because AddHandler on a Nothing event source
    ''' throws.
    ''' </summary>
    Public Sub SetRedoUndo(ByRef redoMenuItem As System.Windows.Forms.ToolStripMenuItem, ByRef undoMenuItem As System.Windows.Forms.ToolStripMenuItem, ByRef redoToolBtn As System.Windows.Forms.ToolStripButton, ByRef undoToolBtn As System.Windows.Forms.ToolStripButton)  '设置回退与恢复按钮
        redoMenu = redoMenuItem
        undoMenu = undoMenuItem
        redoButton = redoToolBtn
        undoButton = undoToolBtn

        AddHandler redoMenu.Click, AddressOf Redo_Click
        AddHandler undoMenu.Click, AddressOf Undo_Click
        AddHandler redoButton.Click, AddressOf Redo_Click
        AddHandler undoButton.Click, AddressOf Undo_Click
        RefreshRedo()
    End Sub

    ''' <summary>
    ''' Undo_Click and Redo_Click refresh the controls after each step, since UnDo and ReDo do not.
    ''' </summary>
    Private Sub Undo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        UnDo()
        RefreshRedo()
    End Sub

    Private Sub Redo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ReDo()
        RefreshRedo()
    End Sub

    ''' <summary>
    ''' Enables each control from the engine's flags, 1 meaning available. Every control is
    ''' null-checked, so Save and NewStep can call this before SetRedoUndo.
    ''' </summary>
    Private Sub RefreshRedo()
        Dim canRedo As Boolean = False
        If CoreObj.ReDoEnabled = 1 Then
            canRedo = True
        End If

        Dim canUndo As Boolean = False
        If CoreObj.UnDoEnabled = 1 Then
            canUndo = True
        End If

        If Not redoButton Is Nothing Then
            redoButton.Enabled = canRedo
        End If

        If Not redoMenu Is Nothing Then
            redoMenu.Enabled = canRedo
        End If

        If Not undoButton Is Nothing Then
            undoButton.Enabled = canUndo
        End If

        If Not undoMenu Is Nothing Then
            undoMenu.Enabled = canUndo
        End If
    End Sub

    ''' <summary>
    ''' Kept locally and passed to the engine.
    ''' </summary>
    Public Sub SetSysPath(ByVal sysPath As String)
        defSysPath = sysPath
        CoreObj.SetSysPath(sysPath)
    End Sub
End Class
