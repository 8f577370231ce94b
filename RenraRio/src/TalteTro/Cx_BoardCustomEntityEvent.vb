' Draws and edits a custom board entity whose outline lives on the entity as numbered vertex and
' bulge fields, plus an optional circle point and click point when the fill type field is -1.
' GetProfile rebuilds the outline from those fields, and drawing, extents, grips and snaps all
' start from its result. DrawCx_Board paints a hatch, then optional labels and a direction arrow,
' and finally the closed outline. Move and transform callbacks change the stored fields in place,
' so the next call to GetProfile and the next redraw pick up the new geometry.
Imports ACAD = MxDrawXLib
Imports RaldaZa.MxDraw
Imports RenraRio.CxProperty
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase
Imports MxDrawXLib
Imports AxMxDrawXLib
Imports RaldaZa.MxDraw.CustomEntityEx
Imports System.Runtime.InteropServices
Imports RaldaZa.MxDraw.ActiON
Namespace TalteTro
Partial Friend Class Cx_BoardCustomEntityEvent
    Inherits BaseCxCustomEntityEvent

    Sub New(ByVal mDbm As DbManager, ByVal cadobj As AxMxDrawX)
        MyBase.New(mDbm, cadobj)
    End Sub

    ''' <summary>
    ''' Explode hands the engine's draw target to the same routine used for display, so the exploded
    ''' pieces are exactly the hatch, lines, texts and outline that are drawn on screen.
    ''' </summary>
    Public Overrides Sub CxCustom_Explode(cus As MxDrawCustomEntity, e As _DMxDrawXEvents_CustomEntity_ExplodeEvent)
        Me.DrawCx_Board(CadObj, cus, e.pDraw)
    End Sub

    ''' <summary>
    ''' Returns Nothing when fewer than two vertices are stored, and every caller except the move
    ''' and transform handlers checks for that. Vertex i is read from key "polyline" &amp; i and its
    ''' bulge from FieldBulge &amp; i, for i from 1 through the count, so both key series must stay
    ''' numbered without gaps.
    ''' </summary>
    Private Function GetProfile(ByVal cusDrawEntity As MxDrawCustomEntity) As MxDrawPolyline
        Dim cusnum As Integer = cusDrawEntity.GetLong(CustomBoardEntity.FieldCusNum)
        If (cusnum < 2) Then
            Return Nothing
        End If

        Dim polyline As MxDrawPolyline = New MxDrawPolyline
        For var As Integer = 1 To cusnum
            polyline.AddVertexAt(cusDrawEntity.GetPoint("polyline" & var), cusDrawEntity.GetDouble(CustomBoardEntity.FieldBulge & var), -1, -1)
        Next

        ' Zero means unscaled. Extents, grips and snaps all read this same scaled
        ' profile.
        Dim scale As Double = cusDrawEntity.GetDouble(CustomBoardEntity.FieldWidenDistance)
        If (scale <> 0) Then
            polyline = MxMath.PolylineUtil.ScalePolyline(polyline, scale)
        End If
        Return polyline
    End Function

    Private Sub DrawCx_Board(ByVal cadControl As AxMxDrawX, ByVal cusDrawEntity As MxDrawCustomEntity, ByVal pwDraw As MxDrawWorldDraw)

        ' This repeats GetProfile's own guard, so past this point polyline is never Nothing.
        Dim cusnum As Integer = cusDrawEntity.GetLong(CustomBoardEntity.FieldCusNum)
        If (cusnum < 2) Then
            Return
        End If

        Dim polyline As MxDrawPolyline = Me.GetProfile(cusDrawEntity)
        Dim symble = CustomXSymble.Create(cadControl, cusDrawEntity)

        ' With no symbol, nothing is drawn at all, not even the outline.
        If (symble Is Nothing) Then
            Return
        End If

        '绘制盖板填充
        Dim mdHatch As MxDrawHatch = NewMxDrawHatch(polyline, symble)

        pwDraw.DrawEntity(mdHatch)
        Dim lblText As String = symble.FullName
        ' Labels, the arrow and the second text line appear only when the symbol has a non-empty
        ' name and its display flag is set. The hatch and the outline are drawn either way.
        If (lblText.Length > 0) AndAlso symble.DiplayFullName Then
            pwDraw.SetColorIndex(7)
            If (cusDrawEntity.GetLong(CustomBoardEntity.FieldFillType) = -1) Then
                Dim circlePt = cusDrawEntity.GetPoint(CustomBoardEntity.FieldCirclePt)
                Dim centerPt = cusDrawEntity.GetPoint(CustomBoardEntity.FieldClickPt)
                ' The offset passed is minus a tenth of the circle-to-click distance: points 1000
                ' apart give -100, so the barb length scales with the arrow.
                Dim lineLinePt = GeometryMath.GetExtendPoint(circlePt, centerPt, -GeometryMath.CalcDistance(circlePt, centerPt, False) * 0.1)
                ' Rotating that point by +45 and -45 around the click point yields the two
                ' arrowhead barbs, which meet at the click point.
                Dim linePt1 = GeometryMath.RotatePoint(centerPt, lineLinePt, 45)
                Dim linePt2 = GeometryMath.RotatePoint(centerPt, lineLinePt, -45)
                pwDraw.DrawLine(circlePt.x, circlePt.y, centerPt.x, centerPt.y)
                pwDraw.DrawLine(centerPt.x, centerPt.y, linePt1.x, linePt1.y)
                pwDraw.DrawLine(centerPt.x, centerPt.y, linePt2.x, linePt2.y)

                ' Both arrow captions use size argument 50, half the 100 used for the name label,
                ' and are anchored at their points with left and bottom alignment.
                pwDraw.DrawText(circlePt.x, circlePt.y, "抬头方向", 50, 0, MCAD_McHorizontalAlignment.mcHorizontalAlignmentLeft, MCAD_McVerticalAlignment.mcVerticalAlignmentBottom)
                pwDraw.DrawText(centerPt.x, centerPt.y, "方向", 50, 0, MCAD_McHorizontalAlignment.mcHorizontalAlignmentLeft, MCAD_McVerticalAlignment.mcVerticalAlignmentBottom)
            End If

            pwDraw.SetColorIndex(250)
            '使用MxMath获取中间位置
            Dim pt = PolylineUtil.GetPolylineInnerPt(polyline)
            pwDraw.DrawText(pt.x, pt.y, lblText, 100, 0, MCAD_McHorizontalAlignment.mcHorizontalAlignmentLeft, MCAD_McVerticalAlignment.mcVerticalAlignmentBottom)

            ' The ComponentType string picks the second line: raft top level for that one type and
            ' offset for every other type. Both lines are skipped when the fill type is -1.
            If symble.ComponentType = "待铺盖板" Then
                If (Not (cusDrawEntity.GetLong(CustomBoardEntity.FieldFillType) = -1)) Then
                    ' An angle of 1.5π is 270 degrees, so the second line sits 200 units from the
                    ' name anchor in that direction.
                    Dim pt1 = GeometryMath.GetExtendPoint(pt, Math.PI * 1.5, 200)
                    Dim lbltext1 = "安装位置：" & symble.GetRaftTopLevel(cusDrawEntity) & "m"
                    pwDraw.DrawText(pt1.x, pt1.y, lbltext1, 100, 0, MCAD_McHorizontalAlignment.mcHorizontalAlignmentLeft, MCAD_McVerticalAlignment.mcVerticalAlignmentBottom)
                End If
            Else
                If (Not (cusDrawEntity.GetLong(CustomBoardEntity.FieldFillType) = -1)) Then
                    Dim pt1 = GeometryMath.GetExtendPoint(pt, Math.PI * 1.5, 200)
                    Dim lbltext1 = "偏移：" & symble.GetOffset(cusDrawEntity) & "m"
                    pwDraw.DrawText(pt1.x, pt1.y, lbltext1, 100, 0, MCAD_McHorizontalAlignment.mcHorizontalAlignmentLeft, MCAD_McVerticalAlignment.mcVerticalAlignmentBottom)
                End If
            End If

        End If

        ' 最后绘制盖板外轮廓线
        polyline.IsClosedStatus = True
        ' IsClosedStatus was set just above, so the outline is drawn closed even when the stored
        ' vertices do not repeat the first point. Drawing it after the hatch keeps it on top.
        pwDraw.DrawEntity(polyline)

    End Sub

    ' 获取实体的几何包围盒通知
    Public Overrides Sub CxCustom_getGeomExtents(cus As MxDrawCustomEntity, e As _DMxDrawXEvents_CustomEntity_getGeomExtentsEvent)

        Dim polyline As MxDrawPolyline = Me.GetProfile(cus)

        ' With fewer than two vertices the extents in e are left unset.
        If (polyline Is Nothing) Then
            Return
        End If

        Dim bouns As ACAD.MxDrawPoints
        bouns = polyline.GetBoundingBox2()

        ' GetBoundingBox2 gives the minimum corner at index 0 and the maximum at index 1.
        e.dMinX = bouns(0).x
        e.dMinY = bouns(0).y
        e.dMaxX = bouns(1).x
        e.dMaxY = bouns(1).y
    End Sub

    ' 自定义实体夹点获取通知.
    Public Overrides Sub CxCustom_getGripPoints(ByVal cusEntity As MxDrawCustomEntity, ByVal e As _DMxDrawXEvents_CustomEntity_getGripPointsEvent)

        Dim polyline As MxDrawPolyline = Me.GetProfile(cusEntity)

        If (polyline Is Nothing) Then
            Return
        End If

        Dim pRetVal As New MxDrawResbuf()
        ' Grips are the profile's vertices followed by one extra grip at the bounding-box centre,
        ' so a four-vertex board shows five grips.
        For var As Integer = 0 To polyline.NumVerts - 1
            pRetVal.AddPoint(polyline.GetPointAt(var))
        Next
        Dim pointAry As MxDrawPoints = polyline.GetBoundingBox2()
        Dim pt1 As MxDrawPoint = pointAry(0)
        Dim pt2 As MxDrawPoint = pointAry(1)
        Dim centerPt As MxDrawPoint = GeometryMath.GetCenterPoint(pt1, pt2)
        pRetVal.AddPoint(centerPt)
        ' The grip list goes back through SetEventRetEx, and the COM wrapper is released right
        ' after. pOk is set only on this path.
        Me.CadObj.SetEventRetEx(pRetVal)
        Marshal.ReleaseComObject(pRetVal)
        e.pOk = 1
    End Sub

    ' 自定义实体获取捕捉点通知
    Public Overrides Sub CxCustom_getOsnapPoints(cus As MxDrawCustomEntity, e As _DMxDrawXEvents_CustomEntity_getOsnapPointsEvent)
        Dim polyline As MxDrawPolyline = Me.GetProfile(cus)

        If (polyline Is Nothing) Then
            Return
        End If

        Dim pickPoint = New MxDrawPoint
        pickPoint.x = e.dPickPointX
        pickPoint.y = e.dPickPointY

        ' Only one snap point is reported: the point on the scaled profile nearest the pick point.
        Dim pt As MxDrawPoint = polyline.GetClosestPointTo2(pickPoint, False)
        e.pSnapPointsX = pt.x
        e.pSnapPointsY = pt.y

    End Sub
    ' 自定义实体移动夹点通知
    Public Overrides Sub CxCustom_moveGripPointsAt(ByVal cusEntity As MxDrawCustomEntity, ByVal e As _DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent)
        Dim polyline As MxDrawPolyline = Me.GetProfile(cusEntity)
        ' The grip index is never read, so dragging any grip shifts every stored vertex by the
        ' same offset and translates the whole board. Bulges are left alone, which keeps arcs
        ' unchanged under a pure translation.
        For var As Integer = 0 To cusEntity.GetLong(CustomBoardEntity.FieldCusNum) - 1
            Dim pt As MxDrawPoint = cusEntity.GetPoint("polyline" & (var + 1).ToString)
            pt.x = pt.x + e.dOffsetX
            pt.y = pt.y + e.dOffsetY
            cusEntity.SetPoint("polyline" & (var + 1).ToString, pt)
        Next
        ' For fill type -1 the circle point and click point get the same offset, so the direction
        ' arrow moves with the outline.
        If (cusEntity.GetLong(CustomBoardEntity.FieldFillType) = -1) Then
            Dim circlePt = cusEntity.GetPoint(CustomBoardEntity.FieldCirclePt)
            circlePt.x += e.dOffsetX
            circlePt.y += e.dOffsetY
            cusEntity.SetPoint(CustomBoardEntity.FieldCirclePt, circlePt)
            Dim centerPt = cusEntity.GetPoint(CustomBoardEntity.FieldClickPt)
            centerPt.x += e.dOffsetX
            centerPt.y += e.dOffsetY
            cusEntity.SetPoint(CustomBoardEntity.FieldClickPt, centerPt)
        End If
    End Sub

    ' 自定义实体的变换通知
    Public Overrides Sub CxCustom_transformBy(cus As MxDrawCustomEntity, e As _DMxDrawXEvents_CustomEntity_transformByEvent)
        Dim polyline As MxDrawPolyline = Me.GetProfile(cus)

        '变换后顶点同步更新
        For var As Integer = 0 To cus.GetLong(CustomBoardEntity.FieldCusNum) - 1
            ' The matrix is applied to the stored vertex fields rather than to the polyline built
            ' above, so the next GetProfile call and its scaling work from the transformed points.
            Dim pt As MxDrawPoint = cus.GetPoint("polyline" & (var + 1).ToString)
            pt.TransformBy(e.pMatXform)
            cus.SetPoint("polyline" & (var + 1).ToString, pt)
        Next

        ' The arrow's two points are transformed with the same matrix, so the arrow keeps its
        ' place relative to the outline.
        If (cus.GetLong(CustomBoardEntity.FieldFillType) = -1) Then
            Dim circlePt = cus.GetPoint(CustomBoardEntity.FieldCirclePt)
            circlePt.TransformBy(e.pMatXform)
            cus.SetPoint(CustomBoardEntity.FieldCirclePt, circlePt)
            Dim centerPt = cus.GetPoint(CustomBoardEntity.FieldClickPt)
            centerPt.TransformBy(e.pMatXform)
            cus.SetPoint(CustomBoardEntity.FieldClickPt, centerPt)
        End If
    End Sub
End Class

End Namespace
