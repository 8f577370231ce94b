' An abstract base that receives the CAD control's callbacks through IMxCadEvent and turns them
' into overridable hooks for derived handlers. A command callback passes through the command
' handler, which raises CommandRunning for ids above -100 and then calls CommandRun unless the
' args were cancelled. Mouse callbacks are split by type code into move, left-down and right-down
' hooks. Every member that touches the control goes through the MxEventManager given to the
' constructor, which must not be Nothing. Setting TipMsg raises TipMsgChanged, and MxDispose only
' marks the object as disposed.
Imports AxMxDrawXLib
Imports RaldaZa.MxBase.EventArg

Namespace MxCadEventBase
    ''' <summary>
    ''' 一般的CAD事件处理类
    ''' </summary>
    Public MustInherit Class MxCadEvent
        Implements IMxCadEvent

        ''' <summary>
        ''' 是否被释放了
        ''' </summary>
        Dim _isDisposed As Boolean

        ''' <summary>
        ''' 引发TipMsgChanged
        ''' </summary>
        Friend Event TipMsgChanged As IMxCadEvent.TipMsgChangedEventHandler Implements IMxCadEvent.TipMsgChanged

        ''' <summary>
        ''' 当一个命令正在执行时发生
        ''' </summary>
        Protected Event CommandRunning(ByVal sender As Object, ByVal e As CommandRunningEventArgs)

        ''' <summary>
        ''' 命令ID, 监听一个命令时，定义为其命令ID,否则为200
        ''' </summary>
        Public Overridable ReadOnly Property CommandId As Short Implements IMxCadEvent.CommandId
            Get
                Return 200
            End Get
        End Property

        ''' <summary>
        ''' 自释放属性，返回此对象是否已经被Dispose
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean Implements IMxCadEvent.IsDisposed
            Get
                Return _isDisposed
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
        ''' Mx CAD控件
        ''' </summary>
        Public ReadOnly Property MxCadObj As AxMxDrawX Implements IMxCadEvent.MxCadObj
            Get
                ' Read through the manager on every access rather than cached here.
                Return _eventManager.MxCadObj
            End Get
        End Property

        Private _tipMsg As String = ""

        ''' <summary>
        ''' 鼠标右键菜单文件路径
        ''' </summary>
        Protected Property PopMenuFilePath As String
            Get
                Return _popMenuFilePath
            End Get
            Set(value As String)
                ' File.Exists returns False for Nothing, empty or missing paths, so any of them
                ' stores an empty string, which MxMouseRightDown treats as no menu.
                If IO.File.Exists(value) Then
                    _popMenuFilePath = value
                Else
                    _popMenuFilePath = ""
                End If
            End Set
        End Property
        ''' <summary>
        ''' Stays Nothing until the property is set; the IsNullOrWhiteSpace check in
        ''' MxMouseRightDown covers both Nothing and the empty string.
        ''' </summary>
        Private _popMenuFilePath As String

        ''' <summary>
        ''' 在提示行提示的消息内容，小于500个字效果较好！
        ''' </summary>
        Protected Property TipMsg As String
            Get
                Return _tipMsg
            End Get
            Set(value As String)
                _tipMsg = value
                ' The event is raised on every assignment, even when the text is unchanged, and
                ' carries the value exactly as given, with no trimming.
                RaiseEvent TipMsgChanged(Me, New TipMsgChangedEventArgs(value))
            End Set
        End Property

        ''' <summary>
        ''' 事件管理器
        ''' </summary>
        Private ReadOnly _eventManager As MxEventManager

        Public Sub New(ByVal eventManager As MxEventManager)
            ' Checked up front because the properties, MarkUndo and the right-click handler all
            ' dereference _eventManager without further checks.
            If eventManager Is Nothing Then
                Throw New Exception("构造函数参数""eventManager""不能为Nothing(C#为null)！")
            End If
            _eventManager = eventManager
        End Sub

        ''' <summary>
        ''' 当命令执行时，会激发此函数
        ''' </summary>
        ''' <param name="iCommandId">弹出的命令ID</param>
        Protected Overridable Sub CommandRun(iCommandId As Short)
        End Sub


        ''' <summary>
        ''' 当命令执行完成, 一般的CAD事件严禁调用此函数，可以直接在窗体事件中调用！
        ''' </summary>
        Protected Overridable Sub CommandRuned() Implements IMxCadEvent.CommandRuned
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
            ' Reads the field directly, so only a path that passed the existence check when it was
            ' set opens a menu.
            If Not String.IsNullOrWhiteSpace(_popMenuFilePath) Then
                _eventManager.MxCadObj.TrackPopupMenu(dx, dy, _popMenuFilePath)
            End If
        End Sub


        ''' <summary>
        ''' 选择器选择的图元发生变化
        ''' </summary>
        Protected Overridable Sub SelectModified(e As _DMxDrawXEvents_SelectModifiedEvent) Implements IMxCadEvent.SelectModified
        End Sub

        ''' <summary>
        ''' 释放窗体本身，用于一般的CAD事件处理函数类，谨慎调用，Dispose后对象需要被回收，不能再调用此对象任何方法
        ''' </summary>
        Protected Friend Overridable Sub MxDispose() Implements IMxCadEvent.MxDispose
            ' Nothing is released here, and the handlers in this class do not read the flag; only
            ' IsDisposed reports it.
            _isDisposed = True
        End Sub

        ''' <summary>
        ''' 撤销标记，使撤销命令可以丛此条开始撤销
        ''' </summary>
        Protected Sub MarkUndo()
            ' The mark is sent to the control as the command string "Mx_UndoMark" through Cal.
            _eventManager.MxCadObj.Cal("Mx_UndoMark")
        End Sub

        ''' <summary>
        ''' 处理命令事件
        ''' </summary>
        Private Sub IMxCadEvent_ImplementCommandEvent(e As _DMxDrawXEvents_ImplementCommandEventEvent) Implements IMxCadEvent.ImplementCommandEvent
            ' The args are built for every id so the Cancel test below has an object to read. For
            ' id 5 the event runs and handlers may cancel. For -100 or lower, no handler runs, so
            ' only the args' initial Cancel value decides whether CommandRun is reached.
            Dim args = New CommandRunningEventArgs(e.iCommandId)
            If e.iCommandId > -100 Then
                '框架内置命令不予处理
                RaiseEvent CommandRunning(Me, args)
            End If
            ' A CommandRunning handler that sets Cancel keeps CommandRun from being called for
            ' this id.
            If args.Cancel Then
                Return
            End If
            CommandRun(e.iCommandId)
        End Sub

        ''' <summary>
        ''' 鼠标事件处理函数
        ''' </summary>
        Private Sub IMxCadEvent_MouseEvent(e As _DMxDrawXEvents_MouseEventEvent) Implements IMxCadEvent.MouseEvent
            ' Type codes 1, 2 and 3 map to move, left-down and right-down; any other code is
            ' ignored here.
            Select Case e.lType
                Case 1
                    MxMouseMove(e.dX, e.dY)
                Case 2
                    MxMouseLeftDown(e.dX, e.dY)
                Case 3
                    MxMouseRightDown(e.dX, e.dY)
            End Select
        End Sub

    End Class

End Namespace
