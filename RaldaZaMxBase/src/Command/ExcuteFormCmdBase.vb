' Makes a Windows form act as a command that ExcuteCmdManager can start. InitParam binds it to the
' drawing, Execute marks it executing and calls the overridable Executing hook, and CAD command
' callbacks arriving through CommandRun and DynWorldDraw are forwarded to overridable methods.
' Closing is held back while the active command tracker still has a CAD command running: that
' command is closed first, the form closes again from the callback, and OnClosed then releases the
' binding.
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports RaldaZa.MxBase.Command

'基类form窗体
Namespace Command
    Public Class ExcuteFormCmdBase
        Inherits Form

        Implements IExcuteCommand, ICommandRunning, IDynWorldDrawing, IExecuting
        Private _CadCommondBounding As New CadCommandBounding()
        ''' <summary>
        ''' Set only by OnClosing when it cancels a close, and cleared in CallBackMxClosed.
        ''' </summary>
        Private _closePending As Boolean

        Public Sub New()
        End Sub

        Public ReadOnly Property ParentExcuteCommand As IExcuteCommand Implements IExcuteCommand.ParentExcuteCommand

        Protected Overrides Sub OnClosing(e As CancelEventArgs)
            MyBase.OnClosing(e)
            ' Modal forms, and forms whose binding is already released, close straight away
            ' without consulting the tracker.
            If Modal Then
                Exit Sub
            End If
            If _CadCommondBounding.IsNothing Then
                Exit Sub
            End If
            ' Cancelling here and retrying from CallBackMxClosed keeps the form open until the
            ' running CAD command has ended. The retry passes this check once the tracker no
            ' longer reports a command running.
            If Me.MxDrawEx.ExcuteCmdMgr.ActivityExcuteCommand.IsRunningMxCmd Then
                e.Cancel = True
                _closePending = True
                Me.MxDrawEx.ExcuteCmdMgr.ActivityExcuteCommand.CloseMxCmd(AddressOf CallBackMxClosed, Nothing)
            End If
        End Sub


        Private Sub CallBackMxClosed()
            _closePending = False
            Me.Close()
        End Sub

        '''' <summary>
        '''' 关闭
        '''' </summary>
        '''' <param name="e"></param>
        Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
            ' Returns before MyBase.OnClosed when the binding is already released, so the Closed
            ' event and the OnClosed hook do not run for such a form. Otherwise the hook runs
            ' before the binding is disposed, while the binding is still in place.
            If _CadCommondBounding.IsNothing Then
                Exit Sub
            End If
            MyBase.OnClosed(e)
            Me.OnClosed()

            _CadCommondBounding.Dispose()
        End Sub
        Protected Overridable Overloads Sub OnClosed()

        End Sub

        Public ReadOnly Property MxDrawEx As MxCadDraw
            Get
                Return _CadCommondBounding.CadObj
            End Get
        End Property
        '''' <summary>
        '''' 命令运行中,从0开始自增
        '''' </summary>
        '''' <param name="id"></param>
        '''' <param name="inObjs"></param>
        Protected Overridable Sub CommandRunning(id As Short, ParamArray inObjs As Object())
        End Sub
        ''' <summary>
        ''' Both the ICommandRunning and the IExcuteCommand callbacks end in the same overridable
        ''' CommandRunning.
        ''' </summary>
        Private Sub ICommandRunning_CommandRunning(ByVal id As Short, ByVal inObjs() As Object) Implements ICommandRunning.CommandRunning
            Me.CommandRunning(id, inObjs)
        End Sub
        '''' <summary>
        '''' 画动态坐标时
        '''' </summary>
        '''' <param name="e"></param>
        Protected Overridable Sub DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
        End Sub

        Private Sub IDynWorldDrawing_DynWorldDrawing(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent) Implements IDynWorldDrawing.DynWorldDrawing
            Me.DynWorldDrawing(e)
        End Sub


        ''' <summary>
        ''' Returns True by default. Execute ignores the returned value and always returns this
        ''' form.
        ''' </summary>
        Protected Overridable Function Executing(ByVal pCadObj As MxCadDraw, ByVal ParamArray inargs() As Object) As Boolean Implements IExecuting.Executing
            Return True
        End Function

        Private Sub IExcuteCommand_CommandRun(ByVal e As Short, ByVal ParamArray inObjs() As Object) Implements IExcuteCommand.CommandRun
            CommandRunning(e, inObjs)
        End Sub

        Private Sub IExcuteCommand_DynWorldDraw(ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent) Implements IExcuteCommand.DynWorldDraw
            DynWorldDrawing(e)
        End Sub

        Private Sub IExcuteCommand_Dispose() Implements IExcuteCommand.Dispose
            ' Close runs OnClosing and OnClosed while the binding is still set. The binding is
            ' disposed afterwards, unless the close was deferred; OnClosed then disposes it.
            Me.Close()
            If Not _closePending Then
                _CadCommondBounding.Dispose()
            End If
        End Sub
        Friend Sub DoCommand(param As CommandParam)
            _CadCommondBounding.ExcuteCommandInfo.IsRunningCommand = True
            _CadCommondBounding.Docommond(param)
        End Sub

        Private Sub IExcuteCommand_DoCommand(param As CommandParam) Implements IExcuteCommand.DoCommand
            DoCommand(param)
        End Sub
        '''' <summary>
        '''' 执行
        '''' </summary>
        Friend Function Execute(ByVal pCadObj As MxCadDraw, param As ExcuteParam) As IExcuteCommand
            _CadCommondBounding.ExcuteCommandInfo.IsRunningExcute = True
            Dim bl As Boolean = Executing(pCadObj, param.inArgs)
            Return Me
        End Function

        Private Function IExcute_Execute(cadObj As MxCadDraw, param As ExcuteParam) As IExcuteCommand Implements IExcute.Execute
            Return Execute(cadObj, param)
        End Function

        ''' <summary>
        ''' 获取功能名
        ''' </summary>
        ''' <returns></returns>
        Public Overridable Function GetName() As String Implements IExcuteCommand.GetName
            ' The empty default makes ExcuteCmdManager.Excute throw, so a form started through it
            ' must override this.
            Return ""
        End Function

        Protected ReadOnly Property Param As ExcuteCommandInfo
            Get
                Return _CadCommondBounding.ExcuteCommandInfo
            End Get
        End Property

        Private Sub IExcuteCommand_InitParam(ByVal CadObj As MxCadDraw, param As ExcuteParam) Implements IExcuteCommand.InitParam
            Me._CadCommondBounding.Init(CadObj, param, Me)
            ' Runs after the binding exists, so overrides can set ExcuteCommandInfo flags that
            ' ExcuteCmdManager reads when this form is the running or last recorded command.
            InitSetParam(_CadCommondBounding.ExcuteCommandInfo)
        End Sub

        Protected Overridable Sub InitSetParam(pParam As ExcuteCommandInfo)

        End Sub

    End Class


End Namespace
