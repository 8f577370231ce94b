' Handles the CAD control's custom-entity events for an axis entity stored as two end points (PT1,
' PT2), a curvature value ANGLE1 and a NAME. Explode builds a polyline from these values and draws
' optional end circles with labels. The grip handlers expose grips at both ends and the middle,
' and moving a grip rewrites PT1 and PT2 by grip index. The remaining handlers derive bounds,
' transformed points and intersections from the same stored values.
Imports System
Imports System.Runtime.InteropServices
Imports RenraRio.CxEntity
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxGraphic
Imports MxDrawXLib
Imports AxMxDrawXLib
Imports RenraRio.TalteTro.CxAxisTool

Namespace TalteTro
Class Cx_AxisCustomEntityEvent
    Inherits BaseCxCustomEntityEvent

    ''' <summary>
    ''' 构造函数
    ''' </summary>
    ''' <param name="mDbm">对象库</param>
    ''' <param name="cadobj">CAD窗体</param>
    Public Sub New(ByVal mDbm As DbManager, cadobj As AxMxDrawXLib.AxMxDrawX)
        MyBase.New(mDbm, cadobj)
    End Sub

    ''' <summary>
    ''' 响应事件
    ''' </summary>
    ''' <param name="cus"></param>
    ''' <param name="e"></param>
    Public Overrides Sub CxCustom_Explode(ByVal cus As MxDrawCustomEntity, e As _DMxDrawXEvents_CustomEntity_ExplodeEvent)
        Dim pt1 As MxDrawPoint = cus.GetPoint(BaseCxAxis.PT1)
        Dim pt2 As MxDrawPoint = cus.GetPoint(BaseCxAxis.PT2)
        Dim ang As Double = cus.GetDouble(BaseCxAxis.ANGLE1)
        Dim poly As MxDrawPolyline = New MxDrawPolylineClass()
        poly.AddVertexAt(pt1, ang)
        poly.AddVertexAt(pt2)
        ' An axis shorter than 10 draws nothing at all: no circles, no label and no line.
        If poly.GetLength2() < 10 Then
            Return
        End If
        '起点和终点是否显示圆圈
        Dim showit As XDbInstance.EndShow = CType(XComponentParam.GetXSymbleProAsInt(CadObj, XComponentParam.GetBlockName(cus), BaseCxAxis.COL_ENDCIRCLESHOW), XDbInstance.EndShow)
        Dim ptS As MxDrawPoint = New MxDrawPointClass()
        Dim ptE As MxDrawPoint = New MxDrawPointClass()
        ' ptS and ptE are passed in freshly created and are then used as the circle centres.
        GetCircleCenterPt(poly, ptS, ptE)
        Dim name As String = cus.GetString(BaseCxAxis.NAME)
        Dim pDraw As MxDrawWorldDraw = e.pDraw
        Select Case showit
            Case XDbInstance.EndShow.All
                DrawCircle(ptS, name, pDraw)
                DrawCircle(ptE, name, pDraw)
                Exit Select
            Case XDbInstance.EndShow.End
                DrawCircle(ptE, name, pDraw)
                Exit Select
            Case XDbInstance.EndShow.Start
                DrawCircle(ptS, name, pDraw)
                Exit Select
        End Select
        ' Widths of 20 are applied only when the name equals SIZE_NANME_TYPE3, and only to the
        ' polyline, because the circles are already drawn by this point.
        If name = BaseCxAxis.SIZE_NANME_TYPE3 Then
            poly.SetWidthsAt(0, 20, 20)
            poly.SetWidthsAt(1, 20, 20)
        End If
        pDraw.DrawEntity(poly)
    End Sub
    ''' <summary>
    ''' 绘制圆圈
    ''' </summary>
    ''' <param name="pt"></param>
    ''' <param name="name"></param>
    ''' <param name="pDraw"></param>
    Private Sub DrawCircle(ByVal pt As MxDrawPoint, ByVal name As String, ByVal pDraw As MxDrawWorldDraw)
        ' The label is drawn at the circle centre with height 400, rotation 0 and centred
        ' alignment; a null or empty name leaves the circle bare.
        pDraw.DrawCircle(pt.x, pt.y, AxisCircleRadius)
        If Not String.IsNullOrEmpty(name) Then
            pDraw.DrawText(pt.x, pt.y, name, 400, 0, MCAD_McHorizontalAlignment.mcHorizontalAlignmentCenter, MCAD_McVerticalAlignment.mcVerticalAlignmentMiddle)
        End If
    End Sub

    ''' <summary>
    ''' Grip order matters: moveGripPointsAt treats index 0 as PT1, index 1 as PT2 and any other
    ''' index as the middle grip.
    ''' </summary>
    Public Overrides Sub CxCustom_getGripPoints(ByVal cus As MxDrawCustomEntity, e As _DMxDrawXEvents_CustomEntity_getGripPointsEvent)
        Dim ang As Double = cus.GetDouble(BaseCxAxis.ANGLE1)
        Dim nGripPoints As MxDrawResbuf = New MxDrawResbufClass()
        If ang = 0 Then
            Dim pt1 As MxDrawPoint = cus.GetPoint(BaseCxAxis.PT1)
            Dim pt2 As MxDrawPoint = cus.GetPoint(BaseCxAxis.PT2)
            Dim cenPt As MxDrawPoint = GeometryMath.GetCenterPoint(pt1, pt2)
            nGripPoints.AddPoint(pt1)
            nGripPoints.AddPoint(pt2)
            nGripPoints.AddPoint(cenPt)
        Else
            Dim pt1 As MxDrawPoint = cus.GetPoint(BaseCxAxis.PT1)
            Dim pt2 As MxDrawPoint = cus.GetPoint(BaseCxAxis.PT2)
            Dim cenPt As MxDrawPoint = GeometryMath.GetCenterPoint(pt1, pt2)
            Dim line As MxDrawLine = New MxDrawLineClass()
            line.StartPoint = pt1
            line.EndPoint = pt2
            ' Rotating the chord 90 degrees about its midpoint gives the perpendicular bisector.
            ' Its first intersection with the arc, extending only the line, becomes the middle
            ' grip on the curve.
            line.Rotate(cenPt, GeometryMath.AngleToRadian(90))
            Dim arc As MxDrawArc = GraphicConstruct.ConstructArc(PubModule.m_DbM.CptCadObj, pt1, pt2, ang)
            Dim pts As MxDrawPoints = line.IntersectWith(arc, MCAD_McExtendOption.mcExtendThisEntity)
            nGripPoints.AddPoint(pt1)
            nGripPoints.AddPoint(pt2)
            nGripPoints.AddPoint(pts.Item(0))
        End If
        ' The grip list is handed back through SetEventRetEx before the local COM reference is
        ' released, and pOk = 1 reports the event as handled.
        CadObj.SetEventRetEx(nGripPoints)
        Marshal.ReleaseComObject(nGripPoints)
        e.pOk = 1
    End Sub


    Public Overrides Sub CxCustom_moveGripPointsAt(ByVal cus As MxDrawCustomEntity, e As _DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent)
        Dim pt1 As MxDrawPoint = cus.GetPoint(BaseCxAxis.PT1)
        Dim pt2 As MxDrawPoint = cus.GetPoint(BaseCxAxis.PT2)
        Dim vec3 As MxDrawVector3d = New MxDrawVector3dClass()
        vec3.x = e.dOffsetX
        vec3.y = e.dOffsetY
        Select Case e.lGridIndex
            Case 0
                pt1.Add(vec3)
                ' For example, with PT2 at (0,0) and PT1 dragged to (30,0), the distance is 30,
                ' which is below 50, so PT1 is recomputed by GetExtendPoint from PT2 toward PT1
                ' with 50.
                If pt1.DistanceTo(pt2) < 50 Then
                    pt1 = GeometryMath.GetExtendPoint(pt2, pt1, 50)
                End If
                Exit Select
            Case 1
                pt2.Add(vec3)
                If pt1.DistanceTo(pt2) < 50 Then
                    pt2 = GeometryMath.GetExtendPoint(pt1, pt2, 50)
                End If
                Exit Select
            ' The middle grip moves both ends by the same offset, which translates the whole axis
            ' and leaves ANGLE1 untouched.
            Case Else
                pt1.Add(vec3)
                pt2.Add(vec3)
                Exit Select
        End Select
        cus.SetPoint(BaseCxAxis.PT1, pt1)
        cus.SetPoint(BaseCxAxis.PT2, pt2)
    End Sub

    Public Overrides Sub CxCustom_getGeomExtents(ByVal cus As MxDrawCustomEntity, e As _DMxDrawXEvents_CustomEntity_getGeomExtentsEvent)
        Dim pt1 As MxDrawPoint = cus.GetPoint(BaseCxAxis.PT1)
        Dim pt2 As MxDrawPoint = cus.GetPoint(BaseCxAxis.PT2)
        Dim ang As Double = cus.GetDouble(BaseCxAxis.ANGLE1)
        Dim poly As MxDrawPolyline = New MxDrawPolylineClass()
        poly.AddVertexAt(pt1, ang)
        poly.AddVertexAt(pt2, ang)
        ' Extents come from the polyline alone, so end circles and labels are not included; item 0
        ' supplies the minimum corner and item 1 the maximum.
        Dim pts As MxDrawPoints = poly.GetBoundingBox2()
        e.dMinX = pts.Item(0).x
        e.dMinY = pts.Item(0).y
        e.dMaxX = pts.Item(1).x
        e.dMaxY = pts.Item(1).y
    End Sub
    ''' <summary>
    ''' 事件
    ''' </summary>
    ''' <param name="cus"></param>
    ''' <param name="e"></param>
    Public Overrides Sub CxCustom_transformBy(ByVal cus As MxDrawCustomEntity, e As _DMxDrawXEvents_CustomEntity_transformByEvent)
        ' The two end points are transformed, and ANGLE1 changes sign only when the transform mirrors.
        Dim pt1 As MxDrawPoint = cus.GetPoint(BaseCxAxis.PT1)
        pt1.TransformBy(e.pMatXform)
        cus.SetPoint(BaseCxAxis.PT1, pt1)
        Dim pt2 As MxDrawPoint = cus.GetPoint(BaseCxAxis.PT2)
        pt2.TransformBy(e.pMatXform)
        cus.SetPoint(BaseCxAxis.PT2, pt2)
        Dim ang As Double = cus.GetDouble(BaseCxAxis.ANGLE1)
        If ang <> 0 Then
            Dim o As MxDrawPoint = New MxDrawPointClass()
            Dim ex As MxDrawPoint = New MxDrawPointClass()
            Dim ey As MxDrawPoint = New MxDrawPointClass()
            o.x = 0 : o.y = 0
            ex.x = 1 : ex.y = 0
            ey.x = 0 : ey.y = 1
            o.TransformBy(e.pMatXform)
            ex.TransformBy(e.pMatXform)
            ey.TransformBy(e.pMatXform)
            ' Subtracting the transformed origin removes translation, leaving the z of the cross
            ' product of the mapped unit axes. For a mirror about the Y axis, ex becomes (-1,0)
            ' and ey stays (0,1), so cross = -1·1 - 0·0 = -1. ANGLE1 is then negated so the curve
            ' keeps its visual side.
            Dim cross As Double = (ex.x - o.x) * (ey.y - o.y) - (ex.y - o.y) * (ey.x - o.x)
            If cross < 0 Then
                cus.SetDouble(BaseCxAxis.ANGLE1, -ang)
            End If
        End If
    End Sub

    ''' <summary>
    ''' 事件
    ''' </summary>
    ''' <param name="cus"></param>
    ''' <param name="e"></param>
    Public Overrides Sub CxCustom_IntersectWithEvent(ByVal cus As MxDrawCustomEntity, e As _DMxDrawXEvents_CustomEntity_intersectWithEvent)
        Dim pEntity As MxDrawEntity = Nothing
        ' Another custom entity is replaced by its location curve, and a plain curve is used as it
        ' is. Any other entity leaves pEntity Nothing, so the handler returns without setting pOk.
        If TypeOf e.pOhterEntity Is MxDrawCustomEntity Then
            pEntity = TryCast(XComponentParam.GetCurveComponentLocation(CType(e.pOhterEntity, MxDrawCustomEntity)), MxDrawEntity)
        ElseIf TypeOf e.pOhterEntity Is MxDrawCurve Then
            pEntity = e.pOhterEntity
        End If

        If pEntity Is Nothing Then
            Return
        End If

        ' This entity's own intersection geometry is its location curve, not the polyline built in
        ' Explode. With mcExtendNone, neither curve is extended.
        Dim poly As MxDrawPolyline = XComponentParam.GetCurveComponentLocation(e.pCustomEntity)
        Dim pts As MxDrawPoints = poly.IntersectWith(pEntity, MCAD_McExtendOption.mcExtendNone)
        Dim nResbuf As MxDrawResbuf = New MxDrawResbufClass()
        For i As Integer = 0 To pts.Count - 1
            nResbuf.AddPoint(pts.Item(i))
        Next
        e.pOk = 1
        CadObj.SetEventRetEx(nResbuf)
        Marshal.ReleaseComObject(nResbuf)
    End Sub

End Class
End Namespace
