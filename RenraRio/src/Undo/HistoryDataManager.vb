' Applies one undo or redo step. UndoDataClass over the shared m_DbM yields the affected records,
' and the name of the active CAD control picks the UndoBase handler that receives them. InitData
' has to run before Undo or Redo, because it is what hands the records to the handler.
Namespace Undo
Public Class HistoryDataManager

    Public Shared Sub Redo()

        Dim historyData = New UndoDataClass(m_DbM)

        Dim listData As List(Of UndoData)
        listData = historyData.Redo()

        If listData.Count = 0 Then Return
        Dim undoHandler As UndoBase = Nothing
        ' The active CAD object must be a Windows Forms Control. Its Name, not its type, selects
        ' the handler, and any other name leaves the step unapplied.
        Dim title As String = DirectCast(m_DbM.ActivityCadObj, System.Windows.Forms.Control).Name

        If title = "MxDrawModelingShow" Then
            undoHandler = New ModelingManagerUndo
        ElseIf title = "MxDrawAutoCAD" Then
            undoHandler = New DrawingManagerUndo
        End If
        If undoHandler Is Nothing Then Return
        undoHandler.InitData(m_DbM, listData)
        undoHandler.Redo()
    End Sub
    Public Shared Sub Undo()
        Dim historyData = New UndoDataClass(m_DbM)

        Dim listData As List(Of UndoData)
        listData = historyData.Undo()

        If listData.Count = 0 Then Return
        Dim undoHandler As UndoBase = Nothing
        Dim title As String = DirectCast(m_DbM.ActivityCadObj, System.Windows.Forms.Control).Name

        If title = "MxDrawModelingShow" Then
            undoHandler = New ModelingManagerUndo
        ElseIf title = "MxDrawAutoCAD" Then
            undoHandler = New DrawingManagerUndo
        End If
        If undoHandler Is Nothing Then Return
        undoHandler.InitData(m_DbM, listData)
        undoHandler.Undo()
    End Sub
End Class
End Namespace
