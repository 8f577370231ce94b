' Finds the closed regions formed by a set of drawing entities and returns them as polylines. Each
' public shared entry point creates a fresh instance and calls DrawObj, which clones every entity,
' shifts it so the group's minimum bounding point lands on mOriginPt, and draws it into
' mGridBreak. A private query then passes that grid data to CloseClassNew, asking for either the
' largest enclosing regions or all minimal regions. CreatePlByPtCol shifts each resulting polyline
' back, so results are in the entities' own coordinates; DrawObj must therefore run first, because
' it sets mMinPt.
Imports CadLib
Imports GraphicsMathLib

''' <summary>
''' 获取闭合区域
''' </summary>
Public Class CloseClass
    Inherits BaseClose


    ''' <summary>
    ''' 图形最小值
    ''' </summary>
    ''' <remarks></remarks>
    Private mMinPt As MxDrawXLib.MxDrawPoint

    ''' <summary>
    ''' 原点
    ''' </summary>
    ''' <remarks></remarks>
    Private mOriginPt As New MxDrawXLib.MxDrawPoint

    Public Sub New()
        MyBase.New()
        ' Each instance gets its own grid store, so separate calls through the shared entry points
        ' never mix their entities.
        mGridBreak = New GraphicsMathLib.GraphicsBlockDataClass
    End Sub


    ''' <summary>
    ''' 绘制实体
    ''' </summary>
    ''' <param name="objEnts">实体集合</param>
    Private Sub DrawObj(objEnts As IList)
        If objEnts Is Nothing OrElse objEnts.Count = 0 Then Exit Sub
        ' Computed once for the whole list before drawing, so every entity moves by the same
        ' offset and their relative layout is kept; on an empty or Nothing list nothing is drawn
        ' and mMinPt stays unset.
        mMinPt = GetMinPtBoundings(objEnts)
        For Each ent As MxDrawXLib.MxDrawEntity In objEnts
            If ent Is Nothing Then Continue For
            DrawEntity(ent)
        Next
    End Sub

    ''' <summary>
    ''' 绘制实体
    ''' </summary>
    ''' <param name="inEnt">输入实体</param>
    Private Sub DrawEntity(inEnt As MxDrawXLib.MxDrawEntity)
        ' Works on a copy so the caller's entity is not moved; an entity that cannot be cloned is
        ' skipped.
        Dim objEntity As MxDrawXLib.MxDrawEntity = CloneEntity(inEnt)
        If objEntity Is Nothing Then Exit Sub
        ' Moves by the vector from mMinPt to mOriginPt; with mMinPt at (100, 50) and mOriginPt at
        ' (0, 0), a vertex at (120, 70) is drawn at (20, 20).
        objEntity.Move(mMinPt, mOriginPt)
        DrawCurve(objEntity, 1)
    End Sub

    ''' <summary>
    ''' 获取单个最大区域
    ''' </summary>
    ''' <returns></returns>
    Private Function GetSingleMaxArea() As MxDrawXLib.MxDrawPolyline
        Dim tempClass As New CloseClassNew
        tempClass.SetData(mGridBreak.Tkeylist, mGridBreak.BlockInfoDic)
        Dim tKey() As Collection = Nothing
        Dim toothCol() As Collection = Nothing
        tempClass.GetMaxCloseArea(tKey, toothCol)
        If tKey Is Nothing Then Return Nothing
        ' Exactly one region is required: finding none, or two or more separate outer regions,
        ' yields Nothing.
        If tKey.Length <> 1 Then Return Nothing

        Dim mxPolyline As MxDrawXLib.MxDrawPolyline = CreatePlByPtCol(tKey(0))

        Return mxPolyline
    End Function

    ''' <summary>
    ''' 获取多个最大区域
    ''' </summary>
    ''' <returns></returns>
    Private Function GetMultiMaxArea() As List(Of MxDrawXLib.MxDrawPolyline)
        Dim result As New List(Of MxDrawXLib.MxDrawPolyline)
        Dim tempClass As New CloseClassNew
        tempClass.SetData(mGridBreak.Tkeylist, mGridBreak.BlockInfoDic)
        Dim tKey() As Collection = Nothing
        Dim toothCol() As Collection = Nothing
        tempClass.GetMaxCloseArea(tKey, toothCol)
        If tKey Is Nothing Then Return result
        ' Each region found becomes one polyline; collections that give no polyline are dropped
        ' rather than added as Nothing.
        For Each col As Collection In tKey
            Dim polyline As MxDrawXLib.MxDrawPolyline = CreatePlByPtCol(col)
            If polyline Is Nothing Then Continue For
            result.Add(polyline)
        Next
        Return result
    End Function

    ''' <summary>
    ''' 获取多个最小闭合区域
    ''' </summary>
    ''' <returns></returns>
    Private Function GetMultiMinArea() As List(Of MxDrawXLib.MxDrawPolyline)
        Dim result As New List(Of MxDrawXLib.MxDrawPolyline)
        Dim tempClass As New CloseClassNew
        tempClass.SetData(mGridBreak.Tkeylist, mGridBreak.BlockInfoDic)
        Dim tKey() As Collection = Nothing
        ' GetAllClose reports every minimal closed cell instead of only outer boundaries, so two
        ' cells sharing an edge come back as separate polylines.
        tempClass.GetAllClose(tKey)
        If tKey Is Nothing Then Return result
        For Each col As Collection In tKey
            Dim polyline As MxDrawXLib.MxDrawPolyline = CreatePlByPtCol(col)
            If polyline Is Nothing Then Continue For
            result.Add(polyline)
        Next
        Return result
    End Function


    ''' <summary>
    ''' 根据点集合生成实体
    ''' </summary>
    ''' <param name="ptCol">点集合</param>
    ''' <returns></returns>
    Private Function CreatePlByPtCol(ptCol As Collection) As MxDrawXLib.MxDrawPolyline
        Dim mxPolyline As MxDrawXLib.MxDrawPolyline = CreatePolylineByPtCol(ptCol)
        If mxPolyline Is Nothing Then Return Nothing
        ' Reverses the shift from DrawEntity, so the vertex drawn at (20, 20) in the earlier
        ' example is returned at (120, 70).
        mxPolyline.Move(mOriginPt, mMinPt)
        Return mxPolyline

    End Function
#Region "对外接口"
    ''' <summary>
    ''' 获取列表实体中的最大区域
    ''' </summary>
    ''' <param name="objEnts">实体列表</param>
    ''' <returns></returns>
    Public Shared Function GetSingleMaxArea(objEnts As IList) As MxDrawXLib.MxDrawPolyline
        Dim tBase As New CloseClass
        tBase.DrawObj(objEnts)
        Return tBase.GetSingleMaxArea()
    End Function

    ''' <summary>
    ''' 获取最大区域
    ''' </summary>
    ''' <param name="objEnts"></param>
    ''' <returns></returns>
    Public Shared Function GetSingleMaxArea(objEnts As Object) As MxDrawXLib.MxDrawPolyline
        ' Wraps a lone object in a one-element array so it goes through the IList overload; an
        ' argument typed as IList binds to that overload directly.
        Return GetSingleMaxArea(New Object() {objEnts})
    End Function

    ''' <summary>
    ''' 获取多个最大区域
    ''' </summary>
    ''' <param name="objEnts">实体列表</param>
    ''' <returns></returns>
    Public Shared Function GetMultiMaxArea(objEnts As IList) As List(Of MxDrawXLib.MxDrawPolyline)
        Dim tBase As New CloseClass
        tBase.DrawObj(objEnts)

        Return tBase.GetMultiMaxArea()
    End Function

    ''' <summary>
    ''' 获取最大区域
    ''' </summary>
    ''' <param name="objEnts"></param>
    ''' <returns></returns>
    Public Shared Function GetMultiMaxArea(objEnts As Object) As List(Of MxDrawXLib.MxDrawPolyline)
        Return GetMultiMaxArea(New Object() {objEnts})
    End Function

    ''' <summary>
    ''' 获取多个最小区域
    ''' </summary>
    ''' <param name="objEnts">实体列表</param>
    ''' <returns></returns>
    Public Shared Function GetMultiMinArea(objEnts As IList) As List(Of MxDrawXLib.MxDrawPolyline)
        Dim tBase As New CloseClass
        tBase.DrawObj(objEnts)
        Return tBase.GetMultiMinArea()
    End Function

#End Region

End Class
