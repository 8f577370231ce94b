' Collects the entities affected by an undo or redo. Each call resets the list, listens to the
' control's custom events while sending a command string, then removes the listener and returns
' whatever entries were gathered.
Imports AxMxDrawXLib
Imports MxDrawXLib

Namespace Undo
Public Class UndoDataClass
    Dim mCadObj As AxMxDrawX

    ''' <summary>
    ''' Replaced with a new list on each call, so lists returned earlier are not changed.
    ''' </summary>
    Dim mArrUndoData As List(Of UndoData)

    Sub New(db As DbManager)
        mArrUndoData = New List(Of UndoData)

        mCadObj = db.ActivityCadObj
    End Sub

    Private Sub CustomEvent(sender As Object, e As _DMxDrawXEvents_CustomEventEvent)
        If e.sEventName = dbclassxxxx(241) Then
            Dim param As MxDrawResbuf = m_DbM.ActivityCadObj.CustomEventParam
            Dim data As New UndoData
            ' Resbuf slots: 0 holds the object id, 1 the erase flag and 2 the edit flag; any
            ' nonzero value means true.
            data.Id = param.AtObjectId(0)
            data.IsErase = param.AtLong(1) <> 0
            data.IsEdit = param.AtLong(2) <> 0

            data.Entity = TryCast(mCadObj.ObjectIdToObject(data.Id), MxDrawEntity)
            ' Ids that don't resolve to an entity are skipped.
            If data.Entity Is Nothing Then Return

            mArrUndoData.Add(data)
        End If
    End Sub

    Function Redo() As List(Of UndoData)
        mArrUndoData = New List(Of UndoData)
        AddHandler m_DbM.ActivityCadObj.CustomEvent, AddressOf CustomEvent
        m_DbM.ActivityCadObj.SendStringToExecute(dbclassxxxx(172))
        ' Only events raised before this removal are collected.
        RemoveHandler m_DbM.ActivityCadObj.CustomEvent, AddressOf CustomEvent

        Return mArrUndoData
    End Function


    Function Undo() As List(Of UndoData)
        mArrUndoData = New List(Of UndoData)
        AddHandler m_DbM.ActivityCadObj.CustomEvent, AddressOf CustomEvent
        m_DbM.ActivityCadObj.SendStringToExecute(dbclassxxxx(1))
        RemoveHandler m_DbM.ActivityCadObj.CustomEvent, AddressOf CustomEvent

        Return mArrUndoData
    End Function
End Class
End Namespace
