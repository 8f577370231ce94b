' Keeps two registries of commands keyed by their composed name. The first is a history of every
' command started, and the second holds the commands still counted as running. Add records a start
' in both and replaces an older entry with the same name, unless that older command reports it is
' still running. RemoveRunExcute removes a name from the running registry only, so
' GetEndExcuteData can still return it from the history. Each name list must change together with
' its dictionary, because the lists keep the insertion order that a Dictionary does not promise.
Namespace Command
    Friend Class ExcuteHistoryMgr
        ''' <summary>
        ''' 前面的字符串
        ''' </summary>
        Private mCmdDic As Dictionary(Of String, ExcuteData) = New Dictionary(Of String, ExcuteData)
        Private CmdNameList As List(Of String) = New List(Of String)()


        Private mRunExcute As Dictionary(Of String, ExcuteData) = New Dictionary(Of String, ExcuteData)
        Private mRunExcuteNameList As List(Of String) = New List(Of String)()

        ''' <summary>
        ''' 记录执行器启动，返回false说明上一次的还在运行
        ''' </summary>
        ''' <param name="type">执行器</param>
        ''' <param name="param">控制属性</param>
        Public Function Add(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal type As Type, ByVal param As ExcuteParam, ByVal pICadCommond As IExcuteCommand) As Boolean
            Dim name As String = pICadCommond.GetName()
            Dim excuteData As ExcuteData = New ExcuteData
            excuteData.cadObj = cadObj
            excuteData.type = type
            excuteData.param = param
            excuteData.ExcuteName = name
            ' A known name blocks the add only while the stored command's Param reports it is
            ' running. Otherwise the old entry is dropped, so the re-added name moves to the end
            ' of the history.
            If CmdNameList.Contains(name) Then
                '是否正在运行，如果正在运行就不能添加
                If mCmdDic(name).ICadCommond.Param.IsRunningExcute Then Return False
                CmdNameList.Remove(name)
                mCmdDic.Remove(name)
                ' 也从正在运行的里面删除
                If (mRunExcute.ContainsKey(name)) Then
                    mRunExcute.Remove(name)
                    mRunExcuteNameList.Remove(name)
                End If
            End If
            '添加到记录里面
            mCmdDic.Add(name, excuteData)
            CmdNameList.Add(name)
            ' Setting ICadCommond after storing still reaches both dictionaries, because they hold
            ' this same ExcuteData reference.
            excuteData.ICadCommond = pICadCommond
            '添加到正在运行里面
            mRunExcute.Add(name, excuteData)
            mRunExcuteNameList.Add(name)

            Return True

        End Function

        ''' <summary>
        ''' 获取结尾的指令
        ''' </summary>
        Public Function GetEndExcuteData() As ExcuteData
            If CmdNameList.Count = 0 Then Return Nothing
            ' The last name is the most recently added command, because Add appends and removes
            ' any earlier copy of a repeated name first.
            Dim name As String = CmdNameList(CmdNameList.Count - 1)
            Return mCmdDic(name)
        End Function

        ''' <summary>
        ''' 从运行队列中删除
        ''' </summary>
        Public Sub RemoveRunExcute(ByVal excuteName As String)
            If (mRunExcute.ContainsKey(excuteName)) Then
                mRunExcute.Remove(excuteName)
                mRunExcuteNameList.Remove(excuteName)
            End If

        End Sub

        ''' <summary>
        ''' 获取队列中所有正在运行的指令
        ''' </summary>
        Friend Function GetRunExcuteDatas() As List(Of ExcuteData)
            Return mRunExcute.Values.ToList()
        End Function

        ''' <summary>
        ''' 是否正在运行
        ''' </summary>
        ''' <param name="name">指令的名字，由多个命令的名称拼接而成</param>
        ''' <param name="reExcuteData">如果是正在运行，返回变量</param>
        Friend Function IsRunningExcute(ByVal name As String, Optional ByRef reExcuteData As ExcuteData = Nothing) As Boolean
            ' Searches ExcuteName linearly; for entries made by Add the key and ExcuteName are the
            ' same string. When nothing matches, reExcuteData is left untouched.
            For Each objValue As ExcuteData In mRunExcute.Values
                If objValue.ExcuteName = name Then
                    reExcuteData = objValue
                    Return True
                End If

            Next

            Return False
        End Function

        Public Class ExcuteData
            Public cadObj As AxMxDrawXLib.AxMxDrawX
            Public type As Type
            Public param As ExcuteParam
            Public ICadCommond As IExcuteCommand
            Public ExcuteName As String

            Public Sub New(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal type As Type, ByVal param As ExcuteParam, ByVal pICadCommond As IExcuteCommand)
                Me.cadObj = cadObj
                Me.type = type
                Me.param = param
                ExcuteName = pICadCommond.GetName()
                ICadCommond = pICadCommond
            End Sub

            Public Sub New()
            End Sub
        End Class
    End Class
End Namespace
