' Static helpers that wrap each request in its matching CxEvent argument object and raise it on
' m_DbM, with m_DbM itself as the sender. The three look-up attribute methods differ only in which
' factory builds the arguments, and the two SetActivity methods differ only in the
' ERequestCadObjNameMode they send. The floor category methods are the only ones that read a
' result back, from the argument object once the raise call returns.
Imports RenraRio.CxEvent

Public Class DbUpdateUtil

    Public Shared Sub StartLookUpAttr(elms() As XElementBase)
        m_DbM.RaiseRequestUpdateLookUpAttr(m_DbM, RequestUpdateLookUpAttrEventArgs.CreateUpdate(elms))
    End Sub

    Public Shared Sub CloseLookUpAttr()
        m_DbM.RaiseRequestUpdateLookUpAttr(m_DbM, RequestUpdateLookUpAttrEventArgs.CreateClose())
    End Sub

    Public Shared Sub RefreshLookUpAttr()
        m_DbM.RaiseRequestUpdateLookUpAttr(m_DbM, RequestUpdateLookUpAttrEventArgs.CreateRefresh())
    End Sub

    Public Shared Sub SetActivityDrawingManager()
        m_DbM.RaiseRequstChangeMxCadObj(m_DbM, New RequestChangeMxCadObjArgs(ERequestCadObjNameMode.DrawingManager))
    End Sub
    Public Shared Sub SetActivityModeManager()
        m_DbM.RaiseRequstChangeMxCadObj(m_DbM, New RequestChangeMxCadObjArgs(ERequestCadObjNameMode.ModeManager))
    End Sub


    Public Shared Function UpdateFloorCategory(floor As Integer, type As String,
                                      Optional ByVal IsRefreshUi As Boolean = True) As Boolean
        Dim arg As New RequestFloorCategoryChangedArgs(floor, type, IsRefreshUi)
        m_DbM.RaiseRequestFloorCategoryChanging(m_DbM, arg)
        ' Returns False unless a handler set IsSuc during the raise, since a Boolean property
        ' starts False.
        Return arg.IsSuc
    End Function

    ''' <summary>
    ''' Resolves the floor and type from the layer string, each falling back to the project's active
    ''' value. A floor of 0 from LayerManager becomes ProjectDb.ActivityFloor, and a Nothing type
    ''' becomes ProjectDb.ActivityType, before the call goes to the overload above.
    ''' </summary>
    Public Shared Function UpdateFloorCategory(layerStr As String, Optional ByVal IsRefreshUi As Boolean = True) As Boolean
        Dim floor As Integer = LayerManager.GetFloorByLayer(layerStr)
        If (floor = 0) Then
            floor = m_DbM.ProjectDb.ActivityFloor
        End If
        Dim type = LayerManager.GetTypeByLayer(layerStr)
        If (type Is Nothing) Then
            type = m_DbM.ProjectDb.ActivityType
        End If
        Return UpdateFloorCategory(floor, type, IsRefreshUi)
    End Function


    Public Shared Sub UpdateDrawingCatalogue(dwgName As String, id As Long)
        m_DbM.RaiseRequestUpdateDrawingCatalogue(m_DbM, New RequestUpdateDrawingCatalogueEventArgs(dwgName, id))
    End Sub

    Public Shared Sub UpdateDrawingManager(dwgName As String)
        m_DbM.RaiseRequestUpdateDrawingNode(m_DbM, New RequestUpdateDrawingManagerEventArgs(dwgName))
    End Sub

End Class
