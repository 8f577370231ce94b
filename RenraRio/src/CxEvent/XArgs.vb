' Event argument classes, all derived from CxEventArgs, that carry the payload of requests raised
' through m_DbM, as DbUpdateUtil does. Classes with no members carry no data, so a handler tells
' them apart by type alone. The look-up attribute request can only be built through its factory
' methods, and the floor category request also carries a result back to the code that raised it.
Imports RenraRio.Structs
Imports RenraRio.XDbSymble
Imports NetExtension

Namespace CxEvent

Public Class DrawCurveOrientationChangedArgs : Inherits CxEventArgs
    Public Property DrawCurveOrientation As Integer
    Public Sub New(value As Integer)
        Me.DrawCurveOrientation = value
    End Sub
End Class

Public Class SelectDwgNodeChangedArgs : Inherits CxEventArgs

End Class

Public Class RebarTableValueChangedArgs : Inherits CxEventArgs

End Class

Public Class RebarEditFormValueChangedArgs : Inherits CxEventArgs

End Class

Public Class AddXSymbleEndArgs : Inherits CxEventArgs
    Public Property Sy As XSymble
    Public Property RefreshParam As RefreshParam

    Public Sub New(pSy As XSymble, pParam As RefreshParam)
        Sy = pSy
        RefreshParam = pParam
    End Sub
End Class

Public Class RequestUpdateLookUpAttrEventArgs : Inherits CxEventArgs
    Public Property UpdateMode As ERequestLookUpAttrMode
    Public Property XElems As XElementBase()

    ''' <summary>
    ''' Private, so instances come only from the three factory methods below, each fixing one
    ''' ERequestLookUpAttrMode.
    ''' </summary>
    Private Sub New(pUpdateMode As ERequestLookUpAttrMode)
        UpdateMode = pUpdateMode
    End Sub

    Public Shared Function CreateClose() As RequestUpdateLookUpAttrEventArgs
        Return New RequestUpdateLookUpAttrEventArgs(ERequestLookUpAttrMode.Close)
    End Function

    Public Shared Function CreateRefresh() As RequestUpdateLookUpAttrEventArgs
        Return New RequestUpdateLookUpAttrEventArgs(ERequestLookUpAttrMode.Refresh)
    End Function

    ''' <summary>
    ''' Only the Update mode sets XElems. Instances from CreateClose and CreateRefresh leave it
    ''' Nothing. The array reference is stored as passed.
    ''' </summary>
    Public Shared Function CreateUpdate(elm() As XElementBase) As RequestUpdateLookUpAttrEventArgs
        Dim barg = New RequestUpdateLookUpAttrEventArgs(ERequestLookUpAttrMode.Update)
        barg.XElems = elm
        Return barg
    End Function
End Class

Public Class RequestChangeMxCadObjArgs : Inherits CxEventArgs
    Public Property CadObjName As ERequestCadObjNameMode

    Public Sub New(pName As ERequestCadObjNameMode)
        CadObjName = pName
    End Sub
End Class

Public Class RequestFloorCategoryChangedArgs : Inherits CxEventArgs
    Public Property FloorNum As Integer
    Public Property Type As String
    Public Property IsRefreshUi As Boolean
    ''' <summary>
    ''' Not set by the constructor, so it starts False. A handler sets it to report the outcome, and
    ''' DbUpdateUtil.UpdateFloorCategory returns it after raising the event.
    ''' </summary>
    Public Property IsSuc As Boolean

    ''' <summary>
    ''' Friend, so only code in this assembly, such as DbUpdateUtil, can create the request.
    ''' </summary>
    Friend Sub New(floor As Integer, type As String, IsRefreshUi As Boolean)
        Me.FloorNum = floor
        Me.Type = type
        Me.IsRefreshUi = IsRefreshUi
    End Sub
End Class

Public Class RequestUpdateDrawingManagerEventArgs : Inherits CxEventArgs
    Public Property NodeDwgName As String

    Public Sub New(dwgName As String)
        Me.NodeDwgName = dwgName
    End Sub
End Class

Public Class RequestUpdateDrawingCatalogueEventArgs : Inherits CxEventArgs
    Public Property NodeDwgName As String
    Public Property Id As Long

    Friend Sub New(dwgName As String, id As Long)
        Me.NodeDwgName = dwgName
        Me.Id = id

    End Sub
End Class

Public Class UpdateDrawingOverlayFrmEventArgs : Inherits CxEventArgs

End Class

Public Class RequestUpdateBaseGraphyVisibleEventArgs : Inherits CxEventArgs

End Class

End Namespace
