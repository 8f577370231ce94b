' Starts commands on a CAD drawing and settles conflicts with commands already running. Excute
' binds the command, checks its name, then looks in the ExcuteHistoryMgr history for a running
' command of the same name and at the last recorded command, which it may return instead, stop,
' dispose or close first. It then records the new command and runs it through ExcuteExcute. When a
' CAD command must close first, CallBackExcuteClosed finishes that work later.
Imports RaldaZa.MxBase.Command

Namespace Command
    Public Class ExcuteCmdManager


        Public ReadOnly Property ActivityExcuteCommand As New ActivityExcuteCommand

        Private mCmdMgr As ExcuteHistoryMgr = New ExcuteHistoryMgr()


        ''' <summary>
        ''' <para>如果返回的IExcuteCommand isnothing表示没有执行命令</para>
        ''' </summary>
        ''' <returns></returns>
        Public Function Excute(ByVal cadObj As MxCadDraw, ByVal pCurCmd As IExcuteCommand, param As ExcuteParam) As IExcuteCommand
            If pCurCmd Is Nothing Then
                Return Nothing
            End If
            ' InitParam runs first so the command's binding and ExcuteCommandInfo flags are set
            ' before anything reads them.
            pCurCmd.InitParam(cadObj, param)
            Dim Name As String = pCurCmd.GetName
            ' GetName returns an empty string by default in the form and mixed bases, and always
            ' in ExcuteSingleSubCmdBase, so such commands throw here.
            If String.IsNullOrWhiteSpace(Name) Then
                Throw New Exception("功能名称不允许为空")
            End If
            If param.IsShielExcuteJudge Then
                ExcuteExcute(pCurCmd, cadObj, param)
                Return pCurCmd
            End If

            If param.IsShielExcuteJudge = False Then

                Dim p As ExcuteHistoryMgr.ExcuteData = Nothing
                '判断是否正在运行
                If mCmdMgr.IsRunningExcute(pCurCmd.GetName, p) = True Then
                    ' This is checked before the shield flag. With both set, the running instance
                    ' is returned and the new command is neither executed nor recorded.
                    If p.ICadCommond.Param.IsPressSameExcuteOnlyRunningCommand Then
                        Return p.ICadCommond
                    End If
                    If p.ICadCommond.Param.IsShieldPressSameRunningExcute Then
                        Return pCurCmd
                    End If
                Else
                End If

                Dim pEndRun As ExcuteHistoryMgr.ExcuteData = mCmdMgr.GetEndExcuteData
                If Not pEndRun Is Nothing Then

                    If pEndRun.ICadCommond.Param.IsRunningExcute Then

                        Dim pMx As AxMxDrawXLib.AxMxDrawX = pEndRun.ICadCommond.MxDrawEx.MxDraw
                        Dim IsRuningCommand As Boolean
                        Dim IsPressEsc As Boolean
                        Dim CommConmmand As String = Nothing
                        IsRuningCommand = pMx.IsRuningCommand(CommConmmand)
                        IsPressEsc = pEndRun.ICadCommond.Param.IsPressExcuteExitExcute
                        ' With the exit flag, which ExcuteCommandInfo sets by default, a running
                        ' CAD command is closed asynchronously and the new command starts in the
                        ' callback. Without the flag, the CAD commands are stopped and the old
                        ' command stays alive.
                        If IsRuningCommand Then
                            If IsPressEsc Then
                                ' CallBackExcuteClosed reads index 0 as the pending command and
                                ' index 1 as the one being closed.
                                CloseMxCommand.CloseMxCmd(pEndRun.cadObj, AddressOf CallBackExcuteClosed, New ExcuteHistoryMgr.ExcuteData() {New ExcuteHistoryMgr.ExcuteData(cadObj, pCurCmd.GetType(), param, pCurCmd), pEndRun})
                                Return pCurCmd
                            Else
                                pEndRun.cadObj.MxDraw.StopAllCommand()
                            End If
                        Else
                            If IsPressEsc Then
                                pEndRun.ICadCommond.Dispose()
                            End If
                        End If
                    End If
                End If

            End If


            mCmdMgr.Add(cadObj, pCurCmd.GetType, param, pCurCmd)
            ExcuteExcute(pCurCmd, cadObj, param)
            Return pCurCmd

        End Function



        ''' <summary>
        ''' The active-command tracker is updated before Execute, so work done during Execute
        ''' already sees this command.
        ''' </summary>
        Private Sub ExcuteExcute(ByVal pCurCmd As IExcuteCommand, ByVal cadObj As MxCadDraw, ByVal param As ExcuteParam)
            ActivityExcuteCommand.SetData(pCurCmd, cadObj)
            pCurCmd.Execute(cadObj, param)
        End Sub

        Private Sub CallBackExcuteClosed(pCadObj As AxMxDrawXLib.AxMxDrawX, tag As Object)
            Dim p As ExcuteHistoryMgr.ExcuteData() = tag
            Dim ce As ExcuteHistoryMgr.ExcuteData = p(0)
            Dim ex As ExcuteHistoryMgr.ExcuteData = p(1)
            If ex IsNot Nothing Then
                ex.ICadCommond.Dispose()
            End If
            If Not String.IsNullOrWhiteSpace(ce.ExcuteName) Then
                mCmdMgr.Add(ce.cadObj, ce.type, ce.param, ce.ICadCommond)
            End If
            ExcuteExcute(ce.ICadCommond, ce.cadObj, ce.param)
        End Sub

        Public Sub CloseEndExcute()
            If mCmdMgr Is Nothing Then
            Else
                Dim p As ExcuteHistoryMgr.ExcuteData = mCmdMgr.GetEndExcuteData
                If p Is Nothing Then
                Else
                    If p.ICadCommond.Param.IsRunningExcute Then
                        p.ICadCommond.Dispose()
                    End If
                End If
            End If
        End Sub

    End Class
End Namespace
