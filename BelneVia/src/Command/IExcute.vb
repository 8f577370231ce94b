' Runs a command against a CAD control and returns an IExcuteCommand; GetName returns a string
' name.
Imports AxMxDrawXLib

Namespace Command
''' <summary>
''' 执行命令
''' </summary>
''' <remarks></remarks>
Public Interface IExcute
    Function Execute(ByVal cadObj As AxMxDrawX, ByVal param As ExcuteParam) As IExcuteCommand
    Function GetName() As String
End Interface
End Namespace
