' Runs a function that has no sub-commands, in one synchronous call. Execute registers the object,
' flags it as executing, calls the subclass's Executing with the arguments, then unregisters it,
' calls OnClosed and disposes the binding. DoCommand, CommandRun and DynWorldDraw have empty
' bodies, so command and preview events from the control do nothing here. Dispose ends the command
' in the manager and disposes the binding.
Namespace Command
''' <summary>
''' 单一功能扩展类。不含子命令的功能都可以直接继承改方法进行扩展调用。只需要执行Excuting方法
''' </summary>
Public MustInherit Class ExcuteSingleFuctionBase
    Implements IExcuteCommand, IExecuting
    Private _CadCommondBounding As CadCommandBounding = New CadCommandBounding
    ''' <summary>
    ''' Only a constructor could set this read-only auto property, and the one here sets nothing, so
    ''' it stays Nothing.
    ''' </summary>
    Public ReadOnly Property ParentExcuteCommand As IExcuteCommand Implements IExcuteCommand.ParentExcuteCommand
    Protected Sub New()

    End Sub

    Public ReadOnly Property CadObj() As AxMxDrawXLib.AxMxDrawX Implements IExcuteCommand.CadObj
        Get
           Return _CadCommondBounding.CadObj
        End Get
    End Property

    Public Sub Dispose() Implements IExcuteCommand.Dispose
        '单一功能用不到
        ExcuteCmdManager.EndCommond(Me)
        _CadCommondBounding.Dispose()

    End Sub
    Private Function Execute(cadObj As AxMxDrawXLib.AxMxDrawX, param As ExcuteParam) As IExcuteCommand Implements IExcute.Execute
        ExcuteCmdManager.Start(Me)
        _CadCommondBounding.ExcuteCommandInfo.IsRunningExcute = True

        ' The Boolean result is discarded. If Executing throws, the exception leaves Execute
        ' before Closed, OnClosed and Dispose run.
        Executing(cadObj, param.inArgs)
        ExcuteCmdManager.Closed(Me)
        ' OnClosed runs before the binding is disposed, so an override still has a bound CadObj
        ' and Param.
        OnClosed()
        _CadCommondBounding.Dispose()
        Return Me
    End Function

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
    Protected MustOverride Function Executing(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal ParamArray inargs() As Object) As Boolean Implements IExecuting.Executing


    Public Sub DoCommand(ByVal param As CommandParam) Implements IExcuteCommand.DoCommand

    End Sub


    Public Sub CommandRun(ByVal id As Short, ByVal ParamArray inObjs() As Object) Implements IExcuteCommand.CommandRun
    End Sub


    Public Sub DynWorldDraw(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent) Implements IExcuteCommand.DynWorldDraw
    End Sub
    ''' <summary>
    ''' Binds the control, parameters and this object, then lets a subclass adjust the resulting
    ''' ExcuteCommandInfo.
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
