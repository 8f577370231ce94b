' Extends IExcute with a command's lifecycle: parameter setup, command handling, dynamic drawing,
' its CAD control and parent command, and disposal.
Imports AxMxDrawXLib

Namespace Command
''' <summary>
''' 命令执行接口
''' </summary>
''' <remarks></remarks>
Public Interface IExcuteCommand
    Inherits IExcute

    ReadOnly Property ParentExcuteCommand As IExcuteCommand
    Sub InitParam(ByVal CadObj As AxMxDrawX, ByVal param As ExcuteParam)
    Sub DoCommand(ByVal param As CommandParam)
    ''' <summary>
    ''' ParamArray lets callers pass any number of objects after the id.
    ''' </summary>
    Sub CommandRun(ByVal id As Short, ByVal ParamArray inObjs As Object())
    Sub DynWorldDraw(ByVal e As _DMxDrawXEvents_DynWorldDrawEvent)
    ReadOnly Property CadObj As AxMxDrawX
    ReadOnly Property Param As ExcuteCommandInfo
    Sub Dispose()
End Interface
End Namespace
