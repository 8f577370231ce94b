' Runs a one-shot drawing command with no form. Execute registers the object, flags it as
' executing, copies the incoming arguments into a new CommandParam and starts it through
' DoCommand. When the control reports back through CommandRun, the CommandRunning hook runs once
' and the object then ends the command, unregisters and disposes its binding. Preview events go to
' DynWorldDrawing, and StartDynDraw asks the binding to begin dynamic drawing.
Imports BelneVia.Net

Namespace Command
''' <summary>
''' 执行单一 纯图形命令。如果有后续子命令，就不要用改基类。完全用到才用此基类
''' </summary>
Partial Public MustInherit Class ExcuteSingleCmdBase
    Implements IExcuteCommand, ICommandRunning, IDynWorldDrawing
    ''' <summary>
    ''' Friend so that ExcuteSingleSubCmdBase can initialise the binding directly in its
    ''' constructor.
    ''' </summary>
    Friend _CadCommondBounding As CadCommandBounding = New CadCommandBounding

    Public ReadOnly Property CadObj() As AxMxDrawXLib.AxMxDrawX Implements IExcuteCommand.CadObj
        Get
            Return _CadCommondBounding.CadObj
        End Get
    End Property

    Public Sub Dispose() Implements IExcuteCommand.Dispose
        _CadCommondBounding.Dispose()
    End Sub

    Protected Overridable Sub DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent) Implements IDynWorldDrawing.DynWorldDrawing

    End Sub

    Private Sub DynWorldDraw(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent) Implements IExcuteCommand.DynWorldDraw
        DynWorldDrawing(e)
    End Sub

    ''' <summary>
    ''' A single result finishes the command: EndCommond, Closed and Dispose follow the hook, and
    ''' OnClosed runs only after the binding is disposed.
    ''' </summary>
    Protected Overridable Sub CommandRun(ByVal id As Short, ByVal ParamArray inObjs() As Object) Implements IExcuteCommand.CommandRun
        CommandRunning(id, inObjs)
        ExcuteCmdManager.EndCommond(Me)
        ExcuteCmdManager.Closed(Me)
        _CadCommondBounding.Dispose()
        OnClosed()
    End Sub

    Private Function Execute(cadObj As AxMxDrawXLib.AxMxDrawX, param As ExcuteParam) As IExcuteCommand Implements IExcute.Execute

        ExcuteCmdManager.Start(Me)
        _CadCommondBounding.ExcuteCommandInfo.IsRunningExcute = True
        ' Called before the CommandParam is built and DoCommand starts the drawing command.
        Me.Param.StartPressExcuteExitExcute()
        Dim p As New CommandParam
        p.inArgs = param.inArgs

        DoCommand(p)

        Return Me

    End Function

    ''' <summary>
    ''' Registers through StartCommond, while Execute uses Start, so an Execute call reaches the
    ''' manager through both.
    ''' </summary>
    Friend Sub DoCommand(ByVal param As CommandParam) Implements IExcuteCommand.DoCommand
        _CadCommondBounding.ExcuteCommandInfo.IsRunningCommand = True
        ExcuteCmdManager.StartCommond(Me)
        _CadCommondBounding.Docommond(param)
    End Sub
    Protected Sub StartDynDraw()
        _CadCommondBounding.StratDyn()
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
    ''' Returns Nothing for a top-level command; ExcuteSingleSubCmdBase overrides this to return its
    ''' parent.
    ''' </summary>
    Public Overridable ReadOnly Property ParentExcuteCommand As IExcuteCommand Implements IExcuteCommand.ParentExcuteCommand
        Get
            Return Nothing
        End Get
    End Property
    Private Sub InitParam(CadObj As AxMxDrawXLib.AxMxDrawX, param As ExcuteParam) Implements IExcuteCommand.InitParam
        _CadCommondBounding.Init(CadObj, param, Me)
        InitSetParam(_CadCommondBounding.ExcuteCommandInfo)
    End Sub
    Protected Overridable Sub InitSetParam(ByVal pParam As ExcuteCommandInfo)
        '初始化一些命令状态和环境设置
    End Sub

End Class
End Namespace
