' Base for a command that listens to keyboard and mouse hooks and can also issue CAD commands
' while it stays active. Execute subscribes the hooks, marks the command executing and calls
' Executing. Each DoCommand starts a CAD command whose completion comes back through CommandRun,
' which passes the results on and releases only that CAD command's part of the binding. Dispose
' ends the whole command, first waiting for any running CAD command to close.
Imports RaldaZa.MxBase.Command

'混合执行 同时可以发送命令
Namespace Command
    Partial Public MustInherit Class ExcuteMixedBase
        Implements IExcuteCommand, ICommandRunning, IDynWorldDrawing, IExecuting
        Private _CadCommondBounding As New CadCommandBounding()

        Protected Sub New()
        End Sub
        Public ReadOnly Property ParentExcuteCommand As IExcuteCommand Implements IExcuteCommand.ParentExcuteCommand

        Public ReadOnly Property MxDrawEx As MxCadDraw

            Get
                Return _CadCommondBounding.CadObj
            End Get
        End Property
        ''' <summary>
        ''' Reads MxDrawEx, so InitParam must have bound the drawing first. When the tracker reports
        ''' a CAD command running, cleanup is deferred to the close callback.
        ''' </summary>
        Public Sub Dispose() Implements IExcuteCommand.Dispose

            If Me.MxDrawEx.ExcuteCmdMgr.ActivityExcuteCommand.IsRunningMxCmd Then
                Me.MxDrawEx.ExcuteCmdMgr.ActivityExcuteCommand.CloseMxCmd(AddressOf CallBackMxClosed, Nothing)
            Else
                CallBackMxClosed()
            End If

        End Sub
        Private Sub CallBackMxClosed()
            Try
                ' RemoveHandler with a fresh delegate works because delegates for the same method
                ' on the same instance compare equal, so the handlers added in Execute are
                ' removed.
                RemoveHandler Me.MxDrawEx.HookKeyEvent, New MxCadDraw.HookKeyEventEventHandler(AddressOf OnKeyEvent)
                RemoveHandler Me.MxDrawEx.HookMouseEvent, New MxCadDraw.HookMouseEventEventHandler(AddressOf OnMouse)
                ' OnClosed runs before the binding is disposed, so overrides can still use
                ' MxDrawEx.
                Me.OnClosed()
                _CadCommondBounding.Dispose()
            Catch ex As Exception
                ' Any failure during cleanup is shown in a message box instead of propagating to
                ' the caller.
                MsgBox(ex.Message + ex.StackTrace, , "智能翻模提示")
            End Try
        End Sub
        ''' <summary>
        ''' 命令运行中,从0开始自增
        ''' </summary>
        ''' <param name="id"></param>
        ''' <param name="inObjs"></param>
        Protected Overridable Sub CommandRunning(id As Short, ParamArray inObjs As Object())
        End Sub
        Private Sub ICommandRunning_CommandRunning(ByVal id As Short, ByVal inObjs() As Object) Implements ICommandRunning.CommandRunning
            Me.CommandRunning(id, inObjs)
        End Sub
        ''' <summary>
        ''' 画动态坐标时
        ''' </summary>
        ''' <param name="e"></param>
        Protected Overridable Sub DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
        End Sub

        Private Sub IDynWorldDrawing_DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent) Implements IDynWorldDrawing.DynWorldDrawing
            Me.DynWorldDrawing(e)
        End Sub
        Private Sub IExcuteCommand_DynWorldDraw(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent) Implements IExcuteCommand.DynWorldDraw
            DynWorldDrawing(e)
        End Sub
        '''' <summary>
        '''' 命令结束后
        '''' </summary>
        Private Sub IExcuteCommand_CommandRun(ByVal id As Short, ByVal ParamArray inObjs() As Object) Implements IExcuteCommand.CommandRun
            CommandRunning(id, inObjs)
            ' Only DisposeCommand is called here, not Dispose, so the binding remains available
            ' for further DoCommand calls.
            _CadCommondBounding.DisposeCommand()
        End Sub
        '''' <summary>
        '''' 执行
        '''' </summary>
        Private Function Execute(ByVal cadObj As MxCadDraw, param As ExcuteParam) As IExcuteCommand Implements IExcute.Execute
            ' Hooks are attached before Executing runs, so input arriving during Executing already
            ' reaches OnKeyEvent and OnMouse.
            AddHandler cadObj.HookKeyEvent, New MxCadDraw.HookKeyEventEventHandler(AddressOf OnKeyEvent)
            AddHandler cadObj.HookMouseEvent, New MxCadDraw.HookMouseEventEventHandler(AddressOf OnMouse)
            _CadCommondBounding.ExcuteCommandInfo.IsRunningExcute = True
            Executing(cadObj, param.inArgs)
            Return Me
        End Function
        Protected Overridable Sub OnKeyEvent(ByVal e As RaldaZa.MxBase.Hook.HookKeyEventArgs)
        End Sub
        Protected Overridable Sub OnMouse(ByVal e As RaldaZa.MxBase.Hook.HookMouseEventArgs)
        End Sub
        Friend Sub DoCommand(param As CommandParam)
            _CadCommondBounding.ExcuteCommandInfo.IsRunningCommand = True
            _CadCommondBounding.Docommond(param)
        End Sub
        Private Sub IExcuteCommand_DoCommand(param As CommandParam) Implements IExcuteCommand.DoCommand
            Me.DoCommand(param)
        End Sub

        Protected Overridable Sub OnClosed()
        End Sub
        ''' <summary>
        ''' 获取功能名
        ''' </summary>
        ''' <returns></returns>
        Public Overridable Function GetName() As String Implements IExcuteCommand.GetName
            Return ""
        End Function


        Protected ReadOnly Property Param As ExcuteCommandInfo
            Get
                Return _CadCommondBounding.ExcuteCommandInfo
            End Get
        End Property

        Protected Sub StartDynDraw()
            _CadCommondBounding.StratDyn()
        End Sub


        Private Sub IExcuteCommand_InitParam(ByVal CadObj As MxCadDraw, param As ExcuteParam) Implements IExcuteCommand.InitParam
            ' Unlike the form and single bases, no InitSetParam hook runs after binding.
            Me._CadCommondBounding.Init(CadObj, param, Me)
        End Sub

    End Class
End Namespace
