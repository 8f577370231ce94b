' Holds the command being executed and the CAD control it runs on, filled by SetData and emptied
' by Clear. Its helpers test for or close a running MxDraw command and dispose a child command,
' optionally notifying its parent.
Namespace Command
    ''' <summary>
    ''' 为了复制原来函数的说明而创建的辅助类
    ''' </summary>
    Public Class ActivityExcuteCommand
        Public pICmd As IExcuteCommand
        Private pCadObj As AxMxDrawXLib.AxMxDrawX
        Friend Sub SetData(ByVal pICmd As IExcuteCommand, ByVal pCadObj As AxMxDrawXLib.AxMxDrawX)
            Me.pICmd = pICmd
            Me.pCadObj = pCadObj
        End Sub

        Public ReadOnly Property CadObj() As AxMxDrawXLib.AxMxDrawX
            Get
                Return pCadObj
            End Get
        End Property

        ''' <summary>
        ''' Returns False when there is no control, when the control is disposed, or when it reports
        ''' no running command, so it can still be called after Clear.
        ''' </summary>
        Public Function IsRunningMxCmd() As Boolean
            If (pCadObj Is Nothing) Then Return False

            If pCadObj.IsDisposed Then Return False
            If Not pCadObj.IsRuningCommand(Nothing) Then Return False
            Return True

        End Function

        Public Sub CloseMxCmd(ByVal pCallBack As CallBackClosed, Optional ByVal tag As Object = Nothing)
            CloseMxCommand.CloseMxCmd(pCadObj, pCallBack, tag)

        End Sub

        ''' <summary>
        ''' 删除当前的执行的子命令
        ''' </summary>
        Public Sub DisposeSub()
            ' A command without a parent is left as it is; only a child command gets disposed.
            If pICmd.ParentExcuteCommand Is Nothing Then
                Return
            Else
                pICmd.Dispose()
            End If

        End Sub
        ''' <summary>
        ''' 删除当前子命令和父命令
        ''' </summary>
        Public Sub DisposeSubAndParent()
            If pICmd.ParentExcuteCommand Is Nothing Then
                Return
            End If
            pICmd.Dispose()
            ' The parent is read after the child is disposed and must be an ExcuteMixedBase; any
            ' other type makes the cast throw InvalidCastException.
            CType(pICmd.ParentExcuteCommand, ExcuteMixedBase).CallBackMxClosed()

        End Sub

        Friend Sub Clear()
            pICmd = Nothing
            pCadObj = Nothing

        End Sub
    End Class
End Namespace
