' Central dispatcher for command objects that work on a CAD control. Excute builds a command from
' its Type, initialises it, and checks the history manager before starting it. A running command
' with the same name may be run again, or may cause the new one to be ignored. The last recorded
' command may be stopped, disposed, or closed asynchronously through CloseMxCommand, in which case
' start-up continues in CallBackExcuteClosed. DoCommand likewise waits for ActivityExcuteCommand
' to close any running control command. Commands call the Friend
' Start/Closed/StartCommond/EndCommond methods to publish lifecycle events. InitDta must run
' first, since only it creates mCmdMgr.
Imports AxMxDrawXLib

Namespace Command
    Public Class ExcuteCmdManager
        ''' <summary>
        ''' 活动执行命令
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property ActivityExcuteCommand As New ActivityExcuteCommand
        ''' <summary>
        ''' History and running list of executed commands; it stays Nothing until InitDta, so
        ''' Excute, ExcutePre, the lookups and Closed all need InitDta first.
        ''' </summary>
        Private Shared mCmdMgr As ExcuteHistoryMgr


        ''' <summary>
        ''' 初始化数据
        ''' </summary>
        Public Shared Sub InitDta()
            mCmdMgr = New ExcuteHistoryMgr()
            ActivityExcuteCommand.Clear()
        End Sub

        ''' <summary>
        ''' 执行操作
        ''' </summary>
        ''' <param name="cadObj"></param>
        ''' <param name="type"></param>
        ''' <returns></returns>
        Public Shared Function Excute(cadObj As AxMxDrawXLib.AxMxDrawX, type As Type) As IExcuteCommand
            Dim param = New ExcuteParam()
            Return Excute(cadObj, type, param)
        End Function


        ''' <summary>
        ''' 执行操作
        ''' </summary>
        ''' <param name="cadObj"></param>
        ''' <param name="type"></param>
        ''' <param name="inObjs"></param>
        ''' <returns></returns>
        Public Shared Function Excute(cadObj As AxMxDrawXLib.AxMxDrawX, type As Type, ParamArray inObjs() As Object) As IExcuteCommand
            Dim param = New ExcuteParam()
            param.inArgs = inObjs
            Return Excute(cadObj, type, param)
        End Function


        ''' <summary>
        ''' 执行操作
        ''' </summary>
        ''' <param name="cadObj">cad操作组件</param>
        ''' <param name="type">操作类型</param>
        ''' <param name="param">操作参数</param>
        ''' <returns></returns>
        Public Shared Function Excute(cadObj As AxMxDrawXLib.AxMxDrawX, type As Type, param As ExcuteParam) As IExcuteCommand
            ' The True argument allows a type with a non-public parameterless constructor; a type
            ' that does not implement IExcuteCommand makes Excute return Nothing without recording
            ' anything.
            Dim obj = System.Activator.CreateInstance(type, True)
            Dim pCurCmd = TryCast(obj, IExcuteCommand)
            If pCurCmd Is Nothing Then Return Nothing
            pCurCmd.InitParam(cadObj, param)
            Dim name = pCurCmd.GetName()
            ' A name is required because the running-command checks and history lookups are keyed
            ' on it.
            If String.IsNullOrWhiteSpace(name) Then Throw New Exception("指令名称不能为空!")

            ' Bypass mode starts the command at once, with no same-name check, no closing of the
            ' previous command and no history entry; the check on the next branch is therefore
            ' always true when reached.
            If param.IsShielExcuteJudge Then
                ''忽略判断                
                ExcuteExcute(pCurCmd, cadObj, param)
                Return pCurCmd
            End If
            Dim isHasRunExc As Boolean
            '' 忽略判断 不修改历史
            If param.IsShielExcuteJudge = False Then
                ''1. 指令在运行中             
                Dim runExcute As ExcuteHistoryMgr.ExcuteData = Nothing
                ' Finds a command with the same name that is still running; runExcute receives its
                ' record.
                isHasRunExc = mCmdMgr.IsRunningExcute(pCurCmd.GetName, runExcute)
                If isHasRunExc Then
                    ''如果指令正在运行 另外两种状态 1. 重新执行指令 可以中断正在运行的指令 2. 。指令再次执行无效
                    If runExcute.ICadCommond.Param.IsPressSameExcuteOnlyRunningCommand Then
                        DoCommand(runExcute.ICadCommond, runExcute.ICadCommond.Param.CmdParam)
                        Return runExcute.ICadCommond
                    ElseIf runExcute.ICadCommond.Param.IsShieldPressSameRunningExcute Then
                        Return pCurCmd
                    End If
                End If
                ''2. 关闭上一个命令
                Dim eExcuteData = mCmdMgr.GetEndExcuteData
                If eExcuteData IsNot Nothing Then
                    If eExcuteData.ICadCommond.Param.IsRunningExcute Then
                        Dim isRunningCommand = eExcuteData.ICadCommond.CadObj.IsRuningCommand()
                        Dim isExitExcute = eExcuteData.ICadCommond.Param.IsPressExcuteExitExcute
                        ' Four cases for the last command while it is still marked running. If the
                        ' control is busy and the exit flag is set, an asynchronous close runs. If
                        ' the control is busy without the flag, control commands stop and the new
                        ' command starts at once. If the control is idle and the flag is set, the
                        ' old command is disposed. If the control is idle without the flag, the
                        ' old command is left alone.
                        If isRunningCommand Then
                            If isExitExcute Then
                                ''3. 硬件终止命令
                                CloseMxCommand.CloseMxCmd(eExcuteData.cadObj, AddressOf CallBackExcuteClosed, New ExcuteHistoryMgr.ExcuteData() {New ExcuteHistoryMgr.ExcuteData(cadObj, type, param, pCurCmd), eExcuteData})
                                ' The returned command has not executed yet; it starts only once
                                ' the callback fires.
                                Return pCurCmd
                            Else
                                ''3. 软件终止命令
                                eExcuteData.cadObj.StopAllCommand()
                            End If

                        Else
                            If isExitExcute Then
                                ''释放资源
                                eExcuteData.ICadCommond.Dispose()
                            End If
                            ''4. 指令自动销毁
                        End If
                    End If
                End If
            End If
            ''.3. 启动操作
            '' 添加操作
            mCmdMgr.Add(cadObj, type, param, pCurCmd)
            ExcuteExcute(pCurCmd, cadObj, param)
            Return pCurCmd
        End Function
        ''' <summary>
        ''' 执行操作
        ''' </summary>
        ''' <param name="pCurCmd"></param>
        ''' <param name="cadObj"></param>
        Private Shared Sub ExcuteExcute(ByVal pCurCmd As IExcuteCommand, ByVal cadObj As AxMxDrawXLib.AxMxDrawX, param As ExcuteParam)
            ' The active-command record is updated first, so Execute runs with this command
            ' already registered as active.
            ActivityExcuteCommand.SetData(pCurCmd, cadObj)
            pCurCmd.Execute(cadObj, param)
        End Sub

        ''' <summary>
        ''' 关闭Mx命令回调
        ''' </summary> 
        ''' <param name="pCadObj"></param>
        ''' <param name="tag"></param>
        Private Shared Sub CallBackExcuteClosed(pCadObj As AxMxDrawX, tag As Object)
            ' Unpacks the two-element array built in Excute: new record first, then the command to
            ' release.
            Dim pExcuteData = DirectCast(tag, ExcuteHistoryMgr.ExcuteData())
            Dim eExcuteData = pExcuteData(0)
            Dim endData = pExcuteData(1)
            If endData IsNot Nothing Then
                ''释放资源
                endData.ICadCommond.Dispose()
            End If
            ' A record with a blank ExcuteName is executed but left out of history.
            If String.IsNullOrWhiteSpace(eExcuteData.ExcuteName) = False Then
                ''添加历史记录
                mCmdMgr.Add(eExcuteData.cadObj, eExcuteData.type, eExcuteData.param, eExcuteData.ICadCommond)
            End If
            ''执行
            ExcuteExcute(eExcuteData.ICadCommond, eExcuteData.cadObj, eExcuteData.param)
        End Sub

        ''' <summary>
        ''' 关闭最后执行的命令
        ''' </summary>
        Public Shared Sub CloseEndExcute()
            ' Does nothing when the history is empty or the last command has already finished.
            Dim eExcuteData = mCmdMgr.GetEndExcuteData()
            If eExcuteData Is Nothing Then Return
            If eExcuteData.ICadCommond.Param.IsRunningExcute Then
                ''3. 销毁命令
                eExcuteData.ICadCommond.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' 执行上一步
        ''' </summary>
        Public Shared Sub ExcutePre()
            ' Repeats the last command through the full Excute path with its original type and
            ' ExcuteParam, so a fresh instance is created. It is skipped when there is no history,
            ' when the last entry is named "Undo", or when that entry is still running.
            Dim eExcuteData = mCmdMgr.GetEndExcuteData()
            If eExcuteData Is Nothing Then Return
            If eExcuteData.ExcuteName = "Undo" Then Return
            If eExcuteData.ICadCommond.Param.IsRunningExcute Then Return
            ''执行
            Excute(eExcuteData.cadObj, eExcuteData.type, eExcuteData.param)
        End Sub

        ''' <summary>
        ''' 获得正在执行的命令
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function GetRuningExcutes() As List(Of IExcuteCommand)
            ' Builds a new list on each call, so callers may change it without touching the
            ' manager's state.
            Dim runExcutes = mCmdMgr.GetRunExcuteDatas()
            Dim result As List(Of IExcuteCommand) = New List(Of IExcuteCommand)
            For Each itm In runExcutes
                result.Add(itm.ICadCommond)
            Next
            Return result
        End Function

        ''' <summary>
        ''' 获得正在执行的命令
        ''' </summary>
        ''' <param name="name">命令名称</param>
        ''' <returns></returns>
        Public Shared Function GetRuningExcute(ByVal name As String) As IExcuteCommand
            Dim runExcutes = mCmdMgr.GetRunExcuteDatas()
            For Each objItem In runExcutes
                ' Returns the first running command whose name matches; Nothing if none does.
                If objItem.ExcuteName = name Then
                    Return objItem.ICadCommond
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' 获得正在执行的命令: the first running command of this type (or derived from it); Nothing when none.
        ''' </summary>
        Public Shared Function GetRuningExcute(ByVal type As Type) As IExcuteCommand
            For Each objItem In mCmdMgr.GetRunExcuteDatas()
                ' IsInstanceOfType also matches derived classes and, when type is an interface,
                ' any implementer.
                If type.IsInstanceOfType(objItem.ICadCommond) Then Return objItem.ICadCommond
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' 执行CAD的命令
        ''' </summary> 
        ''' <param name="pICadCommond"></param>
        ''' <param name="inargs"></param>
        Public Shared Sub DoCommand(ByVal pICadCommond As IExcuteCommand, ParamArray inargs() As Object)
            Dim param = New CommandParam()
            ' These overloads always send command id 0.
            param.Id = 0
            param.inArgs = inargs
            DoCommand(pICadCommond, param)
        End Sub


        ''' <summary>
        ''' 执行CAD的命令
        ''' </summary> 
        ''' <param name="pICadCommond"></param> 
        ''' <param name="isStartDyn">是否支持动态跟踪</param>
        ''' <param name="inargs"></param>
        Public Shared Sub DoCommand(ByVal pICadCommond As IExcuteCommand, isStartDyn As Boolean, ParamArray inargs() As Object)
            Dim param = New CommandParam()
            param.Id = 0
            param.inArgs = inargs
            param.IsStratDyn = isStartDyn
            DoCommand(pICadCommond, param)
        End Sub
        ''' <summary>
        ''' 执行CAD的命令
        ''' </summary> 
        ''' <param name="pICadCommond"></param>
        ''' <param name="param"></param>
        Public Shared Sub DoCommand(ByVal pICadCommond As IExcuteCommand, ByVal param As CommandParam)
            ''命令正在执行中
            If ExcuteCmdManager.ActivityExcuteCommand.IsRunningMxCmd Then
                ' When a control command is already running, it is closed first; the command and
                ' its parameters travel through the callback as an Object array (command at index
                ' 0, param at index 1) and DoCommandEx runs afterwards.
                ExcuteCmdManager.ActivityExcuteCommand.CloseMxCmd(New CallBackClosed(AddressOf CallBackCmdClosed), New Object() {pICadCommond, param})
                Return
            End If
            DoCommandEx(pICadCommond, param)
        End Sub

        ''' <summary>
        ''' 关闭命令回调
        ''' </summary>
        ''' <param name="pCadObj"></param>
        ''' <param name="tag"></param>
        Private Shared Sub CallBackCmdClosed(pCadObj As AxMxDrawX, tag As Object)
            Dim pParam = CType(tag, Object())
            ' TryCast gives Nothing if the tag array holds unexpected types.
            Dim pICadCommond = TryCast(pParam(0), IExcuteCommand)
            Dim param As CommandParam = TryCast(pParam(1), CommandParam)
            DoCommandEx(pICadCommond, param)
        End Sub

        ''' <summary>
        ''' 执行cad命令
        ''' </summary>
        ''' <param name="pICadCommond"></param>
        ''' <param name="param"></param>
        Private Shared Sub DoCommandEx(pICadCommond As IExcuteCommand, param As CommandParam)
            ' The active record uses the command's own CadObj, not the control passed to the close
            ' callback.
            ActivityExcuteCommand.SetData(pICadCommond, pICadCommond.CadObj)
            pICadCommond.DoCommand(param)
        End Sub

        Public Shared Event OnStart(ByVal pICadCommond As IExcuteCommand)
        Public Shared Event OnClosed(ByVal pICadCommond As IExcuteCommand)
        Public Shared Event OnStartCommand(ByVal pICadCommond As IExcuteCommand)
        Public Shared Event OnEndCommand(ByVal pICadCommond As IExcuteCommand)

        ''' <summary>
        ''' Friend hooks called by commands to forward their lifecycle to the shared events.
        ''' </summary>
        Friend Shared Sub Start(ByVal pICadCommond As IExcuteCommand)
            RaiseEvent OnStart(pICadCommond)
        End Sub

        Friend Shared Sub Closed(ByVal pICadCommond As IExcuteCommand)
            ' A command with a blank name is not removed from the running list, but OnClosed is
            ' still raised.
            Dim name = pICadCommond.GetName()
            If String.IsNullOrWhiteSpace(name) = False Then
                mCmdMgr.RemoveRunExcute(name)
            End If
            RaiseEvent OnClosed(pICadCommond)
        End Sub

        Friend Shared Sub StartCommond(ByVal pICadCommond As IExcuteCommand)
            RaiseEvent OnStartCommand(pICadCommond)
        End Sub

        Friend Shared Sub EndCommond(ByVal pICadCommond As IExcuteCommand)
            RaiseEvent OnEndCommand(pICadCommond)
        End Sub
    End Class


End Namespace
