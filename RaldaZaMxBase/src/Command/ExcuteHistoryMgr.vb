Namespace Command
    ''' <summary>Every started command by name, in start order, and those still marked running.</summary>
    Friend Class ExcuteHistoryMgr
        Private mCmdDic As New Dictionary(Of String, ExcuteData)
        Private CmdNameList As New List(Of String)
        Private mRunExcute As New Dictionary(Of String, ExcuteData)

        ''' <summary>Records a started command; False (nothing recorded) while one of that name still runs.</summary>
        Public Function Add(ByVal cadObj As MxCadDraw, ByVal type As Type, ByVal param As ExcuteParam, ByVal pICadCommond As IExcuteCommand) As Boolean
            Dim name As String = pICadCommond.GetName()
            If CmdNameList.Contains(name) Then
                If mCmdDic(name).ICadCommond.Param.IsRunningExcute Then Return False
                ' The name moves to the end, so GetEndExcuteData returns the latest start.
                CmdNameList.Remove(name)
                mCmdDic.Remove(name)
                mRunExcute.Remove(name)
            End If
            Dim data As New ExcuteData(cadObj, type, param, pICadCommond)
            mCmdDic.Add(name, data)
            CmdNameList.Add(name)
            mRunExcute.Add(name, data)
            Return True
        End Function

        ''' <summary>The command recorded last; Nothing when none was.</summary>
        Public Function GetEndExcuteData() As ExcuteData
            If CmdNameList.Count = 0 Then Return Nothing
            Return mCmdDic(CmdNameList(CmdNameList.Count - 1))
        End Function

        ''' <summary>True when a command of that name is recorded as running; its record comes back in reExcuteData.</summary>
        Public Function IsRunningExcute(ByVal name As String, Optional ByRef reExcuteData As ExcuteData = Nothing) As Boolean
            Dim data As ExcuteData = Nothing
            If mRunExcute.TryGetValue(name, data) Then
                reExcuteData = data
                Return True
            End If
            Return False
        End Function

        Public Class ExcuteData
            Public cadObj As MxCadDraw
            Public type As Type
            Public param As ExcuteParam
            Public ICadCommond As IExcuteCommand
            Public ExcuteName As String

            Public Sub New(ByVal cadObj As MxCadDraw, ByVal type As Type, ByVal param As ExcuteParam, ByVal pICadCommond As IExcuteCommand)
                Me.cadObj = cadObj
                Me.type = type
                Me.param = param
                ExcuteName = pICadCommond.GetName()
                ICadCommond = pICadCommond
            End Sub
        End Class
    End Class
End Namespace
