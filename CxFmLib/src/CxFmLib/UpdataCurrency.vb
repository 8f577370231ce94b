' Recognises structural members in selected CAD geometry: it splits a selection into straight and
' arc edges, groups collinear lines and near-concentric arcs into rows, merges each row into one
' spanning line or arc, and pairs parallel edges to get a centre line or centre arc with a width,
' attaching any parallel size text found nearby. Alongside this it filters selections against
' foundation, pole and axis regions, traces closed outlines from polylines, hatches, solids and
' blocks, and builds names by joining filter-matching text with neighbouring text. The
' name-building path shares state in four fields that GetMcdName and GetGjName reset before
' TextSelText and SelText read them. Several steps consume their input lists or erase temporary
' exploded entities from the drawing, and results are held in small data classes that SortLine and
' the comparer classes order.
Imports MxDrawXLib
Imports RaldaZa
Imports RaldaZa.MxBase
Imports Common.Constant

Namespace CxFmLib
''' <summary>
''' Instances carry name-search state in the fields below; GetMcdName and GetGjName overwrite it on
''' each call, and TextSelText and SelText read it, so those private methods only work after one of
''' the two has run.
''' </summary>
Public Class UpdataCurrency
    ''' <summary>
    ''' Object IDs of texts already taken into a name: the seed text itself and every neighbour
    ''' SelText appended, so no text is appended twice within one GetMcdName or GetGjName call.
    ''' </summary>
    Dim hashID As HashSet(Of Long)
    'cxtext list
    Dim listCxText As List(Of BelneVia.Geometry.CxText)
    ''' <summary>
    ''' Filter from the last GetMcdName or GetGjName call; a text passes when Contains returns True,
    ''' and SelText treats reaching any unused passing text as the start of another name.
    ''' </summary>
    Dim currFilterClass As RenraRio.FilterClass

    ''' <summary>
    ''' Recreated for each name search; when AddText returns False the caller skips that text, so
    ''' this object is what keeps one seed text from being used twice.
    ''' </summary>
    Protected Property mSameTextEntityCalss As DorroVio.SameTextEntityCalss

    ''' <summary>
    ''' 获取原位标注
    ''' </summary>
    ''' <param name="LRotation"></param>
    ''' <param name="temPolyline"></param>
    ''' <param name="listText"></param>
    ''' <returns></returns>
    Public Function GetInSituAnnotation(LRotation As Double, temPolyline As MxDrawPolyline, listText As List(Of MxDrawEntity)) As OutPutData
        ' Scans candidate texts for one lying inside temPolyline, judged by the centre of its
        ' bounding box, and running parallel to LRotation, then parses its size string into width
        ' and height. When several texts qualify the last one in listText wins; when none does,
        ' the returned object keeps Isa = Nothing and both sizes 0. Every entity whose centre
        ' falls inside the polygon is cast to MxDrawText, so listText is expected to hold text
        ' only, as GetBeamOrFBeam provides.
        GetInSituAnnotation = New OutPutData
        For Each aEntity As MxDrawEntity In listText
            Dim minPt As New MxDrawPoint
            Dim maxPt As New MxDrawPoint
            aEntity.GetBoundingBox(minPt, maxPt)
            Dim midPt As MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetCenterPoint(minPt, maxPt)
            If RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon(midPt, temPolyline) Then
                Dim aText As MxDrawText = aEntity
                Dim rotation As Double = aText.Rotation
                ' LRotation comes from GetLineRadian, so the difference is in radians. |sin(diff)|
                ' <= 0.05 accepts differences within about 2.9 degrees of 0 or of 180 degrees, so
                ' upside-down text also matches: LRotation 0 with rotation pi gives sin = 0 and
                ' passes, while a 10 degree difference gives about 0.17 and fails.
                If Math.Abs(Math.Sin(LRotation - rotation)) <= 0.05 Then
                    Dim nameStr As String = aText.TextString.Trim
                    ' Only text matching the size pattern counts; other parallel text inside the
                    ' polygon is ignored and does not clear an earlier match.
                    If BelneVia.RegexClass.RegexSize.IsMatch(nameStr) Then
                        Dim isaSizeW As Double = 0
                        Dim isaSizeH As Double = 0
                        BelneVia.RegexClass.SplitSizeStr(nameStr, isaSizeW, isaSizeH)
                        GetInSituAnnotation.IsaSizeW = isaSizeW
                        GetInSituAnnotation.IsaSizeH = isaSizeH
                        GetInSituAnnotation.Isa = aText
                    End If
                End If
            End If

        Next

    End Function

    ''' <summary>
    ''' Result of GetBeamOrFBeam: OutPut holds one entry per pair of straight edges, OutPutArc one
    ''' per pair of arc edges.
    ''' </summary>
    Public Class Opd
        Public OutPut As List(Of OutPutData)
        Public OutPutArc As List(Of OutPutDataArc)
    End Class

    ''' <summary>
    ''' One straight member found by pairing two parallel edges: FzLine is the centre line between
    ''' them, Width their perpendicular spacing, and Isa with its two sizes the size text found near
    ''' the centre line, if any.
    ''' </summary>
    Public Class OutPutData
        Public Isa As MxDrawText
        Public IsaSizeW As Double
        Public IsaSizeH As Double
        Public FzLine As MxDrawLine
        Public Width As Double
    End Class

    ''' <summary>
    ''' One curved member from GetArcLline; that method fills OutArc (the centre arc), Bulge and
    ''' Width, leaving Isa and the sizes at their defaults.
    ''' </summary>
    Public Class OutPutDataArc
        Public Isa As MxDrawText
        Public IsaSizeW As Double
        Public IsaSizeH As Double
        Public Width As Double
        Public OutArc As BelneVia.Geometry.CxArc
        Public Bulge As Double
    End Class

    ''' <summary>
    ''' One curved member from GetArcGJ, where Width is the difference of the two edge radii and
    ''' OutArc lies at their mean radius.
    ''' </summary>
    Public Class OutPutDataArcALL
        Public Property Width As Double
        Public Property OutArc As BelneVia.Geometry.CxArc
        Public Property Bulge As Double
    End Class

    ''' <summary>
    ''' 获取梁或楼板数据
    ''' </summary>
    ''' <param name="selObj">所有选择的实体</param>
    ''' <param name="componentType">类型： 0-梁 1-拱板</param>
    Public Function GetBeamOrFBeam(selObj As List(Of MxDrawEntity), componentType As String, width As Double, isKSelect As Boolean) As Opd
        ' Gathers every text on the drawing regions the layer manager returns for the active floor
        ' and componentType; a Nothing region list leaves listStrObj empty, so no size text can be
        ' matched later.
        Dim layerMgr As New RenraRio.LayerManager(m_DbM.CptCadObj)
        Dim strOjbLayer As List(Of RenraRio.DrawingRegion) = layerMgr.GetIDGroups(m_UiM.ActivityFloor, componentType)
        Dim listStrObj As New List(Of MxDrawEntity)
        If Not strOjbLayer Is Nothing Then
            For Each item As RenraRio.DrawingRegion In strOjbLayer
                Dim allStrObj As List(Of MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetAllEntity1(item.ToStr, ConstStr.MxDraw.TEXT)
                If Not allStrObj Is Nothing Then
                    listStrObj.AddRange(allStrObj)
                End If
            Next
        End If
        ' Keeps only region texts that are also in the selection, matched by handle; each text is
        ' added at most once because the inner loop exits on its first match. The cost grows with
        ' the product of the two list sizes.
        Dim listText As New List(Of MxDrawEntity)
        For Each itemGh As MxDrawEntity In listStrObj
            For Each itemSel As MxDrawEntity In selObj
                If itemSel.handle = itemGh.handle Then
                    listText.Add(itemGh)
                    Exit For
                End If
            Next
        Next
        'CxLine,list
        Dim allLine As New List(Of BelneVia.Geometry.CxLine)
        'CxArc,list
        Dim allArcLine As New List(Of BelneVia.Geometry.CxArc)

        ' Splits the selection into straight and arc edges; block references are exploded here and
        ' their temporary pieces erased from the drawing.
        GetCxLineAndCxArc(selObj, allLine, allArcLine)

        '圆弧
        Dim ArcLineList As List(Of OutPutDataArc) = GetArcLline(allArcLine, listText, width, isKSelect)

        '直线
        Dim reCol As Collection = GetLines(allLine, width, isKSelect)

        ''输出
        Dim listOutPut As New List(Of OutPutData)
        ' Each reCol entry is a two-line list built by the pairing step: index 0 is the line taken
        ' first from the merged list, index 1 its parallel partner.
        For Each currIJD As List(Of MxDrawLine) In reCol
            Dim fzLine1 As MxDrawLine = currIJD(0)
            Dim fzLine2 As MxDrawLine = currIJD(1)

            ' Projects both ends of fzLine1 onto fzLine2's line; GetMaxLenTwoPoint then picks two
            ' of these four points on that line, and they are dropped back onto fzLine1. Example:
            ' fzLine1 (0,0)-(1000,0) and fzLine2 (200,300)-(1500,300) give feet (0,300) and
            ' (1000,300); if the farthest pair (0,300)-(1500,300) is chosen, its feet on fzLine1
            ' are (0,0) and (1500,0), so the member spans both edges.
            Dim pOpt As MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalPoint(fzLine1.StartPoint.x, fzLine1.StartPoint.y, fzLine2.StartPoint.x, fzLine2.StartPoint.y, fzLine2.EndPoint.x, fzLine2.EndPoint.y)
            Dim pOpt2 As MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalPoint(fzLine1.EndPoint.x, fzLine1.EndPoint.y, fzLine2.StartPoint.x, fzLine2.StartPoint.y, fzLine2.EndPoint.x, fzLine2.EndPoint.y)


            Dim LinePt As MxDrawPoints = RaldaZa.MxBase.MxMath.GeometryMath.GetMaxLenTwoPoint(pOpt, pOpt2, fzLine2.StartPoint, fzLine2.EndPoint)
            Dim LinePt2 As MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalPoint(LinePt.Item(0).x, LinePt.Item(0).y, fzLine1.StartPoint.x, fzLine1.StartPoint.y, fzLine1.EndPoint.x, fzLine1.EndPoint.y)
            Dim LinePt3 As MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetPedalPoint(LinePt.Item(1).x, LinePt.Item(1).y, fzLine1.StartPoint.x, fzLine1.StartPoint.y, fzLine1.EndPoint.x, fzLine1.EndPoint.y)

            ' Width is the gap between the first chosen point and its foot on fzLine1, which is
            ' the edge spacing; 300 in the example above.
            Dim lineWidth As Double = RaldaZa.MxBase.MxMath.GeometryMath.CalcDistance(LinePt.Item(0), LinePt2, False)

            ' The centre line joins the midpoints of the two point-and-foot pairs;
            ' (0,150)-(1500,150) in the example.
            Dim CPt1 As MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetCenterPoint(LinePt.Item(0), LinePt2)
            Dim CPt2 As MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetCenterPoint(LinePt.Item(1), LinePt3)
            Dim CLine As MxDrawLine = New MxDrawLine
            CLine.StartPoint = CPt1
            CLine.EndPoint = CPt2
            Dim llineRadian As Double = RaldaZa.MxBase.MxMath.GeometryMath.GetLineRadian(CPt1, CPt2)

            ' Builds a closed search band with offset 1000 around the centre line and looks there
            ' for size text whose rotation matches the centre line's direction llineRadian.
            Dim llineRPt As MxDrawPoints = RaldaZa.MxBase.MxMath.GeometryMath.GetLineBoundPoints(CPt1, CPt2, 1000)
            Dim llinePly As MxDrawPolyline = RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(llineRPt, True)
            ' GetInSituAnnotation returns a fresh object per pair, so setting FzLine and Width on
            ' it does not touch other entries.
            Dim CurrOutPus As OutPutData = GetInSituAnnotation(llineRadian, llinePly, listText)
            CurrOutPus.FzLine = CLine
            CurrOutPus.Width = lineWidth
            listOutPut.Add(CurrOutPus)
        Next
        ' Straight and arc results are returned together; either list can be empty.
        Dim d As Opd = New Opd()
        d.OutPut = listOutPut
        d.OutPutArc = ArcLineList
        Return d
    End Function

    '获取圆弧弧度
    Public Function GetArcEAngle(arc As BelneVia.Geometry.CxArc) As Double
        ' Returns the larger of the two endpoint angles, each from GetLineAngle on an endpoint and
        ' the centre, so the result ignores which end the arc stores as its start. GetArcSAngle,
        ' GetArcEPoint and GetArcSPoint use the same two angles, so an endpoint called S always
        ' has the smaller angle and E the larger.
        Dim sAngle As Double = RaldaZa.MxBase.MxMath.GeometryMath.GetLineAngle(arc.GetStartPoint, arc.Center)
        Dim eAngle As Double = RaldaZa.MxBase.MxMath.GeometryMath.GetLineAngle(arc.GetEndPoint, arc.Center)
        If sAngle < eAngle Then
            Return eAngle
        Else
            Return sAngle
        End If
    End Function
    '获取圆弧弧度
    Public Function GetArcSAngle(arc As BelneVia.Geometry.CxArc) As Double
        ' Smaller of the two endpoint angles; with endpoint angles 300 and 30 it returns 30,
        ' whichever end produced it.
        Dim sAngle As Double = RaldaZa.MxBase.MxMath.GeometryMath.GetLineAngle(arc.GetStartPoint, arc.Center)
        Dim eAngle As Double = RaldaZa.MxBase.MxMath.GeometryMath.GetLineAngle(arc.GetEndPoint, arc.Center)
        If sAngle > eAngle Then
            Return eAngle
        Else
            Return sAngle
        End If
    End Function

    '获取圆弧弧度
    Public Function GetArcEPoint(arc As BelneVia.Geometry.CxArc) As MxDrawPoint
        ' Returns the endpoint whose angle is larger, matching GetArcEAngle; on equal angles it
        ' returns the stored start point.
        Dim sAngle As Double = RaldaZa.MxBase.MxMath.GeometryMath.GetLineAngle(arc.GetStartPoint, arc.Center)
        Dim eAngle As Double = RaldaZa.MxBase.MxMath.GeometryMath.GetLineAngle(arc.GetEndPoint, arc.Center)
        If sAngle < eAngle Then
            Return arc.GetEndPoint
        Else
            Return arc.GetStartPoint
        End If
    End Function

    '获取圆弧弧度
    Public Function GetArcSPoint(arc As BelneVia.Geometry.CxArc) As MxDrawPoint
        ' Returns the endpoint whose angle is smaller, matching GetArcSAngle; on equal angles it
        ' returns the stored start point.
        Dim sAngle As Double = RaldaZa.MxBase.MxMath.GeometryMath.GetLineAngle(arc.GetStartPoint, arc.Center)
        Dim eAngle As Double = RaldaZa.MxBase.MxMath.GeometryMath.GetLineAngle(arc.GetEndPoint, arc.Center)
        If sAngle > eAngle Then
            Return arc.GetEndPoint
        Else
            Return arc.GetStartPoint
        End If
    End Function

    '判断两弧线是否相交
    Public Function IsIntersectArc(arcObjA As BelneVia.Geometry.CxArc, arcObjB As BelneVia.Geometry.CxArc) As Boolean
        ' Treats two arcs as touching when either one is found by a drawing query for arcs within
        ' 25 units of the other's S-point, the smaller-angle end from GetArcSPoint. Both arcs must
        ' exist in the drawing, since the check compares drawing object IDs with the arcs' Id.
        IsIntersectArc = False
        Dim pointA As MxDrawPoint = Me.GetArcSPoint(arcObjA)
        Dim pointB As MxDrawPoint = Me.GetArcSPoint(arcObjB)
        Dim AObj As List(Of MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityOfPoint(pointA, 25, , ConstStr.MxDraw.Filter.ARC)
        Dim BObj As List(Of MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityOfPoint(pointB, 25, , ConstStr.MxDraw.Filter.ARC)
        ' The scans do not stop on a hit and nothing resets the flag, so the result is True when
        ' either direction finds the other arc.
        If Not AObj Is Nothing Then
            For Itemi As Integer = 0 To AObj.Count - 1
                If AObj(Itemi).ObjectID = arcObjB.Id Then
                    IsIntersectArc = True
                End If
            Next
        End If
        If Not BObj Is Nothing Then
            For Itemi As Integer = 0 To BObj.Count - 1
                If BObj(Itemi).ObjectID = arcObjA.Id Then
                    IsIntersectArc = True
                End If
            Next
        End If
    End Function
    '分解刀具，获取直线
    Public Function GetExplodeObj1(entityObj As MxDrawEntity) As List(Of MxDrawLine)
        '分解刀具，获取直线
        Dim listExp As List(Of MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicParameter.ExplodeEntity(m_DbM.CptCadObj, entityObj, False)
        ' Explodes the entity and flattens the pieces into lines: polylines are split into
        ' segments and then erased, lines are kept as they are, and every other piece is erased.
        ' GetCxLineAndCxArc erases the returned lines after copying them.
        Dim listLines As New List(Of MxDrawLine)
        For Each itemExp As MxDrawEntity In listExp
            If TypeOf itemExp Is MxDrawPolyline Then
                Dim ppl As MxDrawPolyline = itemExp
                Dim lines As List(Of MxDrawLine) = RaldaZa.MxBase.MxMath.PolylineUtil.ToLines(itemExp)
                For Each l As MxDrawLine In lines
                    listLines.Add(l)
                Next
                ppl.Erase()
            ElseIf TypeOf itemExp Is MxDrawLine Then
                Dim pCurve As MxDrawLine = itemExp
                listLines.Add(pCurve)
            Else
                itemExp.Erase()
            End If
        Next

        ' Returns Nothing rather than an empty list when no lines came out, so callers must test
        ' for Nothing.
        If listLines.Count > 0 Then
            Return listLines
        Else
            Return Nothing
        End If
    End Function

    '获取弧线
    Public Function GetArcLline(ByVal arcLineList As List(Of BelneVia.Geometry.CxArc), listText As List(Of MxDrawEntity), width As Double, isKSelect As Boolean) As List(Of OutPutDataArc)
        ' Arc-edge pipeline: group arcs into rows (GetSameRowArcL), merge each row into one
        ' spanning arc (GetMaxEArc), pair parallel arcs (GetReCol), then derive a centre arc and
        ' width for each pair.
        Dim CurrOutPutArc As New List(Of OutPutDataArc)
        Dim sameRowArcL As List(Of List(Of BelneVia.Geometry.CxArc)) = GetSameRowArcL(arcLineList)

        Dim maxEArc As List(Of BelneVia.Geometry.CxArc) = GetMaxEArc(sameRowArcL)
        ' Without isKSelect the pairing runs with width 0, the same value GetArcGJ passes through
        ' GetReCol's default.
        If Not isKSelect Then
            width = 0
        End If
        ' GetReCol drains maxEArc and returns only paired arcs; an arc with no partner produces no
        ' output.
        Dim reColl As Collection = GetReCol(maxEArc, width)

        For Each currIJD As List(Of BelneVia.Geometry.CxArc) In reColl

            Dim fzLine1 As BelneVia.Geometry.CxArc = currIJD(0)
            Dim fzLine2 As BelneVia.Geometry.CxArc = currIJD(1)


            ' Width is the distance from fzLine2's start point to the closest point GetClosePt
            ' finds on fzLine1; for concentric overlapping arcs of radius 1000 and 800 this is
            ' 200.
            Dim pOpt As MxDrawPoint = fzLine1.GetClosePt(fzLine2.GetStartPoint, True)
            Dim arcWidth As Double = pOpt.DistanceTo(fzLine2.GetStartPoint)

            ' The centre arc comes from GetParallelCenterArc on the pair, and its bulge is
            ' computed from that arc's start and end angles.
            Dim pOutArc As BelneVia.Geometry.CxArc = BelneVia.Geometry.FMMath.GetParallelCenterArc(currIJD(0), currIJD(1))
            Dim ppBulge As Double = RaldaZa.MxBase.MxMath.PolylineUtil.GetBulge(pOutArc.StartAngle, pOutArc.EndAngle)
            Dim CurrOutPus As OutPutDataArc = New OutPutDataArc
            CurrOutPus.Bulge = ppBulge
            CurrOutPus.OutArc = pOutArc
            CurrOutPus.Width = arcWidth
            CurrOutPutArc.Add(CurrOutPus)
        Next
        Return CurrOutPutArc
    End Function

    ''' <summary>
    ''' 获取圆弧宽度
    ''' </summary>
    ''' <param name="pArc"></param>
    ''' <param name="pArcOther"></param>
    ''' <param name="widthRadius">wall的宽度</param>
    ''' <param name="cArcRadius">中心圆弧半径</param>
    Private Sub GetWidth(pArc As BelneVia.Geometry.CxArc, pArcOther As BelneVia.Geometry.CxArc, ByRef widthRadius As Double, ByRef cArcRadius As Double)
        ' Finds the radial gap between pArc and pArcOther along the ray through pArc's mid-angle.
        ' The helper arc runs from StartAngle to the mean of StartAngle and EndAngle, so its end
        ' point is pArc's midpoint; the line from the centre to that point is then intersected
        ' with both arcs.
        Dim pArc1 As MxDrawArc = RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructArc(pArc.StartAngle, (pArc.StartAngle + pArc.EndAngle) / 2, pArc.Center, pArc.Radius)
        Dim line1 As MxDrawLine = RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructLine(pArc.Center, pArc1.GetEndPoint)
        ' pArc is intersected with only the line extended, giving one point; pArcOther is
        ' intersected with both extended, which meets the line twice, and the nearer of those two
        ' points to pArc's point is used.
        Dim aPoits As MxDrawPoints = line1.IntersectWith(pArc.mEntity, MCAD_McExtendOption.MC_EXTEND_THIS_ENT)
        Dim aPoitsOher As MxDrawPoints = line1.IntersectWith(pArcOther.mEntity, MCAD_McExtendOption.MC_EXTEND_BOTH)
        ' Any other intersection count leaves both ByRef outputs as the caller set them.
        If Not aPoits Is Nothing AndAlso aPoits.Count = 1 AndAlso Not aPoitsOher Is Nothing AndAlso aPoitsOher.Count = 2 Then
            Dim ljcPoint As MxDrawPoint = New MxDrawPoint
            Dim disFirst As Double = aPoits.Item(0).DistanceTo(aPoitsOher.Item(0))
            Dim disSecond As Double = aPoits.Item(0).DistanceTo(aPoitsOher.Item(1))
            If disFirst > disSecond Then
                ljcPoint.x = aPoitsOher.Item(1).x
                ljcPoint.y = aPoitsOher.Item(1).y
            Else
                ljcPoint.x = aPoitsOher.Item(0).x
                ljcPoint.y = aPoitsOher.Item(0).y
            End If

            '获取中心圆弧的半径
            Dim disF As Double = aPoits.Item(0).DistanceTo(pArc.Center)
            ' disF and disS are the two radii measured from pArc's centre. Example: pArc radius
            ' 1000 and pArcOther 800 give widthRadius 200 and cArcRadius 1000 - 100 = 900, midway
            ' between the edges; pArcOther 1200 takes the else branch and gives 200 and 1100.
            Dim disS As Double = ljcPoint.DistanceTo(pArc.Center)
            If disF > disS Then
                widthRadius = disF - disS
                cArcRadius = pArc.Radius - (widthRadius / 2)
            Else
                widthRadius = disS - disF
                cArcRadius = pArc.Radius + (widthRadius / 2)
            End If

            Return
        End If
        Return
    End Sub

    ''' <summary>
    ''' 地梁火工 获取弧线 共同形成梁
    ''' </summary>
    ''' <param name="arcLineList"></param>
    ''' <returns></returns>
    Public Function GetArcGJ(ByVal arcLineList As List(Of BelneVia.Geometry.CxArc)) As List(Of OutPutDataArcALL)
        ' Same row, merge and pair pipeline as GetArcLline, but pairing uses GetReCol's default
        ' width 0 and the width and centre radius come straight from the two radii.
        Dim CurrOutPutArc As New List(Of OutPutDataArcALL)
        Dim sameRowArcL As List(Of List(Of BelneVia.Geometry.CxArc)) = GetSameRowArcL(arcLineList)
        Dim maxEArc As List(Of BelneVia.Geometry.CxArc) = GetMaxEArc(sameRowArcL)
        Dim reColl As Collection = GetReCol(maxEArc)

        For Each currIJD As List(Of BelneVia.Geometry.CxArc) In reColl

            Dim fzLine1 As BelneVia.Geometry.CxArc = currIJD(0)
            Dim fzLine2 As BelneVia.Geometry.CxArc = currIJD(1)

            Dim sAngle As Double = Nothing
            Dim eAngle As Double = Nothing
            ' sWidth is the radius difference; the output arc takes its angles from the
            ' larger-radius arc and its centre from fzLine1, which assumes the pair is concentric.
            Dim sWidth As Double = Math.Abs(fzLine1.Radius - fzLine2.Radius)
            Dim pRadius As Double = Nothing
            If fzLine1.Radius > fzLine2.Radius Then
                pRadius = fzLine1.Radius
                sAngle = fzLine1.StartAngle
                eAngle = fzLine1.EndAngle
            Else
                pRadius = fzLine2.Radius
                sAngle = fzLine2.StartAngle
                eAngle = fzLine2.EndAngle
            End If

            ' Centre radius is the larger radius minus half the difference, which is the mean
            ' radius: radii 1200 and 1000 give sWidth 200 and llRadius 1100.
            Dim nRadius As Double = sWidth / 2
            Dim llRadius As Double = pRadius - nRadius

            Dim fzLine1SPt As MxDrawPoint = GetArcSPoint(fzLine1)
            Dim fzLine2SPt As MxDrawPoint = GetArcSPoint(fzLine2)
            Dim fzLine1EPt As MxDrawPoint = GetArcEPoint(fzLine1)
            Dim fzLine2EPt As MxDrawPoint = GetArcEPoint(fzLine2)

            'fzLine1起点角度
            Dim fzLine1SPtAngle As Double = GetArcSAngle(fzLine1)
            Dim fzLine2SPtAngle As Double = GetArcSAngle(fzLine2)
            'fzLine1终点角度
            Dim fzLine1EPtAngle As Double = GetArcEAngle(fzLine1)
            Dim fzLine2EPtAngle As Double = GetArcEAngle(fzLine2)


            Dim fzLine1SMapP As MxDrawPoint = New MxDrawPoint
            Dim fzLine2SMapP As MxDrawPoint = New MxDrawPoint

            Dim fzLine1ESMapP As MxDrawPoint = New MxDrawPoint
            Dim fzLine2ESMapP As MxDrawPoint = New MxDrawPoint

            'fz1起点离fz2起点
            If fzLine1SPtAngle > fzLine2SPtAngle Then
                fzLine1SMapP = fzLine1.GetClosePt(fzLine2SPt, True)
                fzLine2SMapP = RaldaZa.MxBase.MxMath.GeometryMath.GetCenterPoint(fzLine2SPt, fzLine1SMapP)
            Else
                fzLine1SMapP = fzLine2.GetClosePt(fzLine1SPt, True)
                fzLine2SMapP = RaldaZa.MxBase.MxMath.GeometryMath.GetCenterPoint(fzLine1SPt, fzLine1SMapP)
            End If

            If fzLine1EPtAngle > fzLine2EPtAngle Then
                fzLine1ESMapP = fzLine2.GetClosePt(fzLine1EPt, True)
                fzLine2ESMapP = RaldaZa.MxBase.MxMath.GeometryMath.GetCenterPoint(fzLine1EPt, fzLine1ESMapP)
            Else
                fzLine1ESMapP = fzLine1.GetClosePt(fzLine2EPt, True)
                fzLine2ESMapP = RaldaZa.MxBase.MxMath.GeometryMath.GetCenterPoint(fzLine2EPt, fzLine1ESMapP)
            End If

            Dim outFzArc As MxDrawArc = New MxDrawArc

            ' The output arc is built fresh with ConstructArc rather than offset from an edge,
            ' then wrapped as CxArc so its angles feed GetBulge.
            outFzArc = RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructArc(sAngle, eAngle, fzLine1.Center, llRadius)

            Dim fzCxArc As BelneVia.Geometry.CxArc = New BelneVia.Geometry.CxArc(outFzArc)
            Dim ppBulge As Double = RaldaZa.MxBase.MxMath.PolylineUtil.GetBulge(fzCxArc.StartAngle, fzCxArc.EndAngle)

            Dim CurrOutPus As OutPutDataArcALL = New OutPutDataArcALL
            CurrOutPus.Bulge = ppBulge
            CurrOutPus.OutArc = fzCxArc
            CurrOutPus.Width = sWidth
            CurrOutPutArc.Add(CurrOutPus)
        Next
        Return CurrOutPutArc
    End Function

    ''' <summary>
    ''' 整理弧线到相同行
    ''' </summary>
    ''' <param name="arclineList"></param>
    Public Function GetSameRowArcL(arclineList As List(Of BelneVia.Geometry.CxArc)) As List(Of List(Of BelneVia.Geometry.CxArc))
        ' Groups arcs in two passes. The first pass puts an arc into the first group holding any
        ' arc whose centre differs by under 500 in both x and y and whose radius differs by under
        ' 5; otherwise it starts a group. Example: centres (0,0) and (400,-300) with radii 1000
        ' and 1003 share a group, while radius 1010 starts a new one.
        Dim tempListArc As New List(Of List(Of BelneVia.Geometry.CxArc))
        Dim iDx As Integer = 0
        Dim currN As Integer = 500
        Dim currR As Integer = 5
        ' iDx advances on both paths; the jump to Lines skips the new-group code after a match.
        While iDx < arclineList.Count
            Dim itemLine As BelneVia.Geometry.CxArc = arclineList(iDx)
            For Each itemArcS As List(Of BelneVia.Geometry.CxArc) In tempListArc
                For Each itemArc As BelneVia.Geometry.CxArc In itemArcS
                    '不超出的圆弧，相同行
                    If (Math.Abs(itemArc.Center.x - itemLine.Center.x) < currN) AndAlso (Math.Abs(itemArc.Center.y - itemLine.Center.y) < currN) Then
                        If Math.Abs(itemArc.Radius - itemLine.Radius) < currR Then
                            itemArcS.Add(itemLine)
                            iDx += 1
                            GoTo Lines
                        End If
                    End If
                Next
            Next
            Dim ltemp As New List(Of BelneVia.Geometry.CxArc)
            ltemp.Add(itemLine)
            tempListArc.Add(ltemp)
            iDx += 1
Lines:
        End While

        ' The second pass splits each rough group into rows of arcs that actually touch. Rows are
        ' shared across groups, so an arc from a later group can join a row started by an earlier
        ' one.
        Dim sameRowActualL As New List(Of List(Of BelneVia.Geometry.CxArc))

        For Each currArcLs As List(Of BelneVia.Geometry.CxArc) In tempListArc
            ' GetMaxEArc later takes a row's first and last arcs as its ends, so this ordering
            ' decides which arcs those are.
            BelneVia.Sort.OrderClass.OrderListSameCxArc(currArcLs)
            Dim itemIdx As Integer = 0
            ' itemIdx stays 0 and each arc is removed as it is taken, so the loop drains the
            ' group; tempListArc holds only empty lists afterwards and only sameRowActualL is
            ' returned.
            While itemIdx < currArcLs.Count
                Dim currArc As BelneVia.Geometry.CxArc = currArcLs(itemIdx)
                currArcLs.Remove(currArc)

                '获取属于相同行的弧线
                For Each itemActualL As List(Of BelneVia.Geometry.CxArc) In sameRowActualL
                    For Each itemAL As BelneVia.Geometry.CxArc In itemActualL
                        '不超出的圆弧，相同行
                        If Math.Abs(itemAL.Radius - currArc.Radius) < currR Then
                            ' An arc joins the first row containing an arc within 5 units of its
                            ' radius that IsIntersectArc reports as touching; with no such arc it
                            ' starts its own row.
                            If Me.IsIntersectArc(itemAL, currArc) Then
                                itemActualL.Add(currArc)
                                GoTo LineNests
                            End If
                        End If
                    Next
                Next
                Dim ltemp As New List(Of BelneVia.Geometry.CxArc)
                ltemp.Add(currArc)
                sameRowActualL.Add(ltemp)
LineNests:
            End While
        Next
        Return sameRowActualL
    End Function

    ''' <summary>
    ''' 获取MaxEArc 圆弧
    ''' </summary>
    ''' <param name="SameRowArcL"></param>
    Public Function GetMaxEArc(SameRowArcL As List(Of List(Of BelneVia.Geometry.CxArc))) As List(Of BelneVia.Geometry.CxArc)
        ' Turns each row into a single arc: a lone arc is kept as is, and a longer row becomes a
        ' three-point arc through the first arc's S-point, the first arc's E-point and the last
        ' arc's E-point, taking the first arc's layer.
        Dim MaxEArcList As New List(Of BelneVia.Geometry.CxArc)
        For Each itemArcList As List(Of BelneVia.Geometry.CxArc) In SameRowArcL

            ' Empty rows are skipped and add nothing to the result.
            If itemArcList.Count = 0 Then
                Continue For
            ElseIf itemArcList.Count = 1 Then
                MaxEArcList.Add(itemArcList(0))
            Else
                '获取首弧线的起点、第二条线的起点
                Dim itemCount As Integer = itemArcList.Count - 1
                Dim tempsPt As MxDrawPoint = GetArcSPoint(itemArcList(0))
                Dim tempePt As MxDrawPoint = GetArcEPoint(itemArcList(0))
                Dim tempstPt As MxDrawPoint = GetArcEPoint(itemArcList(itemCount))
                Dim maxRadius As MxDrawArc = RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructArc(tempsPt, tempePt, tempstPt)

                ' When ConstructArc yields Nothing for the three points, the whole row is dropped
                ' from the result.
                If maxRadius Is Nothing Then Continue For
                Dim maxArc As BelneVia.Geometry.CxArc = New BelneVia.Geometry.CxArc(maxRadius)

                ' The layer is copied because GetReCol prefers partners on the same layer.
                maxArc.Layer = itemArcList(0).Layer

                MaxEArcList.Add(maxArc)
            End If
        Next
        Return MaxEArcList
    End Function
    '获取弧线分组
    Public Function GetReCol(maxEArc As List(Of BelneVia.Geometry.CxArc), Optional width As Double = 0) As Collection
        ' Pairs arcs greedily: it takes the first remaining arc and searches the rest for a
        ' partner accepted by IsTwoArcPalarr with the given width, first among arcs on the same
        ' layer and then among any layer. A found pair is added to reCol as a two-item list and
        ' both arcs leave maxEArc; an arc with no partner is dropped. The caller's list is empty
        ' at the end.
        Dim tempCount As Integer = 0
        Dim reCol As New Collection

        While maxEArc.Count <> 0

            Dim fzLine1 As BelneVia.Geometry.CxArc = maxEArc(tempCount)

            Dim tempList As New List(Of BelneVia.Geometry.CxArc)
            tempList.Add(fzLine1)

            ' tempCount is never changed, so the head of the list is always taken; removing it
            ' first keeps it from being compared with itself.
            maxEArc.RemoveAt(tempCount)

            While True
                If maxEArc.Count = 0 Then Exit While
                Dim NumItem As Integer = 0
                Dim bwItem As Boolean ' Boolean 布尔型，只有 True 或 False
                bwItem = False
                ' Same-layer pass: the first match wins, and the jump to mALl leaves both inner
                ' loops so the next head is taken.
                While NumItem < maxEArc.Count
                    If BelneVia.Geometry.FMMath.IsTwoArcPalarr(fzLine1, maxEArc(NumItem), width) Then
                        If fzLine1.Layer = maxEArc(NumItem).Layer Then
                            tempList.Add(maxEArc(NumItem))
                            maxEArc.RemoveAt(NumItem)
                            reCol.Add(tempList)
                            bwItem = True
                            GoTo mALl
                        End If
                    End If
                    NumItem += 1
                End While
                ' Any-layer pass, reached only when no same-layer partner exists; a partner on
                ' another layer is accepted here.
                Dim NumItem2 As Integer = 0
                While NumItem2 < maxEArc.Count
                    If BelneVia.Geometry.FMMath.IsTwoArcPalarr(fzLine1, maxEArc(NumItem2), width) Then
                        tempList.Add(maxEArc(NumItem2))
                        maxEArc.RemoveAt(NumItem2)
                        reCol.Add(tempList)
                        bwItem = True
                        GoTo mALl
                    End If
                    NumItem2 += 1
                End While
                ' bwItem is set True only just before a jump, so reaching this test means no
                ' partner was found and the head is discarded.
                If bwItem = False Then
                    Exit While
                End If
            End While
mALl:
        End While
        Return reCol
    End Function

    ''' <summary>
    ''' 弧线分解析，是否平行，并且在范围内
    ''' </summary>
    ''' <param name="oriArc">原始弧</param>
    ''' <param name="currArc">当前弧</param>
    ''' <returns></returns>
    Public Function IsTwoArcDis(oriArc As BelneVia.Geometry.CxArc, currArc As BelneVia.Geometry.CxArc) As Boolean
        ' Converts both arcs' start and end angles to degrees and reports True when either end of
        ' currArc lies strictly inside oriArc's start-to-end range widened by 1 degree on each
        ' side. Example: oriArc 10 to 90 degrees with currArc 89.5 to 120 gives True through its
        ' start; currArc 95 to 120 gives False.
        Dim oriStart As Double = MxMath.GeometryMath.RadianToAngle(oriArc.StartAngle)
        Dim oriEnd As Double = MxMath.GeometryMath.RadianToAngle(oriArc.EndAngle)
        Dim curStart As Double = MxMath.GeometryMath.RadianToAngle(currArc.StartAngle)
        Dim curEnd As Double = MxMath.GeometryMath.RadianToAngle(currArc.EndAngle)
        If (curStart > oriStart - 1) AndAlso (curStart < oriEnd + 1) Then
            Return True
        End If
        If (curEnd > oriStart - 1) AndAlso (curEnd < oriEnd + 1) Then
            Return True
        End If
        Return False
    End Function

    '判断两直线是否相交
    Public Function IsIntersect(lineObjA As BelneVia.Geometry.CxLine, lineObjB As BelneVia.Geometry.CxLine) As Boolean
        '相交，未超出2条线
        Dim lineInter As MxDrawPoint
        ' True only when the intersection point from GetTwoLineIntersectPoint lies on both
        ' segments within tolerance 1; when that call returns Nothing the result stays False.
        ' Example: (0,0)-(100,0) and (50,-10)-(50,10) meet at (50,0), on both, so True; moving the
        ' second line to x = 150 gives False.
        IsIntersect = False
        Dim lineAObj As Boolean = False 'lineObjA的终点是否在击穿线lineObjB上
        Dim lineBObj As Boolean = False 'lineObjB的终点是否在击穿线lineObjA上

        '相交
        lineInter = MxMath.GeometryMath.GetTwoLineIntersectPoint(lineObjA.GetStartPoint, lineObjA.GetEndPoint, lineObjB.GetStartPoint, lineObjB.GetEndPoint)

        If Not lineInter Is Nothing Then
            '判断相交点，是否，在两条线任何一条线上
            lineAObj = MxMath.GeometryMath.IsPointOnLine(lineInter, lineObjA.GetStartPoint, lineObjA.GetEndPoint, False, 1)
            lineBObj = MxMath.GeometryMath.IsPointOnLine(lineInter, lineObjB.GetStartPoint, lineObjB.GetEndPoint, False, 1)
            '判断交点，在一条线上
            If lineAObj = True Then
                '判断交点，是否在两条线上
                If lineBObj = True Then '击穿
                    IsIntersect = True
                End If
            End If
        End If
    End Function
    '获取选择的所有直线、弧线
    Public Sub GetCxLineAndCxArc(ByVal selobj As List(Of MxDrawEntity), ByRef allLine As List(Of BelneVia.Geometry.CxLine), ByRef allArcLine As List(Of BelneVia.Geometry.CxArc))
        ' Works in two passes: the first sets curves aside and explodes block references into
        ' lines, the second classifies the curves. Results are appended to allLine and allArcLine
        ' without clearing them, and entities of any other type, including curves other than
        ' polyline, line and arc, add nothing.
        Dim listCurves As List(Of MxDrawCurve) = New List(Of MxDrawCurve)
        For I As Integer = 0 To selobj.Count - 1
            If TypeOf selobj(I) Is MxDrawCurve Then
                listCurves.Add(selobj(I))
            ElseIf TypeOf selobj(I) Is MxDrawBlockReference Then
                ' Exploded lines are copied into CxLine and then erased from the drawing, so the
                ' copies carry the geometry on their own.
                Dim listLine As List(Of MxDrawLine) = GetExplodeObj1(selobj(I))
                If Not listLine Is Nothing AndAlso listLine.Count > 0 Then
                    For Each itemLine As MxDrawLine In listLine
                        Dim currC As BelneVia.Geometry.CxLine = New BelneVia.Geometry.CxLine(itemLine)
                        itemLine.Erase()
                        allLine.Add(currC)
                    Next
                End If
            End If
        Next
        For Each itemCurve As MxDrawCurve In listCurves
            If TypeOf itemCurve Is MxDrawPolyline Then
                Dim currPoly As MxDrawPolyline = itemCurve
                Dim pListArc As List(Of MxDrawArc) = New List(Of MxDrawArc)
                Dim pListLine As List(Of MxDrawLine) = New List(Of MxDrawLine)
                Dim listA() As MxDrawPolyline = {currPoly}

                Dim textList As List(Of MxDrawText) = Nothing
                Dim circleList As List(Of MxDrawCircle) = Nothing
                ' GetBaseData splits the polyline into its line and arc segments, which are
                ' wrapped and appended like stand-alone lines and arcs.
                BelneVia.MxDbOperation.GetBaseData(listA, pListLine, pListArc, textList, circleList)
                For Each it1 As MxDrawArc In pListArc
                    Dim cArc As BelneVia.Geometry.CxArc = New BelneVia.Geometry.CxArc(it1)
                    allArcLine.Add(cArc)
                Next
                For Each it1 As MxDrawLine In pListLine
                    Dim cArc As BelneVia.Geometry.CxLine = New BelneVia.Geometry.CxLine(it1)
                    allLine.Add(cArc)
                Next
            ElseIf TypeOf itemCurve Is MxDrawLine Then
                Dim cLine As BelneVia.Geometry.CxLine = New BelneVia.Geometry.CxLine(itemCurve)
                allLine.Add(cLine)
            ElseIf TypeOf itemCurve Is MxDrawArc Then
                '自带弧线
                Dim cArc As BelneVia.Geometry.CxArc = New BelneVia.Geometry.CxArc(itemCurve)
                allArcLine.Add(cArc)
            End If
        Next
    End Sub


    '获取相同行的所有直线
    Public Sub GetSameRowLines(allLine As List(Of BelneVia.Geometry.CxLine), ByRef sameRowL As List(Of List(Of BelneVia.Geometry.CxLine)))

        '对allLine中的线集中
        '相同行，两直线共线
        Dim lineList As New List(Of List(Of BelneVia.Geometry.CxLine))
        ' Two passes like GetSameRowArcL. First, each line joins the first group holding a line
        ' collinear with it (tolerance 1), otherwise it starts a group. Second, each sorted group
        ' is walked and a line joins the first existing row holding a line that is collinear and
        ' that IsIntersect reports as sharing a point with it; otherwise it starts a row. Rows are
        ' appended to sameRowL, which may already hold rows from the caller.
        Dim idx As Integer = 0
        While idx < allLine.Count
            Dim itemLine As BelneVia.Geometry.CxLine = allLine(idx)
            For Each itemLs As List(Of BelneVia.Geometry.CxLine) In lineList
                For Each itemL As BelneVia.Geometry.CxLine In itemLs
                    If MxMath.GeometryMath.IsTwoLineColinear(itemL.GetStartPoint, itemL.GetEndPoint, itemLine.GetStartPoint, itemLine.GetEndPoint, 1) Then
                        itemLs.Add(itemLine)
                        idx += 1
                        GoTo b
                    End If
                Next
            Next
            Dim ltemp As New List(Of BelneVia.Geometry.CxLine)
            ltemp.Add(itemLine)
            lineList.Add(ltemp)
            idx += 1
b:
        End While

        For Each currIJD As List(Of BelneVia.Geometry.CxLine) In lineList

            ' Sorting fixes the order in which lines reach rows, and so which line is first in
            ' each row, whose layer GetMaxFzLines copies.
            BelneVia.Sort.OrderClass.OrderListSameCxLine(currIJD)
            Dim currIJDIndx As Integer = 0
            While currIJDIndx < currIJD.Count
                Dim itemCxLine As BelneVia.Geometry.CxLine = currIJD(currIJDIndx)

                '获取属于相同行 属于相同行的第一行
                For Each itemSameL As List(Of BelneVia.Geometry.CxLine) In sameRowL
                    For Each itemL As BelneVia.Geometry.CxLine In itemSameL
                        If MxMath.GeometryMath.IsTwoLineColinear(itemL.GetStartPoint, itemL.GetEndPoint, itemCxLine.GetStartPoint, itemCxLine.GetEndPoint, 1) Then
                            '直线重叠
                            If Me.IsIntersect(itemL, itemCxLine) Then
                                itemSameL.Add(itemCxLine)
                                currIJDIndx += 1
                                GoTo Test
                            End If
                        End If
                    Next
                Next

                Dim ltemp As New List(Of BelneVia.Geometry.CxLine)
                ltemp.Add(itemCxLine)
                sameRowL.Add(ltemp)
                currIJDIndx += 1
Test:
            End While

        Next

    End Sub
    '按照相同行获取最大的弧线
    Public Sub GetMaxFzLines(sameRowL As List(Of List(Of BelneVia.Geometry.CxLine)), ByRef maxElines As List(Of MxDrawLine))
        ' Replaces each row with one line between the two of its endpoints picked by
        ' GetMaxLenTwoPoint; for a row (0,0)-(100,0) and (100,0)-(300,0), picking the farthest
        ' pair gives (0,0)-(300,0).
        For Each itemLs As List(Of BelneVia.Geometry.CxLine) In sameRowL
            Dim linePtList As New List(Of MxDrawPoint)
            For Each itemLine As BelneVia.Geometry.CxLine In itemLs
                linePtList.Add(itemLine.GetStartPoint)
                linePtList.Add(itemLine.GetEndPoint)
            Next
            Dim minPoints As MxDrawPoints = RaldaZa.MxBase.MxMath.GeometryMath.GetMaxLenTwoPoint(linePtList.ToArray)
            Dim minLine As MxDrawLine = New MxDrawLine
            minLine.StartPoint = minPoints.Item(0)
            minLine.EndPoint = minPoints.Item(1)
            ' The line takes the first row member's layer, or the default beam layer constant when
            ' that is empty, because the pairing step compares layers.
            If itemLs(0).Layer = "" Then
                minLine.Layer = ConstStr.Mine.LAYER_BEAM_
            Else
                minLine.Layer = itemLs(0).Layer
            End If
            maxElines.Add(minLine)
        Next
    End Sub

    '进行圆弧，直线 集中
    Public Sub GetRecolLines(maxElines As List(Of MxDrawLine), ByRef reCol As Collection)
        ' Pairs merged lines greedily like GetReCol: the head line takes the first partner that
        ' lies 0.5 to 2000 units away, measured from the partner's start point, is parallel within
        ' 5 degrees, and overlaps it; a same-layer partner is sought first, then any layer. Pairs
        ' go into reCol as two-item lists, unmatched heads are dropped, and maxElines is emptied.
        Dim tempCount As Integer = 0
        Dim nnRadianOffset As Double = RaldaZa.MxBase.MxMath.GeometryMath.AngleToRadian(5)
        While maxElines.Count <> 0
            Dim fzLine1 As MxDrawLine = maxElines(tempCount)

            Dim tempList As New List(Of MxDrawLine)
            tempList.Add(maxElines(tempCount))
            maxElines.RemoveAt(tempCount)

            While True
                If maxElines.Count = 0 Then Exit While
                Dim NumItem As Integer = 0
                Dim bwItem As Boolean ' Boolean 布尔型，只有 True 或 False
                bwItem = False
                Dim nnDistance As Double
                While NumItem < maxElines.Count
                    nnDistance = RaldaZa.MxBase.MxMath.GeometryMath.GetPointToLineDistance(maxElines(NumItem).StartPoint, fzLine1.StartPoint, fzLine1.EndPoint, True)
                    If nnDistance > 0.5 AndAlso nnDistance < 2000 Then
                        '指定偏移角度内平行
                        If (RaldaZa.MxBase.MxMath.GeometryMath.IsParallel(fzLine1.StartPoint, fzLine1.EndPoint, maxElines(NumItem).StartPoint, maxElines(NumItem).EndPoint, nnRadianOffset)) Then
                            '线是否交叉
                            If Not (Not RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(maxElines(NumItem).StartPoint, fzLine1.StartPoint, fzLine1.EndPoint) AndAlso Not RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(maxElines(NumItem).EndPoint, fzLine1.StartPoint, fzLine1.EndPoint)) OrElse RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(fzLine1.StartPoint, maxElines(NumItem).StartPoint, maxElines(NumItem).EndPoint) Then
                                '相同layer
                                If maxElines(NumItem).Layer = fzLine1.Layer Then
                                    ' The overlap test above reduces to: the partner's start or
                                    ' end projects onto the head segment, or the head's start
                                    ' projects onto the partner. Example: head (0,0)-(1000,0) and
                                    ' partner (200,250)-(800,250) are 250 apart, parallel, and the
                                    ' partner's start projects onto the head, so they pair.
                                    tempList.Add(maxElines(NumItem))
                                    maxElines.RemoveAt(NumItem)
                                    reCol.Add(tempList)
                                    bwItem = True
                                    GoTo mALl
                                End If
                            End If
                        End If
                    End If
                    NumItem += 1
                End While
                ' Second pass repeats the same tests without the layer check.
                Dim NumItem2 As Integer = 0
                While NumItem2 < maxElines.Count
                    nnDistance = RaldaZa.MxBase.MxMath.GeometryMath.GetPointToLineDistance(maxElines(NumItem2).StartPoint, fzLine1.StartPoint, fzLine1.EndPoint, True)
                    If nnDistance > 0.5 AndAlso nnDistance < 2000 Then
                        If RaldaZa.MxBase.MxMath.GeometryMath.IsParallel(fzLine1.StartPoint, fzLine1.EndPoint, maxElines(NumItem2).StartPoint, maxElines(NumItem2).EndPoint, nnRadianOffset) Then
                            If Not (Not RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(maxElines(NumItem2).StartPoint, fzLine1.StartPoint, fzLine1.EndPoint) AndAlso Not RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(maxElines(NumItem2).EndPoint, fzLine1.StartPoint, fzLine1.EndPoint)) OrElse RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(fzLine1.StartPoint, maxElines(NumItem2).StartPoint, maxElines(NumItem2).EndPoint) Then
                                tempList.Add(maxElines(NumItem2))
                                maxElines.RemoveAt(NumItem2)
                                reCol.Add(tempList)
                                bwItem = True
                                GoTo mALl
                            End If
                        End If
                    End If
                    NumItem2 += 1
                End While
                ' Reaching here means neither pass found a partner, so the head line is dropped.
                If bwItem = False Then
                    Exit While
                End If
            End While
mALl:
        End While
    End Sub
    '进行圆弧，直线 集中 带宽度
    Public Sub GetRecolLinesD(maxElines As List(Of MxDrawLine), ByRef reCol As Collection, width As Double)
        ' Same pairing as GetRecolLines with one extra bound: the spacing must also be under three
        ' times width. With width 200 a partner must lie between 0.5 and 600 units away; with
        ' width 0 no partner could pass, and GetLines sends width 0 to GetRecolLines instead.
        Dim tempCount As Integer = 0
        Dim nnRadianOffset As Double = RaldaZa.MxBase.MxMath.GeometryMath.AngleToRadian(5)
        While maxElines.Count <> 0
            Dim fzLine1 As MxDrawLine = maxElines(tempCount)

            Dim tempList As New List(Of MxDrawLine)
            tempList.Add(maxElines(tempCount))
            maxElines.RemoveAt(tempCount)

            While True
                If maxElines.Count = 0 Then Exit While
                Dim NumItem As Integer = 0
                Dim bwItem As Boolean ' Boolean 布尔型，只有 True 或 False
                bwItem = False
                Dim nnDistance As Double
                While NumItem < maxElines.Count
                    nnDistance = RaldaZa.MxBase.MxMath.GeometryMath.GetPointToLineDistance(maxElines(NumItem).StartPoint, fzLine1.StartPoint, fzLine1.EndPoint, True)
                    If nnDistance > 0.5 AndAlso nnDistance < 2000 Then
                        If nnDistance < width * 3 Then
                            '指定偏移角度内平行
                            If (RaldaZa.MxBase.MxMath.GeometryMath.IsParallel(fzLine1.StartPoint, fzLine1.EndPoint, maxElines(NumItem).StartPoint, maxElines(NumItem).EndPoint, nnRadianOffset)) Then
                                '线是否交叉
                                If Not (Not RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(maxElines(NumItem).StartPoint, fzLine1.StartPoint, fzLine1.EndPoint) AndAlso Not RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(maxElines(NumItem).EndPoint, fzLine1.StartPoint, fzLine1.EndPoint)) OrElse RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(fzLine1.StartPoint, maxElines(NumItem).StartPoint, maxElines(NumItem).EndPoint) Then
                                    '相同layer
                                    If maxElines(NumItem).Layer = fzLine1.Layer Then
                                        tempList.Add(maxElines(NumItem))
                                        maxElines.RemoveAt(NumItem)
                                        reCol.Add(tempList)
                                        bwItem = True
                                        GoTo mALl
                                    End If
                                End If
                            End If
                        End If
                    End If
                    NumItem += 1
                End While
                Dim NumItem2 As Integer = 0
                While NumItem2 < maxElines.Count
                    nnDistance = RaldaZa.MxBase.MxMath.GeometryMath.GetPointToLineDistance(maxElines(NumItem2).StartPoint, fzLine1.StartPoint, fzLine1.EndPoint, True)
                    If nnDistance > 0.5 AndAlso nnDistance < 2000 Then
                        If nnDistance < width * 3 Then
                            If RaldaZa.MxBase.MxMath.GeometryMath.IsParallel(fzLine1.StartPoint, fzLine1.EndPoint, maxElines(NumItem2).StartPoint, maxElines(NumItem2).EndPoint, nnRadianOffset) Then
                                If Not (Not RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(maxElines(NumItem2).StartPoint, fzLine1.StartPoint, fzLine1.EndPoint) AndAlso Not RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(maxElines(NumItem2).EndPoint, fzLine1.StartPoint, fzLine1.EndPoint)) OrElse RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(fzLine1.StartPoint, maxElines(NumItem2).StartPoint, maxElines(NumItem2).EndPoint) Then
                                    tempList.Add(maxElines(NumItem2))
                                    maxElines.RemoveAt(NumItem2)
                                    reCol.Add(tempList)
                                    bwItem = True
                                    GoTo mALl
                                End If
                            End If
                        End If
                    End If
                    NumItem2 += 1
                End While
                If bwItem = False Then
                    Exit While
                End If
            End While
mALl:
        End While
    End Sub
    '进行圆弧，直线 集中
    Public Sub GetRecolLinesK(maxElines As List(Of MxDrawLine), ByRef reCol As Collection, width As Double)
        ' Same pairing as GetRecolLines, but the spacing must lie strictly within 10 units of
        ' width, on top of the 0.5 to 2000 bound. With width 300 a partner 295 units away pairs
        ' and one 312 units away does not.
        Dim tempCount As Integer = 0

        Dim maxKw As Double = width + 10
        Dim minKw As Double = width - 10

        Dim nnRadianOffset As Double = RaldaZa.MxBase.MxMath.GeometryMath.AngleToRadian(5)
        While maxElines.Count <> 0
            Dim fzLine1 As MxDrawLine = maxElines(tempCount)

            Dim tempList As New List(Of MxDrawLine)
            tempList.Add(maxElines(tempCount))
            maxElines.RemoveAt(tempCount)

            While True
                If maxElines.Count = 0 Then Exit While
                Dim NumItem As Integer = 0
                Dim bwItem As Boolean ' Boolean 布尔型，只有 True 或 False
                bwItem = False
                Dim nnDistance As Double
                While NumItem < maxElines.Count
                    nnDistance = RaldaZa.MxBase.MxMath.GeometryMath.GetPointToLineDistance(maxElines(NumItem).StartPoint, fzLine1.StartPoint, fzLine1.EndPoint, True)
                    If nnDistance > 0.5 AndAlso nnDistance < 2000 Then
                        If nnDistance > minKw AndAlso nnDistance < maxKw Then
                            '指定偏移角度内平行
                            If (RaldaZa.MxBase.MxMath.GeometryMath.IsParallel(fzLine1.StartPoint, fzLine1.EndPoint, maxElines(NumItem).StartPoint, maxElines(NumItem).EndPoint, nnRadianOffset)) Then
                                '线是否交叉
                                If Not (Not RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(maxElines(NumItem).StartPoint, fzLine1.StartPoint, fzLine1.EndPoint) AndAlso Not RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(maxElines(NumItem).EndPoint, fzLine1.StartPoint, fzLine1.EndPoint)) OrElse RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(fzLine1.StartPoint, maxElines(NumItem).StartPoint, maxElines(NumItem).EndPoint) Then
                                    '相同layer
                                    If maxElines(NumItem).Layer = fzLine1.Layer Then
                                        tempList.Add(maxElines(NumItem))
                                        maxElines.RemoveAt(NumItem)
                                        reCol.Add(tempList)
                                        bwItem = True
                                        GoTo mALl
                                    End If
                                End If
                            End If
                        End If
                    End If
                    NumItem += 1
                End While
                Dim NumItem2 As Integer = 0
                While NumItem2 < maxElines.Count
                    nnDistance = RaldaZa.MxBase.MxMath.GeometryMath.GetPointToLineDistance(maxElines(NumItem2).StartPoint, fzLine1.StartPoint, fzLine1.EndPoint, True)
                    If nnDistance > 0.5 AndAlso nnDistance < 2000 Then
                        If nnDistance > minKw AndAlso nnDistance < maxKw Then
                            If RaldaZa.MxBase.MxMath.GeometryMath.IsParallel(fzLine1.StartPoint, fzLine1.EndPoint, maxElines(NumItem2).StartPoint, maxElines(NumItem2).EndPoint, nnRadianOffset) Then
                                If Not (Not RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(maxElines(NumItem2).StartPoint, fzLine1.StartPoint, fzLine1.EndPoint) AndAlso Not RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(maxElines(NumItem2).EndPoint, fzLine1.StartPoint, fzLine1.EndPoint)) OrElse RaldaZa.MxBase.MxMath.GeometryMath.IsPointProjectOnSegment(fzLine1.StartPoint, maxElines(NumItem2).StartPoint, maxElines(NumItem2).EndPoint) Then
                                    tempList.Add(maxElines(NumItem2))
                                    maxElines.RemoveAt(NumItem2)
                                    reCol.Add(tempList)
                                    bwItem = True
                                    GoTo mALl
                                End If
                            End If
                        End If
                    End If
                    NumItem2 += 1
                End While
                If bwItem = False Then
                    Exit While
                End If
            End While
mALl:
        End While
    End Sub



    '获取直线
    Public Function GetLines(allLine As List(Of BelneVia.Geometry.CxLine), width As Double, isKSelect As Boolean) As Collection
        '获取相同行的所有直线
        Dim sameRowL As New List(Of List(Of BelneVia.Geometry.CxLine))
        ' Straight-edge pipeline: rows of collinear touching lines, one spanning line per row,
        ' then pairing. allLine itself is only read; the merged list is consumed by the pairing
        ' step.
        GetSameRowLines(allLine, sameRowL)

        '按照相同行获取最大的弧线
        Dim maxElines As New List(Of MxDrawLine)
        GetMaxFzLines(sameRowL, maxElines)

        Dim reCol As New Collection
        ' Width 0 means no spacing limit beyond 0.5 to 2000; any other value caps spacing at three
        ' times width through GetRecolLinesD.
        If width = 0 Then
            GetRecolLines(maxElines, reCol)
        Else
            GetRecolLinesD(maxElines, reCol, width)
        End If
        Return reCol
    End Function

    ''' <summary>
    ''' 获取体段的线 -墙
    ''' </summary>
    ''' <param name="allLine"></param>
    ''' <returns></returns>
    Public Function GetLinesWall(allLine As List(Of BelneVia.Geometry.CxLine)) As Collection
        '获取相同行的所有直线
        Dim sameRowL As New List(Of List(Of BelneVia.Geometry.CxLine))
        ' Same pipeline as GetLines with no width limit.
        GetSameRowLines(allLine, sameRowL)

        '按照相同行获取最大的弧线
        Dim maxElines As New List(Of MxDrawLine)
        GetMaxFzLines(sameRowL, maxElines)

        Dim reCol As New Collection
        GetRecolLines(maxElines, reCol)
        Return reCol
    End Function

    ''' <summary>
    ''' Returns the selection minus entities lying inside pole-text, foundation-polyline or
    ''' axis-text regions on the given floor. Nothing is erased: DeletePoleData, DeleteBeamData and
    ''' DeleteAxisData only add object IDs to ahashFiltedId, and the final loop leaves those out.
    ''' Because the set comes from the caller, IDs it already holds are filtered too.
    ''' </summary>
    Private Function rblLine(ByVal selObj As MxDrawSelectionSet, cbFloorText As String, ahashFiltedId As HashSet(Of Long)) As List(Of MxDrawEntity)
        Dim nameReturList As New List(Of MxDrawEntity)

        Dim ssLayer As String = ConstStr.Mine.DEL_SS + "*"
        Dim gzzwLayer As String = RaldaZa.MxBase.Layer.LayerOperate.GetLayersByPrifix(m_DbM.CptCadObj, ssLayer)
        ' Layer prefixes combine the tower constant, the floor number and a suffix constant; CInt
        ' needs cbFloorText to be numeric and raises an exception otherwise.
        Dim dljcLayer As String = ConstStr.Defaults.TOWER & CInt(cbFloorText) & ConstStr.POLETEXT_LAYER_
        Dim dljcLayerStrList As String = RaldaZa.MxBase.Layer.LayerOperate.GetLayersByPrifix(m_DbM.CptCadObj, dljcLayer)
        '塔基础-地梁基础
        Dim dLJCBeamLayer As String = ConstStr.Defaults.TOWER & CInt(cbFloorText) & ConstStr.LINE_FOUNDATIONS_LAYER_
        Dim dLJCLayerBeamList As String = RaldaZa.MxBase.Layer.LayerOperate.GetLayersByPrifix(m_DbM.CptCadObj, dLJCBeamLayer)
        '塔基础-通长地梁
        Dim tBLayer As String = ConstStr.Defaults.TOWER & CInt(cbFloorText) & ConstStr.THROUGH_THE_BEAM_FOUNDATION_LAYER_
        Dim tBBeamList As String = RaldaZa.MxBase.Layer.LayerOperate.GetLayersByPrifix(m_DbM.CptCadObj, tBLayer)
        '塔基础-地梁边缘
        Dim dLBGLayer As String = ConstStr.Defaults.TOWER & CInt(cbFloorText) & ConstStr.GROUND_BEAM_EDGE_LAYER_
        Dim dLBGLayerList As String = RaldaZa.MxBase.Layer.LayerOperate.GetLayersByPrifix(m_DbM.CptCadObj, dLBGLayer)

        '获取支墩的数据
        Dim listSsJcPoly As List(Of MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetAllEntity1(gzzwLayer, ConstStr.MxDraw.Filter.TEXT, Nothing)
        '获取塔基础下的地梁基础框
        Dim listDljcPoly As List(Of MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetAllEntity1(dLJCLayerBeamList, ConstStr.MxDraw.Filter.LWPOLYLINE, Nothing)
        '获取塔基础下的地梁文字
        Dim listDljcTextPoly As List(Of MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetAllEntity1(dljcLayerStrList, ConstStr.MxDraw.Filter.TEXT, Nothing)

        For Each itemSelObj As MxDrawEntity In listDljcTextPoly
            DeletePoleData(itemSelObj, selObj, ahashFiltedId)
        Next

        '对地基础梁 不在选择的梁数据内
        For Each itemDLJcPoly As MxDrawCustomEntity In listDljcPoly
            ' The component width read from each foundation polyline sets how wide a band
            ' DeleteBeamData checks around it.
            Dim lwPolyWidth As Double = RenraRio.XComponentParam.GetCurveComponentWith(itemDLJcPoly)
            DeleteBeamData(itemDLJcPoly, selObj, lwPolyWidth, ahashFiltedId)
        Next

        '获取包含轴号的 盒子
        For Each itemSelObj As MxDrawEntity In listSsJcPoly
            DeleteAxisData(itemSelObj, selObj, ahashFiltedId)
        Next
        ' Entities not filtered keep their selection order.
        For Idx As Integer = 0 To selObj.Count - 1
            If Not ahashFiltedId.Contains(selObj.Item(Idx).ObjectID) Then
                nameReturList.Add(selObj.Item(Idx))
            End If
        Next

        Return nameReturList
    End Function

    ''' <summary>
    ''' 删除 刀具内的 杆件
    ''' </summary>
    ''' <param name="selStrObj"></param>
    ''' <param name="selObj"></param>
    Private Sub DeletePoleData(selStrObj As MxDrawEntity, selObj As MxDrawSelectionSet, ahashFiltedId As HashSet(Of Long))
        ' Filters lines and polylines lying in an enlarged box around one text: the bounding box
        ' is scaled by 40 through ScaleBoudingBox, a closed polygon is built from its corners, and
        ' any selected line or polyline whose start and end both lie inside (tolerance 1) has its
        ' ID recorded. Other entity types are not tested.
        Dim strStartPt As MxDrawPoint = New MxDrawPoint
        Dim strEndPt As MxDrawPoint = New MxDrawPoint
        Dim strSPt As MxDrawPoint = New MxDrawPoint
        Dim strEPt As MxDrawPoint = New MxDrawPoint
        selStrObj.GetBoundingBox(strStartPt, strEndPt)
        RaldaZa.MxBase.MxMath.GeometryMath.ScaleBoudingBox(strStartPt, strEndPt, 40)
        '获取最小开始点、最大结束点，判断是否是完全一致，获取这两点之间的所有集合
        strSPt.x = strStartPt.x
        ' strSPt and strEPt are the box's other two corners: with corners (0,0) and (100,20),
        ' strSPt is (0,20) and strEPt is (100,0).
        strSPt.y = strEndPt.y
        strEPt.x = strEndPt.x
        strEPt.y = strStartPt.y
        Dim pPs As MxDrawPoints = BelneVia.Geometry.FMMath.TwoLineToPs(strStartPt, strEPt, strSPt, strEndPt)
        Dim pPoly As MxDrawPolyline = RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(pPs, True)
        For I As Integer = 0 To selObj.Count - 1
            If TypeOf selObj.Item(I) Is MxDrawLine Then
                Dim selLine As MxDrawLine = selObj.Item(I)
                ' Only endpoints are tested, so a polyline whose start and end are inside counts
                ' even if vertices between them leave the box.
                If RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon2(selLine.StartPoint, pPoly, 1) Then
                    If RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon2(selLine.EndPoint, pPoly, 1) Then
                        ahashFiltedId.Add(selObj.Item(I).ObjectID)
                    End If
                End If
            ElseIf TypeOf selObj.Item(I) Is MxDrawPolyline Then
                Dim selLine As MxDrawPolyline = selObj.Item(I)
                If RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon2(selLine.GetStartPoint, pPoly, 1) Then
                    If RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon2(selLine.GetEndPoint, pPoly, 1) Then
                        ahashFiltedId.Add(selObj.Item(I).ObjectID)
                    End If
                End If
            End If
        Next
    End Sub

    '删除所有地梁图元文字
    Private Sub DeleteBeamData(selStrObj As MxDrawCustomEntity, selObj As MxDrawSelectionSet, pWidth As Double, ahashFiltedId As HashSet(Of Long))
        ' Builds a band around the segment between the component's first two location points, half
        ' the component width plus 1 to each side (width 400 gives 201), and records the IDs of
        ' selected lines and polylines whose ends both lie inside it.
        Dim dblWidth As Double = pWidth / 2
        Dim strPtList As MxDrawPoint() = RenraRio.XComponentParam.GetCurveComponentLocationPoints(selStrObj)
        '获取最小开始点、最大结束点，判断是否是完全一致，获取这两点之间的所有集合
        Dim pPs As MxDrawPoints = RaldaZa.MxBase.MxMath.GeometryMath.GetLineBoundPoints(strPtList(0), strPtList(1), dblWidth + 1)
        Dim pPoly As MxDrawPolyline = RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(pPs, True)
        For I As Integer = 0 To selObj.Count - 1
            If TypeOf selObj.Item(I) Is MxDrawLine Then
                Dim selLine As MxDrawLine = selObj.Item(I)
                If RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon2(selLine.StartPoint, pPoly, 1) Then
                    If RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon2(selLine.EndPoint, pPoly, 1) Then
                        ahashFiltedId.Add(selObj.Item(I).ObjectID)
                    End If
                End If
            ElseIf TypeOf selObj.Item(I) Is MxDrawPolyline Then
                Dim selLine As MxDrawPolyline = selObj.Item(I)
                If RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon2(selLine.GetStartPoint, pPoly, 1) Then
                    If RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon2(selLine.GetEndPoint, pPoly, 1) Then
                        ahashFiltedId.Add(selObj.Item(I).ObjectID)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a band with offset 3 around the segment from the text's bounding-box minimum corner
    ''' to its maximum corner, and records the IDs of selected lines and polylines whose ends both
    ''' fall inside.
    ''' </summary>
    Private Sub DeleteAxisData(selStrObj As MxDrawEntity, selObj As MxDrawSelectionSet, ahashFiltedId As HashSet(Of Long))
        Dim strStartPt As MxDrawPoint = New MxDrawPoint
        Dim strEndPt As MxDrawPoint = New MxDrawPoint
        selStrObj.GetBoundingBox(strStartPt, strEndPt)
        '获取最小开始点、最大结束点，判断是否是完全一致，获取这两点之间的所有集合
        Dim pPs As MxDrawPoints = RaldaZa.MxBase.MxMath.GeometryMath.GetLineBoundPoints(strStartPt, strEndPt, 3)
        Dim pPoly As MxDrawPolyline = RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(pPs, True)
        For I As Integer = 0 To selObj.Count - 1
            If TypeOf selObj.Item(I) Is MxDrawLine Then
                Dim selLine As MxDrawLine = selObj.Item(I)
                If RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon2(selLine.StartPoint, pPoly, 1) Then
                    If RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon2(selLine.EndPoint, pPoly, 1) Then
                        ahashFiltedId.Add(selObj.Item(I).ObjectID)
                    End If
                End If
            ElseIf TypeOf selObj.Item(I) Is MxDrawPolyline Then
                Dim selLine As MxDrawPolyline = selObj.Item(I)
                If RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon2(selLine.GetStartPoint, pPoly, 1) Then
                    If RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon2(selLine.GetEndPoint, pPoly, 1) Then
                        ahashFiltedId.Add(selObj.Item(I).ObjectID)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes a vertex when it lies within 1 unit of the next one, without advancing, so a run of
    ''' near-equal vertices collapses to its last member: (0,0),(0.5,0),(0.8,0),(10,0) becomes
    ''' (0.8,0),(10,0). The first and last vertices are not compared with each other.
    ''' </summary>
    Public Sub ReMoveClosePt(ByRef pl As MxDrawPolyline)
        Dim xi As Integer = 0
        While (xi < pl.NumVerts - 1)
            If (pl.GetPointAt(xi).IsEqualTo(pl.GetPointAt(xi + 1), 1)) Then
                pl.RemoveVertexAt(xi)
            Else
                xi = xi + 1
            End If
        End While
    End Sub

    ''' <summary>
    ''' 获取 回路边线 轮廓边线
    ''' </summary>
    ''' <param name="listObj"></param>
    ''' <param name="listPolyline"></param>
    ''' <param name="listCircle"></param>
    Public Sub GetloopEdge(listObj As List(Of MxDrawEntity), ByRef listPolyline As List(Of MxDrawPolyline), ByRef listCircle As List(Of MxDrawCircle))
        ' Sorts entities into closed outlines and circles, appending to both lists. Closed shapes
        ' go straight in; open polylines and lines are collected in reCol and turned into outlines
        ' at the end. Block references are handled by GetBlockEageLine; other entity types add
        ' nothing.
        Dim reCol As New Collection
        For Each entityObj As MxDrawEntity In listObj
            If TypeOf entityObj Is MxDrawPolyline Then
                ' Works on a clone so removing near-duplicate vertices leaves the drawing entity
                ' untouched; the original, not the clone, is what goes into reCol when the outline
                ' is open.
                Dim pPoly As MxDrawPolyline = entityObj.Clone
                ReMoveClosePt(pPoly)
                '如果是圆
                If RaldaZa.MxBase.MxMath.PolylineUtil.IsCircle(pPoly) Then
                    Dim circleEntity As MxDrawCircle = RaldaZa.MxBase.MxMath.PolylineUtil.ToCircle(pPoly)
                    If circleEntity Is Nothing Then
                        Continue For
                    End If
                    listCircle.Add(circleEntity)
                Else
                    ' Start and end within 2 units count as closed, and GetSingleMaxArea reduces
                    ' the polyline to one outline; a Nothing result drops the entity.
                    If pPoly.GetEndPoint.IsEqualTo(pPoly.GetStartPoint, 2) Then
                        Dim resPoly As MxDrawPolyline = ZenriRen.CloseClass.GetSingleMaxArea(pPoly)
                        If resPoly Is Nothing Then
                            Continue For
                        End If
                        listPolyline.Add(resPoly)
                    Else
                        reCol.Add(entityObj)
                    End If
                End If
            ElseIf TypeOf entityObj Is MxDrawHatch Then
                Dim pp As MxDrawHatch = entityObj
                Dim reb As MxDrawResbuf = pp.GetPolylines()
                Dim iIdx As Integer = 0
                Dim listDrawPoly As New Collection
                ' Reads the hatch's boundary polylines by index until AtObject returns Nothing,
                ' then keeps the outlines GetMultiMaxArea returns.
                While 0 <= iIdx
                    Dim pPoly As MxDrawPolyline = reb.AtObject(iIdx)
                    If pPoly Is Nothing Then Exit While
                    listDrawPoly.Add(pPoly)
                    iIdx = iIdx + 1
                End While
                Dim pListPoly As List(Of MxDrawPolyline) = ZenriRen.CloseClass.GetMultiMaxArea(listDrawPoly)
                If Not pListPoly Is Nothing AndAlso pListPoly.Count <> 0 Then
                    For Each itemPly As MxDrawPolyline In pListPoly
                        listPolyline.Add(itemPly)
                    Next
                End If
            ElseIf TypeOf entityObj Is MxDrawCircle Then
                listCircle.Add(entityObj)
            ElseIf TypeOf entityObj Is MxDrawBlockReference Then
                '分解刀具，获取
                Me.GetBlockEageLine(entityObj, listPolyline, listCircle)
            ElseIf TypeOf entityObj Is MxDrawLine Then
                reCol.Add(entityObj)
            ElseIf TypeOf entityObj Is MxDrawSolid Then
                Dim solid1 As MxDrawSolid = entityObj
                Dim pPolyline1 As MxDrawPolyline = New MxDrawPolyline
                ' Corners are added in the order 0, 1, 3, 2 because a CAD solid stores its third
                ' and fourth corners swapped relative to its outline, so this order walks the
                ' outline instead of crossing itself.
                pPolyline1.AddVertexAt(solid1.GetPointAt(0))
                pPolyline1.AddVertexAt(solid1.GetPointAt(1))
                pPolyline1.AddVertexAt(solid1.GetPointAt(3))
                pPolyline1.AddVertexAt(solid1.GetPointAt(2))
                pPolyline1.IsClosedStatus = True
                listPolyline.Add(pPolyline1)
            End If
        Next
        ' Loose lines and open polylines are combined only when there are at least two of them.
        If reCol.Count >= 2 Then
            '获取 闭合区域 的圆 并删除
            Dim re0 As List(Of MxDrawPolyline) = ZenriRen.CloseClass.GetMultiMaxArea(reCol)
            If Not re0 Is Nothing AndAlso re0.Count <> 0 Then
                For Each itemPly As MxDrawPolyline In re0
                    listPolyline.Add(itemPly)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' 获取块的边线
    ''' </summary>
    ''' <param name="pBlock"></param>
    ''' <param name="listPolyline"></param>
    ''' <param name="listCircle"></param>
    Public Sub GetBlockEageLine(pBlock As MxDrawBlockReference, ByRef listPolyline As List(Of MxDrawPolyline), ByRef listCircle As List(Of MxDrawCircle))
        '分解刀具，获取
        Dim relB As MxDrawResbuf = pBlock.Explode()
        ' Explodes the block and handles each piece as a clone, erasing the exploded original at
        ' once. Closed polylines of up to 10 vertices and circles are kept, polylines with more
        ' vertices and open ones are skipped, and lines are gathered for GetMultiMaxArea, which
        ' here runs for a single line too, unlike the at-least-two rule in GetloopEdge.
        Dim reCol As New Collection
        Dim nItem As Integer = 0
        While nItem < relB.Count
            Dim entityObj As MxDrawEntity = relB.AtObject(nItem).Clone
            relB.AtObject(nItem).Erase()
            If TypeOf entityObj Is MxDrawPolyline Then
                Dim pPoly As MxDrawPolyline = entityObj
                ' nItem is advanced here because Continue While skips the increment at the end of
                ' the loop.
                If pPoly.NumVerts > 10 Then
                    nItem = nItem + 1
                    Continue While
                End If
                If RaldaZa.MxBase.MxMath.PolylineUtil.IsClosed(pPoly) Then
                    listPolyline.Add(pPoly)
                End If
            ElseIf TypeOf entityObj Is MxDrawCircle Then
                listCircle.Add(entityObj)
            ElseIf TypeOf entityObj Is MxDrawLine Then
                reCol.Add(entityObj)
            End If
            nItem = nItem + 1
        End While
        If reCol.Count > 0 Then
            '获取 闭合区域 的圆 并删除
            Dim re0 As List(Of MxDrawPolyline) = ZenriRen.CloseClass.GetMultiMaxArea(reCol)
            If Not re0 Is Nothing AndAlso re0.Count <> 0 Then
                For Each itemPly As MxDrawPolyline In re0
                    listPolyline.Add(itemPly)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' 获取 物件类型名称
    ''' </summary>
    ''' <param name="pType">类型</param>
    ''' <returns></returns>
    Public Function GetNoNameStr(pType As String, PrifixDefultName As String) As String
        ' Builds the next free default name: it strips the prefix from the names of symbols of
        ' pType on the active floor, takes the largest numeric remainder and adds 1. Example:
        ' prefix P with names P1, P7 and Pa gives P8; with no numeric name it gives P1. Replace
        ' removes the prefix wherever it occurs, and CInt rounds non-integer remainders.
        Dim ifMaxNumber As Integer = 0
        Dim listXSymble As List(Of RenraRio.XDbSymble.XSymble) = m_DbM.MxDraw.GetXSymbleOfType(pType, m_UiM.ActivityFloor)
        For Each itemSy As RenraRio.XDbSymble.XSymble In listXSymble
            Dim numStr As String = itemSy.Name.Replace(PrifixDefultName, "")
            If Not IsNumeric(numStr) Then
                Continue For
            End If
            If CInt(numStr) > ifMaxNumber Then
                ifMaxNumber = CInt(numStr)
            End If
        Next
        Return PrifixDefultName + CStr(ifMaxNumber + 1)
    End Function

    ''' <summary>
    ''' 获取 多段 最大边界 删除小继承区域
    ''' </summary>
    ''' <param name="listCloseArea"></param>
    Public Sub GetMultiMaxAreas(ByRef listCloseArea As List(Of MxDrawEntity))
        ' Removes each entity whose bounding box lies inside another's, leaving only outer areas.
        ' Boxes identical to the one being tested are skipped, which covers the entity itself, so
        ' two entities with the same box both survive.
        Dim iIdx As Integer = 0
        While iIdx <= listCloseArea.Count - 1
            Dim itemEntity As MxDrawEntity = listCloseArea(iIdx)
            Dim pMin As New MxDrawPoint
            Dim pMax As New MxDrawPoint
            itemEntity.GetBoundingBox(pMin, pMax)
            For Each pEntity As MxDrawEntity In listCloseArea
                Dim pMin1 As New MxDrawPoint
                Dim pMax1 As New MxDrawPoint
                pEntity.GetBoundingBox(pMin1, pMax1)
                If pMin.x = pMin1.x AndAlso pMin.y = pMin1.y AndAlso pMax.x = pMax1.x AndAlso pMax.y = pMax1.y Then
                    Continue For
                End If
                If pMin.x >= pMin1.x AndAlso pMin.x <= pMax1.x AndAlso pMax.x >= pMin1.x AndAlso pMax.x <= pMax1.x AndAlso pMin.y >= pMin1.y AndAlso pMin.y <= pMax1.y AndAlso pMax.y >= pMin1.y AndAlso pMax.y <= pMax1.y Then
                    ' After a removal the index is not advanced, because the next entity has moved
                    ' into this position.
                    listCloseArea.Remove(itemEntity)
                    GoTo cNext
                End If
            Next
            iIdx = iIdx + 1
cNext:
        End While
    End Sub

    '排圆
    Public Function ExitCircleCloseArea(listCloseArea As List(Of MxDrawEntity)) As List(Of MxDrawEntity)
        ' Returns only the circles, in their original order; the input list is unchanged.
        Dim listC As New List(Of MxDrawEntity)
        For Each itemEntity As MxDrawEntity In listCloseArea
            If TypeOf itemEntity Is MxDrawCircle Then
                listC.Add(itemEntity)
            End If
        Next
        Return listC
    End Function

    Public Function GetMcdName(selObj As List(Of MxDrawEntity), mFilterClass As RenraRio.FilterClass, ByRef listBjHandle As List(Of String)) As String
        ' Clears listBjHandle and, for a non-null selection, resets all name-search fields, then
        ' for each text that passes the filter and is new to mSameTextEntityCalss grows its string
        ' with neighbouring text through TextSelText. Returns the first grown name, or an empty
        ' string; listBjHandle receives each seed text's object ID as a string for BjFun.
        listBjHandle.Clear()
        Dim mcdName As String = ""
        If selObj Is Nothing Then
            Return mcdName
        Else
            hashID = New HashSet(Of Long)
            listCxText = New List(Of BelneVia.Geometry.CxText)
            BelneVia.MxDbOperation.GetTextData(selObj, listCxText)
            mSameTextEntityCalss = New DorroVio.SameTextEntityCalss
            currFilterClass = mFilterClass
            Dim listName As New List(Of String)
            For Each itemText As BelneVia.Geometry.CxText In listCxText
                Dim pText As MxDrawText = itemText.mEntity
                Dim textStr As String = pText.TextString.Trim
                Dim filterStr As String = Nothing
                If currFilterClass.Contains(textStr, filterStr) Then
                    If Not mSameTextEntityCalss.AddText(pText) Then
                        Continue For
                    End If
                    ' TextSelText passes itemText.TextString ByRef to SelText, and VB copies the
                    ' result back into the property, so listName holds the grown string rather
                    ' than the raw text.
                    TextSelText(itemText)
                    listName.Add(itemText.TextString)
                    listBjHandle.Add(CStr(itemText.Id))
                End If
            Next
            If listName IsNot Nothing AndAlso listName.Count > 0 Then
                Return listName(0)
            Else
                Return mcdName
            End If
        End If
    End Function

    Public Function GetGjName(selObj As List(Of MxDrawEntity), mFilterClass As RenraRio.FilterClass, Optional isMcd As Boolean = False) As List(Of GjName)
        If selObj Is Nothing Then
            Return Nothing
        Else
            ' Same setup as GetMcdName; returns Nothing for a null selection and otherwise one
            ' GjName per filter-passing, non-duplicate text, possibly none. Neighbouring text is
            ' appended only when isMcd is True.
            hashID = New HashSet(Of Long)
            listCxText = New List(Of BelneVia.Geometry.CxText)
            BelneVia.MxDbOperation.GetTextData(selObj, listCxText)
            mSameTextEntityCalss = New DorroVio.SameTextEntityCalss
            currFilterClass = mFilterClass
            Dim listGjName As New List(Of GjName)
            For Each itemText As BelneVia.Geometry.CxText In listCxText
                ' Empty strings are skipped before the filter is asked.
                If itemText.TextString = "" Then
                    Continue For
                End If
                Dim pText As MxDrawText = itemText.mEntity
                Dim textStr As String = pText.TextString.Trim
                Dim filterStr As String = Nothing
                If Not currFilterClass.Contains(textStr, filterStr) Then
                    Continue For
                End If
                If Not mSameTextEntityCalss.AddText(pText) Then
                    Continue For
                End If
                If isMcd Then TextSelText(itemText)
                Dim pGjName As New GjName
                pGjName.nameStr = itemText.TextString
                pGjName.namePoint = RaldaZa.MxBase.MxGraphic.GraphicParameter.GetTextCenterPt(pText)
                ' pHandle receives the object ID as a string, the same form GetMcdName stores for
                ' BjFun.
                pGjName.pHandle = CStr(itemText.Id)
                listGjName.Add(pGjName)
            Next
            Return listGjName
        End If
    End Function

    Private Sub TextSelText(ByRef pText As BelneVia.Geometry.CxText)
        ' Grows a seed text's string by repeatedly searching a band around its centre line for one
        ' more text. Its own ID goes into hashID first so SelText never picks it.
        hashID.Add(pText.Id)
        Dim textLine As MxDrawLine = RaldaZa.MxBase.MxGraphic.GraphicParameter.GetTextCenterLine(pText.GetTextEntity)
        Dim range As Integer = 50
        Dim offsetDis As Integer = 50
        ' Each found text resets range to 50 and each miss adds 50, so the loop stops after 15
        ' misses in a row (50 up to 800), or at once when SelText sets range to 800. offsetDis
        ' grows by 50 on every pass, found or not, so the band keeps widening.
        While range < 800
            ' The band is built with offsets 50, 0, 50 and offsetDis; only the last changes
            ' between passes.
            Dim pPs As MxDrawPoints = RaldaZa.MxBase.MxMath.GeometryMath.GetLineBoundPoints(textLine.StartPoint, textLine.EndPoint, 50, 0, 50, offsetDis)
            Dim pPoly As MxDrawPolyline = RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(pPs, True)
            If SelText(pPoly, pText.TextString, range) Then
                range = 50
            Else
                range = range + 50
            End If
            offsetDis = offsetDis + 50
        End While
    End Sub

    ''' <summary>
    ''' Scans listCxText in order for the first unused non-empty text whose centre lies in
    ''' temPolyline, marks it used and appends its trimmed string to name. The filter test comes
    ''' before the location test, so reaching any unused text that passes the filter, wherever it
    ''' lies, ends the search with range 800 and False.
    ''' </summary>
    Private Function SelText(temPolyline As MxDrawPolyline, ByRef name As String, ByRef range As Integer) As Boolean
        For Each itemText As BelneVia.Geometry.CxText In listCxText
            If itemText.TextString = "" Then
                Continue For
            End If
            If hashID.Contains(itemText.Id) Then
                Continue For
            End If
            Dim filterStr As String = Nothing
            If currFilterClass.Contains(itemText.TextString, filterStr) Then
                range = 800
                Return False
            End If
            Dim centerPt As MxDrawPoint = RaldaZa.MxBase.MxGraphic.GraphicParameter.GetTextCenterPt(itemText.GetTextEntity)
            If RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon(centerPt, temPolyline) Then
                hashID.Add(itemText.Id)
                name = name & itemText.TextString.Trim
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Points every FzLine the same way, then sorts by start point. Lines whose x difference is
    ''' under 0.1 count as vertical and are made to run upward; others run left to right. The
    ''' endpoints are swapped in place, so the lines inside OutPutData change.
    ''' </summary>
    Public Sub SortLine(ByRef pOutPut As List(Of OutPutData))
        Dim pSort As Sort
        For Each itemOut As OutPutData In pOutPut
            If Math.Abs(itemOut.FzLine.StartPoint.x - itemOut.FzLine.EndPoint.x) < 0.1 Then
                If itemOut.FzLine.StartPoint.y > itemOut.FzLine.EndPoint.y Then
                    Dim tempPt As MxDrawPoint = itemOut.FzLine.StartPoint
                    itemOut.FzLine.StartPoint = itemOut.FzLine.EndPoint
                    itemOut.FzLine.EndPoint = tempPt
                End If
            Else
                If itemOut.FzLine.StartPoint.x > itemOut.FzLine.EndPoint.x Then
                    Dim tempPt As MxDrawPoint = itemOut.FzLine.StartPoint
                    itemOut.FzLine.StartPoint = itemOut.FzLine.EndPoint
                    itemOut.FzLine.EndPoint = tempPt
                End If
            End If
        Next
        ' The comparer orders by start x, and by start y when the x values are within 0.1 of each
        ' other.
        pSort = New Sort
        pOutPut.Sort(pSort)
    End Sub

    ''' <summary>
    ''' Builds the cross line of a member at its FzLine start: two points Width/2 away along the
    ''' directions 90 degrees either side of the line, with angles kept in 0 to 360. Example: line
    ''' angle 30 gives 120 and 300; Width 400 puts each point 200 from the start, so the cross line
    ''' is 400 long.
    ''' </summary>
    Private Function GetBaseLine(pOutPut As OutPutData) As MxDrawLine
        Dim lineAngle As Double = RaldaZa.MxBase.MxMath.GeometryMath.GetLineAngle(pOutPut.FzLine.StartPoint, pOutPut.FzLine.EndPoint)
        Dim upAngle As Double = lineAngle + 90
        If upAngle > 360 Then upAngle = upAngle - 360
        Dim downAngle As Double = lineAngle - 90
        If downAngle < 0 Then downAngle = downAngle + 360
        Dim upPt As MxDrawPoint = New MxDrawPoint
        Dim downPt As MxDrawPoint = New MxDrawPoint
        upPt = RaldaZa.MxBase.MxMath.GeometryMath.GetExtendPoint(pOutPut.FzLine.StartPoint, RaldaZa.MxBase.MxMath.GeometryMath.AngleToRadian(upAngle), pOutPut.Width / 2)
        downPt = RaldaZa.MxBase.MxMath.GeometryMath.GetExtendPoint(pOutPut.FzLine.StartPoint, RaldaZa.MxBase.MxMath.GeometryMath.AngleToRadian(downAngle), pOutPut.Width / 2)
        Return RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructLine(upPt, downPt)
    End Function

    ''' <summary>
    ''' Marks each listed entity with the BJ tag, trying the string first as a handle and, when that
    ''' gives Nothing, as an object ID, which is the form GetMcdName stores. The list is cleared
    ''' afterwards, so each batch is marked once.
    ''' </summary>
    Public Sub BjFun(listBjHandle As List(Of String))
        For Each itemHandle As String In listBjHandle
            Dim pObj As Object = m_DbM.CptCadObj.HandleToObject(itemHandle)
            If pObj IsNot Nothing Then
                Dim pEntity As MxDrawEntity = CType(pObj, MxDrawEntity)
                BelneVia.GraphicFilterTagged.SetTagged(pEntity, ConstStr.Mine.BJ_TAG, BelneVia.ETaggedType.Marked)
            Else
                pObj = m_DbM.CptCadObj.ObjectIdToObject(CLng(itemHandle))
                If pObj IsNot Nothing Then
                    Dim pEntity As MxDrawEntity = CType(pObj, MxDrawEntity)
                    BelneVia.GraphicFilterTagged.SetTagged(pEntity, ConstStr.Mine.BJ_TAG, BelneVia.ETaggedType.Marked)
                End If
            End If
        Next
        listBjHandle.Clear()
    End Sub

    ''' <summary>
    ''' Sorts in place with SortLeftAndUp: leftmost bounding box first and, for equal left edges,
    ''' the higher bottom edge first.
    ''' </summary>
    Public Sub GetLeftEntity(ByRef listEntity As List(Of MxDrawEntity))
        Dim pSort As SortLeftAndUp = New SortLeftAndUp
        listEntity.Sort(pSort)
    End Sub

    Public Class CloseAreaIF
        '图形
        Public pEntity As MxDrawEntity
        '字符串
        Public IFStr As String
        Public pDljcData As DljcData
    End Class

    ''' <summary>
    ''' Groups a PoleDim with block parameters and the line-width mode documented on levelStyle.
    ''' </summary>
    Public Class DljcData
        Public pDim As PoleDim
        ''' <summary>
        ''' 块参数
        ''' </summary>
        Public pParamClass As RenraRio.XDbInstance.InsParamIF
        ''' <summary>
        ''' 对应的 多段线的线宽 0: 是全段线宽 1：对应线宽 0:段线线宽不用作参考，只看块的直径
        ''' </summary>
        Public levelStyle As Integer
    End Class

    Public Class CloseAreaPole
        '图形
        Public pEntity As MxDrawEntity
        '字符串
        Public poleStr As String
    End Class

    ''' <summary>
    ''' Result item of GetGjName: the text's string, grown when isMcd is set, its centre point and,
    ''' in pHandle, its object ID as a string.
    ''' </summary>
    Public Class GjName
        '文字 性质上是刀具 实际上是 块
        Public namePoint As MxDrawPoint
        '名称
        Public nameStr As String
        Public pHandle As String
    End Class

    ''' <summary>
    ''' Orders OutPutData by FzLine start point with a 0.1 tolerance: x first, then y when x values
    ''' are within 0.1, so lines sharing an x column sort bottom to top. Example: starts (0,50) and
    ''' (0.05,10) are compared on y and (0.05,10) comes first.
    ''' </summary>
    Private Class Sort
        Implements IComparer(Of OutPutData)

        Public Function Compare(ByVal x As OutPutData, ByVal y As OutPutData) As Integer Implements System.Collections.Generic.IComparer(Of OutPutData).Compare
            If Math.Abs(x.FzLine.StartPoint.x - y.FzLine.StartPoint.x) < 0.1 Then
                If Math.Abs(x.FzLine.StartPoint.y - y.FzLine.StartPoint.y) < 0.1 Then
                    Return 0
                ElseIf x.FzLine.StartPoint.y < y.FzLine.StartPoint.y Then
                    Return -1
                ElseIf x.FzLine.StartPoint.y > y.FzLine.StartPoint.y Then
                    Return 1
                End If
            Else
                If x.FzLine.StartPoint.x < y.FzLine.StartPoint.x Then
                    Return -1
                ElseIf x.FzLine.StartPoint.x > y.FzLine.StartPoint.x Then
                    Return 1
                End If
            End If
            Return 0
        End Function

    End Class

    ''' <summary>
    ''' Compares bounding-box minimum corners with exact equality: smaller x first; for equal x,
    ''' larger y first, so boxes in one column run top to bottom.
    ''' </summary>
    Private Class SortLeftAndUp
        Implements IComparer(Of MxDrawEntity)

        Public Function Compare(ByVal x As MxDrawEntity, ByVal y As MxDrawEntity) As Integer Implements System.Collections.Generic.IComparer(Of MxDrawEntity).Compare
            Dim pMin1 As New MxDrawPoint
            Dim pMax1 As New MxDrawPoint
            Dim pMin2 As New MxDrawPoint
            Dim pMax2 As New MxDrawPoint
            x.GetBoundingBox(pMin1, pMax1)
            y.GetBoundingBox(pMin2, pMax2)
            If pMin1.x > pMin2.x Then
                Return 1
            ElseIf pMin1.x = pMin2.x Then
                '等于
                If pMin1.y < pMin2.y Then
                    Return 1
                ElseIf pMin1.y = pMin2.y Then
                    Return 0
                Else
                    Return -1
                End If
            Else
                Return -1
            End If
        End Function
    End Class

    '根据qx进行 同行 排列 获取相同行的数据
    Public Function RecoSame(listEntity As List(Of MxDrawEntity)) As List(Of List(Of MxDrawEntity))
        '或者相同行
        Dim listR As New List(Of List(Of MxDrawEntity))
        '不同行
        Dim listErrOther As New List(Of List(Of MxDrawEntity))

        ' Groups circles by exactly equal radius and closed polylines by shape, comparing each
        ' with the first member of an existing group; other entity types are left out. Circle
        ' groups come first in the result, then polyline groups. Example: circles of radius 50,
        ' 60, 50 give [[50, 50], [60]].
        Dim iInt As Integer = 0
        While iInt <= listEntity.Count - 1
            Dim itemEntity As MxDrawEntity = listEntity(iInt)
            '相同行
            If TypeOf itemEntity Is MxDrawCircle Then
                Dim itemPCircle As MxDrawCircle = itemEntity
                Dim bwFind As Boolean = False
                For Each itemIL As List(Of MxDrawEntity) In listR
                    Dim fItemPCircle As MxDrawCircle = itemIL(0)
                    If fItemPCircle.Radius = itemPCircle.Radius Then
                        itemIL.Add(itemEntity)
                        bwFind = True
                        Exit For
                    End If
                Next
                If bwFind = False Then
                    Dim itemListEntity As New List(Of MxDrawEntity)
                    itemListEntity.Add(itemEntity)
                    listR.Add(itemListEntity)
                End If
            ElseIf TypeOf itemEntity Is MxDrawPolyline Then
                Dim itemPCircle As MxDrawPolyline = itemEntity
                Dim bwFind As Boolean = False
                For Each itemIL As List(Of MxDrawEntity) In listErrOther
                    Dim fItemPCircle As MxDrawPolyline = itemIL(0)
                    Dim basePt As MxDrawPoint = Nothing
                    Dim rotation As Double = 0
                    Dim isMirror As Boolean = False
                    ' A polyline joins the first group whose first member IsSameClosedPolyline
                    ' reports as the same closed shape; it is not compared with the group's other
                    ' members.
                    If RaldaZa.MxBase.MxMath.PolylineUtil.IsSameClosedPolyline(fItemPCircle, itemPCircle, basePt, rotation, isMirror) Then
                        itemIL.Add(itemEntity)
                        bwFind = True
                        Exit For
                    End If
                Next
                If bwFind = False Then
                    Dim itemListEntity As New List(Of MxDrawEntity)
                    itemListEntity.Add(itemEntity)
                    listErrOther.Add(itemListEntity)
                End If
            End If
            iInt = iInt + 1
        End While
        Dim listSum As New List(Of List(Of MxDrawEntity))
        listSum.AddRange(listR)
        listSum.AddRange(listErrOther)
        Return listSum
    End Function

    ''' <summary>
    ''' Reads the current floor's base-layer regions and, when there are any, applies them through
    ''' SetCurrentFloorBaseLayer with both flags True. PickLayerEnd takes the returned list and
    ''' applies it the same way; an empty list makes both do nothing.
    ''' </summary>
    Public Shared Function PickLayerStart() As List(Of RenraRio.DrawingRegion)
        Dim listSelectRegion As List(Of RenraRio.DrawingRegion) = m_DbM.LayerManage.GetCurrentFloorBaseLayer(True, False)
        If listSelectRegion.Count <> 0 Then
            m_DbM.LayerManage.SetCurrentFloorBaseLayer(listSelectRegion, True, True)
        End If
        Return listSelectRegion
    End Function
    Public Shared Sub PickLayerEnd(listDr As List(Of RenraRio.DrawingRegion))
        If listDr.Count = 0 Then Exit Sub
        m_DbM.LayerManage.SetCurrentFloorBaseLayer(listDr, True, True)
    End Sub

    ''' <summary>
    ''' 通过one获取Bz线
    ''' </summary>
    ''' <param name="nameText"></param>
    ''' <returns></returns>
    Public Shared Function GetBzPolyline(nameText As MxDrawText) As MxDrawPolyline
        '进行模拟延长线
        Dim nameTextLine As MxDrawLine = MxBase.MxGraphic.GraphicParameter.GetTextCenterLine(nameText)
        ' Looks for another text near nameText such that joining an end of nameText's centre line
        ' to an end of that text's centre line gives a line perpendicular to nameText's centre
        ' line. It searches a band built with offsets 0, 0, 600, 0 first and, failing that, one
        ' built with 600, 0, 0, 0; the first hit becomes a 1200-unit polyline from the nameText
        ' end toward it.
        Dim pPs As MxDrawPoints = RaldaZa.MxBase.MxMath.GeometryMath.GetLineBoundPoints(nameTextLine.StartPoint, nameTextLine.EndPoint, 0, 0, 600, 0)
        Dim listGz As List(Of MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityOfPs(pPs, "", ConstStr.MxDraw.Filter.TEXT, True, False)
        '获取开始的梁 bz线
        Dim pPolyline As MxDrawPolyline = New MxDrawPolyline
        ' With no hit in either band the method returns an empty polyline with no vertices, not
        ' Nothing.
        Dim isFindFirstIdx As Boolean = False
        If listGz.Count > 0 Then
            For Itemi As Integer = 0 To listGz.Count - 1
                If TypeOf listGz(Itemi) Is MxDrawText Then
                    Dim itemText As MxDrawText = listGz(Itemi)
                    ' Texts with the same string as nameText, including nameText itself, are
                    ' skipped.
                    If itemText.TextString = nameText.TextString Then Continue For
                    Dim itemTextLine As MxDrawLine = MxBase.MxGraphic.GraphicParameter.GetTextCenterLine(itemText)
                    ' The four end-to-end combinations are tried in a fixed order and the first
                    ' perpendicular one wins.
                    If MxBase.MxMath.GeometryMath.IsTwoLineVerticle(nameTextLine.StartPoint, nameTextLine.EndPoint, nameTextLine.StartPoint, itemTextLine.StartPoint) Then
                        pPolyline = GetBzPolyline(nameTextLine.StartPoint, itemTextLine.StartPoint)
                        isFindFirstIdx = True
                        Exit For
                    ElseIf MxBase.MxMath.GeometryMath.IsTwoLineVerticle(nameTextLine.StartPoint, nameTextLine.EndPoint, nameTextLine.StartPoint, itemTextLine.EndPoint) Then
                        pPolyline = GetBzPolyline(nameTextLine.StartPoint, itemTextLine.EndPoint)
                        isFindFirstIdx = True
                        Exit For
                    ElseIf MxBase.MxMath.GeometryMath.IsTwoLineVerticle(nameTextLine.StartPoint, nameTextLine.EndPoint, nameTextLine.EndPoint, itemTextLine.StartPoint) Then
                        pPolyline = GetBzPolyline(nameTextLine.EndPoint, itemTextLine.StartPoint)
                        isFindFirstIdx = True
                        Exit For
                    ElseIf MxBase.MxMath.GeometryMath.IsTwoLineVerticle(nameTextLine.StartPoint, nameTextLine.EndPoint, nameTextLine.EndPoint, itemTextLine.EndPoint) Then
                        pPolyline = GetBzPolyline(nameTextLine.EndPoint, itemTextLine.EndPoint)
                        isFindFirstIdx = True
                        Exit For
                    End If
                End If
            Next
        End If
        If Not isFindFirstIdx Then
            pPs = RaldaZa.MxBase.MxMath.GeometryMath.GetLineBoundPoints(nameTextLine.StartPoint, nameTextLine.EndPoint, 600, 0, 0, 0)
            listGz = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityOfPs(pPs, "", ConstStr.MxDraw.Filter.TEXT, True, False)
            If listGz.Count > 0 Then
                For Itemi As Integer = 0 To listGz.Count - 1
                    If TypeOf listGz(Itemi) Is MxDrawText Then
                        Dim itemText1 As MxDrawText = listGz(Itemi)
                        If itemText1.TextString = nameText.TextString Then Continue For
                        Dim itemTextLine As MxDrawLine = MxBase.MxGraphic.GraphicParameter.GetTextCenterLine(itemText1)
                        If MxBase.MxMath.GeometryMath.IsTwoLineVerticle(nameTextLine.StartPoint, nameTextLine.EndPoint, nameTextLine.StartPoint, itemTextLine.StartPoint) Then
                            pPolyline = GetBzPolyline(nameTextLine.StartPoint, itemTextLine.StartPoint)
                            isFindFirstIdx = True
                            Exit For
                        ElseIf MxBase.MxMath.GeometryMath.IsTwoLineVerticle(nameTextLine.StartPoint, nameTextLine.EndPoint, nameTextLine.StartPoint, itemTextLine.EndPoint) Then
                            pPolyline = GetBzPolyline(nameTextLine.StartPoint, itemTextLine.EndPoint)
                            isFindFirstIdx = True
                            Exit For
                        ElseIf MxBase.MxMath.GeometryMath.IsTwoLineVerticle(nameTextLine.StartPoint, nameTextLine.EndPoint, nameTextLine.EndPoint, itemTextLine.StartPoint) Then
                            pPolyline = GetBzPolyline(nameTextLine.EndPoint, itemTextLine.StartPoint)
                            isFindFirstIdx = True
                            Exit For
                        ElseIf MxBase.MxMath.GeometryMath.IsTwoLineVerticle(nameTextLine.StartPoint, nameTextLine.EndPoint, nameTextLine.EndPoint, itemTextLine.EndPoint) Then
                            pPolyline = GetBzPolyline(nameTextLine.EndPoint, itemTextLine.EndPoint)
                            isFindFirstIdx = True
                            Exit For
                        End If
                    End If
                Next
            End If
        End If
        Return pPolyline
    End Function

    ''' <summary>
    ''' Returns a two-vertex polyline from firstPt running 1200 units toward secondPt, whatever the
    ''' distance between them: (0,0) and (0,300) give (0,0)-(0,1200).
    ''' </summary>
    Public Shared Function GetBzPolyline(firstPt As MxDrawPoint, secondPt As MxDrawPoint) As MxDrawPolyline
        Dim pPolyline As MxDrawPolyline = New MxDrawPolyline
        '获取第二个点
        Dim secondSptPt As MxDrawPoint = MxBase.MxMath.GeometryMath.GetExtendPoint(firstPt, MxBase.MxMath.GeometryMath.GetLineRadian(firstPt, secondPt), 1200)
        pPolyline.AddVertexAt(firstPt)
        pPolyline.AddVertexAt(secondSptPt)
        Return pPolyline
    End Function

End Class

End Namespace
