' A form that implements the same IMxCadEvent contract as MxCadEvent, turning control callbacks
' into overridable hooks, and adds window behaviour around them. Closing is intercepted:
' MxFormClosing hides the form, cancels the close and clears TipMsg. It also stops all running CAD
' commands unless MxDispose is in progress, then hands focus back to the CAD control and its top
' parent. CommandRuned closes the form and so goes through that hide path. MxDispose sets
' isDisposing around Close and the base Dispose, then marks the form disposed, after which command
' callbacks are ignored. Mouse type 10 adds a scroll hook, and the right-click menu is offered
' only while the form is visible.
Imports AxMxDrawXLib
Imports RaldaZa.MxBase.EventArg

Namespace MxCadEventBase
    ''' <summary>
    ''' 与CAD交互的窗体
    ''' </summary>
    Public Class MxCadEventForm
        Implements IMxCadEvent

        ''' <summary>
        ''' 是否被释放了
        ''' </summary>
        Private _isDisposed As Boolean


        ''' <summary>
        ''' 引发TipMsgChanged
        ''' </summary>
        Friend Event TipMsgChanged As IMxCadEvent.TipMsgChangedEventHandler Implements IMxCadEvent.TipMsgChanged

        ''' <summary>
        ''' 当一个命令正在执行时发生
        ''' </summary>
        Protected Event CommandRunning(sender As Object, e As CommandRunningEventArgs)

        ''' <summary>
        ''' 自释放属性，返回此对象是否已经被Dispose
        ''' </summary>
        Public Shadows ReadOnly Property IsDisposed As Boolean Implements IMxCadEvent.IsDisposed
            Get
                ' Reports disposed if either the base class's own disposal or the flag set at the
                ' end of MxDispose says so; Shadows hides the base property for callers typed as
                ' this class.
                Return MyBase.IsDisposed OrElse _isDisposed
            End Get
        End Property

        ''' <summary>
        ''' 事件管理器
        ''' </summary>
        Protected ReadOnly Property EventManager As MxEventManager
            Get
                Return _eventManager
            End Get
        End Property

        ''' <summary>
        ''' MxCad控件的父容器
        ''' </summary>
        Protected ReadOnly Property MainControl As Control
            Get
                ' Used by MxFormClosing to move keyboard focus back to the container of the CAD
                ' control.
                Return EventManager.MxCadTopParent
            End Get
        End Property

        ''' <summary>
        ''' Mx CAD控件
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property MxCadObj As AxMxDrawX Implements IMxCadEvent.MxCadObj
            Get
                Return _eventManager.MxCadObj
            End Get
        End Property

        ''' <summary>
        ''' 鼠标右键菜单文件路径
        ''' </summary>
        Protected Overridable Property PopMenuFilePath As String
            Get
                Return _popMenuFilePath
            End Get
            Set(value As String)
                ' Same rule as in MxCadEvent: a missing file, Nothing or an empty path stores an
                ' empty string, meaning no right-click menu.
                If IO.File.Exists(value) Then
                    _popMenuFilePath = value
                Else
                    _popMenuFilePath = ""
                End If
            End Set
        End Property
        Private _popMenuFilePath As String


        Private _tipMsg As String = ""

        ''' <summary>
        ''' 在提示行提示的消息内容，小于500个字效果较好！TipMsg的值，可以为空格
        ''' </summary>
        Protected Property TipMsg As String
            Get
                Return _tipMsg
            End Get
            Set(Value As String)
                ' Value must not be Nothing, because Trim is called on it. The stored text is
                ' trimmed, but the event carries the untrimmed value; for "  abc " the property
                ' returns "abc" while handlers receive "  abc ".
                _tipMsg = Value.Trim()
                RaiseEvent TipMsgChanged(Me, New TipMsgChangedEventArgs(Value))
            End Set
        End Property

        ''' <summary>
        ''' 命令ID, 监听一个命令时，定义为其命令ID,否则为100
        ''' </summary>
        Public Overridable ReadOnly Property CommandId As Short Implements IMxCadEvent.CommandId
            Get
                ' Differs from MxCadEvent's default of 200, so the two base kinds report different
                ' ids unless overridden.
                Return 100
            End Get
        End Property

        ''' <summary>
        ''' 事件管理器
        ''' </summary>
        Private ReadOnly _eventManager As MxEventManager

        ''' <summary>
        ''' Leaves _eventManager as Nothing, so MxCadObj, MainControl, MarkUndo-like calls and the
        ''' closing handler can only be used on instances built with the other constructor.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            InitializeComponent()
        End Sub

        Public Sub New(ByVal eventManager As MxEventManager)
            MyBase.New()
            InitializeComponent()

            ' The check runs after InitializeComponent, so the form's components already exist
            ' when the exception is thrown.
            If eventManager Is Nothing Then
                Throw New Exception("构造函数参数""eventManager""不能为Nothing(C#为null)！")
            End If
            _eventManager = eventManager
            '隐藏时不关闭窗体自动隐藏，参见MxFormClosing事件
        End Sub


        ''' <summary>
        ''' 当命令执行时，会激发此函数
        ''' </summary>
        ''' <param name="iCommandId">弹出的命令ID</param>
        Protected Overridable Sub CommandRun(iCommandId As Short)
        End Sub

        ''' <summary>
        ''' 当命令执行完成
        ''' </summary>
        Protected Overridable Sub CommandRuned() Implements IMxCadEvent.CommandRuned
            ' Close raises FormClosing, which MxFormClosing cancels, so the form is only hidden
            ' and stays reusable; since isDisposing is False here, all CAD commands are stopped as
            ' well.
            Close()
        End Sub

        ''' <summary>
        ''' 每当图形需要动态重生成是就会发生[在此消息中绘制的对象不会进入命令的选择集]
        ''' 可以用此消息绘制临时的和动态的几何图形以给用户一些视觉反馈
        ''' </summary>
        Protected Overridable Sub DynWorldDraw(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent) Implements IMxCadEvent.DynWorldDraw
        End Sub

        ''' <summary>
        ''' 一个键盘键被按下
        ''' </summary>
        ''' <param name="key">传入参数，指示哪个键被按下。它的值可以是虚拟键名或它的整型参数，例如131072表示Ctrl键。可以使用MxKeys类来测试它。例如MxKeys.Ctrl方式表示Ctrl键。</param>
        Protected Overridable Sub MxKeyDown(ByVal key As Integer) Implements IMxCadEvent.KeyDown
        End Sub

        ''' <summary>
        ''' 鼠标移动时时候发生事件
        ''' </summary>
        Protected Overridable Sub MxMouseMove(ByVal dx As Double, ByVal dy As Double)
        End Sub

        ''' <summary>
        ''' 鼠标左键按下
        ''' </summary>
        Protected Overridable Sub MxMouseLeftDown(ByVal dx As Double, ByVal dy As Double)
        End Sub

        ''' <summary>
        ''' 鼠标右键按下
        ''' </summary>
        Protected Overridable Sub MxMouseRightDown(ByVal dx As Double, ByVal dy As Double)
            ' Uses the overridable property rather than the field, so a derived class that
            ' overrides PopMenuFilePath supplies its own path.
            If Me.Visible AndAlso Not String.IsNullOrWhiteSpace(PopMenuFilePath) Then '仅仅当窗体可见时才处理右键菜单
                _eventManager.MxCadObj.TrackPopupMenu(dx, dy, PopMenuFilePath)
            End If
        End Sub

        ''' <summary>
        ''' 鼠标滚轮滚动时候发生事件
        ''' </summary>
        Protected Overridable Sub MxMouseScroll(ByVal dx As Double, ByVal dy As Double)
        End Sub


        Protected Overridable Sub SelectModified(e As _DMxDrawXEvents_SelectModifiedEvent) Implements IMxCadEvent.SelectModified
        End Sub

        ''' <summary>
        ''' True only while MxDispose runs; MxFormClosing reads it to decide whether to stop all
        ''' commands.
        ''' </summary>
        Private isDisposing As Boolean
        ''' <summary>
        ''' 释放窗体本身，用于一般的CAD事件处理函数类
        ''' </summary>
        Protected Overridable Sub MxDispose() Implements IMxCadEvent.MxDispose
            ' Must be set before Close so the closing handler skips StopAllCommand during
            ' disposal.
            isDisposing = True
            Me.Close()
            ' Close was cancelled by MxFormClosing, so this base Dispose call is what actually
            ' releases the form.
            MyBase.Dispose()
            _isDisposed = True
            ' After Dispose, the base IsDisposed is expected to report True, and _isDisposed makes
            ' IsDisposed report True regardless.
            isDisposing = False
        End Sub

        ''' <summary>
        ''' 窗口关闭时取消关闭并隐藏窗体，如果不是释放窗体时则停止所有命令
        ''' </summary>
        Protected Overridable Sub MxFormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
            ' Hiding and cancelling means a user close or Close call never destroys the form; only
            ' MxDispose ends it.
            Me.Hide()
            e.Cancel = True
            ' Assigning an empty string raises TipMsgChanged, so listeners clear the prompt line
            ' when the form goes away.
            TipMsg = ""
            If Not isDisposing Then
                MxCadObj.StopAllCommand()
            End If
            ' The control is made current before the container is focused, so focus returns to the
            ' CAD side after the form hides.
            MxCadObj.MakeCurrentOcx() '使焦点窗体获取焦点
            MainControl.Focus()
        End Sub


        ''' <summary>
        ''' 处理命令事件
        ''' </summary>
        Private Sub IMxCadEvent_ImplementCommandEvent(e As _DMxDrawXEvents_ImplementCommandEventEvent) Implements IMxCadEvent.ImplementCommandEvent
            ' Uses the combined IsDisposed, so command callbacks stop after either kind of
            ' disposal; mouse callbacks are not guarded this way.
            If IsDisposed Then '释放后不处理任何事件消息
                Return
            End If
            Dim args = New CommandRunningEventArgs(e.iCommandId)
            ' Same threshold as in MxCadEvent: ids of -100 or lower skip CommandRunning, and only
            ' the args' initial Cancel value decides whether CommandRun runs.
            If e.iCommandId > -100 Then
                '框架内置命令不予处理
                RaiseEvent CommandRunning(Me, args)
            End If
            If args.Cancel Then
                Return
            End If
            CommandRun(e.iCommandId)
        End Sub

        ''' <summary>
        ''' 鼠标事件处理函数
        ''' </summary>
        Private Sub IMxCadEvent_MouseEvent(e As _DMxDrawXEvents_MouseEventEvent) Implements IMxCadEvent.MouseEvent
            ' Codes 1 to 3 are handled as in MxCadEvent; code 10 is the extra scroll case, and
            ' other codes are ignored.
            Select Case e.lType
                Case 1
                    MxMouseMove(e.dX, e.dY)
                Case 2
                    MxMouseLeftDown(e.dX, e.dY)
                Case 3
                    MxMouseRightDown(e.dX, e.dY)
                Case 10
                    MxMouseScroll(e.dX, e.dY)
            End Select
        End Sub

    End Class

End Namespace
