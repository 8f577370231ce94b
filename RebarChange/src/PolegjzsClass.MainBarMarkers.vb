' Places split-bar marker circles next to the rebar drawn on layer fno+1, and places axis labels.
' DrawCJ and GetFidAndCaption pick a PenCode 1 bar near a point and work out the fraction along
' that bar where the point falls. They then append a circle of radius cjR at the point to layer
' fno, with a caption that joins the bar id, the ratio and the caller's info using Chr(8). Both
' check and extend dfbList, so a bar and ratio key that was already placed is refused with False.
' AxesFont builds a text block, and CalcLabPos uses a GDI+ measurement of the string to set its
' position and angle.
Option Explicit On
Imports GraphicsMathLib
Imports CadLib
Imports System.Math
Imports MXCADLib

Partial Public Class PolegjzsClass

    '----------------------------------------------------
    '功能:绘制拆筋 
    '内容:1.更新缓存  2.生成段落 3.生成拆分段落
    '名称:DrawCJ
    '时间:2019.06.20
    '-----------------------------------------------
    Public Function DrawCJ(ByVal info As String, midpt As PointDouble, ByVal pt As PointDouble, Optional ByVal largeBhcLength As Boolean = False) As Boolean
        ' The flag is stored before any early return, so isTwoBhcLength keeps the caller's value
        ' even when no marker is drawn.
        Me.isTwoBhcLength = largeBhcLength
        Dim pts(1) As PointDouble
        Dim cj_libobj As New EllipseBlock
        cj_libobj.PenCode = 1
        cj_libobj.PatternCode = 1
        '延长基点到合适位置（拆筋圆圈相交即可）
        Dim tmpv As New PointDouble(5000000, 5000000)
        ' pt is replaced by GetExtendPt's result, which uses the angle of the line from the fixed
        ' point (5000000, 5000000) toward midpt and the distance between those two points. Every
        ' later search and the circle itself use this moved point.
        Dim dis As Double = CalcDistance(midpt, tmpv)
        Dim g As Double = GraphicsMathLib.ComponentMath.GetLineAngle(tmpv, midpt)
        Dim tmpBlock As GraphicsBlock = Nothing
        pt = GetExtendPt(pt, g, dis)
        Dim minbl As Double = 0
        Dim objname As String = ""
        Dim mbr As New MBRDoubleVar
        Dim ids() As Integer = Nothing
        ' The search box extends 5*cjR on each side of pt, and CInt rounds its edges to whole
        ' units. For example, with cjR = 10 and pt = (1000.4, 200), the box is X 950..1050 and Y
        ' 150..250.
        mbr.XMin = CInt(pt.X - cjR * 5)
        mbr.YMin = CInt(pt.Y - cjR * 5)
        mbr.XMax = CInt(pt.X + cjR * 5)
        mbr.YMax = CInt(pt.Y + cjR * 5)

        ' Only ids on the bar layer fno+1 that fall inside the box are collected. When nothing is
        ' there the method stops, and this also holds for the largeBhcLength branch, which later
        ' replaces ids with every object on the layer.
        CadObj.GetLayerObj(fno + 1, mbr.XMin, mbr.YMin, mbr.XMax, mbr.YMax, ids, True)
        If ids Is Nothing Then Return False
        Dim dis1 As Double = Double.MaxValue
        Dim unid As Integer = -1
        '如果是YX类型的 那么选择击中的钢筋  并且记录比例 
        If IsYX(GraphyObj) Then
            ' Each PenCode 1 bar whose box overlaps the search box overwrites unid, so the last
            ' match in ids order is used, not the nearest one.
            For Each id In ids
                Dim guijin As GraphicsBlock = CadObj.GetObjValue(fno + 1, id)
                If guijin.PenCode <> 1 Then Continue For
                If Not GraphicsMathLib.OverlayClass.IsMbrOver(guijin.DblMbr, mbr) Then Continue For
                unid = id
            Next
            If unid = -1 Then Return False '如果没有找到钢筋 则返回
            objname = unid.ToString
            Dim trygujin As GraphicsBlock = CadObj.GetObjValue(fno + 1, unid)
            Dim origpt As PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(trygujin.DblMbr)
            Dim g1 As Double = GraphicsMathLib.ComponentMath.GetLineAngle(origpt, pt)
            ' The ratio here is an angle fraction: the angle from the bar's box origin point to
            ' pt, divided by 360. For example, an angle of 90 gives 0.25.
            minbl = g1 / 360
            cj_libobj.DblMbr.XMin = pt.X - cjR
            cj_libobj.DblMbr.YMin = pt.Y - cjR
            cj_libobj.DblMbr.XMax = pt.X + cjR
            cj_libobj.DblMbr.YMax = pt.Y + cjR
            ' The key is the bar id and ratio joined by Chr(8). Placing the same bar at the same
            ' ratio a second time returns False before anything is appended.
            If Not Me.dfbList.Contains(objname & Chr(8) & minbl) Then
                Me.dfbList.Add(objname & Chr(8) & minbl)
            Else
                Return False
            End If
            Dim gj_graphyobj As New GraphyRec
            gj_graphyobj.fid = GetNextLayerId()
            ' The caption reads id, Chr(8), ratio, Chr(8), info, in that order.
            gj_graphyobj.caption = objname & Chr(8) & minbl & Chr(8) & info
            CadObj.AppendObject(fno, cj_libobj, gj_graphyobj)
        Else
            If largeBhcLength Then
                Dim gujingh As String = Nothing
                Dim minbl1 As Double = 0
                Dim minbl2 As Double = 0
                ids = Nothing
                ' This branch ignores the search box result and scans every object on the bar
                ' layer, casting two rays of length 100000 from pt: one toward angle 0 and one
                ' toward angle 90.
                CadObj.GetAllObjs(fno + 1, ids)
                '寻找最左面的离基点最近的钢筋
                Dim minX As Double = Double.MaxValue
                Dim minY As Double = Double.MaxValue
                Dim minGujin As GraphicsBlock = Nothing
                Dim minGujin1 As GraphicsBlock = Nothing
                Dim minpb As New PointDouble
                Dim maxpb As New PointDouble
                Dim leftBh As Double = -1
                Dim bottomBh As Double = -1
                For Each id In ids
                    Dim guijin As GraphicsBlock = CadObj.GetObjValue(Me.fno + 1, id)
                    ' 拆分筋
                    If guijin.PenCode <> 1 Then Continue For
                    guijin.GetBegEndPoint(minpb, maxpb)
                    Dim g1 As Double = GraphicsMathLib.ComponentMath.GetLineAngle(minpb, maxpb)

                    Dim p0 As PointDouble = GetExtendPt(pt, 0, 100000)
                    Dim libobj As GraphicsBlock = ConstructGraphy(pt, p0)
                    ' Among bars crossed by the angle-0 ray, the one with the smallest box XMin is
                    ' kept, together with its id in minbl1.
                    If IsIntersection(libobj, guijin) Then
                        If guijin.DblMbr.XMin < minX Then
                            minX = guijin.DblMbr.XMin
                            minGujin = guijin
                            minbl1 = id
                        End If
                    End If

                    Dim pbm As PointDouble = GetExtendPt(pt, 90, 100000)
                    Dim libobj1 As GraphicsBlock = ConstructGraphy(pt, pbm)
                    ' Among bars crossed by the angle-90 ray, the one with the smallest box YMin
                    ' is kept, together with its id in minbl2.
                    If IsIntersection(libobj1, guijin) Then
                        If guijin.DblMbr.YMin < minY Then
                            minY = guijin.DblMbr.YMin
                            minGujin1 = guijin
                            minbl2 = id
                        Else
                            Continue For
                        End If
                    End If
                Next
                If minGujin IsNot Nothing Then


                    Dim spt1 As New PointDouble, spt2 As New PointDouble
                    minGujin.GetBegEndPoint(spt1, spt2)
                    Dim lineAngle As Double = GraphicsMathLib.ComponentMath.GetLineAngle(spt1, spt2)
                    Orderps(spt1, spt2)
                    ' The ratio is the distance from spt1 to the foot of the perpendicular from
                    ' pt, divided by the bar length, both measured after Orderps(spt1, spt2). For
                    ' example, a 3000-long bar with the foot 750 from spt1 gives 0.25.
                    Dim footPt As PointDouble = NormalLineInterSect(pt, spt1, spt2)
                    Dim len1 As Double = CalcDistance(spt1, footPt)
                    Dim len2 As Double = CalcDistance(spt2, footPt)
                    Dim len3 As Double = CalcDistance(spt1, spt2)
                    minbl = len1 / len3

                    If ComponentMath.IsPtDblNothing(footPt) Then Return False

                    cj_libobj.DblMbr.XMin = pt.X - cjR
                    cj_libobj.DblMbr.YMin = pt.Y - cjR
                    cj_libobj.DblMbr.XMax = pt.X + cjR
                    cj_libobj.DblMbr.YMax = pt.Y + cjR
                    ' gujingh is always Nothing at this point, so the first bar found through the
                    ' angle-0 ray always starts the key as id and ratio.
                    If gujingh Is Nothing Then
                        gujingh = minbl1 & Chr(8) & minbl
                    ElseIf CADComponentMath.IsSameAngle(lineAngle, 90, 2) Then
                        gujingh = gujingh & Chr(8) & minbl1 & Chr(8) & minbl
                    Else
                        gujingh = minbl1 & Chr(8) & minbl & Chr(8) & gujingh
                    End If
                End If
                If minGujin1 IsNot Nothing Then


                    Dim spt1 As New PointDouble, spt2 As New PointDouble
                    minGujin1.GetBegEndPoint(spt1, spt2)
                    Dim lineAngle As Double = GraphicsMathLib.ComponentMath.GetLineAngle(spt1, spt2)
                    Orderps(spt1, spt2)
                    Dim footPt As PointDouble = NormalLineInterSect(pt, spt1, spt2)
                    Dim len1 As Double = CalcDistance(spt1, footPt)
                    Dim len2 As Double = CalcDistance(spt2, footPt)
                    Dim len3 As Double = CalcDistance(spt1, spt2)
                    minbl = len1 / len3

                    If ComponentMath.IsPtDblNothing(footPt) Then Return False

                    cj_libobj.DblMbr.XMin = pt.X - cjR
                    cj_libobj.DblMbr.YMin = pt.Y - cjR
                    cj_libobj.DblMbr.XMax = pt.X + cjR
                    cj_libobj.DblMbr.YMax = pt.Y + cjR
                    ' A bar whose angle is within 2 of 90 is appended after the existing key, and
                    ' any other bar is prepended. For example, if vertical bar 12 gave "12␈0.25"
                    ' and horizontal bar 30 has ratio 0.5, the key becomes "30␈0.5␈12␈0.25".
                    If gujingh Is Nothing Then
                        gujingh = minbl2 & Chr(8) & minbl
                    ElseIf CADComponentMath.IsSameAngle(lineAngle, 90, 2) Then
                        gujingh = gujingh & Chr(8) & minbl2 & Chr(8) & minbl
                    Else
                        gujingh = minbl2 & Chr(8) & minbl & Chr(8) & gujingh
                    End If
                End If

                ' If neither ray crossed a PenCode 1 bar, no marker is placed.
                If gujingh Is Nothing Then Return False
                ids = Nothing
                CadObj.GetAllObjs(Me.fno, ids)
                ' Unlike the YX branch, the deduplication key here can hold two bar and ratio
                ' pairs, so the same two bars at the same ratios are refused.
                If Not Me.dfbList.Contains(gujingh) Then
                    Me.dfbList.Add(gujingh)
                Else
                    Return False
                End If
                Dim gj_graphyobj As New GraphyRec
                gj_graphyobj.fid = GetNextLayerId()
                gj_graphyobj.caption = gujingh & Chr(8) & info
                CadObj.AppendObject(Me.fno, cj_libobj, gj_graphyobj)
                CadObj.GetAllObjs(Me.fno, ids)
            Else
                ' Only PenCode 1 bars whose line passes through the search box are considered. The
                ' one with the smallest perpendicular distance from pt, as measured by
                ' GetPtToLine, wins.
                For Each id In ids
                    Dim guijin As GraphicsBlock = CadObj.GetObjValue(fno + 1, id)
                    ' 拆分筋
                    If guijin.PenCode <> 1 Then Continue For
                    If Not IsLineOverMbr(guijin, mbr) Then Continue For
                    Dim p1 As New PointDouble
                    Dim p2 As New PointDouble
                    guijin.GetBegEndPoint(p1, p2)
                    Dim lenth As Double = GetPtToLine(p1, p2, pt)
                    If lenth < dis1 Then
                        dis1 = lenth
                        unid = id
                    End If
                Next
                If unid = -1 Then Return False
                objname = unid.ToString
                Dim trygujin As GraphicsBlock = CadObj.GetObjValue(fno + 1, unid)
                Dim spt1 As New PointDouble, spt2 As New PointDouble
                trygujin.GetBegEndPoint(spt1, spt2)
                Orderps(spt1, spt2)
                Dim footPt As PointDouble = NormalLineInterSect(pt, spt1, spt2)
                Dim len1 As Double = CalcDistance(spt1, footPt)
                Dim len2 As Double = CalcDistance(spt2, footPt)
                ' A foot closer than 2*cjR to an end snaps the ratio to that end: 0 at spt1 and 1
                ' at spt2. For example, with cjR = 10, a foot 15 from spt1 gives 0.
                If len1 < 2 * cjR Then
                    minbl = 0
                    footPt = spt1
                ElseIf len2 < 2 * cjR Then
                    minbl = 1
                    footPt = spt2
                Else
                    Dim len3 As Double = CalcDistance(spt1, spt2)
                    ' A foot that lies past either end is clamped. For example, on a 1000-long bar
                    ' with the foot 1200 from spt1 and 200 from spt2, len1 exceeds len3, so the
                    ' ratio is 1.
                    If len1 > len3 Then
                        minbl = 1
                    ElseIf len2 > len3 Then
                        minbl = 0
                    Else
                        minbl = len1 / len3
                    End If
                End If

                If ComponentMath.IsPtDblNothing(footPt) Then Return False

                cj_libobj.DblMbr.XMin = pt.X - cjR
                cj_libobj.DblMbr.YMin = pt.Y - cjR
                cj_libobj.DblMbr.XMax = pt.X + cjR
                cj_libobj.DblMbr.YMax = pt.Y + cjR
                Dim gj_graphyobj As New GraphyRec
                gj_graphyobj.fid = GetNextLayerId()
                ' This branch appends without consulting dfbList and uses the same id, ratio and
                ' info caption layout as the YX branch.
                gj_graphyobj.caption = objname & Chr(8) & minbl & Chr(8) & info
                CadObj.AppendObject(fno, cj_libobj, gj_graphyobj)
            End If
        End If
        Return True
    End Function
    '-----------------------------------------------
    '功能:获取最合理的Fid和Caption
    '名称:GetFidAndCaption
    '时间:2019.07.09
    '-----------------------------------------------
    Private Function GetFidAndCaption(pt As PointDouble, ByVal info As String, tempbhc As Double) As Boolean

        Dim minbl As Double = 0
        Dim footPt As New PointDouble
        Dim objname As String = ""
        Dim cj_libobj As New EllipseBlock
        cj_libobj.PenCode = 1
        cj_libobj.PatternCode = 1

        Dim gujingh As String = Nothing
        Dim minbl1 As Double = 0
        Dim minbl2 As Double = 0
        Dim ids() As Integer = Nothing
        ' Every object on the bar layer is scanned. Rays of length tempbhc*100 are cast from pt,
        ' one at angle 0 and one at angle 90.
        CadObj.GetAllObjs(Me.fno + 1, ids)
        '寻找左下部分距离最近  水平和垂直均最近的直线
        Dim minX As Double = Double.MaxValue
        Dim minY As Double = Double.MaxValue
        Dim minGujin As GraphicsBlock = Nothing
        Dim minGujin1 As GraphicsBlock = Nothing
        Dim minpb As New PointDouble
        Dim maxpb As New PointDouble
        For Each id In ids
            Dim guijin As GraphicsBlock = CadObj.GetObjValue(Me.fno + 1, id)
            ' 拆分筋
            If guijin.PenCode <> 1 Then Continue For
            guijin.GetBegEndPoint(minpb, maxpb)
            Dim g1 As Double = GraphicsMathLib.ComponentMath.GetLineAngle(minpb, maxpb)
            ' Only bars whose angle is exactly 90 or 270 are tested against the angle-0 ray, and
            ' only bars at exactly 0 or 180 against the angle-90 ray. A bar at any other angle is
            ' never picked.
            If g1 = 270 OrElse g1 = 90 Then
                Dim p0 As PointDouble = GetExtendPt(pt, 0, tempbhc * 100)
                Dim libobj As GraphicsBlock = ConstructGraphy(pt, p0)
                If IsIntersection(libobj, guijin) Then
                    ' The leftmost crossing vertical bar (smallest XMin) and the lowest crossing
                    ' horizontal bar (smallest YMin) are kept, with their ids stored as doubles.
                    If guijin.DblMbr.XMin < minX Then
                        minX = guijin.DblMbr.XMin
                        minGujin = guijin
                        minbl1 = id
                    Else
                        Continue For
                    End If
                End If
            ElseIf g1 = 180 OrElse g1 = 0 Then
                Dim pbm As PointDouble = GetExtendPt(pt, 90, tempbhc * 100)
                Dim libobj1 As GraphicsBlock = ConstructGraphy(pt, pbm)
                If IsIntersection(libobj1, guijin) Then
                    If guijin.DblMbr.YMin < minY Then
                        minY = guijin.DblMbr.YMin
                        minGujin1 = guijin
                        minbl2 = id
                    Else
                        Continue For
                    End If

                End If
            End If
        Next
        ' Both a vertical and a horizontal bar are required. Without either one, no marker is
        ' placed and False is returned.
        If minGujin Is Nothing OrElse minGujin1 Is Nothing Then Return False

        If minGujin IsNot Nothing Then


            Dim spt1 As New PointDouble, spt2 As New PointDouble
            minGujin.GetBegEndPoint(spt1, spt2)
            Dim lineAngle As Double = GraphicsMathLib.ComponentMath.GetLineAngle(spt1, spt2)
            Orderps(spt1, spt2)
            footPt = NormalLineInterSect(pt, spt1, spt2)
            Dim len1 As Double = CalcDistance(spt1, footPt)
            Dim len2 As Double = CalcDistance(spt2, footPt)
            Dim len3 As Double = CalcDistance(spt1, spt2)
            minbl = len1 / len3

            If ComponentMath.IsPtDblNothing(footPt) Then Return False

            cj_libobj.DblMbr.XMin = pt.X - cjR
            cj_libobj.DblMbr.YMin = pt.Y - cjR
            cj_libobj.DblMbr.XMax = pt.X + cjR
            cj_libobj.DblMbr.YMax = pt.Y + cjR
            ' The vertical bar always starts the key, because gujingh is still Nothing here.
            If gujingh Is Nothing Then
                gujingh = minbl1 & Chr(8) & minbl
            ElseIf lineAngle = 90 OrElse lineAngle = 270 Then
                gujingh = gujingh & Chr(8) & minbl1 & Chr(8) & minbl
            Else
                gujingh = minbl1 & Chr(8) & minbl & Chr(8) & gujingh
            End If
        End If
        If minGujin1 IsNot Nothing Then


            Dim spt1 As New PointDouble, spt2 As New PointDouble
            minGujin1.GetBegEndPoint(spt1, spt2)
            Dim lineAngle As Double = GraphicsMathLib.ComponentMath.GetLineAngle(spt1, spt2)
            Orderps(spt1, spt2)
            footPt = NormalLineInterSect(pt, spt1, spt2)
            Dim len1 As Double = CalcDistance(spt1, footPt)
            Dim len2 As Double = CalcDistance(spt2, footPt)
            Dim len3 As Double = CalcDistance(spt1, spt2)
            minbl = len1 / len3

            If ComponentMath.IsPtDblNothing(footPt) Then Return False

            cj_libobj.DblMbr.XMin = pt.X - cjR
            cj_libobj.DblMbr.YMin = pt.Y - cjR
            cj_libobj.DblMbr.XMax = pt.X + cjR
            cj_libobj.DblMbr.YMax = pt.Y + cjR
            ' The horizontal bar's angle is exactly 0 or 180, so it always goes through the
            ' prepend branch. The final key is therefore horizontal id, ratio, vertical id, ratio,
            ' for example "30␈0.5␈12␈0.25".
            If gujingh Is Nothing Then
                gujingh = minbl2 & Chr(8) & minbl
            ElseIf lineAngle = 90 OrElse lineAngle = 270 Then
                gujingh = gujingh & Chr(8) & minbl2 & Chr(8) & minbl
            Else
                gujingh = minbl2 & Chr(8) & minbl & Chr(8) & gujingh
            End If
        End If

        ' The same bar pair at the same ratios is refused. The circle is centred on pt itself, not
        ' on either foot point.
        If Not Me.dfbList.Contains(gujingh) Then
            Me.dfbList.Add(gujingh)
        Else
            Return False
        End If
        Dim gj_graphyobj1 As New GraphyRec
        gj_graphyobj1.fid = GetNextLayerId()
        gj_graphyobj1.caption = gujingh & Chr(8) & info
        CadObj.AppendObject(Me.fno, cj_libobj, gj_graphyobj1)
        Return True

    End Function
    '-----------------------------------------------
    '功能:绘制轴号文字
    '名称:AxesFont
    '-----------------------------------------------
    Public Sub AxesFont(ByVal fno As Integer, ByVal fid As Integer, ByVal OrigPt As PointDouble, ByVal caption As String)
        ' When IssPro is True, no label is drawn.
        If IssPro = True Then Exit Sub
        Dim li_graphyobj As New GraphyRec
        Dim TextObject As TextObjectBlock
        TextObject = New TextObjectBlock
        TextObject.TextSize = 10
        li_graphyobj.fid = fid
        li_graphyobj.caption = caption
        TextObject.TextStr = caption
        '----计算文字在给定直线的位置（文字在直线中间 方向与直线一样）2018.02.22----
        CalcLabPos(TextObject, OrigPt, OrigPt, 0)
        CadObj.AppendObject(fno, TextObject, li_graphyobj)
    End Sub
    '-----------------------------------------------
    '功能:计算文字位置
    '名称:CalcLabPos
    '-----------------------------------------------
    Public Sub CalcLabPos(ByRef obj As TextObjectBlock, ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal Hight As Integer)
        Dim sizd As New SizeF
        Dim path As New Drawing2D.GraphicsPath
        Dim family As New FontFamily("宋体")
        ' The string's extent is measured as a GDI+ outline path, using the 宋体 family, style value
        ' 2 (Italic in FontStyle) and an em size of obj.TextSize. The bounds give the width and
        ' height used for placement.
        path.AddString(obj.TextStr, family, 2, obj.TextSize, New Point(0, 0), StringFormat.GenericDefault)
        Dim rect As RectangleF = path.GetBounds()
        family.Dispose()
        path.Dispose()
        sizd.Width = rect.Width
        sizd.Height = rect.Height
        '----计算文字在给定直线的位置（文字在直线中间 方向与直线一样）2008.6.18----
        Dim X, Y As Double
        Dim Angle As Double
        X = sizd.Width
        ' X holds the full text width, and Y is the distance moved off the line: half the text
        ' height plus the Hight offset.
        Y = sizd.Height / 2 + Hight
        Angle = 0
        '首先计算文字的方向(0-180)
        obj.Angle = GraphicsMathLib.ComponentMath.GetLineAngle(pt1, pt2)
        ' A line angle of 360 is treated as 0.
        If obj.Angle = 360 Then obj.Angle = 0
        Angle = obj.Angle
        '文字为竖直方向
        If obj.Angle >= 180 And obj.Angle < 360 Then obj.Angle = obj.Angle - 180
        If obj.Angle <= 90 Then obj.Angle = 0 - obj.Angle Else obj.Angle = 180 - obj.Angle
        ' Angle becomes the line's normal direction, folded into 0..180. For example, 30 gives
        ' 120, 120 gives 210 and then 30, and 300 gives 390 and then 30.
        Angle = Angle + 90
        If Angle > 360 Then
            Angle = Angle - 360
        ElseIf Angle > 180 Then
            Angle = Angle - 180
        End If
        Dim TextPos As PointDouble
        Dim hudu As Double = Angle * PI / 180
        TextPos.X = (pt1.X + pt2.X) / 2
        TextPos.Y = (pt1.Y + pt2.Y) / 2

        TextPos.X += Y * Cos(hudu)
        ' Abs keeps the vertical shift away from the line non-negative, so the label sits on or
        ' above the line's midpoint whichever side the normal points to.
        TextPos.Y += Abs(Y * Sin(hudu))

        ' The text is first centred horizontally on TextPos, then rotated about TextPos by
        ' Angle-90. For a horizontal line, Angle is 90, so there is no rotation: the left edge is
        ' at midX minus width/2 and the baseline point is at midY plus height/2 plus Hight.
        obj.X = TextPos.X - X / 2
        obj.Y = TextPos.Y
        Dim tempptc As New PointDouble(obj.X, obj.Y)
        ComponentMath.RotatePoint(tempptc, Angle - 90, TextPos)
        obj.X = tempptc.X
        obj.Y = tempptc.Y
    End Sub

End Class
