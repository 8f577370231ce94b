Imports AxMxDrawXLib
Imports BelneVia.Command

Public Class CommandTests
    Public Shared Log As New List(Of String)

    ''' <summary>
    ''' Runs one CAD command round from Executing; a second start while it runs only repeats that round.
    ''' </summary>
    Private Class PickCmd
        Inherits ExcuteMixedBase
        Protected Overrides Sub InitSetParam(ByVal pParam As ExcuteCommandInfo)
            pParam.StartPressSameExcuteOnlyRunningCommand()
        End Sub
        Protected Overrides Function Executing(ByVal cadObj As AxMxDrawX, ByVal ParamArray inargs() As Object) As Boolean
            Log.Add("exec:" & If(inargs Is Nothing, "-", String.Join(",", inargs)))
            ExcuteCmdManager.DoCommand(Me, "arg")
            Return True
        End Function
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            Log.Add("run:" & id & ":" & String.Join(",", inObjs) & ":" & CadObj.IsRuningCommand())
        End Sub
        Public Overrides Function GetName() As String
            Return "Pick"
        End Function
    End Class

    ''' <summary>
    ''' Closes when another command starts.
    ''' </summary>
    Private Class DrawCmd
        Inherits ExcuteMixedBase
        Protected Overrides Sub InitSetParam(ByVal pParam As ExcuteCommandInfo)
            pParam.StartPressExcuteExitExcute()
        End Sub
        Protected Overrides Function Executing(ByVal cadObj As AxMxDrawX, ByVal ParamArray inargs() As Object) As Boolean
            Log.Add("exec draw")
            Return True
        End Function
        Protected Overrides Sub OnClosed()
            Log.Add("closed draw")
        End Sub
        Public Overrides Function GetName() As String
            Return "Draw"
        End Function
    End Class

    ''' <summary>
    ''' One CAD command, with a sub-command started from it.
    ''' </summary>
    Private Class LineCmd
        Inherits ExcuteSingleCmdBase
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            Log.Add("line:" & String.Join(",", inObjs))
            Dim subCmd As New PointSubCmd(Me)
            Log.Add("sub parent:" & (subCmd.ParentExcuteCommand Is Me))
        End Sub
        Public Overrides Function GetName() As String
            Return "Line"
        End Function
    End Class

    Private Class PointSubCmd
        Inherits ExcuteSingleSubCmdBase
        Public Sub New(ByVal parentExcute As IExcuteCommand)
            MyBase.New(parentExcute)
        End Sub
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
        End Sub
    End Class

    Private Class NamelessCmd
        Inherits ExcuteMixedBase
        Protected Overrides Function Executing(ByVal cadObj As AxMxDrawX, ByVal ParamArray inargs() As Object) As Boolean
            Log.Add("exec nameless")
            Return True
        End Function
    End Class

    Public Sub New()
        Log.Clear()
        ExcuteCmdManager.InitDta()
    End Sub

    <Fact>
    Public Sub CommandStartsAndRunsItsCadRound()
        Using cad As New AxMxDrawX
            Dim cmd = ExcuteCmdManager.Excute(cad, GetType(PickCmd), 5, 6)
            Assert.Equal(New String() {"exec:5,6", "run:0:arg:True"}, Log.ToArray())
            Assert.Same(cmd, ExcuteCmdManager.GetRuningExcute("Pick"))
            Assert.True(cmd.Param.IsRunningExcute)
        End Using
    End Sub

    <Fact>
    Public Sub SameCommandAgainReturnsTheRunningOne()
        Using cad As New AxMxDrawX
            Dim first = ExcuteCmdManager.Excute(cad, GetType(PickCmd), 1)
            Log.Clear()
            Dim second = ExcuteCmdManager.Excute(cad, GetType(PickCmd), 2)
            Assert.Same(first, second)
            ' Not executed again: only its CAD round is repeated.
            Assert.Equal(New String() {"run:0:arg:True"}, Log.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub NextCommandClosesThePreviousOne()
        Using cad As New AxMxDrawX
            Dim draw = ExcuteCmdManager.Excute(cad, GetType(DrawCmd))
            Dim pick = ExcuteCmdManager.Excute(cad, GetType(PickCmd))
            Assert.Equal(New String() {"exec draw", "closed draw", "exec:-", "run:0:arg:True"}, Log.ToArray())
            Assert.False(draw.Param.IsRunningExcute)
            Assert.Null(ExcuteCmdManager.GetRuningExcute("Draw"))
            Assert.Equal(New IExcuteCommand() {pick}, ExcuteCmdManager.GetRuningExcutes().ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub SingleCommandEndsAfterItsRunAndTakesSubCommands()
        Using cad As New AxMxDrawX
            Dim cmd = ExcuteCmdManager.Excute(cad, GetType(LineCmd), "a")
            Assert.Equal(New String() {"line:a", "sub parent:True"}, Log.ToArray())
            Assert.False(cmd.Param.IsRunningExcute)
            Assert.Null(ExcuteCmdManager.GetRuningExcute("Line"))
            ' A sub-command needs a running parent.
            Dim ex = Assert.Throws(Of System.Reflection.TargetInvocationException)(Function() Activator.CreateInstance(GetType(PointSubCmd), cmd))
            Assert.Equal("父命令未执行,不能设置为子命令", ex.InnerException.Message)
        End Using
    End Sub

    <Fact>
    Public Sub BlankNameIsRefused()
        Using cad As New AxMxDrawX
            Assert.Throws(Of Exception)(Function() ExcuteCmdManager.Excute(cad, GetType(NamelessCmd)))
            Assert.Empty(Log)
        End Using
    End Sub
End Class
