' Two handlers answer the MxDraw control's custom-entity callbacks: explode/draw, extents, grip
' points, object snap, grip drag and transform. The first handles components stored as a numbered
' vertex and bulge list plus two endpoint keys. The second handles components placed by a
' transformation matrix stored on the entity. Neither class keeps fields of its own; all state
' lives in the entity's named data, which the draw and query callbacks read and the move and
' transform callbacks write. Grip indexes in the move callbacks depend on the order in which the
' matching getGripPoints call adds points.
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath

Namespace TalteTro
    ' <summary>
    ' 曲线类构件（梁，檐沟，底板）
    ' </summary>
    ' <remarks></remarks>
    Class Cx_CurveComponentCustomEntityEvent
        Inherits BaseCxCustomEntityEvent
        ' <summary>
        ' 初始化事件
        ' </summary>
        ' <param name="mDbm"></param>
        ' <param name="cadobj"></param>
        ' <remarks></remarks>
        Sub New(ByVal mDbm As DbManager, ByVal cadobj As AxMxDrawXLib.AxMxDrawX)
            MyBase.New(mDbm, cadobj)
        End Sub
        ' <summary>
        ' 自定义图元分解事件
        ' </summary>
        ' <param name="cusEntity"></param>
        ' <param name="e"></param>
        ' <remarks></remarks>
        Public Overrides Sub CxCustom_Explode(ByVal cusEntity As MxDrawXLib.MxDrawCustomEntity, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_ExplodeEvent)
            ' If no symbol can be built for the entity, nothing is drawn for it.
            Dim symble = CustomXSymble.Create(Me.CadObj, cusEntity)
            If symble Is Nothing Then Exit Sub

            Dim line As MxDrawXLib.MxDrawPolyline = New MxDrawXLib.MxDrawPolylineClass
            ' Vertices are stored under keys with a 1-based index suffix, with the count under the
            ' length key. A count of 0 leaves the polyline empty, and the length check below then
            ' stops the draw.
            Dim length = cusEntity.GetLong(DataResName.ENTITY_CURVE_VER_LENGTH)
            For i As Integer = 1 To length
                line.AddVertexAt(cusEntity.GetPoint(DataResName.ENTITY_CURVE_VER_POINT & i), cusEntity.GetDouble(DataResName.ENTITY_CURVE_VER_BULGE & i))
            Next
            ' Centrelines shorter than 1 unit draw nothing, which covers empty and degenerate
            ' vertex lists.
            If line.GetLength2() < 1 Then Exit Sub
            ' The outline is built from the centreline and half the symbol width (a width of 200
            ' passes 100). A Nothing result skips drawing.
            Dim profile = Me.GetProfileByCustomEntity(line, symble.Width / 2)

            If profile Is Nothing Then Exit Sub
            Dim hatch = NewMxDrawHatch(profile, symble)
            Dim drwa As MxDrawXLib.MxDrawWorldDraw = e.pDraw
            drwa.DrawEntity(CType(hatch, MxDrawXLib.MxDrawEntity))

            ' Label rule: beams always use the display name, and baseplates use the full name only
            ' when the full-name flag is set. Every other component type, and an empty name, gets
            ' no label.
            Dim text = ""
            If symble.ComponentType = DataResName.CURVE_BEAM_COMPONENT Then
                text = symble.GetDisplayName
            ElseIf symble.ComponentType = DataResName.CURVE_BASEPLATE_COMPONENT Then
                If symble.DiplayFullName Then
                    text = symble.FullName
                End If
            End If

            If text.Length > 0 Then
                DrawCurveName(drwa, line, symble.Width, text)
            End If
        End Sub
        ' <summary>
        ' 自定义图元获取边界范围
        ' </summary>
        ' <param name="cus"></param>
        ' <param name="e"></param>
        ' <remarks></remarks>
        Public Overrides Sub CxCustom_getGeomExtents(ByVal cus As MxDrawXLib.MxDrawCustomEntity, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getGeomExtentsEvent)
            ' Extents come from the outline's bounding box, where Item(0) is the minimum corner
            ' and Item(1) the maximum.
            Dim poly As MxDrawXLib.MxDrawPolyline = Me.GetProfileByCustomEntity(Me.CadObj, cus)
            If poly Is Nothing Then Exit Sub

            Dim env = poly.GetBoundingBox2
            e.dMinX = env.Item(0).x
            e.dMinY = env.Item(0).y
            e.dMaxX = env.Item(1).x
            e.dMaxY = env.Item(1).y
        End Sub
        ' <summary>
        ' 自定义图元获取夹点事件
        ' </summary>
        ' <param name="cusEntity"></param>
        ' <param name="e"></param>
        ' <remarks></remarks>
        Public Overrides Sub CxCustom_getGripPoints(ByVal cusEntity As MxDrawXLib.MxDrawCustomEntity, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getGripPointsEvent)
            ' Grip order matters because moveGripPointsAt reads it by index. Index 0 is the stored
            ' next point, 1 is the back point, and 2 onward are the outline vertices.
            Dim poly As MxDrawXLib.MxDrawPolyline = Me.GetProfileByCustomEntity(Me.CadObj, cusEntity)
            If poly Is Nothing Then Exit Sub

            Dim dataSets As MxDrawXLib.MxDrawResbuf = New MxDrawXLib.MxDrawResbufClass
            dataSets.AddPoint(cusEntity.GetPoint(DataResName.ENTITY_CURVE_NEXT_POINT))
            dataSets.AddPoint(cusEntity.GetPoint(DataResName.ENTITY_CURVE_BACK_POINT))
            For n As Integer = 0 To poly.NumVerts - 1
                dataSets.AddPoint(poly.GetPointAt(n))
            Next
            ' The points go back to the control through SetEventRetEx before the COM reference to
            ' the buffer is released.
            Me.CadObj.SetEventRetEx(dataSets)
            Marshal.ReleaseComObject(dataSets)
        End Sub
        ' <summary>
        ' 自定义图元点捕捉点
        ' </summary>
        ' <param name="cus"></param>
        ' <param name="e"></param>
        ' <remarks></remarks>
        Public Overrides Sub CxCustom_getOsnapPoints(ByVal cus As MxDrawXLib.MxDrawCustomEntity, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getOsnapPointsEvent)
            ' Only snap mode 2 is answered. It checks each vertex of the location polyline against
            ' the pick point within a tolerance of 5. The first match is returned; otherwise pOk
            ' is set to 0.
            Select Case e.lOsnapMode
                Case 2
                    Dim poly As MxDrawXLib.MxDrawPolyline = XComponentParam.GetCurveComponentLocation(cus)
                    Dim pickPoint As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
                    pickPoint.x = e.dPickPointX
                    pickPoint.y = e.dPickPointY
                    For n As Integer = 0 To poly.NumVerts - 1
                        Dim pt = poly.GetPointAt(n)
                        If pt.IsEqualTo(pickPoint, 5) Then
                            e.pSnapPointsX = pt.x
                            e.pSnapPointsY = pt.y
                            e.pOk = 1
                            Exit Sub
                        End If
                    Next
                Case Else
            End Select
            e.pOk = 0
        End Sub
        ' <summary>
        ' 自定义图元符号运行事件
        ' </summary>
        ' <param name="cus"></param>
        ' <param name="e"></param>
        ' <remarks></remarks>
        Public Overrides Sub CxCustom_moveGripPointsAt(ByVal cus As MxDrawXLib.MxDrawCustomEntity, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent)
            ' Each endpoint is read and moved by the drag offset according to the grip index,
            ' using the order set in getGripPoints.
            Dim startPt = cus.GetPoint(DataResName.ENTITY_CURVE_NEXT_POINT)
            Dim endPt = cus.GetPoint(DataResName.ENTITY_CURVE_BACK_POINT)
            Dim ver3d As MxDrawXLib.MxDrawVector3d = New MxDrawXLib.MxDrawVector3dClass
            ver3d.x = e.dOffsetX
            ver3d.y = e.dOffsetY
            Select Case e.lGridIndex
                ' Dragging the start grip: if it ends up within 50 units of the end, it is
                ' recomputed with GetExtendPoint from the end point using distance 50.
                Case 0
                    startPt.Add(ver3d)
                    If startPt.DistanceTo(endPt) < 50 Then
                        startPt = GeometryMath.GetExtendPoint(endPt, startPt, 50)
                    End If
                ' The same rule applies to the end grip, measured from the start point.
                Case 1
                    endPt.Add(ver3d)
                    If startPt.DistanceTo(endPt) < 50 Then
                        endPt = GeometryMath.GetExtendPoint(startPt, endPt, 50)
                    End If
                ' Any outline-vertex grip (index 2 and up) moves both endpoints, which translates
                ' the whole component.
                Case Else
                    startPt.Add(ver3d)
                    endPt.Add(ver3d)
            End Select

            ' A zero ObjectID means the entity has not been added to the database, so there are no
            ' related entities to look up. Both endpoints are read again from the entity, which
            ' still holds the values from before this drag.
            If cus.ObjectID <> 0 Then
                Dim dpols = XComponentParam.GetDoorWindowHoleByWall(Me.CadObj, cus)
                Dim startPt2 = cus.GetPoint(DataResName.ENTITY_CURVE_NEXT_POINT)
                Dim endPt2 = cus.GetPoint(DataResName.ENTITY_CURVE_BACK_POINT)
                For Each dpol As MxDrawXLib.MxDrawCustomEntity In dpols
                    ' The fixed endpoint is passed first as the anchor. Example: old start (0,0),
                    ' end (1000,0), start dragged by (100,0). A point at (250,0) lies 750 from the
                    ' end, giving rate 0.75 and a shift of (75,0).
                    If e.lGridIndex = 0 Then
                        Me.SetSpanPosition(dpol, endPt2, startPt2, ver3d, False)
                    ElseIf e.lGridIndex = 1 Then
                        Me.SetSpanPosition(dpol, startPt2, endPt2, ver3d, False)
                    Else
                        Me.SetSpanPosition(dpol, startPt2, endPt2, ver3d, True)
                    End If
                Next

            End If

            ' The new endpoints are written only after the related entities have been positioned
            ' against the old ones.
            cus.SetPoint(DataResName.ENTITY_CURVE_NEXT_POINT, startPt)
            cus.SetPoint(DataResName.ENTITY_CURVE_BACK_POINT, endPt)
        End Sub

        ''' <summary>
        ''' Moves an entity's stored point by the full offset when isMoveAll is True. Otherwise the
        ''' offset is scaled by the point's distance from startPt divided by the startPt–endPt2
        ''' distance. A point at startPt stays put, and a point at that distance moves fully. The
        ''' rate is not clamped, so points farther away move by more than the offset.
        ''' </summary>
        Public Sub SetSpanPosition(ByVal pCus As MxDrawXLib.MxDrawCustomEntity, startPt As MxDrawXLib.MxDrawPoint, endPt2 As MxDrawXLib.MxDrawPoint, ver3d As MxDrawXLib.MxDrawVector3d, isMoveAll As Boolean)
            Dim pt = pCus.GetPoint(DataResName.ENTITY_DP_POINT)

            If isMoveAll Then
                pt.Add(ver3d)
            Else
                Dim maxLen = startPt.DistanceTo(endPt2)
                Dim d = pt.DistanceTo(startPt)
                Dim rate = d / maxLen
                ' A scaled copy is used, so the caller's ver3d keeps its value after this call.
                Dim shift As MxDrawXLib.MxDrawVector3d = New MxDrawXLib.MxDrawVector3dClass
                shift.x = ver3d.x * rate
                shift.y = ver3d.y * rate
                pt.Add(shift)
            End If


            pCus.SetPoint(DataResName.ENTITY_DP_POINT, pt)
        End Sub

        ' <summary>
        ' 自定义图元移动事件
        ' </summary>
        ' <param name="cus"></param>
        ' <param name="e"></param>
        ' <remarks></remarks>
        Public Overrides Sub CxCustom_transformBy(ByVal cus As MxDrawXLib.MxDrawCustomEntity, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_transformByEvent)
            ' Each vertex is transformed by the event matrix and written back under the same key.
            Dim length = cus.GetLong(DataResName.ENTITY_CURVE_VER_LENGTH)
            For i As Integer = 1 To length
                Dim pt As MxDrawXLib.MxDrawPoint = cus.GetPoint(DataResName.ENTITY_CURVE_VER_POINT & i.ToString)
                pt.TransformBy(e.pMatXform)
                Dim matrix3d = e.pMatXform
                Dim b = DataResName.ENTITY_CURVE_VER_BULGE & i.ToString
                ' When the entity's "bM" value is nonzero, each nonzero bulge has its sign
                ' flipped, which reverses the direction of that arc segment.
                If cus.GetDouble(b) <> 0 AndAlso cus.GetLong("bM") <> 0 Then
                    cus.SetDouble(b, -cus.GetDouble(b))
                End If
                cus.SetPoint(DataResName.ENTITY_CURVE_VER_POINT & i.ToString, pt)

            Next
        End Sub
    End Class
    ' <summary>
    ' 管状构件
    ' </summary>
    ' <remarks></remarks>
    Class Cx_PointComponentCustomEntityEvent
        Inherits BaseCxCustomEntityEvent
        ' <summary>
        ' 初始化事件
        ' </summary>
        ' <param name="mDbm"></param>
        ' <param name="cadobj"></param>
        ' <remarks></remarks>
        Sub New(ByVal mDbm As DbManager, ByVal cadobj As AxMxDrawXLib.AxMxDrawX)
            MyBase.New(mDbm, cadobj)
        End Sub
        ' <summary>
        ' 自定义图元分解事件
        ' </summary>
        ' <param name="cus"></param>
        ' <param name="e"></param>
        ' <remarks></remarks>
        Public Overrides Sub CxCustom_Explode(ByVal cus As MxDrawXLib.MxDrawCustomEntity, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_ExplodeEvent)
            ' The entity is taken from the event argument rather than the parameter. Its outline
            ' is derived from the stored matrix; if no outline comes back, nothing is drawn.
            Dim cusE As MxDrawXLib.MxDrawCustomEntity = e.pCustomEntity
            Dim prf As MxDrawXLib.MxDrawPolyline = XComponentParam.GetProfileByPointComponet(Me.CadObj, cusE)
            If prf Is Nothing Then Exit Sub

            Dim sym As CustomXSymble = CustomXSymble.Create(Me.CadObj, cusE)
            Dim hatch = NewMxDrawHatch(prf, sym)

            Dim drwa As MxDrawXLib.MxDrawWorldDraw = e.pDraw
            drwa.DrawEntity(CType(hatch, MxDrawXLib.MxDrawEntity))

            ' The label is placed at the top-right corner of the outline's bounding box, with
            ' height 100, rotation 0, and left/bottom alignment. The text therefore sits above and
            ' to the right of the shape.
            Dim text = sym.GetDisplayName
            If text.Length > 0 Then
                Dim prfBox As MxDrawXLib.MxDrawPoints = prf.GetBoundingBox2()
                Dim topRightP = prfBox.Item(1)
                drwa.DrawText(topRightP.x, topRightP.y, text, 100, 0, MxDrawXLib.MCAD_McHorizontalAlignment.mcHorizontalAlignmentLeft, MxDrawXLib.MCAD_McVerticalAlignment.mcVerticalAlignmentBottom)

                ' When the outline's first segment is an arc, the centre of its bounding box is
                ' also marked with a point. This only happens when a label is drawn.
                If prf.GetBulgeAt(0) <> 0 Then
                    Dim centerPt = MxMath.GeometryMath.GetCenterPoint(prfBox.Item(0), prfBox.Item(1))
                    drwa.DrawPoint(centerPt.x, centerPt.y)
                End If
            End If

        End Sub
        ' <summary>
        ' 自定义图元获取边界范围
        ' </summary>
        ' <param name="cus"></param>
        ' <param name="e"></param>
        ' <remarks></remarks>
        Public Overrides Sub CxCustom_getGeomExtents(ByVal cus As MxDrawXLib.MxDrawCustomEntity, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getGeomExtentsEvent)
            ' Extents are the outline's bounding box, with the minimum corner first.
            Dim cusE As MxDrawXLib.MxDrawCustomEntity = e.pCustomEntity
            Dim prf As MxDrawXLib.MxDrawPolyline = XComponentParam.GetProfileByPointComponet(Me.CadObj, cusE)
            If prf Is Nothing Then Exit Sub

            Dim boxPts As MxDrawXLib.MxDrawPoints = prf.GetBoundingBox2
            e.dMinX = boxPts.Item(0).x
            e.dMinY = boxPts.Item(0).y
            e.dMaxX = boxPts.Item(1).x
            e.dMaxY = boxPts.Item(1).y
        End Sub
        ' <summary>
        ' 自定义图元获取夹点事件
        ' </summary>
        ' <param name="cus"></param>
        ' <param name="e"></param>
        ' <remarks></remarks>
        Public Overrides Sub CxCustom_getGripPoints(ByVal cus As MxDrawXLib.MxDrawCustomEntity, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getGripPointsEvent)
            Dim cusE As MxDrawXLib.MxDrawCustomEntity = e.pCustomEntity
            Dim dataSets As MxDrawXLib.MxDrawResbuf = New MxDrawXLib.MxDrawResbufClass

            ' Grip 0 is the symbol's block point, moved into place by the entity's stored matrix;
            ' the outline vertices follow.
            Dim matr As MxDrawXLib.MxDrawMatrix3d = XComponentParam.GetMatrixByEntity(cusE)
            Dim sym = CustomXSymble.Create(Me.CadObj, cusE)
            Dim symPt = sym.GetBlockPt()
            symPt.TransformBy(matr)
            dataSets.AddPoint(symPt)

            Dim prf As MxDrawXLib.MxDrawPolyline = XComponentParam.GetProfileByPointComponet(Me.CadObj, cusE)
            ' Without an outline, the buffer is released and no grips are returned.
            If prf Is Nothing Then
                Marshal.ReleaseComObject(dataSets)
                Exit Sub
            End If

            For n As Integer = 0 To prf.NumVerts - 1
                dataSets.AddPoint(prf.GetPointAt(n))
            Next

            Me.CadObj.SetEventRetEx(dataSets)
            Marshal.ReleaseComObject(dataSets)

            ' pOk is set only after the grip list has been handed to the control.
            e.pOk = 1
        End Sub
        ' <summary>
        ' 自定义图元点捕捉点
        ' </summary>
        ' <param name="cus"></param>
        ' <param name="e"></param>
        ' <remarks></remarks>
        Public Overrides Sub CxCustom_getOsnapPoints(ByVal cus As MxDrawXLib.MxDrawCustomEntity, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getOsnapPointsEvent)
            ' Only snap mode 1 is answered, with a tolerance of 20 around each outline vertex. The
            ' loop does not stop on a match, so the last matching vertex is the one returned.
            If e.lOsnapMode <> 1 Then Exit Sub
            Dim cusE As MxDrawXLib.MxDrawCustomEntity = e.pCustomEntity

            Dim prf As MxDrawXLib.MxDrawPolyline = XComponentParam.GetProfileByPointComponet(Me.CadObj, cusE)
            If prf Is Nothing Then Exit Sub
            Dim pickPoint As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPointClass
            pickPoint.x = e.dPickPointX
            pickPoint.y = e.dPickPointY

            For n As Integer = 0 To prf.NumVerts - 1
                Dim pt As MxDrawXLib.MxDrawPoint = prf.GetPointAt(n)
                If pt.IsEqualTo(pickPoint, 20) Then
                    e.pSnapPointsX = pt.x
                    e.pSnapPointsY = pt.y
                    e.pOk = 1
                End If
            Next
        End Sub
        ' <summary>
        ' 自定义图元符合移动事件
        ' </summary>
        ' <param name="cus"></param>
        ' <param name="e"></param>
        ' <remarks></remarks>
        Public Overrides Sub CxCustom_moveGripPointsAt(ByVal cus As MxDrawXLib.MxDrawCustomEntity, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent)
            Dim cusE As MxDrawXLib.MxDrawCustomEntity = e.pCustomEntity

            ' Every grip, whichever index, moves the whole component. The drag offset becomes a
            ' translation matrix, which is pre-multiplied onto the stored matrix and then saved
            ' back.
            Dim pt = PubModule.m_DbM.CptCadObj.GetInputCursorPos
            Dim dis As MxDrawXLib.MxDrawVector3d = New MxDrawXLib.MxDrawVector3dClass
            dis.x = e.dOffsetX
            dis.y = e.dOffsetY
            Dim mtr = XComponentParam.GetMatrixByEntity(cusE)
            Dim movMtr = XComponentParam.CreateDefultMatrix()
            movMtr.Translation(dis)
            mtr.PreMultBy(movMtr)
            XComponentParam.SetMatrixInEntity(cusE, mtr)
        End Sub
        ' <summary>
        ' 自定义图元移动事件
        ' </summary>
        ' <param name="cus"></param>
        ' <param name="e"></param>
        ' <remarks></remarks>
        Public Overrides Sub CxCustom_transformBy(ByVal cus As MxDrawXLib.MxDrawCustomEntity, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_transformByEvent)
            ' The control's transform is pre-multiplied onto the stored placement matrix and
            ' written back. The outline, extents and grips are all derived from that matrix, so
            ' they follow the change.
            Dim cusE As MxDrawXLib.MxDrawCustomEntity = e.pCustomEntity
            Dim pMatr = XComponentParam.GetMatrixByEntity(cusE)
            Dim e_Matr As MxDrawXLib.MxDrawMatrix3d = e.pMatXform
            pMatr.PreMultBy(e_Matr)
            XComponentParam.SetMatrixInEntity(cusE, pMatr)
        End Sub
    End Class

End Namespace
