Imports MxDrawXLib
Imports AxMxDrawXLib

Namespace TalteTro
    ''' <summary>
    ''' Joins a CAD control's custom-entity events to the handler of each entity type (by the entity's
    ''' Guid, the type name it was made with), so the control draws, grips and extends the program's
    ''' entities. One dispatcher per control: CreateDrawing on a control already joined does nothing.
    ''' </summary>
    Public NotInheritable Class CxCustomEntityEvent
        Private Shared ReadOnly mJoined As New List(Of AxMxDrawX)
        Private ReadOnly mHandlers As New Dictionary(Of String, BaseCxCustomEntityEvent)

        Private Sub New(ByVal dbm As DbManager, ByVal cadObj As AxMxDrawX)
            mHandlers(mcsMxCadObjType_CXML_MXDrawAxis) = New Cx_AxisCustomEntityEvent(dbm, cadObj)
            mHandlers(mcsMxCadObjType_CXML_MXDrawBeam) = New Cx_BeamComponentCustomEntityEvent(dbm, cadObj)
            mHandlers(GlobalStrBase.g_Beam_Span_Name) = New Cx_CustomCurveEvent(dbm, cadObj)
            mHandlers(XGlobalStrBase.g_CadLinkBeamRebarName) = New Cx_BeamRebarCustomEntityEvent(dbm, cadObj)
            mHandlers(mcsMxCadObjType_CXML_MXDrawDoourWindowHole) = New Cx_DoorWindowHoleCustomEntityEvent(dbm, cadObj)
            mHandlers(mcsMxCadObjType_CXML_MXDrawADSlab) = New Cx_BoardCustomEntityEvent(dbm, cadObj)
            mHandlers(mcsMxCadObjType_CXML_MXDrawADSlabrebar) = New Cx_BoardRebarCustomEntityEvent(dbm, cadObj)
            Dim columnRebar = New Cx_ColumnRebarCustomEntityEvent(dbm, cadObj)
            mHandlers(mcsMxCadObjType_CXML_MXDrawSDTZ) = columnRebar
            mHandlers(GuidDefine.TSymble) = columnRebar
            mHandlers(mcsMxCadObjType_CXML_MXDrawDot) = New Cx_PointComponentCustomEntityEvent(dbm, cadObj)
            mHandlers(mcsMxCadObjType_CXML_MXDrawCoreWall) = New Cx_CurveComponentCustomEntityEvent(dbm, cadObj)
            AddHandler cadObj.CustomEntity_Explode, AddressOf OnExplode
            AddHandler cadObj.CustomEntity_getGripPoints, AddressOf OnGetGripPoints
            AddHandler cadObj.CustomEntity_getOsnapPoints, AddressOf OnGetOsnapPoints
            AddHandler cadObj.CustomEntity_getGeomExtents, AddressOf OnGetGeomExtents
            AddHandler cadObj.CustomEntity_moveGripPointsAt, AddressOf OnMoveGripPointsAt
            AddHandler cadObj.CustomEntity_transformBy, AddressOf OnTransformBy
            AddHandler cadObj.CustomEntity_intersectWith, AddressOf OnIntersectWith
        End Sub

        ''' <summary>
        ''' Joins the control's custom-entity events to the program's handlers (once per control).
        ''' </summary>
        Public Shared Sub CreateDrawing(ByVal dbm As DbManager, ByVal cadObj As AxMxDrawX)
            If cadObj Is Nothing OrElse mJoined.Contains(cadObj) Then Return
            mJoined.Add(cadObj)
            Dim dispatcher As New CxCustomEntityEvent(dbm, cadObj)
        End Sub

        Private Function GetHandler(ByVal cus As MxDrawCustomEntity) As BaseCxCustomEntityEvent
            Dim h As BaseCxCustomEntityEvent = Nothing
            If cus IsNot Nothing AndAlso cus.Guid IsNot Nothing Then mHandlers.TryGetValue(cus.Guid, h)
            Return h
        End Function

        Private Sub OnExplode(ByVal sender As Object, ByVal e As _DMxDrawXEvents_CustomEntity_ExplodeEvent)
            Dim cus = TryCast(e.pCustomEntity, MxDrawCustomEntity)
            Dim h = GetHandler(cus)
            If h IsNot Nothing Then h.CxCustom_Explode(cus, e)
            e.pRet = 1
        End Sub

        Private Sub OnGetGripPoints(ByVal sender As Object, ByVal e As _DMxDrawXEvents_CustomEntity_getGripPointsEvent)
            Dim cus = TryCast(e.pCustomEntity, MxDrawCustomEntity)
            Dim h = GetHandler(cus)
            If h IsNot Nothing Then h.CxCustom_getGripPoints(cus, e)
            e.pOk = 1
        End Sub

        Private Sub OnGetOsnapPoints(ByVal sender As Object, ByVal e As _DMxDrawXEvents_CustomEntity_getOsnapPointsEvent)
            Dim cus = TryCast(e.pCustomEntity, MxDrawCustomEntity)
            Dim h = GetHandler(cus)
            If h IsNot Nothing Then h.CxCustom_getOsnapPoints(cus, e)
        End Sub

        Private Sub OnGetGeomExtents(ByVal sender As Object, ByVal e As _DMxDrawXEvents_CustomEntity_getGeomExtentsEvent)
            Dim cus = TryCast(e.pCustomEntity, MxDrawCustomEntity)
            Dim h = GetHandler(cus)
            If h IsNot Nothing Then h.CxCustom_getGeomExtents(cus, e)
            e.pOk = 1
        End Sub

        Private Sub OnMoveGripPointsAt(ByVal sender As Object, ByVal e As _DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent)
            Dim cus = TryCast(e.pCustomEntity, MxDrawCustomEntity)
            Dim h = GetHandler(cus)
            If h IsNot Nothing Then h.CxCustom_moveGripPointsAt(cus, e)
            e.pRet = 1
        End Sub

        Private Sub OnTransformBy(ByVal sender As Object, ByVal e As _DMxDrawXEvents_CustomEntity_transformByEvent)
            Dim cus = TryCast(e.pCustomEntity, MxDrawCustomEntity)
            Dim h = GetHandler(cus)
            If h IsNot Nothing Then h.CxCustom_transformBy(cus, e)
            e.pOk = 1
        End Sub

        Private Sub OnIntersectWith(ByVal sender As Object, ByVal e As _DMxDrawXEvents_CustomEntity_intersectWithEvent)
            Dim cus = TryCast(e.pCustomEntity, MxDrawCustomEntity)
            Dim h = GetHandler(cus)
            If h IsNot Nothing Then h.CxCustom_IntersectWithEvent(cus, e)
        End Sub
    End Class
End Namespace
