' Runs the control's undo or redo command and gathers the objects it reports through "undoObject"
' custom events. Undo and Redo attach CustomEvent only around their SendStringToExecute call, so
' only events raised while the handler is attached reach the returned list.
Imports AxMxDrawXLib

Public Class UndoDataClass
    Private mCadObj As MxCadDraw
    ''' <summary>
    ''' Shared by Undo and Redo; each call starts a new list, so returned lists hold only that
    ''' call's items.
    ''' </summary>
    Private mArrUndoData As List(Of UndoItem) = New List(Of UndoItem)
    Sub New(ByVal db As MxCadDraw)
        mCadObj = db
    End Sub
    Private Sub CustomEvent(ByVal sender As Object, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEventEvent)
        If e.sEventName = "undoObject" Then
            Dim resbuf As MxDrawXLib.MxDrawResbuf = mCadObj.MxDraw.CustomEventParam
            Dim item = New UndoItem
            ' Slot 0 holds the object id, and slots 1 and 2 hold the erase and edit flags. A
            ' nonzero long becomes True, so 0 gives False and 1 gives True.
            item.Id = resbuf.AtObjectId(0)
            item.IsErase = resbuf.AtLong(1)
            item.IsEdit = resbuf.AtLong(2)
            item.Entity = TryCast(mCadObj.MxDraw.ObjectIdToObject(item.Id), MxDrawXLib.MxDrawEntity)
            ' Ids that no longer map to an entity are skipped, so the list can be shorter than the
            ' number of events.
            If item.Entity Is Nothing Then
                Return
            End If
            mArrUndoData.Add(item)
        End If
    End Sub

    ''' <summary>
    ''' 恢复
    ''' </summary>
    Public Function Redo() As List(Of UndoItem)
        mArrUndoData = New List(Of UndoItem)
        AddHandler mCadObj.MxDraw.CustomEvent, AddressOf CustomEvent
        mCadObj.MxDraw.SendStringToExecute("redo")
        RemoveHandler mCadObj.MxDraw.CustomEvent, AddressOf CustomEvent
        Return mArrUndoData
    End Function

    ''' <summary>
    ''' 撤消
    ''' </summary>
    Public Function Undo() As List(Of UndoItem)
        mArrUndoData = New List(Of UndoItem)
        AddHandler mCadObj.MxDraw.CustomEvent, AddressOf CustomEvent
        mCadObj.MxDraw.SendStringToExecute("u")
        RemoveHandler mCadObj.MxDraw.CustomEvent, AddressOf CustomEvent
        Return mArrUndoData
    End Function

End Class
