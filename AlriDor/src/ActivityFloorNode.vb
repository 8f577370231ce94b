' Keeps the project's active floor number in step with a cached floor level, and raises a
' floor-change event only when the active floor actually moves. The integer overload finds the
' matching floor level and then passes it to the object overload.
Imports RenraRio.DB
Imports RenraRio.CxEvent
Imports CxFmCommon.UtilMessage
Public Class ActivityFloorNode

    Public Property FloorLevel As RenraRio.FloorLevel
    Public ReadOnly Property IsInterFloor() As Boolean
        Get
            Return FloorLevel.IsInterFloor
        End Get
    End Property
    Public Function GetCurrentFloor() As Integer

        ' Zero means no floor is set. The first read replaces it with the bottom floor's number
        ' and writes that number back.
        If m_DbM.ProjectDb.ActivityFloor = 0 Then
            m_DbM.ProjectDb.ActivityFloor = m_DbM.FloorManager.BottomFloor.Num
        End If

        Return m_DbM.ProjectDb.ActivityFloor
    End Function

    Public Sub SetActivityFloor(ByVal floor As Integer, Optional ByVal IsRaiseEvent As Boolean = True)
        If m_DbM.ProjectDb.ActivityFloor = floor Then Return
        Dim pFloorLevel = m_DbM.FloorManager.GetFloorLevel(floor, 0)
        If pFloorLevel Is Nothing Then Return
        SetActivityFloor(pFloorLevel, IsRaiseEvent)
    End Sub

    Public Sub SetActivityFloor(ByVal FloorLevel As RenraRio.FloorLevel, Optional ByVal IsRaiseEvent As Boolean = True)
        ' The floor is already active, so only a missing cache is filled and no event is raised.
        If m_DbM.ProjectDb.ActivityFloor = FloorLevel.FloorId Then
            If Me.FloorLevel Is Nothing Then
                Me.FloorLevel = FloorLevel
            End If
            Return
        End If
        m_DbM.ProjectDb.ActivityFloor = FloorLevel.FloorId
        Me.FloorLevel = FloorLevel
        If IsRaiseEvent Then m_DbM.RaiseSelectFloorNodeChange(Me, New SelectFloorNodeChangeArgs(Me.FloorLevel.FloorId))
    End Sub


End Class
