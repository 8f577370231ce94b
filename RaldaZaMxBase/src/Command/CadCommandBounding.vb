Imports AxMxDrawXLib

Namespace Command
    ''' <summary>Connects one command to the control's events for each drawing command it starts.</summary>
    Friend Class CadCommandBounding
        Private _iCmd As IExcuteCommand
        Private _CadObj As MxCadDraw

        Public ReadOnly Property CadObj As MxCadDraw
            Get
                Return _CadObj
            End Get
        End Property

        Public Property ExcuteCommandInfo As New ExcuteCommandInfo

        Friend Sub Init(ByVal cadObj As MxCadDraw, param As ExcuteParam, icmd As IExcuteCommand)
            _iCmd = icmd
            _CadObj = cadObj
            ExcuteCommandInfo.ExcuteParam = param
        End Sub

        ''' <summary>One result per Docommond: the handler removes itself. A failure disposes the command and its parents.</summary>
        Private Sub CadObj_ImplementCommandEvent(ByVal sender As Object, ByVal e As _DMxDrawXEvents_ImplementCommandEventEvent)
            RemoveHandler _CadObj.MxDraw.ImplementCommandEvent, AddressOf CadObj_ImplementCommandEvent
            Try
                _iCmd.CommandRun(CShort(e.iCommandId), Me.ExcuteCommandInfo.CmdParam.inArgs)
            Catch ex As Exception
                MsgBox(ex.Message + ex.StackTrace, MsgBoxStyle.OkOnly)
                _iCmd.Dispose()
                Dim parent As IExcuteCommand = _iCmd.ParentExcuteCommand
                While parent IsNot Nothing
                    parent.Dispose()
                    parent = parent.ParentExcuteCommand
                End While
            End Try
        End Sub

        Private Sub CadObj_DynWorldDraw(ByVal sender As Object, ByVal e As _DMxDrawXEvents_DynWorldDrawEvent)
            _iCmd.DynWorldDraw(e)
        End Sub

        ''' <summary>Starts the drawing command pCmdParam.Id; its result comes back through CommandRun.</summary>
        Public Sub Docommond(pCmdParam As CommandParam)
            Me.ExcuteCommandInfo.CmdParam = pCmdParam
            AddHandler _CadObj.MxDraw.ImplementCommandEvent, AddressOf CadObj_ImplementCommandEvent
            If pCmdParam.IsStratDyn Then AddHandler _CadObj.MxDraw.DynWorldDraw, AddressOf CadObj_DynWorldDraw
            _CadObj.MxDraw.DoCommand(pCmdParam.Id)
        End Sub

        ''' <summary>Attaches the dynamic drawing handler once.</summary>
        Public Sub StratDyn()
            If Me.ExcuteCommandInfo.CmdParam Is Nothing Then Me.ExcuteCommandInfo.CmdParam = New CommandParam()
            If Not Me.ExcuteCommandInfo.CmdParam.IsStratDyn Then
                Me.ExcuteCommandInfo.CmdParam.IsStratDyn = True
                AddHandler _CadObj.MxDraw.DynWorldDraw, AddressOf CadObj_DynWorldDraw
            End If
        End Sub

        ''' <summary>As DisposeCommand, and the command no longer counts as running.</summary>
        Public Sub Dispose()
            DisposeCommand()
            ExcuteCommandInfo.IsRunningExcute = False
        End Sub

        ''' <summary>Detaches the control's events and stops its drawing commands.</summary>
        Public Sub DisposeCommand()
            If _CadObj Is Nothing Then Return
            RemoveHandler _CadObj.MxDraw.DynWorldDraw, AddressOf CadObj_DynWorldDraw
            RemoveHandler _CadObj.MxDraw.ImplementCommandEvent, AddressOf CadObj_ImplementCommandEvent
            If ExcuteCommandInfo.CmdParam IsNot Nothing Then ExcuteCommandInfo.CmdParam.IsStratDyn = False
            ExcuteCommandInfo.IsRunningCommand = False
            _CadObj.MxDraw.StopAllCommand()
        End Sub

        Public ReadOnly Property IsNothing As Boolean
            Get
                Return _iCmd Is Nothing
            End Get
        End Property
    End Class
End Namespace
