Namespace Command
    ''' <summary>
    ''' One instance per close request: stops the control's commands and calls back once the
    ''' control is idle (re-checked 20 ms after each CommandEnded).
    ''' </summary>
    Public Class CloseMxCommand
        Private mCallBackClosed As CallBackClosed
        Private mCadObj As MxCadDraw
        Private mTag As Object

        Private Sub CloseCmd(cadObj As MxCadDraw, pCallBack As CallBackClosed, tag As Object)
            mCadObj = cadObj
            mTag = tag
            mCallBackClosed = pCallBack
            If IsRunning() Then
                AddHandler mCadObj.MxDraw.CommandEnded, AddressOf EndMxCmd
                mCadObj.MxDraw.StopAllCommand()
            End If
        End Sub

        Private Function IsRunning() As Boolean
            Dim cmdName As String = Nothing
            Return mCadObj.MxDraw.IsRuningCommand(cmdName)
        End Function

        Private Sub EndMxCmd(sender As Object, e As AxMxDrawXLib._DMxDrawXEvents_CommandEndedEvent)
            RemoveHandler mCadObj.MxDraw.CommandEnded, AddressOf EndMxCmd
            Dim timer1 As New System.Windows.Forms.Timer()
            timer1.Interval = 20
            AddHandler timer1.Tick, AddressOf Timer1_Tick
            timer1.Start()
        End Sub

        Private Sub Timer1_Tick(sender As Object, e As EventArgs)
            Dim timer1 As System.Windows.Forms.Timer = CType(sender, System.Windows.Forms.Timer)
            timer1.Stop()
            timer1.Dispose()
            If IsRunning() Then
                AddHandler mCadObj.MxDraw.CommandEnded, AddressOf EndMxCmd
                mCadObj.MxDraw.StopAllCommand()
            ElseIf mCallBackClosed IsNot Nothing Then
                mCallBackClosed(mCadObj.MxDraw, mTag)
            End If
        End Sub

        ''' <summary>Starts the close; when no command runs, nothing is stopped and the callback is not called.</summary>
        Public Shared Function CloseMxCmd(cadObj As MxCadDraw, pCallBack As CallBackClosed, Optional tag As Object = Nothing) As Boolean
            Dim cmd As New CloseMxCommand()
            cmd.CloseCmd(cadObj, pCallBack, tag)
            Return True
        End Function
    End Class
End Namespace
