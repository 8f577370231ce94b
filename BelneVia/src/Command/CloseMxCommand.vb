' Stops whatever command the CAD control is running, then invokes a callback once the control is
' idle. CloseMxCmd creates a new instance holding the control, callback and tag; if a command is
' running, it hooks CommandEnded and asks for a stop. Each CommandEnded starts a 20 ms WinForms
' timer, and on its tick the control is checked again, repeating the stop cycle until no command
' runs. Only then does the callback receive the control and tag. If nothing is running at the
' start, no callback is invoked.
Imports AxMxDrawXLib
Imports MxDrawXLib.MxDrawConstants
Namespace Command

    Public Class CloseMxCommand
        Private mCallBackClosed As CallBackClosed
        Private mCadObj As AxMxDrawXLib.AxMxDrawX
        Private mTag As Object

        Private Sub CloseCmd(cadObj As AxMxDrawXLib.AxMxDrawX, pCallBack As CallBackClosed, tag As Object)
            mCadObj = cadObj
            mTag = tag
            ' A Nothing callback is replaced with the empty OnClose, so the final call needs no
            ' null check.
            If pCallBack Is Nothing Then pCallBack = AddressOf OnClose
            mCallBackClosed = pCallBack
            If [mCadObj].IsRuningCommand() Then
                AddHandler [mCadObj].CommandEnded, AddressOf EndMxCmd
                [mCadObj].StopAllCommand()
            End If
        End Sub

        Private Sub EndMxCmd(sender As Object, e As AxMxDrawXLib._DMxDrawXEvents_CommandEndedEvent)
            ' Unhooked at once, so each stop request produces only one timer.
            RemoveHandler [mCadObj].CommandEnded, AddressOf EndMxCmd
            ' The control is polled again after a short timer delay instead of inside the
            ' CommandEnded event itself.
            Dim timer1 As New System.Windows.Forms.Timer()
            timer1.Interval = 20
            AddHandler timer1.Tick, AddressOf Timer1_Tick
            timer1.Start()
        End Sub

        Private Sub Timer1_Tick(sender As Object, e As EventArgs)
            Dim tickTimer As System.Windows.Forms.Timer = CType(sender, System.Windows.Forms.Timer)
            tickTimer.Stop()
            RemoveHandler tickTimer.Tick, AddressOf Timer1_Tick
            tickTimer.Dispose()
            ' A command still running after the delay, for example one started in the meantime,
            ' gets another stop-and-wait round.
            If [mCadObj].IsRuningCommand() Then
                AddHandler [mCadObj].CommandEnded, AddressOf EndMxCmd
                [mCadObj].StopAllCommand()
            Else
                mCallBackClosed(mCadObj, mTag)
            End If
        End Sub

        Private Sub OnClose(pCadObj As AxMxDrawX, tag As Object)
            ''do nothing
        End Sub

        ''' <summary>
        ''' Always returns True, whether or not a stop was needed.
        ''' </summary>
        Public Shared Function CloseMxCmd(cadObj As AxMxDrawXLib.AxMxDrawX, pCallBack As CallBackClosed, Optional tag As Object = Nothing) As Boolean
            Dim cmd As New CloseMxCommand()
            cmd.CloseCmd(cadObj, pCallBack, tag)
            Return True
        End Function

    End Class
End Namespace
