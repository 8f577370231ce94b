' Supplies shared geometry helpers for custom CAD entities whose outline is a centreline widened
' to a band, and gives every custom-entity event a do-nothing default that subclasses override
' selectively. Each instance keeps the drawing control and the database manager it was built with,
' for use by handlers and helpers. The outline path reads the stored centreline vertices, looks up
' width from the entity's symbol, offsets the line to both sides and stitches the two offsets into
' one polyline. That polyline can then become a hatch boundary, and the name text is placed beside
' the centreline.
Imports BelneVia.Sort
Imports MxDrawXLib
Namespace TalteTro
Friend MustInherit Class BaseCxCustomEntityEvent

    Protected CadObj As AxMxDrawXLib.AxMxDrawX
    Protected mDbm As DbManager
    Sub New(ByVal mDb As DbManager, ByVal cadobj As AxMxDrawXLib.AxMxDrawX)
        Me.CadObj = cadobj
        Me.mDbm = mDb
    End Sub
    Overridable Sub CxCustom_IntersectWithEvent(cus As MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_intersectWithEvent)

    End Sub
    Overridable Sub CxCustom_Explode(cus As MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_ExplodeEvent)

    End Sub
    Overridable Sub CxCustom_getGeomExtents(cus As MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getGeomExtentsEvent)

    End Sub
    Overridable Sub CxCustom_getGripPoints(cus As MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getGripPointsEvent)

    End Sub
    Overridable Sub CxCustom_getOsnapPoints(cus As MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getOsnapPointsEvent)

    End Sub
    Overridable Sub CxCustom_moveGripPointsAt(cus As MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent)

    End Sub
    Overridable Sub CxCustom_transformBy(cus As MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_transformByEvent)

    End Sub
    ''' <summary>
    ''' Builds a band of half-width width around pLine by offsetting it once to each side. It
    ''' returns Nothing when the line or the width is shorter than 1, or when the start tangent
    ''' cannot be read or is zero.
    ''' </summary>
    Protected Function GetProfileByCustomEntity(ByVal pLine As MxDrawPolyline, ByVal width As Double) As MxDrawPolyline
        Dim dLen As Double = pLine.Length2
        If dLen < 1 Then Return Nothing
        If width < 1 Then Return Nothing
        Dim vecMove As MxDrawVector3d = Nothing
        If pLine.GetFirstDeriv(pLine.StartParam, vecMove) = False Then
            Return Nothing
        End If
        If vecMove.IsZeroLength Then Return Nothing
        ' The start tangent turned a quarter turn and scaled to width gives side points at that
        ' distance on either side of the start point, and OffsetCurves2 uses each to pick its
        ' offset side.
        vecMove.RotateBy(Math.PI / 2, Nothing)
        vecMove.Normalize()
        vecMove.Mult(width)
        Dim pt1 As MxDrawPoint = pLine.GetStartPoint
        Dim pt2 As MxDrawPoint = pLine.GetStartPoint
        pt1.Add(vecMove)
        pt2.Sum(vecMove)
        Dim res1 As MxDrawResbuf = pLine.OffsetCurves2(width, pt1)
        Dim pline1 As MxDrawPolyline = res1.AtObject(0)
        Dim res2 As MxDrawResbuf = pLine.OffsetCurves2(width, pt2)
        Dim pline2 As MxDrawPolyline = res2.AtObject(0)
        Dim plTemp As MxDrawPolyline = New MxDrawPolyline
        Dim n1 As Integer = pline1.NumVerts
        Dim n2 As Integer = pline2.NumVerts
        ' The first offset is copied forward with its own bulges. Its last vertex gets bulge 0, so
        ' the edge across to the second offset's end is straight.
        For i As Integer = 0 To n1 - 2
            plTemp.AddVertexAt(pline1.GetPointAt(i), pline1.GetBulgeAt(i))
        Next
        plTemp.AddVertexAt(pline1.GetPointAt(n1 - 1), 0)
        ' These edges run backwards over the segments of the second offset. Reversing an arc flips
        ' the sign of its bulge.
        For j As Integer = n2 - 1 To 1 Step -1
            plTemp.AddVertexAt(pline2.GetPointAt(j), -pline2.GetBulgeAt(j - 1))
        Next
        ' The final vertex has bulge 0. The polyline is not marked closed here.
        plTemp.AddVertexAt(pline2.GetPointAt(0), 0)
        Return plTemp
    End Function
    '单独获取轮廓
    Protected Function GetProfileByCustomEntity(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal cusEntity As MxDrawCustomEntity) As MxDrawPolyline
        ' Without a resolvable symbol there is no width, so no outline is possible.
        Dim sy = CustomXSymble.Create(cadObj, cusEntity)
        If sy Is Nothing Then Return Nothing
        Dim pLine As MxDrawPolyline = New MxDrawPolyline
        ' Vertex keys are the stored prefix plus a 1-based index, from 1 up to the stored count.
        Dim nCount As Integer = cusEntity.GetLong(PubGreffDef.gstrCusPointCount)
        For i As Integer = 1 To nCount
            pLine.AddVertexAt(cusEntity.GetPoint(PubGreffDef.gstrCusPoint & i), cusEntity.GetDouble(PubGreffDef.gstrCusBulge & i))
        Next
        If pLine.Length2 < 1 Then Return Nothing
        ' Half the symbol width goes to each side, so a width of 400 gives offsets of 200 and a
        ' band 400 across.
        Return GetProfileByCustomEntity(pLine, sy.Width / 2)

    End Function
    '生成hatch
    Protected Function NewMxDrawHatch(ByVal inPl As MxDrawPolyline, ByVal customsy As CustomXSymble) As MxDrawHatch
        Dim pBound As MxDrawResbuf = New MxDrawResbuf
        Dim pHatch As MxDrawHatch = New MxDrawHatch
        ' The boundary is a flat list of point and bulge pairs, one pair per vertex, in polyline
        ' order.
        For i As Integer = 0 To inPl.NumVerts - 1
            pBound.AddPoint(inPl.GetPointAt(i))
            pBound.AddDouble(inPl.GetBulgeAt(i))
        Next
        pHatch.AppendLoop(2, pBound)
        ' The flag is attached only when face selection is enabled in the system config.
        If Me.mDbm.SystemDb.SystemConfig.IsSelectFace Then
            Dim rbdata As New MxDrawResbuf
            rbdata.AddLong(1)
            pHatch.SetProp(PubGreffDef.gstrGreffEntityFlagExpName, rbdata)
        End If
        RaldaZa.MxBase.MxGraphic.GraphicEdit.SetHatchTransparency(pHatch, customsy.Transparency)

        Return pHatch
    End Function
    Protected Sub DrawCurveName(ByVal pDraw As MxDrawWorldDraw, ByVal pL As MxDrawPolyline, ByVal width As Double, ByVal markString As String)
        Dim ptStart As MxDrawPoint, ptEnd As MxDrawPoint
        ptStart = pL.GetStartPoint
        ptEnd = pL.GetEndPoint
        Dim vecMove As MxDrawVector3d = Nothing
        ' Text height is fixed at 150 drawing units and is also used as extra clearance for arcs
        ' below.
        Dim Height As Double = 150
        '标注名称
        Dim ptDim = pL.GetPointAtDist2(pL.Length2 / 2)
        vecMove = pL.GetFirstDerivEx(ptDim)
        vecMove.RotateBy(Math.PI / 2, Nothing)
        vecMove.Normalize()

        ' In this case the text goes half a width to the negative side, and PtOrder reorders the
        ' endpoints before they set the text angle.
        If OrderClass.IsMaxPt(ptStart, ptEnd, 2) Then
            vecMove.Mult(-(width / 2))
            OrderClass.PtOrder(ptStart, ptEnd, 2)
        Else
            ' Only the first segment's bulge is tested. When it is curved, the text moves a
            ' further text height outward on the negative side.
            If pL.GetBulgeAt(0) <> 0 Then
                vecMove.Mult(-(width / 2 + Height))
            Else
                vecMove.Mult((width / 2))
            End If
        End If
        ptDim.Add(vecMove)
        ' The text angle follows the (possibly reordered) start-to-end chord, not the tangent at
        ' the anchor.
        Dim angle As Double = RaldaZa.MxBase.MxMath.GeometryMath.GetLineAngle(ptStart, ptEnd)
        pDraw.DrawText(ptDim.x, ptDim.y, markString, Height, angle, MCAD_McHorizontalAlignment.mcHorizontalAlignmentCenter, MCAD_McVerticalAlignment.mcVerticalAlignmentBottom)
    End Sub
End Class
End Namespace
