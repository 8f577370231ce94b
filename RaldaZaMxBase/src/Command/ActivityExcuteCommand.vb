Namespace Command
    ''' <summary>The command that ExcuteCmdManager started last, and the drawing it runs on.</summary>
    Public Class ActivityExcuteCommand
        Private pICmd As IExcuteCommand
        Private pCadObj As MxCadDraw

        Friend Sub SetData(ByVal pICmd As IExcuteCommand, ByVal pCadObj As MxCadDraw)
            Me.pICmd = pICmd
            Me.pCadObj = pCadObj
        End Sub

        ''' <summary>True while the control runs a drawing command.</summary>
        Public Function IsRunningMxCmd() As Boolean
            If pCadObj Is Nothing OrElse pCadObj.MxDraw Is Nothing OrElse pCadObj.MxDraw.IsDisposed Then Return False
            Dim cmdName As String = Nothing
            Return pCadObj.MxDraw.IsRuningCommand(cmdName)
        End Function

        ''' <summary>Stops the control's drawing commands; pCallBack runs once it is idle.</summary>
        Public Sub CloseMxCmd(ByVal pCallBack As CallBackClosed, Optional ByVal tag As Object = Nothing)
            CloseMxCommand.CloseMxCmd(pCadObj, pCallBack, tag)
        End Sub
    End Class
End Namespace
