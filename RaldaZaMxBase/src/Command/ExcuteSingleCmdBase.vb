' Provides three command bases. ExcuteSingleCmdBase runs one CAD command: Execute forces the
' end-on-new-command flag, copies the input arguments into a CommandParam and issues it, and
' CommandRun handles completion by passing the results to CommandRunning, releasing the binding
' and calling OnClosed. ExcuteSingleSubCmdBase builds the same kind of command as a step under a
' parent that is still executing, binding itself in its constructor instead of through
' ExcuteCmdManager. ExcuteSingleFuctionBase issues no CAD command and finishes entirely inside
' Execute.
Imports System
Imports RaldaZa.MxBase.Command
Imports System.Drawing
Imports MxDrawXLib
Imports AxMxDrawXLib

Namespace Command
    Partial Public MustInherit Class ExcuteSingleCmdBase
        Implements IExcuteCommand, ICommandRunning, IDynWorldDrawing
        ''' <summary>
        ''' Friend, which lets ExcuteSingleSubCmdBase's constructor bind it without going through
        ''' InitParam.
        ''' </summary>
        Friend _CadCommondBounding As New CadCommandBounding()
        Protected Sub New()
        End Sub

        Public ReadOnly Property MxDrawEx As MxCadDraw
            Get
                Return _CadCommondBounding.CadObj
            End Get
        End Property


        Public Sub Dispose() Implements IExcuteCommand.Dispose
            _CadCommondBounding.Dispose()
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
        Protected Overridable Sub CommandRun(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            ' The hooks are attached only while this method runs, so OnKeyEvent and OnMouse see
            ' only input raised during CommandRunning and the cleanup that follows.
            AddHandler Me.MxDrawEx.HookKeyEvent, New MxCadDraw.HookKeyEventEventHandler(AddressOf OnKeyEvent)
            AddHandler Me.MxDrawEx.HookMouseEvent, New MxCadDraw.HookMouseEventEventHandler(AddressOf OnMouse)
            CommandRunning(id, inObjs)
            ' Cleared after the handler so that a point left by this command is not seen by later
            ' input.
            MxDrawEx.DynPreviousInputPoint = Nothing
            _CadCommondBounding.Dispose()
            ' OnClosed and the RemoveHandler calls come after the binding is disposed, so they
            ' rely on MxDrawEx still returning the drawing at that point.
            OnClosed()
            RemoveHandler Me.MxDrawEx.HookKeyEvent, New MxCadDraw.HookKeyEventEventHandler(AddressOf OnKeyEvent)
            RemoveHandler Me.MxDrawEx.HookMouseEvent, New MxCadDraw.HookMouseEventEventHandler(AddressOf OnMouse)
        End Sub
        Private Sub IExcuteCommand_CommandRun(ByVal id As Short, ByVal ParamArray inObjs() As Object) Implements IExcuteCommand.CommandRun
            Me.CommandRun(id, inObjs)
        End Sub
        Protected Overridable Sub OnKeyEvent(ByVal e As RaldaZa.MxBase.Hook.HookKeyEventArgs)
        End Sub
        Protected Overridable Sub OnMouse(ByVal e As RaldaZa.MxBase.Hook.HookMouseEventArgs)
        End Sub
        '''' <summary>
        '''' 执行
        '''' </summary>
        Private Function Execute(ByVal cadObj As MxCadDraw, param As ExcuteParam) As IExcuteCommand Implements IExcute.Execute
            _CadCommondBounding.ExcuteCommandInfo.IsRunningExcute = True
            ' Set again here regardless of InitSetParam, so ExcuteCmdManager ends a single
            ' command, by closing or disposing it, when a later command starts while this one is
            ' last recorded and executing.
            Me.Param.StartPressExcuteExitExcute()

            Dim pCmd As CommandParam = New CommandParam()
            pCmd.inArgs = param.inArgs
            DoCommand(pCmd)
            Return Me
        End Function
        Friend Sub DoCommand(param As CommandParam)
            _CadCommondBounding.ExcuteCommandInfo.IsRunningCommand = True
            _CadCommondBounding.Docommond(param)
        End Sub

        Private Sub IExcuteCommand_DoCommand(param As CommandParam) Implements IExcuteCommand.DoCommand
            DoCommand(param)
        End Sub
        Protected Overridable Sub StartDynDraw(ParamArray inObjs() As Object)
            _CadCommondBounding.StratDyn()
        End Sub
        ''' <summary>
        ''' The RGB value is converted through MxDrawMcCmColor and only its colorIndex reaches the
        ''' draw, so the drawn color is the index that object computes rather than the exact RGB.
        ''' </summary>
        Protected Sub SetDynDrawColor(ByVal pDraw As MxDrawWorldDraw, ByVal pcolor As Color)
            Dim pMxcolor As MxDrawMcCmColor = New MxDrawXLib.MxDrawMcCmColorClass()
            pMxcolor.SetRGB(pcolor.R, pcolor.G, pcolor.B)
            pDraw.SetColorIndex(pMxcolor.colorIndex)
        End Sub
        Protected Overridable Sub OnClosed()
            ' Overrides that skip MyBase.OnClosed leave the dynamic input tip unchanged.
            Me.MxDrawEx.DynInput.SetTipValue("默认")
        End Sub
        ''' <summary>
        ''' 获取功能名
        ''' </summary>
        ''' <returns></returns>
        Public Overridable Function GetName() As String Implements IExcuteCommand.GetName
            ' Using the full type name means every instance of one class shares a name, so
            ' ExcuteCmdManager treats a second instance as the same running command.
            Return Me.GetType.FullName
        End Function
        Protected ReadOnly Property Param As ExcuteCommandInfo
            Get
                Return _CadCommondBounding.ExcuteCommandInfo
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing unless overridden; ExcuteSingleSubCmdBase returns its parent.
        ''' </summary>
        Public Overridable ReadOnly Property ParentExcuteCommand As IExcuteCommand Implements IExcuteCommand.ParentExcuteCommand

        Private Sub IExcuteCommand_InitParam(ByVal CadObj As MxCadDraw, param As ExcuteParam) Implements IExcuteCommand.InitParam
            Me._CadCommondBounding.Init(CadObj, param, Me)
            InitSetParam(_CadCommondBounding.ExcuteCommandInfo)
        End Sub

        Protected Overridable Sub InitSetParam(pParam As ExcuteCommandInfo)

        End Sub

    End Class

    ''' <summary>
    ''' 子命令段
    ''' </summary>
    Public MustInherit Class ExcuteSingleSubCmdBase
        Inherits ExcuteSingleCmdBase
        Private mParentExcute As IExcuteCommand

        Protected Sub New(ByVal parentExcute As IExcuteCommand)
            Me.New(parentExcute.MxDrawEx, parentExcute, False)
        End Sub


        Protected Sub New(ByVal parentExcute As IExcuteCommand, isStartDyn As Boolean)
            Me.New(parentExcute.MxDrawEx, parentExcute, isStartDyn)
        End Sub


        Protected Sub New(pCadObj As MxCadDraw, parentExcute As IExcuteCommand, isStartDyn As Boolean)
            ' The two shorter constructors read parentExcute.MxDrawEx before this check, so
            ' through them a Nothing parent fails there instead of with this message.
            If parentExcute Is Nothing Then
                Throw New Exception("parentExcute不为nothing")
            End If
            If parentExcute.Param.IsRunningExcute = False Then
                Throw New Exception("主功能没有在运行,不能运行子命令")
            End If
            mParentExcute = parentExcute
            ' The sub command binds itself here with an empty ExcuteParam and a new CommandParam.
            ' Its sealed empty name makes ExcuteCmdManager.Excute throw for it.
            _CadCommondBounding.Init(pCadObj, New ExcuteParam(), Me)
            _CadCommondBounding.ExcuteCommandInfo.CmdParam = New CommandParam()
            If isStartDyn Then
                ' MyBase calls ExcuteSingleCmdBase's version directly, so a StartDynDraw override
                ' in a further subclass is not used here. It also runs before that subclass's
                ' constructor body.
                MyBase.StartDynDraw()
            Else
            End If


        End Sub
        Public NotOverridable Overrides Function GetName() As String
            Return ""
        End Function


        Public NotOverridable Overrides ReadOnly Property ParentExcuteCommand As IExcuteCommand
            Get
                Return mParentExcute
            End Get
        End Property
    End Class


    Partial Public MustInherit Class ExcuteSingleFuctionBase
        Implements IExcuteCommand, IExecuting
        Private _CadCommondBounding As New CadCommandBounding()
        Protected Sub New()
        End Sub
        Public ReadOnly Property ParentExcuteCommand As IExcuteCommand Implements IExcuteCommand.ParentExcuteCommand


        Public ReadOnly Property MxDrawEx As MxCadDraw
            Get
                Return _CadCommondBounding.CadObj
            End Get
        End Property
        Public Sub Dispose() Implements IExcuteCommand.Dispose
            _CadCommondBounding.Dispose()
        End Sub
        '''' <summary>
        '''' 执行
        '''' </summary>
        Private Function Execute(ByVal cadObj As MxCadDraw, param As ExcuteParam) As IExcuteCommand Implements IExcute.Execute
            ' Executing, OnClosed and Dispose all run before Execute returns, so by the time
            ' ExcuteCmdManager gets the command back, its binding has already been released.
            _CadCommondBounding.ExcuteCommandInfo.IsRunningExcute = True
            Executing(cadObj, param.inArgs)
            OnClosed()
            _CadCommondBounding.Dispose()
            Return Me
        End Function

        Protected Overridable Sub OnClosed()
        End Sub


        ''' <summary>
        ''' 获取功能名
        ''' </summary>
        ''' <returns></returns>
        Public Overridable Function GetName() As String Implements IExcuteCommand.GetName
            Return Me.GetType.FullName
        End Function
        Protected ReadOnly Property Param As ExcuteCommandInfo
            Get
                Return _CadCommondBounding.ExcuteCommandInfo
            End Get
        End Property

        ''' <summary>
        ''' Left empty because this base never issues a CAD command, so there is nothing to start.
        ''' </summary>
        Public Sub DoCommand(param As CommandParam) Implements IExcuteCommand.DoCommand

        End Sub

        Private Sub IExcuteCommand_InitParam(pCadObj As MxCadDraw, param As ExcuteParam) Implements IExcuteCommand.InitParam
            Me._CadCommondBounding.Init(pCadObj, param, Me)
            Me.InitSetParam(_CadCommondBounding.ExcuteCommandInfo)
        End Sub

        Protected Overridable Sub InitSetParam(pParam As ExcuteCommandInfo)

        End Sub
    End Class
End Namespace
