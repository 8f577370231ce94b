Imports BelneVia.Net

Namespace Command
''' <summary>
''' Mixed command. Execute runs Executing and leaves the object registered. Each DoCommand run ends
''' after one CommandRunning call, and only Dispose releases the whole binding.
''' </summary>
Public MustInherit Class ExcuteMixedBase
    Implements IExcuteCommand, ICommandRunning, IDynWorldDrawing, IExecuting
    ''' <summary>
    ''' The binding holds the CAD control and the ExcuteCommandInfo state. CadObj, Param and every
    ''' lifecycle step go through it, and disposing it is the last step in CallBackMxClosed.
    ''' </summary>
    Private _CadCommondBounding As CadCommandBounding = New CadCommandBounding
    Public ReadOnly Property ParentExcuteCommand As IExcuteCommand Implements IExcuteCommand.ParentExcuteCommand
    Protected Sub New()
    End Sub
    Public ReadOnly Property CadObj() As AxMxDrawXLib.AxMxDrawX Implements IExcuteCommand.CadObj
        Get
            Return _CadCommondBounding.CadObj
        End Get
    End Property

    Public Sub Dispose() Implements IExcuteCommand.Dispose
        ' While a CAD command is still running, cleanup is deferred to the manager's callback.
        ' Otherwise it runs now.
        If ExcuteCmdManager.ActivityExcuteCommand.IsRunningMxCmd() Then
            ExcuteCmdManager.ActivityExcuteCommand.CloseMxCmd(AddressOf CallBackMxClosed, Nothing)
        Else
            CallBackMxClosed()
        End If
    End Sub


    Public Sub CallBackMxClosed()
        ' The steps run in a fixed order: end any running command, unregister from the manager,
        ' call OnClosed, then dispose the binding, so OnClosed can still use CadObj and Param. If
        ' a step throws, the later steps are skipped and the error is shown in a message box
        ' instead of being rethrown.
        Try

            ' End the command only if DoCommand marked one as running.
            If _CadCommondBounding.ExcuteCommandInfo.IsRunningCommand Then
                ExcuteCmdManager.EndCommond(Me)
            End If

            ExcuteCmdManager.Closed(Me)
            OnClosed()
            _CadCommondBounding.Dispose()

        Catch ex As Exception
            MsgBox(ex.Message + ex.StackTrace, , StrTmp.命令执行过程中_CallBackMxClosed_发生错误_请联系开发人员测试排查错误)
        End Try
    End Sub

    ''' <summary>
    ''' Subclasses override this to handle one DoCommand run. CmdRun passes id and inObjs straight
    ''' through.
    ''' </summary>
    Protected Overridable Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object) Implements ICommandRunning.CommandRunning
    End Sub
    Protected Overridable Sub DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent) Implements IDynWorldDrawing.DynWorldDrawing
    End Sub
    ''' <summary>
    ''' Forwards the interface's dynamic-draw event to the overridable DynWorldDrawing, so
    ''' subclasses only see it through that protected hook.
    ''' </summary>
    Private Sub CMDDynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent) Implements IExcuteCommand.DynWorldDraw
        DynWorldDrawing(e)
    End Sub

    ''' <summary>
    ''' The subclass handler runs first. Then the command is ended with the manager and only the
    ''' command part of the binding is disposed, so the object stays registered for later DoCommand
    ''' calls.
    ''' </summary>
    Private Sub CmdRun(ByVal id As Short, ByVal ParamArray inObjs() As Object) Implements IExcuteCommand.CommandRun
        CommandRunning(id, inObjs)
        '结束命令
        ExcuteCmdManager.EndCommond(Me)
        _CadCommondBounding.DisposeCommand()

    End Sub

    ''' <summary>
    ''' Registers with the manager before setting IsRunningExcute and calling Executing. It returns
    ''' itself so the caller can make later DoCommand and Dispose calls; param must not be Nothing,
    ''' since param.inArgs is read.
    ''' </summary>
    Private Function Execute(cadObj As AxMxDrawXLib.AxMxDrawX, param As ExcuteParam) As IExcuteCommand Implements IExcute.Execute

        ExcuteCmdManager.Start(Me)
        _CadCommondBounding.ExcuteCommandInfo.IsRunningExcute = True
        Executing(cadObj, param.inArgs)
        Return Me

    End Function

    ''' <summary>
    ''' The flag is set before StartCommond and Docommond, so a Dispose made during the run will end
    ''' the command too.
    ''' </summary>
    Friend Sub DoCommand(ByVal param As CommandParam) Implements IExcuteCommand.DoCommand
        _CadCommondBounding.ExcuteCommandInfo.IsRunningCommand = True
        ExcuteCmdManager.StartCommond(Me)
        _CadCommondBounding.Docommond(param)
    End Sub

    Protected Overridable Sub OnClosed()
    End Sub

    Public Overridable Function GetName() As String Implements IExcute.GetName
        Return ""
    End Function
    Protected ReadOnly Property Param As ExcuteCommandInfo Implements IExcuteCommand.Param
        Get
            Return _CadCommondBounding.ExcuteCommandInfo
        End Get
    End Property
    ''' <summary>
    ''' Starts dynamic drawing, which is delivered through DynWorldDrawing.
    ''' </summary>
    Protected Sub StartDynDraw()
        _CadCommondBounding.StratDyn()
    End Sub
    ''' <summary>
    ''' Init must come first, because InitSetParam receives the ExcuteCommandInfo that Init has just
    ''' set up with the CAD control, param and this object.
    ''' </summary>
    Private Sub InitParam(CadObj As AxMxDrawXLib.AxMxDrawX, param As ExcuteParam) Implements IExcuteCommand.InitParam
        _CadCommondBounding.Init(CadObj, param, Me)
        InitSetParam(_CadCommondBounding.ExcuteCommandInfo)
    End Sub
    Protected Overridable Sub InitSetParam(ByVal pParam As ExcuteCommandInfo)
        '初始化一些命令状态和环境设置
    End Sub
End Class

End Namespace
