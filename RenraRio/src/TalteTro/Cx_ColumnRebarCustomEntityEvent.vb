' Draws column-rebar custom entities and their companion annotation entities when the drawing
' control asks them to explode, choosing what to draw from the name string stored on each entity.
' Outline entities draw their edge polyline, a translucent blue hatch and length dimensions. Label
' entities find the owning column-rebar entity through a stored handle and stack text rows below
' its minimum point. Override and marker entities draw circles, segments or numbered dots from
' geometry stored on themselves. DrawDim projects outline segments onto two reference lines,
' removes near-duplicates with ExSamePt, sorts with SortPt1 or SortPt2, and hands each list to
' DrawBz, which consumes it pair by pair.
Imports AxMxDrawXLib
Imports RaldaZa.MxBase
Imports BelneVia
Imports RenraRio.CxEntity
Imports RenraRio.TalteTro
Imports RenraRio.XDbElement
Imports RenraRio.XDbInstance
Imports MxDrawXLib
Namespace TalteTro
''' <summary>
''' Only the explode event does any drawing here; the other overridden events are empty, so anything
''' they handle comes from the base class or the control.
''' </summary>
Friend Class Cx_ColumnRebarCustomEntityEvent
    Inherits BaseCxCustomEntityEvent

    Public Sub New(ByVal mDbm As DbManager, ByVal cadobj As AxMxDrawX)
        MyBase.New(mDbm, cadobj)
    End Sub

    ''' <summary>
    ''' Each branch needs to draw nothing in the unmatched case: a name that matches none of the
    ''' branches, or any failed lookup inside a branch, simply leaves the entity empty.
    ''' </summary>
    Public Overrides Sub CxCustom_Explode(ByVal cusEntity As MxDrawCustomEntity, ByVal e As _DMxDrawXEvents_CustomEntity_ExplodeEvent)
        Dim pDraw = CType(e.pDraw, MxDrawWorldDraw)

        ' The stored name decides the branch, so one handler serves the outline, five text-label
        ' kinds, override geometry and marker entities.
        Dim cxName = cusEntity.GetString(DbRegionBase.PropertyName_mCxName)
        If cxName = BelneVia.PubString.m_cRegionLine Then

            ' The outline branch reads the column rebar from the exploding entity itself, while
            ' the label branches below resolve it from a parent handle.
            Dim objColumnRebar = XElementCreate.CreateXInstanceColumnRebar(cusEntity)


            If objColumnRebar Is Nothing Then
                Exit Sub
            End If

            Dim outLine = objColumnRebar.GetEageLine
            'end drawing
            If outLine Is Nothing Then
                Exit Sub
            End If

            '画边界
            Dim pOutboundRb As MxDrawResbuf = New MxDrawResbuf
            ' Two copies of the vertices are built: the resbuf pairs point and bulge for the hatch
            ' loop, and the list feeds DrawPolyline.
            Dim listPtBugleData As New List(Of PtBugleData)

            ' The bulge read at a vertex belongs to the segment that starts at that vertex, so it
            ' is stored together with that point.
            For index = 0 To outLine.NumVerts - 1
                Dim pt = outLine.GetPointAt(index)
                Dim bugle = outLine.GetBulgeAt(index)

                pOutboundRb.AddPoint(pt)
                pOutboundRb.AddDouble(bugle)

                listPtBugleData.Add(New PtBugleData(pt, bugle))

            Next
            'NOTE_最后加上最后一个点
            '如果不是闭合的话，加上起点
            If Not outLine.GetPointAt(0).IsEqualTo(outLine.GetPointAt(outLine.NumVerts - 1), 0) Then
                listPtBugleData.Add(New PtBugleData(outLine.GetPointAt(0), 0))
            End If


            ' The outline is drawn first in white, and the colour is then switched before the
            ' hatch because pDraw.Color applies to whatever is drawn next.
            pDraw.Color = Layer.LayerOperate.ConvertColorToInt32(Color.White.R, Color.White.G, Color.White.B)
            DrawPolyline(pDraw, listPtBugleData)


            Dim pHatch As MxDrawHatch = New MxDrawHatch
            ' Uses the same point and bulge sequence as the outline, so the fill follows any arc
            ' segments.
            pHatch.AppendLoop(2, pOutboundRb)
            'NOTE_透明度
            MxGraphic.GraphicEdit.SetHatchTransparency(pHatch, 120)

            ' The hatch is set to transparency 120 before it is drawn in blue, so the filled area
            ' does not completely hide what lies under it.
            pDraw.Color = Layer.LayerOperate.ConvertColorToInt32(Color.Blue.R, Color.Blue.G, Color.Blue.B)
            pDraw.DrawEntity(pHatch)

            '画标注
            DrawDim(outLine, pDraw)


        ElseIf cxName = BelneVia.PubString.m_cName Then
            ' Label entities store the handle of the column-rebar entity they annotate; an empty
            ' handle, an unresolved handle or a failed rebar build each end the explode without
            ' drawing.
            Dim handlestr = cusEntity.GetString(BelneVia.PubString.m_cEntFatherHandle)


            If String.IsNullOrEmpty(handlestr) = True Then
                Return
            End If

            Dim pEnt = CadObj.HandleToObject(handlestr)


            If pEnt Is Nothing Then
                Return
            End If

            Dim objColumnRebar = XElementCreate.CreateXInstanceColumnRebar(CType(pEnt, MxDrawCustomEntity))

            If objColumnRebar Is Nothing Then
                Return
            End If

            Dim minP = objColumnRebar.GetMinPt
            ' Each label kind uses its own fixed offset below the rebar's minimum point, in steps
            ' of 200 (number 200, floor 400, diameter 600, count 800, area 1000), so the rows
            ' stack without overlapping at text height 100.
            minP.y = minP.y - 200

            Dim pText = MxGraphic.GraphicConstruct.ConstructText("编号：" + objColumnRebar.mName, minP, 0, 100)
            pDraw.Color = Layer.LayerOperate.ConvertColorToInt32(Color.White.R, Color.White.G, Color.White.B)
            pDraw.DrawEntity(pText)


        ElseIf cxName = PubString.m_sDbjgjbxxbg Then
            Dim handlestr = cusEntity.GetString(BelneVia.PubString.m_cEntFatherHandle)


            If String.IsNullOrEmpty(handlestr) = True Then
                Return
            End If

            Dim pEnt = CadObj.HandleToObject(handlestr)


            If pEnt Is Nothing Then
                Return
            End If

            Dim objColumnRebar = XElementCreate.CreateXInstanceColumnRebar(CType(pEnt, MxDrawCustomEntity))

            If objColumnRebar Is Nothing Then
                Return
            End If

            Dim minP = objColumnRebar.GetMinPt
            minP.y = minP.y - 400

            ' The floor row shows the floor manager's display string for the stored floor id
            ' rather than the raw id.
            Dim pText = MxGraphic.GraphicConstruct.ConstructText("楼层：" + PubModule.m_DbM.FloorManager.GetDisplayNumStrByFloorIdStr(objColumnRebar.mFloorId), minP, 0, 100)
            pDraw.Color = Layer.LayerOperate.ConvertColorToInt32(Color.White.R, Color.White.G, Color.White.B)
            pDraw.DrawEntity(pText)

        ElseIf cxName = PubString.m_sDbjgjbxxzj Then
            Dim handlestr = cusEntity.GetString(BelneVia.PubString.m_cEntFatherHandle)


            If String.IsNullOrEmpty(handlestr) = True Then
                Return
            End If

            Dim pEnt = CadObj.HandleToObject(handlestr)


            If pEnt Is Nothing Then
                Return
            End If

            Dim objColumnRebar = XElementCreate.CreateXInstanceColumnRebar(CType(pEnt, MxDrawCustomEntity))

            If objColumnRebar Is Nothing Then
                Return
            End If

            Dim minP = objColumnRebar.GetMinPt
            minP.y = minP.y - 600


            Dim isWarning = False

            ' isWarning goes into GetZjStr; if the call leaves it True, the text that follows is
            ' drawn in red instead of white.
            Dim pText = MxGraphic.GraphicConstruct.ConstructText("钢筋直径：" + objColumnRebar.GetZjStr(isWarning), minP, 0, 100)

            If isWarning = True Then
                pDraw.Color = Layer.LayerOperate.ConvertColorToInt32(Color.Red.R, Color.Red.G, Color.Red.B)
            Else
                pDraw.Color = Layer.LayerOperate.ConvertColorToInt32(Color.White.R, Color.White.G, Color.White.B)
            End If

            pDraw.DrawEntity(pText)

        ElseIf cxName = PubString.m_sDbjgjbxxgj Then
            Dim handlestr = cusEntity.GetString(BelneVia.PubString.m_cEntFatherHandle)


            If String.IsNullOrEmpty(handlestr) = True Then
                Return
            End If

            Dim pEnt = CadObj.HandleToObject(handlestr)


            If pEnt Is Nothing Then
                Return
            End If

            Dim objColumnRebar = XElementCreate.CreateXInstanceColumnRebar(CType(pEnt, MxDrawCustomEntity))

            If objColumnRebar Is Nothing Then
                Return
            End If

            Dim minP = objColumnRebar.GetMinPt
            minP.y = minP.y - 800

            Dim isWarning = False

            ' Works the same way as the diameter row, with GetGjStr deciding whether the count row
            ' turns red.
            Dim pText = MxGraphic.GraphicConstruct.ConstructText("钢筋根数：" + objColumnRebar.GetGjStr(isWarning), minP, 0, 100)

            If isWarning = True Then
                pDraw.Color = Layer.LayerOperate.ConvertColorToInt32(Color.Red.R, Color.Red.G, Color.Red.B)
            Else
                pDraw.Color = Layer.LayerOperate.ConvertColorToInt32(Color.White.R, Color.White.G, Color.White.B)
            End If

            pDraw.DrawEntity(pText)

        ElseIf cxName = PubString.m_sDbjgjbxxbhqy Then
            Dim handlestr = cusEntity.GetString(BelneVia.PubString.m_cEntFatherHandle)

            If String.IsNullOrEmpty(handlestr) = True Then
                Return
            End If

            Dim pEnt = CadObj.HandleToObject(handlestr)


            If pEnt Is Nothing Then
                Return
            End If

            Dim objColumnRebar = XElementCreate.CreateXInstanceColumnRebar(CType(pEnt, MxDrawCustomEntity))

            If objColumnRebar Is Nothing Then
                Return
            End If

            Dim minP = objColumnRebar.GetMinPt
            minP.y = minP.y - 1000

            Dim pText = MxGraphic.GraphicConstruct.ConstructText("包含区域：" + objColumnRebar.mEncryptionArea, minP, 0, 100)
            pDraw.Color = Layer.LayerOperate.ConvertColorToInt32(Color.White.R, Color.White.G, Color.White.B)
            pDraw.DrawEntity(pText)

        ElseIf cxName = PubString.Override_strName Then
            '画覆盖
            '0圆1线
            Dim ptype = cusEntity.GetLong(PubString.Override_Type)
            pDraw.Color = Layer.LayerOperate.ConvertColorToInt32(Color.White.R, Color.White.G, Color.White.B)
            ' Type 0 draws a circle from a stored center and radius, and type 1 draws a straight
            ' segment from two stored points; any other type value draws nothing.
            If ptype = 0 Then

                Dim pt1 = cusEntity.GetPoint(PubString.Override_Arc_PtCenter)
                Dim rad = cusEntity.GetDouble(PubString.Override_Arc_Radius)
                pDraw.DrawCircle(pt1.x, pt1.y, rad)

            ElseIf ptype = 1 Then


                Dim pt1 = cusEntity.GetPoint(PubString.Override_Line_PtStart)
                Dim pt2 = cusEntity.GetPoint(PubString.Override_Line_PtEnd)

                Dim listtemp As New List(Of PtBugleData)

                listtemp.Add(New PtBugleData(pt1, 0))
                listtemp.Add(New PtBugleData(pt2, 0))
                ' Both vertices have bulge 0, so this goes through DrawPolyline as a straight
                ' line.
                DrawPolyline(pDraw, listtemp)

            End If
            '画序号
        ElseIf cxName = PubString.m_strFhInfoName Then
            ' Marker entity: a filled dot of radius 10 at the stored center, with an optional
            ' index label on top of it.
            Dim strIndex = cusEntity.GetString(PubString.FhInfo_Index)

            Dim pt1 = cusEntity.GetPoint(PubString.FhInfo_Arc_PtCenter)
            Dim ptype = cusEntity.GetLong(PubString.FhInfo_check)


            Dim pgon = MxGraphic.GraphicConstruct.ConstructCircle(pt1, 10)
            ' The circle is converted to a polyline so that its vertices and bulges can be fed
            ' into a hatch loop, the same way the outline hatch is built.
            Dim pl = MxMath.PolylineUtil.NewPolyline(pgon)


            Dim prb As MxDrawResbuf = New MxDrawResbuf
            For index = 0 To pl.NumVerts - 1
                prb.AddPoint(pl.GetPointAt(index))
                prb.AddDouble(pl.GetBulgeAt(index))
            Next


            Dim h As MxDrawHatch = New MxDrawHatch
            h.AppendLoop(2, prb)
            MxGraphic.GraphicEdit.SetHatchTransparency(h, 150)

            ' A check value of 4 draws the dot green; every other value, including the default 0,
            ' draws it red.
            If ptype = 4 Then
                pDraw.Color = Layer.LayerOperate.ConvertColorToInt32(Color.Green.R, Color.Green.G, Color.Green.B)
            Else
                pDraw.Color = Layer.LayerOperate.ConvertColorToInt32(Color.Red.R, Color.Red.G, Color.Red.B)

            End If

            pDraw.DrawEntity(h)

            ' An empty index string skips the label but still leaves the coloured dot.
            If strIndex <> "" Then
                Dim pt = MxGraphic.GraphicConstruct.ConstructText(strIndex, pt1, 0, 10)

                Dim cpt = MxGraphic.GraphicParameter.GetTextCenterPt(pt)

                ' Moving the text from its own center point to the dot center centres the label on
                ' the dot, whatever length the string has.
                pt.Move(cpt, pt1)

                pDraw.Color = Layer.LayerOperate.ConvertColorToInt32(Color.White.R, Color.White.G, Color.White.B)

                pDraw.DrawEntity(pt)
            End If

        ElseIf cxName = PubString.Fh_strName Then

            pDraw.Color = Layer.LayerOperate.ConvertColorToInt32(Color.Red.R, Color.Red.G, Color.Red.B)

            ' Stored counts drive the loops, and each item's keys are formed by appending its
            ' index to a base key (for example the third circle's center key ends in 2), so the
            ' counts must match the keys written on the entity.
            Dim cir_num = cusEntity.GetLong(PubString.Fh_Arc_NUM)
            Dim line_num = cusEntity.GetLong(PubString.Fh_Line_NUM)

            For index = 0 To cir_num - 1
                Dim pt1 = cusEntity.GetPoint(PubString.Fh_Arc_Pt_Center & index)
                Dim prad = cusEntity.GetDouble(PubString.Fh_Arc_Pt_Radius & index)

                pDraw.DrawCircle(pt1.x, pt1.y, prad)
            Next

            For index = 0 To line_num - 1
                Dim pt1 = cusEntity.GetPoint(PubString.Fh_Line_Ptstart & index)
                Dim pt2 = cusEntity.GetPoint(PubString.Fh_Line_PtEnd & index)
                ' The bulge sits on the start vertex, so a nonzero value turns the two-point
                ' polyline into an arc and 0 keeps it straight.
                Dim bgl = cusEntity.GetDouble(PubString.Fh_Arc_Bugle & index)

                Dim listtemp As New List(Of PtBugleData)

                listtemp.Add(New PtBugleData(pt1, bgl))
                listtemp.Add(New PtBugleData(pt2, 0))


                DrawPolyline(pDraw, listtemp)
            Next


        End If

    End Sub

    ''' <summary>
    ''' Turns point and bulge pairs into a world-draw polyline. The loop fills all four buffers with
    ''' one entry per point, so their lengths always match.
    ''' </summary>
    Public Sub DrawPolyline(ByVal pDraw As MxDrawWorldDraw, ByVal listPtBugleData As List(Of PtBugleData))

        Dim pPoints As MxDrawPoints = New MxDrawPoints
        Dim pPtWidthData As MxDrawResbuf = New MxDrawResbuf
        Dim pPtLeftEndWidthData As MxDrawResbuf = New MxDrawResbuf
        Dim pPtRightEndWidthData As MxDrawResbuf = New MxDrawResbuf
        For Each item In listPtBugleData
            pPoints.Add2(item.pt)
            pPtWidthData.AddDouble(2)
            pPtLeftEndWidthData.AddDouble(2)
            ' Only the fourth buffer carries per-vertex data (the bulge); the second and third
            ' receive a constant 2 for every vertex.
            pPtRightEndWidthData.AddDouble(item.bugle)
        Next


        pDraw.DrawPolyline(pPoints, pPtWidthData, pPtLeftEndWidthData, pPtRightEndWidthData)

    End Sub


    ''' <summary>
    ''' Dimensions the outline from its bounding box. A circle gets a single top dimension across
    ''' its width. Any other shape gets horizontal dimensions along the top edge and vertical
    ''' dimensions along the right edge.
    ''' </summary>
    Public Sub DrawDim(ByVal pPolyline As MxDrawPolyline, ByVal pDraw As MxDrawWorldDraw)
        Dim pMinPt As MxDrawPoint = New MxDrawPoint
        Dim pMaxPt As MxDrawPoint = New MxDrawPoint
        pPolyline.GetBoundingBox(pMinPt, pMaxPt)

        If MxMath.PolylineUtil.IsCircle(pPolyline) Then
            Dim pspt As List(Of MxDrawPoint) = New List(Of MxDrawPoint)

            Dim pTop As MxDrawPoint = New MxDrawPoint
            Dim pRight As MxDrawPoint = New MxDrawPoint

            ' For a circle, the top-left and top-right box corners give one span, which DrawBz
            ' labels with the box width.
            pTop.x = pMinPt.x
            pTop.y = pMaxPt.y

            pRight.x = pMaxPt.x
            pRight.y = pMaxPt.y
            pspt.Add(pTop)
            pspt.Add(pRight)

            DrawBz(pspt, True, pDraw)
        Else

            Dim pLeft As MxDrawPoint = New MxDrawPoint
            Dim pRight As MxDrawPoint = New MxDrawPoint
            Dim pTop As MxDrawPoint = New MxDrawPoint
            Dim pButtom As MxDrawPoint = New MxDrawPoint

            ' Reference lines: a horizontal one at the box top, reaching 10 past each side, and a
            ' vertical one at the box right, from 10 below to 10 above. Despite their names, pTop
            ' lies at the low end and pButtom at the high end.
            pLeft.x = pMinPt.x - 10
            pLeft.y = pMaxPt.y

            pRight.x = pMaxPt.x + 10
            pRight.y = pMaxPt.y

            pTop.x = pMaxPt.x
            pTop.y = pMinPt.y - 10

            pButtom.x = pMaxPt.x
            pButtom.y = pMaxPt.y + 10


            '排布线数据
            Dim ppl = New List(Of MxDrawEntity)


            ppl.Add(pPolyline)

            Dim plineTemp As New List(Of MxDrawLine)
            Dim parcTemp As New List(Of MxDrawArc)
            Dim pcirTemp As New List(Of MxDrawCircle)
            ' Splits the outline into separate line and arc entities; circles are collected but
            ' not used here.
            MxDbOperation.GetCxLineAndCxArc(CadObj, ppl, plineTemp, parcTemp, pcirTemp)

            '上边
            Dim listPtTopData As New List(Of MxDrawPoint)
            Dim listPtDownData As New List(Of MxDrawPoint)

            ' Each segment endpoint is dropped perpendicularly onto both reference lines. For
            ' example, a box from (0,0) to (400,600) gives x=0 and x=400 on the line y=600, and
            ' y=0 and y=600 on the line x=400.
            For Each item In plineTemp

                Dim pedi = MxMath.GeometryMath.GetPedalPoint(item.StartPoint.x, item.StartPoint.y, pLeft.x, pLeft.y, pRight.x, pRight.y)
                listPtTopData.Add(pedi)


                Dim pedie = MxMath.GeometryMath.GetPedalPoint(item.EndPoint.x, item.EndPoint.y, pLeft.x, pLeft.y, pRight.x, pRight.y)
                listPtTopData.Add(pedie)

                Dim pedid = MxMath.GeometryMath.GetPedalPoint(item.StartPoint.x, item.StartPoint.y, pTop.x, pTop.y, pButtom.x, pButtom.y)
                listPtDownData.Add(pedid)

                Dim pediee = MxMath.GeometryMath.GetPedalPoint(item.EndPoint.x, item.EndPoint.y, pTop.x, pTop.y, pButtom.x, pButtom.y)
                listPtDownData.Add(pediee)

            Next

            ' Arcs contribute only their endpoints, so each arc is dimensioned by its chord span.
            For Each item In parcTemp
                Dim medi = MxMath.GeometryMath.GetPedalPoint(item.GetStartPoint.x, item.GetStartPoint.y, pLeft.x, pLeft.y, pRight.x, pRight.y)
                listPtTopData.Add(medi)


                Dim mediey = MxMath.GeometryMath.GetPedalPoint(item.GetEndPoint.x, item.GetEndPoint.y, pLeft.x, pLeft.y, pRight.x, pRight.y)
                listPtTopData.Add(mediey)


                Dim medin = MxMath.GeometryMath.GetPedalPoint(item.GetStartPoint.x, item.GetStartPoint.y, pTop.x, pTop.y, pButtom.x, pButtom.y)
                listPtDownData.Add(medin)


                Dim mediend = MxMath.GeometryMath.GetPedalPoint(item.GetEndPoint.x, item.GetEndPoint.y, pTop.x, pTop.y, pButtom.x, pButtom.y)
                listPtDownData.Add(mediend)
            Next

            Dim pSort As SortPt1 = New SortPt1
            Dim plSort As SortPt2 = New SortPt2


            ' Neighbouring segments share endpoints, so duplicates are removed before sorting;
            ' otherwise DrawBz would draw zero-length dimensions.
            ExSamePt(listPtTopData)
            ExSamePt(listPtDownData)
            ' SortPt1 orders the top points by x from right to left, and SortPt2 orders the side
            ' points by y from top to bottom. In the box example this gives (400,600),(0,600) and
            ' (400,600),(400,0), which become dimensions 400 and 600.
            listPtTopData.Sort(pSort)
            listPtDownData.Sort(plSort)

            DrawBz(listPtTopData, True, pDraw)
            DrawBz(listPtDownData, False, pDraw)

        End If
    End Sub

    ''' <summary>
    ''' Consumes listPt from the front and draws one green dimension between each consecutive pair,
    ''' so the caller's list is empty afterwards. A list with zero or one point draws nothing.
    ''' </summary>
    Private Sub DrawBz(ByVal listPt As List(Of MxDrawPoint), ByVal isTop As Boolean, ByVal pDraw As MxDrawWorldDraw)
        Dim pPtTemp As MxDrawPoint = Nothing
        While (listPt.Count <> 0)
            If Not pPtTemp Is Nothing Then
                ' CInt rounds the distance to the nearest whole number, so the text shows integer
                ' lengths.
                Dim dmlength As Integer = CInt(pPtTemp.DistanceTo(listPt(0)))

                Dim sdml As String = CStr(dmlength)
                ' A throwaway text at the origin is built only to measure how wide the label will
                ' be, so the real text can be centred.
                Dim ptxt As MxDrawText = MxGraphic.GraphicConstruct.ConstructText(sdml, New MxDrawPoint, 0, 20)

                Dim dTextLength = MxGraphic.GraphicParameter.GetTextLength(ptxt)
                pDraw.Color = Layer.LayerOperate.ConvertColorToInt32(0, 255, 0)
                If isTop Then
                    ' GetLineBoundPoints must return exactly four points, or that pair is skipped.
                    ' The top and side branches pass 100 in different argument positions, and each
                    ' branch draws between different pairs of the returned points.
                    Dim plists = MxMath.GeometryMath.GetLineBoundPoints(pPtTemp, listPt(0), 0, 0, 100, 0)
                    If Not plists Is Nothing AndAlso plists.Count = 4 Then
                        pDraw.DrawLine(plists.Item(0).x, plists.Item(0).y, plists.Item(1).x, plists.Item(1).y)
                        ' These lines and the text are shifted by 1 in y, while the side branch
                        ' shifts by 1 in x.
                        pDraw.DrawLine(plists.Item(3).x, (plists.Item(3).y + 1), plists.Item(0).x, (plists.Item(0).y + 1))
                        pDraw.DrawLine(plists.Item(1).x, (plists.Item(1).y + 1), plists.Item(2).x, (plists.Item(2).y + 1))

                        Dim pTextPt = MxMath.GeometryMath.GetCenterPoint(plists.Item(0), plists.Item(1))
                        pTextPt.y = pTextPt.y + 1
                        ' Moving left by half the measured width centres the horizontal text on
                        ' the midpoint.
                        pTextPt.x = pTextPt.x - dTextLength / 2


                        Dim pTextPts = MxGraphic.GraphicConstruct.ConstructText(sdml, pTextPt, 0, 20)

                        pDraw.DrawEntity(pTextPts)

                    End If

                Else


                    ' Side dimensions use text rotated 90 degrees, so the half-width offset below
                    ' is applied along y instead of x.
                    Dim plists = MxMath.GeometryMath.GetLineBoundPoints(pPtTemp, listPt(0), 100, 0, 0, 0)
                    If Not plists Is Nothing AndAlso plists.Count = 4 Then
                        pDraw.DrawLine(plists.Item(3).x, plists.Item(3).y, plists.Item(2).x, plists.Item(2).y)
                        pDraw.DrawLine(plists.Item(0).x + 1, plists.Item(0).y, plists.Item(3).x + 1, plists.Item(3).y)
                        pDraw.DrawLine(plists.Item(1).x + 1, plists.Item(1).y, plists.Item(2).x + 1, plists.Item(2).y)


                        Dim pCPt = MxMath.GeometryMath.GetCenterPoint(plists.Item(2), plists.Item(3))
                        pCPt.x = pCPt.x - 1
                        pCPt.y = pCPt.y - dTextLength / 2

                        'Text_Extension_Rotating
                        Dim pText = MxGraphic.GraphicConstruct.ConstructText(sdml, pCPt, 90, 20)

                        pDraw.DrawEntity(pText)


                    End If
                End If

            End If
            ' The current point becomes the start of the next span before it is removed from the
            ' list.
            pPtTemp = listPt(0)
            listPt.Remove(listPt(0))
        End While

    End Sub
    '排除插入重复的点
    Public Sub ExSamePt(ByRef listPt As List(Of MxDrawPoint))
        ' Removes points that lie within distance 1 of some other point. Only the index advances
        ' when nothing is removed, so in a cluster the earlier copies are dropped until one point
        ' is left.
        Dim i As Integer = 0
        While i <= listPt.Count - 1
            Dim pFlag = False
            For Each itempt In listPt
                ' Equal hash codes are treated as the same entry, so a point is not matched
                ' against itself.
                If itempt.GetHashCode = listPt(i).GetHashCode Then
                    Continue For
                End If
                If MxMath.GeometryMath.IsSamePoint(itempt, listPt(i), 1) Then
                    pFlag = True
                    Exit For
                End If

            Next
            If pFlag Then
                ' i stays the same after a removal, because the next element has shifted into
                ' position i.
                listPt.Remove(listPt(i))
            Else
                i = i + 1
            End If
        End While
    End Sub

    ''' <summary>
    ''' Left empty, as are the grip, osnap, grip-move and transform handlers below.
    ''' </summary>
    Public Overrides Sub CxCustom_getGeomExtents(ByVal cusEntity As MxDrawCustomEntity, ByVal e As _DMxDrawXEvents_CustomEntity_getGeomExtentsEvent)

    End Sub

    Public Overrides Sub CxCustom_getGripPoints(ByVal cusEntity As MxDrawCustomEntity, ByVal e As _DMxDrawXEvents_CustomEntity_getGripPointsEvent)

    End Sub

    Public Overrides Sub CxCustom_getOsnapPoints(ByVal cus As MxDrawCustomEntity, ByVal e As _DMxDrawXEvents_CustomEntity_getOsnapPointsEvent)

    End Sub

    Public Overrides Sub CxCustom_moveGripPointsAt(ByVal cus As MxDrawCustomEntity, ByVal e As _DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent)


    End Sub

    Public Overrides Sub CxCustom_transformBy(ByVal cus As MxDrawCustomEntity, ByVal e As _DMxDrawXEvents_CustomEntity_transformByEvent)

    End Sub

    ''' <summary>
    ''' Pairs a vertex with the bulge of the segment that starts at it, in the order DrawPolyline
    ''' consumes.
    ''' </summary>
    Public Class PtBugleData
        Public Sub New(ByVal pPt As MxDrawPoint, ByVal pBugle As Double)
            pt = pPt
            bugle = pBugle

        End Sub
        Public pt As MxDrawPoint
        Public bugle As Double
    End Class

    Public Class SortPt1
        Implements IComparer(Of MxDrawPoint)
        ''' <summary>
        ''' Returns 1 when x lies further left, so sorting puts larger x first; points with equal x
        ''' compare as 0.
        ''' </summary>
        Public Function Compare(x As MxDrawPoint, y As MxDrawPoint) As Integer Implements IComparer(Of MxDrawPoint).Compare
            If x.x < y.x Then
                Return 1
            End If
            If x.x > y.x Then
                Return -1
            End If

            Return 0
        End Function
    End Class

    Public Class SortPt2
        Implements IComparer(Of MxDrawPoint)
        ''' <summary>
        ''' Same descending order as SortPt1, but on y, so higher points come first.
        ''' </summary>
        Public Function Compare(x As MxDrawPoint, y As MxDrawPoint) As Integer Implements IComparer(Of MxDrawPoint).Compare
            If x.y < y.y Then
                Return 1
            End If
            If x.y > y.y Then
                Return -1
            End If

            Return 0
        End Function

    End Class

End Class
End Namespace
