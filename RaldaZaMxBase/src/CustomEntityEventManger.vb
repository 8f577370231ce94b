''' <summary>
''' Routes the drawing control's custom-entity events to handler objects keyed by entity Guid. The
''' constructor subscribes seven control events. Each dispatcher looks up the entity's Guid in the
''' dictionary and, when an entry exists, passes the entity and event args to the matching
''' overridable method of a BaseCxCustomEntityEvent subclass. Handlers must be registered through
''' AddCustomEvent before the control raises events for that Guid; until then those events get only
''' the default result flags. BaseCxCustomEntityEvent supplies empty defaults plus helpers that
''' rebuild an entity's outline from its numbered stored points.
''' </summary>
Public Class CustomEntityEventManger
    ''' <summary>
    ''' Holds one handler object per custom-entity Guid, matched by exact string key, so an entity
    ''' whose Guid has no entry is passed over.
    ''' </summary>
    Private mDicCustomEvent As New Dictionary(Of String, BaseCxCustomEntityEvent)
    Protected WithEvents mCadObj As AxMxDrawXLib.AxMxDrawX
    Protected CadObj As MxCadDraw
    Public Sub New(ByVal mDb As MxCadDraw)
        mCadObj = mDb.MxDraw
        CadObj = mDb
        AddHandler mCadObj.CustomEntity_Explode, AddressOf CxMLine_Explode
        AddHandler mCadObj.CustomEntity_getGripPoints, AddressOf CxMLine_getGripPoints
        AddHandler mCadObj.CustomEntity_getOsnapPoints, AddressOf CxMLine_getOsnapPoints
        AddHandler mCadObj.CustomEntity_getGeomExtents, AddressOf CxMLine_getGeomExtents
        AddHandler mCadObj.CustomEntity_moveGripPointsAt, AddressOf CxMLine_moveGripPointsAt
        AddHandler mCadObj.CustomEntity_transformBy, AddressOf CxMLine_transformBy
        AddHandler mCadObj.CustomEntity_intersectWith, AddressOf CxMLine_intersectWithEvent
    End Sub
    ''' <summary>
    ''' Registering a Guid that is already present replaces the earlier handler rather than
    ''' throwing, so the last registration wins.
    ''' </summary>
    Public Sub AddCustomEvent(ByVal guid As String, ByVal baseEvent As BaseCxCustomEntityEvent)
        If mDicCustomEvent.ContainsKey(guid) Then
            mDicCustomEvent(guid) = baseEvent
        Else
            mDicCustomEvent.Add(guid, baseEvent)
        End If

    End Sub

    ''' <summary>
    ''' Public, unlike the other dispatchers, and it sets no result flag, so e keeps whatever values
    ''' the handler object writes.
    ''' </summary>
    Public Sub CxMLine_intersectWithEvent(sender As Object, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_intersectWithEvent)
        Dim curEntity As MxDrawXLib.MxDrawCustomEntity = e.pCustomEntity
        If mDicCustomEvent.ContainsKey(curEntity.Guid) Then
            mDicCustomEvent(curEntity.Guid).CxCustom_IntersectWithEvent(curEntity, e)
        End If
    End Sub

    'Explode
    Private Sub CxMLine_Explode(ByVal sender As Object, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_ExplodeEvent)
        Dim curEntity As MxDrawXLib.MxDrawCustomEntity = e.pCustomEntity
        If mDicCustomEvent.ContainsKey(curEntity.Guid) Then
            mDicCustomEvent(curEntity.Guid).CxCustom_Explode(curEntity, e)
        End If
        ' Reported as handled whether or not a handler was registered for this Guid.
        e.pRet = 1
    End Sub

    Private Sub CxMLine_getGripPoints(ByVal sender As Object, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getGripPointsEvent)
        Dim cusDrawEntity As MxDrawXLib.MxDrawCustomEntity = e.pCustomEntity
        Dim OtherData As New MxDrawXLib.MxDrawResbuf
        If mDicCustomEvent.ContainsKey(cusDrawEntity.Guid) Then
            mDicCustomEvent(cusDrawEntity.Guid).CxCustom_getGripPoints(cusDrawEntity, e)
        End If
        ' Success is set even when no handler ran.
        e.pOk = 1
    End Sub
    Private Sub CxMLine_moveGripPointsAt(ByVal sender As Object, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent)
        Dim cusDrawEntity As MxDrawXLib.MxDrawCustomEntity = e.pCustomEntity
        If mDicCustomEvent.ContainsKey(cusDrawEntity.Guid) Then
            mDicCustomEvent(cusDrawEntity.Guid).CxCustom_moveGripPointsAt(cusDrawEntity, e)
        End If
        e.pRet = 1
    End Sub

    Private Sub CxMLine_getOsnapPoints(ByVal sender As Object, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getOsnapPointsEvent)
        Dim cusDrawEntity As MxDrawXLib.MxDrawCustomEntity = e.pCustomEntity
        ' No success flag is set here, so the result depends entirely on what the handler object
        ' writes into e.
        If mDicCustomEvent.ContainsKey(cusDrawEntity.Guid) Then
            mDicCustomEvent(cusDrawEntity.Guid).CxCustom_getOsnapPoints(cusDrawEntity, e)
        Else
            Select Case e.lOsnapMode
                Case 1
                Case 8
                Case 10
                Case 11
                Case 9
            End Select
        End If

    End Sub

    Private Sub CxMLine_transformBy(ByVal sender As Object, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_transformByEvent)
        Dim cusDrawEntity As MxDrawXLib.MxDrawCustomEntity = e.pCustomEntity
        If mDicCustomEvent.ContainsKey(cusDrawEntity.Guid) Then
            mDicCustomEvent(cusDrawEntity.Guid).CxCustom_transformBy(cusDrawEntity, e)
        End If
        e.pOk = 1
    End Sub

    Private Sub CxMLine_getGeomExtents(ByVal sender As Object, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getGeomExtentsEvent)
        Dim cusDrawEntity As MxDrawXLib.MxDrawCustomEntity = e.pCustomEntity
        If mDicCustomEvent.ContainsKey(cusDrawEntity.Guid) Then
            mDicCustomEvent(cusDrawEntity.Guid).CxCustom_getGeomExtents(cusDrawEntity, e)
        End If
        ' Each bound is read inside a Try whose Catch discards any exception, so a failing read
        ' cannot stop pOk from being set below.
        Try
            Dim v As Double = e.dMaxX
            v = e.dMaxY
            v = e.dMinX
            v = e.dMinY
        Catch ex As Exception

        End Try

        e.pOk = 1
    End Sub

End Class
''' <summary>
''' Base for per-entity-type handlers. Each event method is an empty overridable default, so a
''' subclass overrides only the events its entity needs.
''' </summary>
Public MustInherit Class BaseCxCustomEntityEvent
    Protected CadObj As AxMxDrawXLib.AxMxDrawX
    Protected mDbm As MxCadDraw
    Public Sub New(ByVal mDb As MxCadDraw, ByVal cadobj As AxMxDrawXLib.AxMxDrawX)
        CadObj = cadobj
        mDbm = mDb
    End Sub

    Overridable Sub CxCustom_IntersectWithEvent(ByVal cus As MxDrawXLib.MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_intersectWithEvent)

    End Sub
    Overridable Sub CxCustom_Explode(ByVal cus As MxDrawXLib.MxDrawCustomEntity, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_ExplodeEvent)

    End Sub
    Overridable Sub CxCustom_getGeomExtents(ByVal cus As MxDrawXLib.MxDrawCustomEntity, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getGeomExtentsEvent)

    End Sub
    Overridable Sub CxCustom_getGripPoints(ByVal cus As MxDrawXLib.MxDrawCustomEntity, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getGripPointsEvent)

    End Sub
    Overridable Sub CxCustom_getOsnapPoints(ByVal cus As MxDrawXLib.MxDrawCustomEntity, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getOsnapPointsEvent)

    End Sub
    Overridable Sub CxCustom_moveGripPointsAt(ByVal cus As MxDrawXLib.MxDrawCustomEntity, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent)

    End Sub
    Overridable Sub CxCustom_transformBy(ByVal cus As MxDrawXLib.MxDrawCustomEntity, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_transformByEvent)

    End Sub
    ''' <summary>
    ''' Rebuilds the outline from properties stored on the entity. "PointCount" gives N, vertices
    ''' come from "Point1".."PointN" and bulges from "Bulge1".."BulgeN", so indices are 1-based. For
    ''' example, a PointCount of 3 reads Point1 to Point3 with Bulge1 to Bulge3 and returns a
    ''' three-vertex polyline. A count of 0 or 1 returns Nothing, so callers must check for it.
    ''' </summary>
    Protected Function GetProfile(cusDrawEntity As MxDrawXLib.MxDrawCustomEntity) As MxDrawXLib.MxDrawPolyline
        Dim outLineCount As Integer = cusDrawEntity.GetLong("PointCount")
        If outLineCount < 2 Then Return Nothing
        Dim outPoly As New MxDrawXLib.MxDrawPolyline
        For i = 1 To outLineCount
            outPoly.AddVertexAt(cusDrawEntity.GetPoint("Point" & i), cusDrawEntity.GetDouble("Bulge" & i), -1, -1)
        Next
        Return outPoly
    End Function
    ''' <summary>
    ''' Uses the same 1-based "Point" &amp; index key as GetProfile, so index 1 is the first outline
    ''' vertex.
    ''' </summary>
    Protected Function GetPoint(cusDrawEntity As MxDrawXLib.MxDrawCustomEntity, index As Integer) As MxDrawXLib.MxDrawPoint
        Return cusDrawEntity.GetPoint("Point" & index)
    End Function
End Class
