' Connects a command's lifecycle to BaseBeamRebarTable and forwards drawing events to it.
' Executing calls two Param exit methods, subscribes to two deletion events and a floor-selection
' event, then starts the table. OnClosed removes the same handlers before closing the table.
' Deletions call NeedChange with True and the deleted handles; a floor change calls it with False.
Imports AxMxDrawXLib
Imports BelneVia.Command
Imports RenraRio
Imports RenraRio.CxEvent
Imports CxFmFunctionLibrary.GeologicalTable
Namespace CxFmLib
Public Class BaseBeamRebarTableClass
    Inherits ExcuteMixedBase

    Protected Overrides Function Executing(pCadObj As AxMxDrawX, ParamArray inargs() As Object) As Boolean
        Param.StartPressCategoryTypeExitExcute()
        Param.StartPressMainPageExitExcute()
        ' Both deletion sources use the overloaded DeleteEntityEnd, and the delegate type picks
        ' which overload is bound.
        AddHandler m_DbM.MxDraw.XSymbleDelete, New MxDrawEx.XSymbleDeleteEventHandler(AddressOf DeleteEntityEnd)
        AddHandler m_DbM.DeleteEntityEnd, New DbManager.DeleteEntityEndEventHandler(AddressOf DeleteEntityEnd)
        AddHandler m_DbM.SelectFloorNodeChange, New DbManager.SelectFloorNodeChangeEventHandler(AddressOf FloorChange)
        BaseBeamRebarTable.Start(Me)
        Return True
    End Function

    Public Overrides Function GetName() As String
        Return "梁配筋顶表"
    End Function
    Protected Overrides Sub OnClosed()
        ' A new delegate still removes the earlier one, because .NET delegate equality compares
        ' target and method.
        RemoveHandler m_DbM.MxDraw.XSymbleDelete, New MxDrawEx.XSymbleDeleteEventHandler(AddressOf DeleteEntityEnd)
        RemoveHandler m_DbM.DeleteEntityEnd, New DbManager.DeleteEntityEndEventHandler(AddressOf DeleteEntityEnd)
        RemoveHandler m_DbM.SelectFloorNodeChange, New DbManager.SelectFloorNodeChangeEventHandler(AddressOf FloorChange)
        BaseBeamRebarTable.Close()
    End Sub
    Private Sub FloorChange(obj As Object, e As CxEventArgs)
        ' An empty list is passed instead of Nothing, since no handles apply to a floor change.
        BaseBeamRebarTable.NeedChange(False, New List(Of String))
    End Sub
    Public Sub DeleteEntityEnd(obj As Object, e As XSymbleDeleteEventArgs)
        BaseBeamRebarTable.NeedChange(True, e.ListHandle)
    End Sub
    Public Sub DeleteEntityEnd(obj As Object, e As DeleteEntityEndEventArgs)
        BaseBeamRebarTable.NeedChange(True, e.ListHandles)
    End Sub
End Class
End Namespace
