' Turns a Windows form into a CAD command that keeps its drawing control and state in a
' CadCommandBounding. The command manager's CommandRun and DynWorldDraw calls are passed on to the
' overridable hooks CommandRunning and DynWorldDrawing. InitParam binds the control, and then
' DoCommand or Execute registers the form with ExcuteCmdManager and sets a run flag. If a modeless
' form is closed while a drawing command is still running, the close is cancelled and the manager
' is asked to end that command. The manager's callback then closes the form again.
Namespace Command
Public Class ExcuteFormCmdBase
    Inherits System.Windows.Forms.Form
    Implements IExcuteCommand, ICommandRunning, IDynWorldDrawing, IExecuting

    Private _CadCommondBounding As CadCommandBounding = New CadCommandBounding
    Public ReadOnly Property ParentExcuteCommand As IExcuteCommand Implements IExcuteCommand.ParentExcuteCommand
    Public Sub New()

    End Sub
    ''' <summary>
    ''' The base handler runs first. The checks after it only add a cancel, and only for a modeless
    ''' form with a live binding whose drawing command is still reported running.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnClosing(e)
        If Me.Modal = True Then Return
        If _CadCommondBounding.IsNothing Then Return
        If Not ExcuteCmdManager.ActivityExcuteCommand.IsRunningMxCmd() Then Return

        ' The form stays open until CloseMxCmd calls CallBackMxClosed, which calls Close and
        ' re-enters OnClosing.
        e.Cancel = True
        ExcuteCmdManager.ActivityExcuteCommand.CloseMxCmd(AddressOf CallBackMxClosed, Nothing)


    End Sub
    '该函数非fomr的回到函数，而是命令管理器的回到调用,表示命令已经关闭
    Private Sub CallBackMxClosed()
        ' Re-enters OnClosing, so the form now closes unless a drawing command is still reported
        ' running.
        Me.Close()

    End Sub
    ''' <summary>
    ''' The manager learns of the close before the subclass hook runs, and the binding is disposed
    ''' last, so the hook still sees CadObj and Param.
    ''' </summary>
    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        If _CadCommondBounding.IsNothing Then Return
        MyBase.OnClosed(e)
        ExcuteCmdManager.Closed(Me)
        OnClosed()
        _CadCommondBounding.Dispose()
    End Sub
    Protected Overridable Overloads Sub OnClosed()
    End Sub

    Public ReadOnly Property CadObj() As AxMxDrawXLib.AxMxDrawX Implements IExcuteCommand.CadObj
        Get
            Return _CadCommondBounding.CadObj
        End Get
    End Property
    ''' <summary>
    ''' Hook reached through CmdRun when the control reports a command id and its results.
    ''' </summary>
    Protected Overridable Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object) Implements ICommandRunning.CommandRunning
    End Sub

    Protected Overridable Sub DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent) Implements IDynWorldDrawing.DynWorldDrawing

    End Sub

    Protected Overridable Function Executing(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal ParamArray inargs() As Object) As Boolean Implements IExecuting.Executing
        Return True
    End Function


    Private Sub CmdRun(ByVal e As Short, ByVal ParamArray inObjs() As Object) Implements IExcuteCommand.CommandRun

        CommandRunning(e, inObjs)


    End Sub
    Private Sub IExcuteCommand_DynWorldDraw(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent) Implements IExcuteCommand.DynWorldDraw
        DynWorldDrawing(e)
    End Sub

    Private Sub IExcuteCommand_Dispose() Implements IExcuteCommand.Dispose
        Me.Close()
        ' A cancelled close leaves the form shown; OnClosed disposes the binding once it closes.
        If Not Me.Visible Then _CadCommondBounding.Dispose()

    End Sub


    ''' <summary>
    ''' Sets the binding's command flag, registers the form with the manager, then passes param to
    ''' the binding to start the drawing command.
    ''' </summary>
    Friend Sub DoCommand(ByVal param As CommandParam) Implements IExcuteCommand.DoCommand
        _CadCommondBounding.ExcuteCommandInfo.IsRunningCommand = True
        ExcuteCmdManager.Start(Me)
        _CadCommondBounding.Docommond(param)
    End Sub
    ''' <summary>
    ''' Registers the form, flags it as executing, and calls the Executing hook with param.inArgs.
    ''' Returns the form itself as the running command.
    ''' </summary>
    Friend Function Execute(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal param As ExcuteParam) As IExcuteCommand Implements IExcute.Execute
        ExcuteCmdManager.Start(Me)
        _CadCommondBounding.ExcuteCommandInfo.IsRunningExcute = True
        Dim b As Boolean = Executing(pCadObj, param.inArgs)
        Return Me
    End Function
    Public Overridable Function GetName() As String Implements IExcute.GetName
        Return ""
    End Function

    Protected ReadOnly Property Param As ExcuteCommandInfo Implements IExcuteCommand.Param
        Get
            Return _CadCommondBounding.ExcuteCommandInfo
        End Get
    End Property

    ''' <summary>
    ''' Binds the control, parameters and this command into the binding, then lets a subclass adjust
    ''' the resulting ExcuteCommandInfo.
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
