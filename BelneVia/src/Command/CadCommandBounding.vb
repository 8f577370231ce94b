' Ties one IExcuteCommand to a CAD control for the length of a single control command. Docommond
' stores the CommandParam, subscribes to the control's ImplementCommandEvent (and to DynWorldDraw
' when dynamic tracking is asked for), and asks the control to run the command id. The control
' then calls back into mCadObj_ImplementCommandEvent, which hands the id and input arguments to
' the command's CommandRun. Dispose and DisposeCommand detach both handlers, clear the running
' flags and stop every control command. Init must come first, because every other member uses the
' stored control and command.
Imports AxMxDrawXLib
Imports MxDrawXLib
Imports MxDrawXLib.MxDrawConstants
Namespace Command
    Friend Class CadCommandBounding
        Private _iCmd As IExcuteCommand
        Private _CadObj As AxMxDrawX
        Public ReadOnly Property CadObj As AxMxDrawX
            Get
                Return _CadObj
            End Get
        End Property
        Public Property ExcuteCommandInfo As New ExcuteCommandInfo

        Friend Sub Init(ByVal CadObj As AxMxDrawX, param As ExcuteParam, icmd As IExcuteCommand)
            _iCmd = icmd
            _CadObj = CadObj
            ExcuteCommandInfo.ExcuteParam = param
        End Sub

        ''' <summary>
        ''' Handles one Docommond call: after CommandRun the handler removes itself, so a later
        ''' control command does not come back into this object. On an exception it shows the
        ''' message and stack trace, disposes the command, then walks ParentExcuteCommand upward,
        ''' disposing each ancestor until the chain reaches Nothing, and only then detaches.
        ''' </summary>
        Public Sub mCadObj_ImplementCommandEvent(ByVal sender As Object, ByVal e As AxMxDrawXLib._DMxDrawXEvents_ImplementCommandEventEvent)
            Try
                _iCmd.CommandRun(e.iCommandId, Me.ExcuteCommandInfo.CmdParam.inArgs)
                RemoveHandler _CadObj.ImplementCommandEvent, AddressOf mCadObj_ImplementCommandEvent
            Catch ex As Exception

                MsgBox(ex.Message + ex.StackTrace, MsgBoxStyle.OkOnly, Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString() + Reflection.MethodBase.GetCurrentMethod().Name)

                _iCmd.Dispose()
                Dim parentExcuteCommand As IExcuteCommand = _iCmd.ParentExcuteCommand

                While Not parentExcuteCommand Is Nothing
                    parentExcuteCommand.Dispose()
                    parentExcuteCommand = parentExcuteCommand.ParentExcuteCommand
                End While
                RemoveHandler _CadObj.ImplementCommandEvent, AddressOf mCadObj_ImplementCommandEvent
            End Try
        End Sub

        ''' <summary>
        ''' Each dynamic draw event from the control goes straight to the bound command; this
        ''' handler is attached only when dynamic tracking is on.
        ''' </summary>
        Public Sub CadObj_DynWorldDraw(ByVal sender As Object, ByVal e As _DMxDrawXEvents_DynWorldDrawEvent)
            _iCmd.DynWorldDraw(e)
        End Sub
        ''' <summary>
        ''' 执行CAD的命令
        ''' </summary> 
        ''' <param name="pCmdParam"></param> 
        Public Sub Docommond(pCmdParam As CommandParam)
            Me.ExcuteCommandInfo.CmdParam = pCmdParam
            AddHandler _CadObj.ImplementCommandEvent, AddressOf mCadObj_ImplementCommandEvent
            ' The draw handler is attached before DoCommand, so draw events raised while the
            ' command starts already reach the command.
            If pCmdParam.IsStratDyn Then
                AddHandler _CadObj.DynWorldDraw, AddressOf CadObj_DynWorldDraw
            End If
            _CadObj.DoCommand(pCmdParam.Id)
        End Sub

        ''' <summary>
        ''' The flag check stops a second call from attaching the handler again; a double
        ''' subscription would send every draw event to the command twice.
        ''' </summary>
        Public Sub StratDyn()
            If Me.ExcuteCommandInfo.CmdParam.IsStratDyn = False Then
                Me.ExcuteCommandInfo.CmdParam.IsStratDyn = True
                AddHandler _CadObj.DynWorldDraw, AddressOf CadObj_DynWorldDraw
            End If
        End Sub
        ''' <summary>
        ''' Same as DisposeCommand, but it also clears IsRunningExcute, which marks the whole
        ''' operation as finished and not only its current control command.
        ''' </summary>
        Public Sub Dispose()
            DisposeCommand()
            ExcuteCommandInfo.IsRunningExcute = False
        End Sub

        Public Sub DisposeCommand()
            ' Both handlers are removed even if they were never added (for example, dynamic
            ' tracking never started), and removing an unattached handler does nothing.
            RemoveHandler _CadObj.DynWorldDraw, AddressOf CadObj_DynWorldDraw

            RemoveHandler _CadObj.ImplementCommandEvent, AddressOf mCadObj_ImplementCommandEvent

            ExcuteCommandInfo.IsRunningCommand = False
            CadObj.StopAllCommand()
        End Sub

        ''' <summary>
        ''' True until Init has supplied a command.
        ''' </summary>
        Public ReadOnly Property IsNothing As Boolean
            Get
                Return _iCmd Is Nothing
            End Get
        End Property

    End Class
End Namespace
