' Draws a custom slab-rebar entity and answers the CAD control's events for it, working only from
' the points, bulges and numbers stored on the entity itself. Explode draws a four-vertex polyline
' and a label taken from the entity's symbol. For the at-length type, it also draws multiplier
' numbers and two perpendicular ticks whose lengths live in Data7 and Data8. getGeomExtents
' rebuilds the same polyline to report a bounding box. getGripPoints and moveGripPointsAt share
' one tick-end formula, so a dragged grip can be turned back into new Data7/Data8 lengths that
' Explode then draws.
Imports System.Runtime.InteropServices
Imports AxMxDrawXLib
Imports MxDrawXLib
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxMath.GeometryMath
Imports RaldaZa.MxBase.MxGraphic

Namespace TalteTro
''' <summary>
''' Every override reads its geometry back through the ParamIndex keys on the entity, so drawing,
''' extents and grips stay consistent only while they all read the same keys.
''' </summary>
Friend Class Cx_BoardRebarCustomEntityEvent
    Inherits BaseCxCustomEntityEvent
    Public Sub New(ByVal mDbm As DbManager, cadobj As AxMxDrawX)
        MyBase.New(mDbm, cadobj)
    End Sub

    ''' <summary>
    ''' Renders the entity into e.pDraw. An origin or end point at exactly (0,0) is treated as
    ''' unset, and nothing at all is drawn in that case.
    ''' </summary>
    Public Overrides Sub CxCustom_Explode(ByVal cusEntity As MxDrawCustomEntity, ByVal e As _DMxDrawXEvents_CustomEntity_ExplodeEvent)
        Dim pDraw As MxDrawWorldDraw = e.pDraw
        '获取自定义实体的信息
        Dim strOrg As MxDrawPoint = cusEntity.GetPoint(ParamIndexOrg)
        If strOrg Is Nothing Then Return
        If strOrg.X = 0 AndAlso strOrg.Y = 0 Then Return
        Dim strEnd As MxDrawPoint = cusEntity.GetPoint(ParamIndexEnd)
        If strEnd Is Nothing Then Return
        If strEnd.X = 0 AndAlso strEnd.Y = 0 Then Return
        '绘制多段线，使偏移前后相连
        Dim pLine As MxDrawPolyline = New MxDrawPolyline
        ' The vertex order is Pt1, Org, End, Pt4, with each vertex carrying its own stored bulge
        ' and a start and end width of 25. Org to End is the main bar, and the outer vertices join
        ' it to the points before and after the offset.
        pLine.AddVertexAt(cusEntity.GetPoint(ParamIndexPt1), cusEntity.GetDouble(ParamIndexBul1), 25, 25)
        pLine.AddVertexAt(strOrg, cusEntity.GetDouble(ParamIndexBul2), 25, 25)
        pLine.AddVertexAt(strEnd, cusEntity.GetDouble(ParamIndexBul3), 25, 25)
        pLine.AddVertexAt(cusEntity.GetPoint(ParamIndexPt4), cusEntity.GetDouble(ParamIndexBul4), 25, 25)
        pDraw.DrawEntity(pLine)
        '绘制钢筋注写
        '钢筋标注信息
        Dim ntsymble As CustomXSymble = CustomXSymble.Create(CadObj, cusEntity)
        ' With no symbol the polyline stays drawn but no label or multiplier text appears.
        If ntsymble Is Nothing Then Return
        Dim strText As String = ntsymble.FullName
        '根据信息，获取文字的插入点
        Dim tPts As MxDrawPoints = GetLineBoundPoints(strOrg, strEnd, 20, 0, 0, 0)
        Dim strMidPt As MxDrawPoint = GetCenterPoint(tPts.Item(2), tPts.Item(3))
        ' Width is measured at the same configured height used to draw the label, so the centring
        ' offset matches the drawn text.
        Dim nTextWidth As Double = GetTextWidth(strText)
        Dim txtPos As MxDrawPoint = GetExtendPoint(tPts.Item(3), strMidPt, -1 * nTextWidth / 2)
        ' The label is rotated to the bar's direction, and the multiplier numbers below reuse this
        ' angle.
        Dim txtAng As Double = GetLineAngle(strOrg, strEnd)
        Dim pText As MxDrawText = GraphicConstruct.ConstructText(strText, txtPos, txtAng, PubModule.m_DbM.SystemDb.SystemConfig.BoardRebarTextHeigh)
        pDraw.DrawEntity(pText)

        '绘制钢筋注写多余的线和倍数注写
        Select Case ntsymble.ComponentType
            ' Data3 and Data4 are the left and right multipliers, where 0 means that side has
            ' none. Data5 and Data6 are the inner ends of the two side spans, and Data7 and Data8
            ' are the lengths of the two ticks.
            Case ConstCxBoardRebarEntity.SlabRebarAtLen
                Dim xLen1 As Integer = cusEntity.GetLong(ParamIndexData3)
                Dim xLen2 As Integer = cusEntity.GetLong(ParamIndexData4)
                Dim leftDif As MxDrawPoint = cusEntity.GetPoint(ParamIndexData5)
                Dim rightDif As MxDrawPoint = cusEntity.GetPoint(ParamIndexData6)
                Dim lenDis As Double = cusEntity.GetDouble(ParamIndexData7)
                Dim lenDis2 As Double = cusEntity.GetDouble(ParamIndexData8)


                '绘制倍数文字
                If xLen1 <> 0 Then
                    ' The left number is centred on the Org–leftDif span, one text height plus 20
                    ' away from it. The integer is converted to its decimal string, so 3 is
                    ' measured and drawn as "3".
                    Dim text1Pts As MxDrawPoints = GetLineBoundPoints(strOrg, leftDif, 0, 0, PubModule.m_DbM.SystemDb.SystemConfig.BoardRebarTextHeigh + 20, 0)
                    Dim text1PosMid As MxDrawPoint = GetCenterPoint(text1Pts.Item(0), text1Pts.Item(1))
                    Dim nText1Width As Double = GetTextWidth(xLen1)
                    Dim text1Pos As MxDrawPoint = GetExtendPoint(text1Pts.Item(0), text1PosMid, -1 * nText1Width / 2)
                    Dim pText1 As MxDrawText = GraphicConstruct.ConstructText(xLen1, text1Pos, txtAng, PubModule.m_DbM.SystemDb.SystemConfig.BoardRebarTextHeigh)
                    pDraw.DrawEntity(pText1)
                End If
                If xLen2 <> 0 Then
                    ' Mirrors the left case on the rightDif–End span.
                    Dim text2Pts As MxDrawPoints = GetLineBoundPoints(rightDif, strEnd, 0, 0, PubModule.m_DbM.SystemDb.SystemConfig.BoardRebarTextHeigh + 20, 0)
                    Dim text2PosMid As MxDrawPoint = GetCenterPoint(text2Pts.Item(0), text2Pts.Item(1))
                    Dim nText2Width As Double = GetTextWidth(xLen2)
                    Dim text2Pos As MxDrawPoint = GetExtendPoint(text2Pts.Item(0), text2PosMid, -1 * nText2Width / 2)
                    Dim pText2 As MxDrawText = GraphicConstruct.ConstructText(xLen2, text2Pos, txtAng, PubModule.m_DbM.SystemDb.SystemConfig.BoardRebarTextHeigh)
                    pDraw.DrawEntity(pText2)
                End If
                '绘制多余的线
                Dim angle1 As Double = GetLineAngle(strOrg, strEnd)
                ' These are the two directions perpendicular to the bar, folded into 0..360. For a
                ' bar at 30 they are 120 and 300 (-60 + 360), and for a bar at 300 they are 30
                ' (390 - 360) and 210.
                Dim angle2 As Double = angle1 + 90
                If angle2 > 360 Then angle2 -= 360
                Dim angle3 As Double = angle1 - 90
                If angle3 < 0 Then angle3 += 360
                Dim rToPt2 As MxDrawPoint = New MxDrawPoint
                Dim rToPt3 As MxDrawPoint = New MxDrawPoint
                ' The tick base depends on which multipliers are set. With both set it is the
                ' midpoint of leftDif and rightDif, with only the left it is End, and with only
                ' the right it is Org. With neither set, no ticks are drawn. One tick runs lenDis
                ' along angle2 and the other runs lenDis2 along angle3.
                If xLen1 <> 0 AndAlso xLen2 <> 0 Then
                    Dim ptMidDraw As MxDrawPoint = GetCenterPoint(leftDif, rightDif)
                    rToPt2 = GetExtendPoint(ptMidDraw, AngleToRadian(angle2), lenDis)
                    rToPt3 = GetExtendPoint(ptMidDraw, AngleToRadian(angle3), lenDis2)
                    ' The line width is set to 25 so the ticks match the polyline width.
                    pDraw.LineWidth = 25
                    pDraw.DrawLine(ptMidDraw.X, ptMidDraw.Y, rToPt2.X, rToPt2.Y)
                    pDraw.DrawLine(ptMidDraw.X, ptMidDraw.Y, rToPt3.X, rToPt3.Y)
                ElseIf xLen1 <> 0 Then
                    rToPt2 = GetExtendPoint(strEnd, AngleToRadian(angle2), lenDis)
                    rToPt3 = GetExtendPoint(strEnd, AngleToRadian(angle3), lenDis2)
                    pDraw.LineWidth = 25
                    pDraw.DrawLine(strEnd.X, strEnd.Y, rToPt2.X, rToPt2.Y)
                    pDraw.DrawLine(strEnd.X, strEnd.Y, rToPt3.X, rToPt3.Y)
                ElseIf xLen2 <> 0 Then
                    rToPt2 = GetExtendPoint(strOrg, AngleToRadian(angle2), lenDis)
                    rToPt3 = GetExtendPoint(strOrg, AngleToRadian(angle3), lenDis2)
                    pDraw.LineWidth = 25
                    pDraw.DrawLine(strOrg.X, strOrg.Y, rToPt2.X, rToPt2.Y)
                    pDraw.DrawLine(strOrg.X, strOrg.Y, rToPt3.X, rToPt3.Y)
                End If
            ' The up-length type draws only the multiplier numbers, placed the same way as above.
            ' It has no ticks, so Data7 and Data8 are not read.
            Case ConstCxBoardRebarEntity.SlabRebarUpLen
                Dim xLen1 As Integer = cusEntity.GetLong(ParamIndexData3)
                Dim xLen2 As Integer = cusEntity.GetLong(ParamIndexData4)
                Dim leftDif As MxDrawPoint = cusEntity.GetPoint(ParamIndexData5)
                Dim rightDif As MxDrawPoint = cusEntity.GetPoint(ParamIndexData6)

                '绘制倍数文字
                If xLen1 <> 0 Then
                    Dim text1Pts As MxDrawPoints = GetLineBoundPoints(strOrg, leftDif, 0, 0, PubModule.m_DbM.SystemDb.SystemConfig.BoardRebarTextHeigh + 20, 0)
                    Dim text1PosMid As MxDrawPoint = GetCenterPoint(text1Pts.Item(0), text1Pts.Item(1))
                    Dim nText1Width As Double = GetTextWidth(xLen1)
                    Dim text1Pos As MxDrawPoint = GetExtendPoint(text1Pts.Item(0), text1PosMid, -1 * nText1Width / 2)
                    Dim pText1 As MxDrawText = GraphicConstruct.ConstructText(xLen1, text1Pos, txtAng, PubModule.m_DbM.SystemDb.SystemConfig.BoardRebarTextHeigh)
                    pDraw.DrawEntity(pText1)
                End If
                If xLen2 <> 0 Then
                    Dim text2Pts As MxDrawPoints = GetLineBoundPoints(rightDif, strEnd, 0, 0, PubModule.m_DbM.SystemDb.SystemConfig.BoardRebarTextHeigh + 20, 0)
                    Dim text2PosMid As MxDrawPoint = GetCenterPoint(text2Pts.Item(0), text2Pts.Item(1))
                    Dim nText2Width As Double = GetTextWidth(xLen2)
                    Dim text2Pos As MxDrawPoint = GetExtendPoint(text2Pts.Item(0), text2PosMid, -1 * nText2Width / 2)
                    Dim pText2 As MxDrawText = GraphicConstruct.ConstructText(xLen2, text2Pos, txtAng, PubModule.m_DbM.SystemDb.SystemConfig.BoardRebarTextHeigh)
                    pDraw.DrawEntity(pText2)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Measures a string by building a temporary text at the origin, angle 0, with the configured
    ''' rebar text height. An empty string returns 0, so the caller's centring offset becomes zero.
    ''' </summary>
    Private Function GetTextWidth(ByVal str As String) As Double
        If str = "" Then Return 0
        Dim pText As MxDrawText = GraphicConstruct.ConstructText(str, New MxDrawPoint() With {.X = 0, .Y = 0},
            0, PubModule.m_DbM.SystemDb.SystemConfig.BoardRebarTextHeigh)
        Return GraphicParameter.GetTextLength(pText)
    End Function
    ''' <summary>
    ''' Reports the bounds of the polyline alone, with the label, numbers and ticks left out. If Org
    ''' or End is missing or at (0,0), e is left untouched.
    ''' </summary>
    Public Overrides Sub CxCustom_getGeomExtents(ByVal cusEntity As MxDrawCustomEntity, ByVal e As _DMxDrawXEvents_CustomEntity_getGeomExtentsEvent)
        '获取自定义实体的信息
        Dim strOrg As MxDrawPoint = cusEntity.GetPoint(ParamIndexOrg)
        If strOrg Is Nothing Then Return
        If strOrg.X = 0 AndAlso strOrg.Y = 0 Then Return
        Dim strEnd As MxDrawPoint = cusEntity.GetPoint(ParamIndexEnd)
        If strEnd Is Nothing Then Return
        If strEnd.X = 0 AndAlso strEnd.Y = 0 Then Return
        '绘制多段线，使偏移前后相连
        Dim pLine As MxDrawPolyline = New MxDrawPolyline
        ' The polyline is the same one Explode draws, except that every vertex width is
        ' ConstExtentWidth instead of 25.
        pLine.AddVertexAt(cusEntity.GetPoint(ParamIndexPt1), cusEntity.GetDouble(ParamIndexBul1), ConstExtentWidth, ConstExtentWidth)
        pLine.AddVertexAt(strOrg, cusEntity.GetDouble(ParamIndexBul2), ConstExtentWidth, ConstExtentWidth)
        pLine.AddVertexAt(strEnd, cusEntity.GetDouble(ParamIndexBul3), ConstExtentWidth, ConstExtentWidth)
        pLine.AddVertexAt(cusEntity.GetPoint(ParamIndexPt4), cusEntity.GetDouble(ParamIndexBul4), ConstExtentWidth, ConstExtentWidth)
        '获取实体的外包
        Dim minPt As MxDrawPoint = New MxDrawPoint
        Dim maxPt As MxDrawPoint = New MxDrawPoint
        ' GetBoundingBox fills the two points passed in, which are then copied into the event's
        ' min and max fields.
        pLine.GetBoundingBox(minPt, maxPt)
        e.dMinX = minPt.X
        e.dMinY = minPt.Y
        e.dMaxX = maxPt.X
        e.dMaxY = maxPt.Y
    End Sub
    ''' <summary>
    ''' Builds the grip list and hands it to the control. The midpoint grip is added first for every
    ''' type, and only the at-length type adds the two tick-end grips after it. moveGripPointsAt
    ''' identifies grips by their position in this list.
    ''' </summary>
    Public Overrides Sub CxCustom_getGripPoints(ByVal cusEntity As MxDrawCustomEntity, ByVal e As _DMxDrawXEvents_CustomEntity_getGripPointsEvent)
        Dim pBriefSymbol As CustomXSymble = CustomXSymble.Create(CadObj, cusEntity)
        If pBriefSymbol Is Nothing Then Return
        Dim pRb As MxDrawResbuf = New MxDrawResbuf
        ' Unlike Explode, these points are used without the null or (0,0) check.
        Dim strOrg As MxDrawPoint = cusEntity.GetPoint(ParamIndexOrg)
        Dim strEnd As MxDrawPoint = cusEntity.GetPoint(ParamIndexEnd)
        '中点用于指示偏移目标
        Dim strMidPt As MxDrawPoint = GetCenterPoint(strOrg, strEnd)
        pRb.AddPoint(strMidPt)
        Select Case pBriefSymbol.ComponentType
            ' At1, Bt2 and UpLen get only the midpoint grip.
            Case ConstCxBoardRebarEntity.SlabRebarAt1 '负筋1号注写点位
            Case ConstCxBoardRebarEntity.SlabRebarBt2 '负筋2号注写点位
            Case ConstCxBoardRebarEntity.SlabRebarUpLen
            Case ConstCxBoardRebarEntity.SlabRebarAtLen '负筋两侧长度标注
                Dim angle As Double = GetLineAngle(strOrg, strEnd)
                Dim angle1 As Double = angle + 90
                If angle1 > 360 Then angle1 -= 360
                Dim angle2 As Double = angle - 90
                If angle2 < 0 Then angle2 += 360

                Dim xLen1 As Integer = cusEntity.GetLong(ParamIndexData3)
                Dim xLen2 As Integer = cusEntity.GetLong(ParamIndexData4)
                Dim leftDif As MxDrawPoint = cusEntity.GetPoint(ParamIndexData5)
                Dim rightDif As MxDrawPoint = cusEntity.GetPoint(ParamIndexData6)
                Dim lenDis As Double = cusEntity.GetDouble(ParamIndexData7)
                Dim lenDis2 As Double = cusEntity.GetDouble(ParamIndexData8)

                Dim pt1 As MxDrawPoint = New MxDrawPoint
                Dim pt2 As MxDrawPoint = New MxDrawPoint

                '如果端点数值为0，则不设该点夹点
                If xLen1 <> 0 AndAlso xLen2 <> 0 Then

                    Dim ptMidDraw As MxDrawPoint = GetCenterPoint(leftDif, rightDif)
                    pt1 = GetExtendPoint(ptMidDraw, AngleToRadian(angle1), lenDis)
                    pt2 = GetExtendPoint(ptMidDraw, AngleToRadian(angle2), lenDis2)

                    pRb.AddPoint(pt1)
                    pRb.AddPoint(pt2)

                ElseIf xLen1 <> 0 Then
                    pt1 = GetExtendPoint(strEnd, AngleToRadian(angle1), lenDis)
                    pt2 = GetExtendPoint(strEnd, AngleToRadian(angle2), lenDis2)

                    pRb.AddPoint(pt1)
                    pRb.AddPoint(pt2)
                ElseIf xLen2 <> 0 Then
                    pt1 = GetExtendPoint(strOrg, AngleToRadian(angle1), lenDis)
                    pt2 = GetExtendPoint(strOrg, AngleToRadian(angle2), lenDis2)

                    pRb.AddPoint(pt1)
                    pRb.AddPoint(pt2)
                End If
        End Select

        ' The resbuf is returned through SetEventRetEx before its COM reference is released, so
        ' pRb must not be touched after the release.
        CadObj.SetEventRetEx(pRb)
        Marshal.ReleaseComObject(pRb)
    End Sub
    ''' <summary>
    ''' No object-snap points are supplied for this entity.
    ''' </summary>
    Public Overrides Sub CxCustom_getOsnapPoints(ByVal cus As MxDrawCustomEntity, ByVal e As _DMxDrawXEvents_CustomEntity_getOsnapPointsEvent)

    End Sub
    ''' <summary>
    ''' Only the at-length type reacts to grip drags. Each tick tip is rebuilt as in getGripPoints,
    ''' the drag offset is added to it, and a side check is applied. The dragged point is then
    ''' dropped perpendicularly onto the pt1–pt2 tick line, and its distance from the tick base
    ''' becomes the new length. Example: the base is at (0,0) on a bar along +X, pt1 is (0,100) and
    ''' the offset is (30,50). ptTemp is then (30,150), and if it is reported on the left, the foot
    ''' is (0,150) and Data7 becomes 150.
    ''' </summary>
    Public Overrides Sub CxCustom_moveGripPointsAt(ByVal cus As MxDrawCustomEntity, ByVal e As _DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent)
        Dim pBriefSymbol As CustomXSymble = CustomXSymble.Create(CadObj, cus)
        If pBriefSymbol Is Nothing Then Return
        Dim strOrg As MxDrawPoint = cus.GetPoint(ParamIndexOrg)
        Dim strEnd As MxDrawPoint = cus.GetPoint(ParamIndexEnd)

        Select Case pBriefSymbol.ComponentType
            ' At1, Bt2 and UpLen leave the entity unchanged.
            Case ConstCxBoardRebarEntity.SlabRebarAt1
            Case ConstCxBoardRebarEntity.SlabRebarBt2
                Exit Sub
            Case ConstCxBoardRebarEntity.SlabRebarUpLen
                Exit Sub
            Case ConstCxBoardRebarEntity.SlabRebarAtLen
                Dim angle As Double = GetLineAngle(strOrg, strEnd)
                Dim angle1 As Double = angle + 90
                If angle1 > 360 Then angle1 -= 360
                Dim angle2 As Double = angle - 90
                If angle2 < 0 Then angle2 += 360

                Dim xLen1 As Integer = cus.GetLong(ParamIndexData3)
                Dim xLen2 As Integer = cus.GetLong(ParamIndexData4)
                Dim leftDif As MxDrawPoint = cus.GetPoint(ParamIndexData5)
                Dim rightDif As MxDrawPoint = cus.GetPoint(ParamIndexData6)
                Dim lenDis As Double = cus.GetDouble(ParamIndexData7)
                Dim lenDis2 As Double = cus.GetDouble(ParamIndexData8)

                Dim pt1 As MxDrawPoint = New MxDrawPoint
                Dim pt2 As MxDrawPoint = New MxDrawPoint

                '如果端点数值为0，则不设该点夹点
                If xLen1 <> 0 AndAlso xLen2 <> 0 Then

                    ' The base here must equal the tick base in Explode, or the stored length
                    ' would be measured from a different point than the one it is drawn from.
                    Dim ptMidDraw As MxDrawPoint = GetCenterPoint(leftDif, rightDif)
                    pt1 = GetExtendPoint(ptMidDraw, AngleToRadian(angle1), lenDis)
                    pt2 = GetExtendPoint(ptMidDraw, AngleToRadian(angle2), lenDis2)

                    '修改数据条件----------------------------------------------------
                    Dim ptTemp As New MxDrawPoint
                    ' lGridIndex 1 is pt1 because getGripPoints adds the centre grip first, then
                    ' pt1, then pt2. Index 2 is pt2 and index 0 changes nothing, so that order and the
                    ' pt1/pt2 formulas must stay in step with getGripPoints.
                    If e.lGridIndex = 1 Then
                        ptTemp.X = e.dOffsetX + pt1.X
                        ptTemp.Y = e.dOffsetY + pt1.Y

                        '计算方向
                        Dim type As String = BelneVia.MxDbOperation.JudgePtOrientation(strOrg, strEnd, ptTemp)
                        ' A drag that ends on the right-hand side is ignored and Data7 keeps its
                        ' old value. Because the stored value is a distance, it is never negative
                        ' and the tick cannot flip sides.
                        If type = ConstCxMath.OrientationTypeLeft Then
                            '计算垂足
                            Dim pd As MxDrawPoint = GetPedalPoint(ptTemp.X, ptTemp.Y, pt1.X, pt1.Y, pt2.X, pt2.Y)
                            ' The distance runs from the foot to the tick base, which is the same
                            ' base Explode later extends lenDis from.
                            Dim num As Double = pd.DistanceTo(ptMidDraw)
                            cus.SetDouble(ParamIndexData7, num)
                        End If
                    ElseIf e.lGridIndex = 2 Then
                        ptTemp.X = e.dOffsetX + pt2.X
                        ptTemp.Y = e.dOffsetY + pt2.Y

                        '计算方向
                        Dim type As String = BelneVia.MxDbOperation.JudgePtOrientation(strOrg, strEnd, ptTemp)
                        ' The second tick only accepts drags that end on the right-hand side, and
                        ' its length goes to Data8.
                        If type = ConstCxMath.OrientationTypeRight Then
                            '计算垂足
                            Dim pd As MxDrawPoint = GetPedalPoint(ptTemp.X, ptTemp.Y, pt1.X, pt1.Y, pt2.X, pt2.Y)
                            Dim num As Double = pd.DistanceTo(ptMidDraw)
                            cus.SetDouble(ParamIndexData8, num)
                        End If
                    End If

                ElseIf xLen1 <> 0 Then
                    ' With only the left multiplier set, both ticks start at End, and the new
                    ' lengths are measured from End as well.
                    pt1 = GetExtendPoint(strEnd, AngleToRadian(angle1), lenDis)
                    pt2 = GetExtendPoint(strEnd, AngleToRadian(angle2), lenDis2)

                    Dim ptTemp As New MxDrawPoint

                    If e.lGridIndex = 1 Then
                        ptTemp.X = e.dOffsetX + pt1.X
                        ptTemp.Y = e.dOffsetY + pt1.Y

                        Dim type As String = BelneVia.MxDbOperation.JudgePtOrientation(strOrg, strEnd, ptTemp)
                        If type = ConstCxMath.OrientationTypeLeft Then
                            Dim pd As MxDrawPoint = GetPedalPoint(ptTemp.X, ptTemp.Y, pt1.X, pt1.Y, pt2.X, pt2.Y)
                            Dim num As Double = pd.DistanceTo(strEnd)
                            cus.SetDouble(ParamIndexData7, num)
                        End If
                    ElseIf e.lGridIndex = 2 Then
                        ptTemp.X = e.dOffsetX + pt2.X
                        ptTemp.Y = e.dOffsetY + pt2.Y

                        Dim type As String = BelneVia.MxDbOperation.JudgePtOrientation(strOrg, strEnd, ptTemp)
                        If type = ConstCxMath.OrientationTypeRight Then
                            Dim pd As MxDrawPoint = GetPedalPoint(ptTemp.X, ptTemp.Y, pt1.X, pt1.Y, pt2.X, pt2.Y)
                            Dim num As Double = pd.DistanceTo(strEnd)
                            cus.SetDouble(ParamIndexData8, num)
                        End If
                    End If
                ElseIf xLen2 <> 0 Then
                    ' With only the right multiplier set, both ticks start at Org, and the new
                    ' lengths are measured from Org as well.
                    pt1 = GetExtendPoint(strOrg, AngleToRadian(angle1), lenDis)
                    pt2 = GetExtendPoint(strOrg, AngleToRadian(angle2), lenDis2)

                    Dim ptTemp As New MxDrawPoint

                    If e.lGridIndex = 1 Then
                        ptTemp.X = e.dOffsetX + pt1.X
                        ptTemp.Y = e.dOffsetY + pt1.Y

                        Dim type As String = BelneVia.MxDbOperation.JudgePtOrientation(strOrg, strEnd, ptTemp)
                        If type = ConstCxMath.OrientationTypeLeft Then
                            Dim pd As MxDrawPoint = GetPedalPoint(ptTemp.X, ptTemp.Y, pt1.X, pt1.Y, pt2.X, pt2.Y)
                            Dim num As Double = pd.DistanceTo(strOrg)
                            cus.SetDouble(ParamIndexData7, num)
                        End If
                    ElseIf e.lGridIndex = 2 Then
                        ptTemp.X = e.dOffsetX + pt2.X
                        ptTemp.Y = e.dOffsetY + pt2.Y

                        Dim type As String = BelneVia.MxDbOperation.JudgePtOrientation(strOrg, strEnd, ptTemp)
                        If type = ConstCxMath.OrientationTypeRight Then
                            Dim pd As MxDrawPoint = GetPedalPoint(ptTemp.X, ptTemp.Y, pt1.X, pt1.Y, pt2.X, pt2.Y)
                            Dim num As Double = pd.DistanceTo(strOrg)
                            cus.SetDouble(ParamIndexData8, num)
                        End If
                    End If

                End If
        End Select

    End Sub

    ''' <summary>
    ''' No part of the transform is applied to the stored points here.
    ''' </summary>
    Public Overrides Sub CxCustom_transformBy(ByVal cus As MxDrawCustomEntity, ByVal e As _DMxDrawXEvents_CustomEntity_transformByEvent)

    End Sub

    ''' <summary>
    ''' Used as both start and end width of every vertex in the extents polyline.
    ''' </summary>
    Private Const ConstExtentWidth As Double = -1
End Class
End Namespace
