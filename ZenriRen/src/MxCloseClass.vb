''' <summary>
''' 获取闭合区域类
''' </summary>
Public Class MxCloseClass
    ''' <summary>
    ''' 获取多个最大闭合区域
    ''' </summary>
    ''' <param name="listEnts">实体集合</param>
    ''' <returns>面集合</returns>
    Public Shared Function GetMultiMaxArea(listEnts As IList) As List(Of MxDrawXLib.MxDrawPolyline)
        ' The entities are not shifted before drawing, so regions come back in their original
        ' coordinates.
        Dim result As New List(Of MxDrawXLib.MxDrawPolyline)
        Dim xMin As Double
        Dim yMin As Double
        Dim xMax As Double
        Dim yMax As Double
        ' Checked before GetZoomWindow, which would return inverted sentinel bounds for an empty
        ' list.
        If listEnts Is Nothing OrElse listEnts.Count = 0 Then Return result
        GetZoomWindow(listEnts, xMin, yMin, xMax, yMax)

        Dim bre As New GraphicsMathLib.MXGirderBreakClass()
        ' The window is set from the combined bounds before anything is drawn into the break
        ' object.
        bre.MxCadObj.SetZoomWindow(xMin, yMin, xMax, yMax)
        For Each ent As MxDrawXLib.MxDrawEntity In listEnts
            Dim grayObj As CadLib.GraphicsBlock = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(ent)
            bre.DrawObj(grayObj, 0)
        Next
        Dim multiCloses() As Collection = Nothing
        Dim leCloseObj As New GraphicsMathLib.MXCloseClass(bre.MxCadObj)
        ' CalParam runs on the drawn data before the region search that depends on it.
        leCloseObj.CalParam()
        leCloseObj.GetMaxCloseArea(multiCloses, Nothing)
        If multiCloses IsNot Nothing Then
            For Each tCol As Collection In multiCloses
                Dim polyline As MxDrawXLib.MxDrawPolyline = GetPolyLineFromPsArray(tCol)
                ' Every collection is added, because GetPolyLineFromPsArray never returns Nothing;
                ' an empty collection gives a polyline with no vertices.
                result.Add(polyline)
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' 从点数组生成多段线
    ''' </summary>
    ''' <param name="ps">点数组</param>
    ''' <returns>多段线</returns>
    Friend Shared Function GetPolyLineFromPsArray(ps As Collection) As MxDrawXLib.MxDrawPolyline
        ' Each entry must be a UserPointNew or the cast throws; vertices are straight and the
        ' closed flag is left as created.
        Dim mxPolyline As New MxDrawXLib.MxDrawPolyline()
        If ps IsNot Nothing AndAlso ps.Count > 0 Then
            For Each pt As Object In ps
                Dim userPoint As GraphicsMathLib.UserPointNew = CType(pt, GraphicsMathLib.UserPointNew)
                Dim ptNew As New MxDrawXLib.MxDrawPoint()
                ptNew.x = userPoint.pt.X
                ptNew.y = userPoint.pt.Y
                mxPolyline.AddVertexAt(ptNew, 0, -1, -1)
            Next
        End If
        Return mxPolyline
    End Function

    ''' <summary>
    ''' 获取图形显示的边界
    ''' </summary>
    ''' <param name="listEnts">实体集合</param>
    ''' <param name="xMin">x最小值</param>
    ''' <param name="yMin">y最小值</param>
    ''' <param name="Xmax">x最大值</param>
    ''' <param name="Ymax">y最大值</param>
    Friend Shared Sub GetZoomWindow(listEnts As IList, ByRef xMin As Double, ByRef yMin As Double, ByRef Xmax As Double, ByRef Ymax As Double)
        ' Extreme starting values let the first entity's box replace all four; with an empty list
        ' they come back unchanged, so min exceeds max.
        Dim tMaxY As Double = Double.MinValue
        Dim tMaxX As Double = Double.MinValue
        Dim tMinX As Double = Double.MaxValue
        Dim tMinY As Double = Double.MaxValue
        For Each ent As MxDrawXLib.MxDrawEntity In listEnts
            Dim pPtmin As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
            Dim pPtMax As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
            ent.GetBoundingBox(pPtmin, pPtMax)
            ' Boxes (0,0)-(10,5) and (-3,2)-(4,8) combine to the window (-3,0)-(10,8).
            If pPtMax.x > tMaxX Then tMaxX = pPtMax.x
            If pPtMax.y > tMaxY Then tMaxY = pPtMax.y
            If pPtmin.x < tMinX Then tMinX = pPtmin.x
            If pPtmin.y < tMinY Then tMinY = pPtmin.y
        Next
        xMin = tMinX
        yMin = tMinY
        Xmax = tMaxX
        Ymax = tMaxY
    End Sub
End Class
