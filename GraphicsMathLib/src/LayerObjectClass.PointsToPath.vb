' Turns a route, held as a Collection of UserPoint items in which each consecutive pair bounds one
' segment, into geometry. The result is either a UnionBlock of line and arc blocks with a bounding
' box, or a System.Drawing GraphicsPath. Each segment is classed as straight or arc, either by
' building a graphic from its two points or by looking up the stored object named by the later
' point's ids. Arcs are rebuilt from the centre and radius of their bounding box and the angles of
' the segment's two points. OldPsExtendNewPs then derives a parallel route from a UnionBlock by
' cutting the offset lines of neighbours that share end points.
Option Strict Off
Option Explicit On
Imports CadLib
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.DataFormats
Imports MxDrawXLib
Imports MXCadDrawClass
Imports btFy13pd5uf4WC4h18

Partial Public Class LayerObjectClass

#Region "点转Path"
    ''' <summary>
    ''' Each consecutive pair of points gives one segment. A graphic built from the pair that is a
    ''' polyline is stored as is; any other graphic is replaced by an arc on the centre and radius
    ''' of its box, cut at the angles of the two points. Pairs that yield Nothing add nothing. The
    ''' bounding box is taken only from segment end points, so an arc bulging past its ends is not
    ''' covered, and with fewer than two points SetDblMbr receives an empty array.
    ''' </summary>
    Public Shared Sub PsTransToUnion(ps As Collection, ByRef Union As UnionBlock)
        Union = New UnionBlock
        Dim temp(-1) As PointDouble
        Dim graphy As GraphicsBlock = Nothing
        For i As Integer = 2 To ps.Count
            graphy = ConstructGraphy(CType(ps.Item(i - 1), UserPoint).Pt, CType(ps.Item(i), UserPoint).Pt)
            If graphy Is Nothing Then Continue For
            If TypeOf graphy Is PolyLineBlock Then
                Union.data.Add(graphy)
                ' ReDim to Length + 1 grows the array by two, for example from 0 to 2 or from 2 to
                ' 4 elements, and the pair fills the last two slots.
                ReDim Preserve temp(temp.Length + 1)
                temp(temp.Length - 2) = CType(ps.Item(i - 1), UserPoint).Pt
                temp(temp.Length - 1) = CType(ps.Item(i), UserPoint).Pt
            Else
                Dim StartAng As Double = 0.0#
                Dim EndAng As Double = 0.0#
                Dim cpt As New PointDouble
                ' Centre and radius come from the box of the built graphic, while GetBegEndPtAngle
                ' supplies the angles of the two route points that bound the new arc.
                cpt = GetOriginPtByMbr(graphy.DblMbr)
                Dim pt1 As PointDouble = CType(ps.Item(i - 1), UserPoint).Pt
                Dim pt2 As PointDouble = CType(ps.Item(i), UserPoint).Pt
                GetBegEndPtAngle(pt1, pt2, graphy, StartAng, EndAng)
                Dim newArc As ArcBlock = ConstructGraphy(cpt, GetRadiusByMbr(graphy.DblMbr), StartAng, EndAng)
                Union.data.Add(newArc)
                ReDim Preserve temp(temp.Length + 1)
                temp(temp.Length - 2) = CType(ps.Item(i - 1), UserPoint).Pt
                temp(temp.Length - 1) = CType(ps.Item(i), UserPoint).Pt
            End If
        Next
        Call SetDblMbr(temp, Union.DblMbr)
    End Sub
    ''' <summary>
    ''' Same walk, but each segment's kind comes from the stored object named by the later point's
    ''' fno and fid, and straight segments are rebuilt from the two points. Returns True, and sets
    ''' the box, only if at least one looked-up record has the requested type. That check runs
    ''' before the Nothing test, so a match counts even when no graphic comes back. On False the
    ''' union still holds the segments, but its box is not set here.
    ''' </summary>
    Public Shared Function PsTransToUnion(CadObj As CadCore, ps As Collection, ByRef Union As UnionBlock, type As Integer) As Boolean
        Union = New UnionBlock
        Dim temp(-1) As PointDouble
        Dim graphy As GraphicsBlock = Nothing
        Dim bw1 As Boolean = False
        For i As Integer = 2 To ps.Count
            Dim graphicRecd As New GraphyRec
            graphy = CadObj.GetObjValue(CType(ps.Item(i), UserPoint).fno, CType(ps.Item(i), UserPoint).fid, graphicRecd)
            If graphicRecd.type = type Then bw1 = True
            If graphy Is Nothing Then Continue For
            If TypeOf graphy Is PolyLineBlock Then
                Union.data.Add(ConstructGraphy(CType(ps.Item(i - 1), UserPoint).Pt, CType(ps.Item(i), UserPoint).Pt))
                ReDim Preserve temp(temp.Length + 1)
                temp(temp.Length - 2) = CType(ps.Item(i - 1), UserPoint).Pt
                temp(temp.Length - 1) = CType(ps.Item(i), UserPoint).Pt
            Else
                Dim StartAng As Double = 0.0#
                Dim EndAng As Double = 0.0#
                Dim cpt As New PointDouble
                cpt = GetOriginPtByMbr(graphy.DblMbr)
                Dim pt1 As PointDouble = CType(ps.Item(i - 1), UserPoint).Pt
                Dim pt2 As PointDouble = CType(ps.Item(i), UserPoint).Pt
                GetBegEndPtAngle(pt1, pt2, graphy, StartAng, EndAng)
                Union.data.Add(ConstructGraphy(cpt, GetRadiusByMbr(graphy.DblMbr), StartAng, EndAng))
                ' Arcs add four points here, the circle's extremes at 0, 90, 180 and 270 degrees
                ' from the centre, so the box covers the whole circle and not just the arc's ends.
                ' Length + 3 grows the array by four.
                ReDim Preserve temp(temp.Length + 3)
                Dim r As Double = GetRadiusByMbr(graphy.DblMbr)
                temp(temp.Length - 4) = GetExtendPt(cpt, 0.0#, r)
                temp(temp.Length - 3) = GetExtendPt(cpt, 90.0#, r)
                temp(temp.Length - 2) = GetExtendPt(cpt, 180.0#, r)
                temp(temp.Length - 1) = GetExtendPt(cpt, 270.0#, r)
            End If
        Next
        If bw1 Then Call SetDblMbr(temp, Union.DblMbr) : Return True
        Return False
    End Function
    Public Shared Sub DeleteTempObj(CadObj As CadCore, fnos() As Integer)
        ' Lists the object ids of the first layer in fnos and deletes each of those ids from every
        ' layer in fnos; ids that exist only in later layers are left alone.
        If fnos Is Nothing OrElse fnos.Length = 0 Then Exit Sub
        Dim fids() As Integer = Nothing
        CadObj.GetAllObjs(fnos(0), fids)
        For j As Integer = 0 To fids.Length - 1
            For i As Integer = 0 To fnos.Length - 1
                CadObj.DeleteObject(fnos(i), fids(j))
            Next
        Next
    End Sub
    '根据原始路由来获得偏移后的路由
    Public Shared Sub OldPsExtendNewPs(OldUnion As UnionBlock, ByRef NewUnion As UnionBlock, Length As Integer)
        ' NewUnion stays Nothing for a missing or empty source. For each segment, every other
        ' segment is scanned for a shared end point. A neighbour meeting the start yields the
        ' offset start (retPt2) and one meeting the end yields retPt1; if several neighbours meet
        ' the same end, the last in data order wins. Length is the offset distance handed to the
        ' intersection helpers.
        NewUnion = Nothing
        If OldUnion Is Nothing Then Exit Sub
        If OldUnion.data Is Nothing OrElse OldUnion.data.Count = 0 Then Exit Sub
        NewUnion = New UnionBlock
        Dim graphy1 As GraphicsBlock = Nothing
        Dim graphy2 As GraphicsBlock = Nothing
        Dim Pt11 As New PointDouble
        Dim Pt12 As New PointDouble
        Dim Pt21 As New PointDouble
        Dim Pt22 As New PointDouble
        ' These are reset for each segment; an end with no joining neighbour takes the offset of
        ' the other end, or the segment's own point when neither end joins.
        Dim retPt1 As New PointDouble
        Dim retPt2 As New PointDouble
        Dim got1 As Boolean = False
        Dim got2 As Boolean = False

        For i As Integer = 1 To OldUnion.data.Count
            graphy1 = OldUnion.data(i)
            graphy1.GetBegEndPoint(Pt11, Pt12)
            retPt1 = New PointDouble
            retPt2 = New PointDouble
            got1 = False
            got2 = False
            For j As Integer = 1 To OldUnion.data.Count
                If i = j Then Continue For
                graphy2 = OldUnion.data(j)
                graphy2.GetBegEndPoint(Pt21, Pt22)
                ' Neighbours that touch neither end of this segment are skipped at once.
                If (Not IsSamePoint(Pt21, Pt11)) And (Not IsSamePoint(Pt22, Pt11)) And (Not IsSamePoint(Pt21, Pt12)) And (Not IsSamePoint(Pt22, Pt12)) Then
                    Continue For
                End If
                If IsSamePoint(Pt21, Pt11) Or IsSamePoint(Pt22, Pt11) Then '当两个曲线存在相同端点
                    Dim tmpPt As New PointDouble
                    If TypeOf graphy1 Is PolyLineBlock And TypeOf graphy2 Is PolyLineBlock Then
                        If IsSamePoint(Pt21, Pt11) Then
                            tmpPt = Pt22
                        Else
                            tmpPt = Pt21
                        End If
                        ' The probe point lies 100 units from the shared point along the
                        ' half-angle between the two segments. Whether IsVisible finds it in the
                        ' source union picks the argument order of the offset intersection, which
                        ' decides on which side the two offset lines are cut.
                        Dim ang As Double = GetTowLinesAngle(Pt12, tmpPt, Pt11)
                        Dim Pt As New PointDouble
                        Pt = GetExtendPt(Pt11, GetLineAngle(Pt12, Pt11) + ang / 2, 100)
                        If IsVisible(OldUnion, Pt) Then
                            GetLineLineIntOutPt(tmpPt, Length, Pt12, Length, Pt11, retPt2)
                        Else
                            GetLineLineIntOutPt(Pt12, Length, tmpPt, Length, Pt11, retPt2)
                        End If
                        got2 = True
                    ElseIf TypeOf graphy1 Is PolyLineBlock And TypeOf graphy2 Is ArcBlock Then
                        ' For a line meeting an arc at its start, a point 1000 units along the
                        ' arc's tangent at the shared point plays the part of the neighbour's far
                        ' end, so the same bisector probe applies. The arc's angles are passed
                        ' flipped, as 360 minus end and 360 minus start.
                        Dim angle As Double = GetTangentSlope(Pt11, GetOriginPtByMbr(graphy2.DblMbr), GetRadiusByMbr(graphy2.DblMbr), 360 - CType(graphy2, ArcBlock).EndAng, 360 - CType(graphy2, ArcBlock).StartAng, (CType(graphy2, ArcBlock).EndAng + CType(graphy2, ArcBlock).StartAng) / 2)
                        tmpPt = GetExtendPt(Pt11, angle, 1000)
                        Dim ang As Double = GetTowLinesAngle(Pt12, tmpPt, Pt11)
                        Dim Pt As New PointDouble
                        Pt = GetExtendPt(Pt11, GetLineAngle(Pt12, Pt11) + ang / 2, 100)
                        If IsVisible(OldUnion, Pt) Then
                            GetArcLineIntOutPt(GetOriginPtByMbr(graphy2.DblMbr), GetRadiusByMbr(graphy2.DblMbr), 360 - CType(graphy2, ArcBlock).EndAng, 360 - CType(graphy2, ArcBlock).StartAng, Length, Pt12, Length, Pt11, retPt2)
                        Else
                            GetLineArcIntOutPt(Pt12, Length, GetOriginPtByMbr(graphy2.DblMbr), GetRadiusByMbr(graphy2.DblMbr), 360 - CType(graphy2, ArcBlock).EndAng, 360 - CType(graphy2, ArcBlock).StartAng, Length, Pt11, retPt2)
                        End If
                        got2 = True
                    ElseIf TypeOf graphy1 Is ArcBlock And TypeOf graphy2 Is PolyLineBlock Then
                        '计算相同的几何体的外偏移直线需要计算连接点
                        Continue For
                    End If
                ElseIf IsSamePoint(Pt21, Pt12) Or IsSamePoint(Pt22, Pt12) Then '当两个曲线存在相同端点
                    Dim tmpPt As New PointDouble
                    If TypeOf graphy1 Is PolyLineBlock And TypeOf graphy2 Is PolyLineBlock Then
                        If IsSamePoint(Pt21, Pt12) Then
                            tmpPt = Pt22
                        Else
                            tmpPt = Pt21
                        End If
                        ' Mirror of the start case: the shared end is Pt12, this segment's far end
                        ' is Pt11, and the result goes to retPt1.
                        Dim ang As Double = GetTowLinesAngle(Pt11, tmpPt, Pt12)
                        Dim Pt As New PointDouble
                        Pt = GetExtendPt(Pt12, GetLineAngle(Pt11, Pt12) + ang / 2, 100)
                        If IsVisible(OldUnion, Pt) Then
                            GetLineLineIntOutPt(tmpPt, Length, Pt11, Length, Pt12, retPt1)
                        Else
                            GetLineLineIntOutPt(Pt11, Length, tmpPt, Length, Pt12, retPt1)
                        End If
                        got1 = True
                    ElseIf TypeOf graphy1 Is PolyLineBlock And TypeOf graphy2 Is ArcBlock Then
                        '计算相同的几何体的外偏移直线需要计算连接点
                        Continue For
                    ElseIf TypeOf graphy1 Is ArcBlock And TypeOf graphy2 Is PolyLineBlock Then
                        '计算相同的几何体的外偏移直线需要计算连接点
                        Continue For
                    End If
                Else '当两个曲线不存在相同的端点

                End If
            Next
            '获得start grahy没有的两个端点
            If TypeOf graphy1 Is PolyLineBlock Then
                ' With only one joined end, the other end takes the same offset carried along the
                ' segment. With no joined end, OffsetEndPt returns the end point itself, so the
                ' line is copied unchanged.
                If got2 And Not got1 Then retPt1 = OffsetEndPt(Pt11, Pt12, retPt2)
                If got1 And Not got2 Then retPt2 = OffsetEndPt(Pt12, Pt11, retPt1)
                If Not got1 And Not got2 Then
                    retPt2 = OffsetEndPt(Pt12, Pt11, Pt12)
                    retPt1 = OffsetEndPt(Pt11, Pt12, Pt11)
                End If
                Dim ln As New PolyLineBlock
                ReDim ln.ps(1)
                ' The new line runs from the offset of Pt11 to the offset of Pt12, keeping the
                ' source direction.
                ln.ps(0) = retPt2
                ln.ps(1) = retPt1
                NewUnion.data.Add(ln)
            Else
                ' A non-polyline is copied as an arc with the same angles and a square box of side
                ' 2r around the centre of the source box; it is not moved by Length.
                Dim larc As New ArcBlock
                larc.StartAng = CType(graphy1, ArcBlock).StartAng
                larc.EndAng = CType(graphy1, ArcBlock).EndAng
                Dim cpt As PointDouble = GetOriginPtByMbr(graphy1.DblMbr)
                Dim r As Double = GetRadiusByMbr(graphy1.DblMbr)
                larc.DblMbr.XMin = cpt.X - r
                larc.DblMbr.YMin = cpt.Y - r
                larc.DblMbr.XMax = cpt.X + r
                larc.DblMbr.YMax = cpt.Y + r
                NewUnion.data.Add(larc)
            End If
        Next
    End Sub
    ' Moves the offset of fromPt to endPt, keeping only its part square to the segment.
    Private Shared Function OffsetEndPt(fromPt As PointDouble, endPt As PointDouble, offPt As PointDouble) As PointDouble
        ' Example: fromPt (0,0), endPt (10,0), offPt (3,2) gives t = 30 / 100 = 0.3, so v becomes
        ' (0,2) and the result is (10,2). For a zero-length segment the whole offset is carried
        ' over.
        Dim dx As Double = endPt.X - fromPt.X
        Dim dy As Double = endPt.Y - fromPt.Y
        Dim vx As Double = offPt.X - fromPt.X
        Dim vy As Double = offPt.Y - fromPt.Y
        Dim len2 As Double = dx * dx + dy * dy
        If len2 > 0 Then
            Dim t As Double = (vx * dx + vy * dy) / len2
            vx -= t * dx
            vy -= t * dy
        End If
        Dim ret As New PointDouble
        ret.X = endPt.X + vx
        ret.Y = endPt.Y + vy
        Return ret
    End Function
    ''' <summary>
    ''' Dispatches on block type. Path stays Nothing for unlisted types, for arcs not spanning a
    ''' full turn, and wherever the called converter leaves it Nothing.
    ''' </summary>
    Public Shared Sub GraphyTransPath(Graphy As GraphicsBlock, ByRef path As GraphicsPath)
        path = Nothing
        If Graphy Is Nothing Then Exit Sub
        If TypeOf Graphy Is PolyLineBlock Then
            LineTransPath(Graphy, path)
        ElseIf TypeOf Graphy Is EllipseBlock Then
            ElliTransPath(Graphy, path)
        ElseIf TypeOf Graphy Is UnionBlock Then
            UnionTransPath(Graphy, path)
        ElseIf TypeOf Graphy Is ArcBlock Then
            ' Angles are flipped to 360 minus the stored value before the span test. For example,
            ' stored start 0 and end 360 become 360 and 0, a span of 360, so a full circle is
            ' added on the arc's box.
            Dim EndAng As Double = 360.0! - CType(Graphy, ArcBlock).EndAng
            Dim StartAng As Double = 360.0! - CType(Graphy, ArcBlock).StartAng
            If Math.Abs(StartAng - EndAng) > 359.0! Then
                path = New GraphicsPath
                Dim tempMbr As New RectangleF
                tempMbr.X = CType(Graphy, ArcBlock).DblMbr.XMin
                tempMbr.Y = CType(Graphy, ArcBlock).DblMbr.YMin
                tempMbr.Width = Graphy.DblMbr.XMax - Graphy.DblMbr.XMin
                tempMbr.Height = Graphy.DblMbr.YMax - Graphy.DblMbr.YMin
                path.AddArc(tempMbr, 0, 360)
                Exit Sub
            Else
                Exit Sub
            End If
        End If
    End Sub
    Public Shared Sub LineTransPath(LineObj As PolyLineBlock, ByRef path As GraphicsPath)
        path = Nothing
        If LineObj Is Nothing Then Exit Sub
        ' Only a polyline whose first and last points coincide is converted; open lines leave path
        ' as Nothing. The Double points become integer System.Drawing.Point values before
        ' AddLines.
        If Not IsSamePoint(LineObj.ps(0), LineObj.ps(LineObj.ps.Length - 1)) Then Exit Sub
        path = New GraphicsPath
        Dim plgpts() As Point = Nothing
        ComponentMath.PsDblToPs(LineObj.ps, plgpts)
        path.AddLines(plgpts)
    End Sub
    ''' <summary>
    ''' Adds the full ellipse inscribed in the block's box as one 0 to 360 degree arc, with the
    ''' Double box values narrowed to Single in RectangleF.
    ''' </summary>
    Public Shared Sub ElliTransPath(EllipObj As EllipseBlock, ByRef Path As GraphicsPath)
        Path = Nothing
        If EllipObj Is Nothing Then Exit Sub
        Path = New GraphicsPath
        Dim Rect As RectangleF
        Rect.X = EllipObj.DblMbr.XMin
        Rect.Y = EllipObj.DblMbr.YMin
        Rect.Width = EllipObj.DblMbr.XMax - EllipObj.DblMbr.XMin
        Rect.Height = EllipObj.DblMbr.YMax - EllipObj.DblMbr.YMin
        Path.AddArc(Rect, 0.0!, 360.0!)
    End Sub
    ''' <summary>
    ''' Builds one path figure from a point route. Each later point's fid, looked up in mxCadObj,
    ''' tells whether the segment back to the previous point is a line or an arc, and fid -1 means a
    ''' straight line with no lookup. Segments whose lookup returns Nothing are skipped; since
    ''' GraphicsPath joins successive lines and arcs in one figure, the next segment is then
    ''' connected from the last added point. A one-point route gives an empty path, and an empty or
    ''' missing route gives Nothing.
    ''' </summary>
    Public Shared Sub PsTransPath(mxCadObj As MXCadDrawClass.MXCadDrawClass, ps As Collection, ByRef Path As GraphicsPath)
        Path = Nothing
        If ps Is Nothing OrElse ps.Count = 0 Then Exit Sub
        Dim Graphy As GraphicsBlock = Nothing
        Path = New GraphicsPath
        Try
            For i As Integer = 2 To ps.Count
                If CType(ps.Item(i), UserPoint).fid = -1 Then
                    Path.AddLine(CSng(CType(ps.Item(i - 1), UserPoint).Pt.X), CSng(CType(ps.Item(i - 1), UserPoint).Pt.Y), CSng(CType(ps.Item(i), UserPoint).Pt.X), CSng(CType(ps.Item(i), UserPoint).Pt.Y))
                    Continue For
                End If
                Graphy = mxCadObj.GetGraphyByid(CType(ps.Item(i), UserPoint).fid)
                If Graphy Is Nothing Then Continue For
                If TypeOf Graphy Is PolyLineBlock Then
                    Path.AddLine(CSng(CType(ps.Item(i - 1), UserPoint).Pt.X), CSng(CType(ps.Item(i - 1), UserPoint).Pt.Y), CSng(CType(ps.Item(i), UserPoint).Pt.X), CSng(CType(ps.Item(i), UserPoint).Pt.Y))
                Else
                    ' Any graphic that is not a polyline is drawn as a circular arc, because the
                    ' box height is forced to equal its width.
                    Dim mbr As New RectangleF
                    mbr.X = CType(Graphy, ArcBlock).DblMbr.XMin
                    mbr.Y = CType(Graphy, ArcBlock).DblMbr.YMin
                    Dim cpt As PointDouble = GetOriginPtByMbr(Graphy.DblMbr)
                    mbr.Width = CType(Graphy, ArcBlock).DblMbr.XMax - CType(Graphy, ArcBlock).DblMbr.XMin
                    mbr.Height = mbr.Width
                    Dim startAng As Double = 0
                    Dim endAng As Double = 0
                    GetBegEndPtAngle(CType(ps.Item(i - 1), UserPoint).Pt, CType(ps.Item(i), UserPoint).Pt, CType(Graphy, ArcBlock), startAng, endAng)
                    Dim ang As Double = GetLineAngle(CType(ps.Item(i - 1), UserPoint).Pt, cpt)
                    ' The sweep starts at whichever end angle matches the direction GetLineAngle
                    ' gives for the previous point. Example: startAng 30 and endAng 120 give
                    ' AddArc(mbr, 30, 90) on a match, otherwise AddArc(mbr, 120, -90).
                    If IsSameAngle1(ang, startAng) Then
                        Path.AddArc(mbr, startAng, endAng - startAng)
                    Else
                        Path.AddArc(mbr, endAng, -endAng + startAng)
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any failure shows a message box with a fixed text plus the exception message,
            ' disposes the partly built path and hands back Nothing.
            MsgBox(kgbOBx7BanbFa22Hp9.ol99ukmDA(244) + ex.Message)
            Path.Dispose()
            Path = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Same route walk as the overload above, except that each segment's graphic is fetched from
    ''' CadObj by the point's fno and fid rather than by fid alone.
    ''' </summary>
    Public Shared Sub PsTransPath(CadObj As CadLib.CadCore, ps As Collection, ByRef Path As GraphicsPath)
        Path = Nothing
        If ps Is Nothing OrElse ps.Count = 0 Then Exit Sub
        Dim Graphy As GraphicsBlock = Nothing
        Path = New GraphicsPath
        Try
            For i As Integer = 2 To ps.Count
                If CType(ps.Item(i), UserPoint).fid = -1 Then
                    Path.AddLine(CSng(CType(ps.Item(i - 1), UserPoint).Pt.X), CSng(CType(ps.Item(i - 1), UserPoint).Pt.Y), CSng(CType(ps.Item(i), UserPoint).Pt.X), CSng(CType(ps.Item(i), UserPoint).Pt.Y))
                    Continue For
                End If
                Graphy = CadObj.GetObjValue(CType(ps.Item(i), UserPoint).fno, CInt(CType(ps.Item(i), UserPoint).fid))
                If Graphy Is Nothing Then Continue For
                If TypeOf Graphy Is PolyLineBlock Then
                    Path.AddLine(CSng(CType(ps.Item(i - 1), UserPoint).Pt.X), CSng(CType(ps.Item(i - 1), UserPoint).Pt.Y), CSng(CType(ps.Item(i), UserPoint).Pt.X), CSng(CType(ps.Item(i), UserPoint).Pt.Y))
                Else
                    Dim mbr As New RectangleF
                    mbr.X = CType(Graphy, ArcBlock).DblMbr.XMin
                    mbr.Y = CType(Graphy, ArcBlock).DblMbr.YMin
                    Dim cpt As PointDouble = GetOriginPtByMbr(Graphy.DblMbr)
                    mbr.Width = CType(Graphy, ArcBlock).DblMbr.XMax - CType(Graphy, ArcBlock).DblMbr.XMin
                    mbr.Height = mbr.Width
                    Dim startAng As Double = 0
                    Dim endAng As Double = 0
                    GetBegEndPtAngle(CType(ps.Item(i - 1), UserPoint).Pt, CType(ps.Item(i), UserPoint).Pt, CType(Graphy, ArcBlock), startAng, endAng)
                    Dim ang As Double = GetLineAngle(CType(ps.Item(i - 1), UserPoint).Pt, cpt)
                    If IsSameAngle1(ang, startAng) Then
                        Path.AddArc(mbr, startAng, endAng - startAng)
                    Else
                        Path.AddArc(mbr, endAng, -endAng + startAng)
                    End If
                End If
            Next
        Catch ex As Exception
            ' As above, an error leaves the caller with Nothing rather than a partial path.
            MsgBox(kgbOBx7BanbFa22Hp9.ol99ukmDA(244) + ex.Message)
            Path.Dispose()
            Path = Nothing
        End Try
    End Sub
#End Region
End Class
