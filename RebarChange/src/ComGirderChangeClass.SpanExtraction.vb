' Builds girder spans from grouped drawing geometry and attaches dimension labels and supports to
' them. GetGirderSpanList turns each centre line of a girder group into spans. For each span it
' matches a size label, builds two side lines or arcs half the width from the centre, finds the
' supports at both ends, and flags a span that lacks a support at either end as a cantilever.
' GetGirderPosData picks the dimension label nearest a girder's side lines and copies its size or
' offset into the girder, and GetGirderSupports collects the supports that a group's centre lines
' run into. JudgeFoldBeam merges pairs of cantilevers that line up or overlap into one folded
' girder, and GetGirderSupports and GetGirderSpanList derive the same tolerance: the widest gap
' between paired side lines in the group, never below 300.
Imports CADGeometry

Imports CADGirderChangeClass

Imports CADRebarLayoutClass
Imports BaseDLL
Imports System.Math
Imports CadLib
Imports GraphicsMathLib

Partial Public Class ComGirderChangeClass

    ''' <summary>
    ''' 通过梁两侧尺寸标注文字获取梁相关数据
    ''' </summary>
    ''' <param name="posBzList">梁宽度尺寸标注文字或者梁偏移尺寸标注文字数组</param>
    ''' <param name="girder">梁DATA</param>
    ''' <returns>*获取成功与否</returns>
    '''<param name="sizeOroffset">1：梁尺寸标注 2：梁偏移标注</param>
    Private Function GetGirderPosData(ByVal posBzList As List(Of Lbz), ByRef girder As Girder, Optional ByVal sizeOroffset As Integer = 1) As Boolean
        ' Only straight side lines are handled: the first entries of both llist0 and llist1 must
        ' be GirderLineShape, otherwise no label is chosen and False is returned.
        If Not TypeOf girder.llist0(0) Is PublicClass.GirderLineShape Then
            Return False
        End If
        If TypeOf girder.llist1(0) Is PublicClass.GirderLineShape Then
            '先找到距离梁中心线最近的尺寸标注文字
            Dim beamline0 As PublicClass.GirderLineShape = girder.llist0(0)
            Dim beamline1 As PublicClass.GirderLineShape = girder.llist1(0)
            Dim BeamPt10 As PointDouble = beamline0.Pt1
            Dim BeamPt20 As PointDouble = beamline0.pt2
            Dim BeamPt11 As PointDouble = beamline1.Pt1
            Dim BeamPt21 As PointDouble = beamline1.pt2
            ' mindistance and index are shared by both label kinds and both side lines, so the one
            ' nearest label over the whole list wins; index stays -1 when no label qualifies.
            Dim mindistance As Double = Double.MaxValue
            Dim index As Integer = -1
            For i As Integer = 0 To posBzList.Count - 1
                Dim posbz As Lbz = posBzList(i)
                ' A label without dimension lines is judged by its text position alone; a label
                ' with lines is judged by where its last dimension line crosses a side line.
                If posbz.LineList Is Nothing OrElse posbz.LineList.Count = 0 Then
                    '需要判断尺寸文字是在梁上还是梁下面，只有方向相同，可以相差2°的角度才行
                    If Not CADComponentMath.IsSameAngle(posbz.comtext.angle, CType(girder.llist0(0), PublicClass.GirderLineShape).Angle, 2) Then
                        '如果文字角度与梁的角度相差大于2°，那这个文字很可能不是标注的偏移
                        Continue For
                    End If
                    '取文字上的每个点到梁上两点连线的垂线，找到垂足，与梁两点构成的线段有交点的那就是我们要判断的
                    For Each ctbp As CadLib.TextObjectBlock In posbz.comtext.textObjList '每个文字
                        ' Both the insertion point and the text mid point are projected, so a text
                        ' that overhangs a beam end still counts when either foot lands on the
                        ' side segment; the distance itself is measured from the insertion point
                        ' only.
                        Dim textpt As PointDouble = CADCommTextClass.GetTextMidPt(ctbp)
                        Dim ctbppt As PointDouble = New PointDouble(ctbp.X, ctbp.Y)
                        '求出文字上的点与梁的垂足
                        Dim nppt0 As PointDouble = ComponentMath.NormalLineInterSect(ctbppt, CType(girder.llist0(0), PublicClass.GirderLineShape).Pt1, CType(girder.llist0(0), PublicClass.GirderLineShape).pt2)
                        Dim nppt1 As PointDouble = ComponentMath.NormalLineInterSect(textpt, CType(girder.llist0(0), PublicClass.GirderLineShape).Pt1, CType(girder.llist0(0), PublicClass.GirderLineShape).pt2)
                        If ComponentMath.IsOnSect(nppt0, CType(girder.llist0(0), PublicClass.GirderLineShape).Pt1, CType(girder.llist0(0), PublicClass.GirderLineShape).pt2) OrElse ComponentMath.IsOnSect(nppt1, CType(girder.llist0(0), PublicClass.GirderLineShape).Pt1, CType(girder.llist0(0), PublicClass.GirderLineShape).pt2) Then
                            Dim dis As Double = ComponentMath.GetPtToLine(CType(girder.llist0(0), PublicClass.GirderLineShape).Pt1, CType(girder.llist0(0), PublicClass.GirderLineShape).pt2, ctbppt)
                            If dis < mindistance Then
                                mindistance = dis
                                index = i
                            Else

                            End If
                        Else
                        End If
                    Next
                    ' Same test against the other side line, so a label on either side of the beam
                    ' can win and the nearer side sets the distance.
                    For Each ctbp As CadLib.TextObjectBlock In posbz.comtext.textObjList '每个文字
                        Dim textpt As PointDouble = CADCommTextClass.GetTextMidPt(ctbp)
                        Dim ctbppt As PointDouble = New PointDouble(ctbp.X, ctbp.Y)
                        '求出文字上的点与梁的垂足
                        Dim nppt0 As PointDouble = ComponentMath.NormalLineInterSect(ctbppt, CType(girder.llist1(0), PublicClass.GirderLineShape).Pt1, CType(girder.llist1(0), PublicClass.GirderLineShape).pt2)
                        Dim nppt1 As PointDouble = ComponentMath.NormalLineInterSect(textpt, CType(girder.llist1(0), PublicClass.GirderLineShape).Pt1, CType(girder.llist1(0), PublicClass.GirderLineShape).pt2)
                        If ComponentMath.IsOnSect(nppt0, CType(girder.llist1(0), PublicClass.GirderLineShape).Pt1, CType(girder.llist1(0), PublicClass.GirderLineShape).pt2) OrElse ComponentMath.IsOnSect(nppt1, CType(girder.llist1(0), PublicClass.GirderLineShape).Pt1, CType(girder.llist1(0), PublicClass.GirderLineShape).pt2) Then
                            Dim dis As Double = ComponentMath.GetPtToLine(CType(girder.llist1(0), PublicClass.GirderLineShape).Pt1, CType(girder.llist1(0), PublicClass.GirderLineShape).pt2, ctbppt)
                            If dis < mindistance Then
                                mindistance = dis
                                index = i
                            Else

                            End If
                        Else
                        End If
                    Next
                Else '一般的直线梁，或者圆弧梁 
                    ' The last dimension line is lengthened by half the labelled width so that a
                    ' line ending exactly at the side line still registers a crossing; when
                    ' extension fails the original line is used.
                    Dim posBeamLine As GraphicsBlock = posbz.LineList(posbz.LineList.Count - 1)
                    Dim extendObj As GraphicsBlock = LayerObjectClass.GetExtendLineArc(posBeamLine, posbz.width / 2)
                    If extendObj Is Nothing Then
                        extendObj = posBeamLine
                    End If

                    Dim beageLineFLPoint As PointDouble
                    Dim beageLineSLPoint As PointDouble
                    extendObj.GetBegEndPoint(beageLineFLPoint, beageLineSLPoint)
                    If ComponentMath.IsSectSectBreak(BeamPt10, BeamPt20, beageLineFLPoint, beageLineSLPoint) Then
                        Dim dis As Double = Math.Min(ComponentMath.GetPtToLine(BeamPt10, BeamPt20, beageLineFLPoint), ComponentMath.GetPtToLine(BeamPt10, BeamPt20, beageLineSLPoint))
                        If dis < mindistance Then
                            mindistance = dis
                            index = i
                        Else

                        End If
                    ElseIf ComponentMath.IsSectSectBreak(BeamPt11, BeamPt21, beageLineFLPoint, beageLineSLPoint) Then
                        Dim dis As Double = Math.Min(ComponentMath.GetPtToLine(BeamPt11, BeamPt21, beageLineFLPoint), ComponentMath.GetPtToLine(BeamPt11, BeamPt21, beageLineSLPoint))
                        If dis < mindistance Then
                            mindistance = dis
                            index = i
                        Else

                        End If
                    Else

                    End If
                End If

            Next
            ' Example: labels at distances 120 and 80 select the second one. With sizeOroffset 1
            ' its width and height overwrite the girder's label and every span in SpanDataList;
            ' with any other value only the offset text is copied.
            If index <> -1 Then
                Dim posBz As Lbz = posBzList(index)
                If sizeOroffset = 1 Then
                    girder.lbz.width = posBz.width
                    girder.lbz.higth = posBz.higth
                    For Each spandata As SpanDataClass In girder.SpanDataList
                        spandata.Width = posBz.width
                        spandata.Height = posBz.higth
                    Next
                Else
                    girder.lbz.offsetValue = posBz.comtext.str
                End If

                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' *获取支座信息
    ''' </summary>
    ''' <param name="GirderData">梁组数据</param>
    ''' <param name="SupportGrapsList">所有支座列表</param>
    ''' <param name="type"></param>
    ''' <returns>梁相关支座信息</returns>
    Private Function GetGirderSupports(ByVal GirderData As GirderGroupDataClass, ByVal SupportGrapsList As List(Of SupportClass), ByVal type As Integer) As List(Of SupportClass)
        ' Each support appears in the result at most once; the Contains check keeps a support met
        ' by several centre lines from being added again.
        Dim result As New List(Of SupportClass)
        '找出所有属于该组的支座
        Dim delta As Double = 300
        For Each LinGro As LineGroupClass In GirderData.LineGroupList
            If TypeOf LinGro.GirderLine1 Is PolyLineBlock AndAlso TypeOf LinGro.GirderLine2 Is PolyLineBlock Then
                Dim lineboj1 As GraphicsBlock = LinGro.GirderLine1
                Dim lineboj2 As GraphicsBlock = LinGro.GirderLine2
                Dim linept11 As PointDouble
                Dim linept12 As PointDouble
                Dim linept21 As PointDouble
                Dim linept22 As PointDouble

                lineboj1.GetBegEndPoint(linept11, linept12)
                lineboj2.GetBegEndPoint(linept21, linept22)
                Dim dis As Double = ComponentMath.CalcDistance(ComponentMath.NormalLineInterSect(linept11, linept21, linept22), linept11)
                If dis > delta Then
                    delta = dis
                End If
            ElseIf TypeOf LinGro.GirderLine1 Is ArcBlock AndAlso TypeOf LinGro.GirderLine2 Is ArcBlock Then
                Dim radius1 As Double = ComponentMath.GetRadiusByMbr(CType(LinGro.GirderLine1, ArcBlock).DblMbr)
                Dim radius2 As Double = ComponentMath.GetRadiusByMbr(CType(LinGro.GirderLine2, ArcBlock).DblMbr)
                Dim dis As Double = Math.Abs(radius1 - radius2)
                If dis > delta Then
                    delta = dis
                End If
            End If
        Next

        For Each lingro As LineGroupClass In GirderData.LineGroupList
            Dim centerObj As GraphicsBlock = lingro.CenterLine1
            ' Each centre line is lengthened by 200 so it still reaches supports whose edge stops
            ' short of the line end.
            Dim extendObj As GraphicsBlock = LayerObjectClass.GetExtendLineArc(centerObj, 200)
            If extendObj Is Nothing Then
                extendObj = centerObj
            End If
            For Each suport As SupportClass In SupportGrapsList  '计算 支座包括
                Dim extendSupport As GraphicsBlock = Nothing
                ' The support outline is grown by half the widest beam gap, so a centre line that
                ' ends inside a wide beam still meets the support.
                LayerObjectClass.GetExtenGraphy(suport.SupportGrap, delta / 2, extendSupport, False)
                If extendSupport Is Nothing Then
                    extendSupport = suport.SupportGrap
                End If
                If result.Contains(suport) Then
                    Continue For
                End If
                If LayerObjectClass.IsIntersection(extendObj, extendSupport) Then
                    ' Type 4 adds a height filter; any other type accepts each support the
                    ' extended centre line meets.
                    If type = 4 Then
                        ' Candidate labels are the group's size labels plus the label of every
                        ' girder already in the group.
                        Dim szList As New List(Of Lbz)
                        szList.AddRange(GirderData.GirderSizeList)
                        For Each gird As Girder In GirderData.GirderList
                            szList.Add(gird.lbz)
                        Next
                        Dim Left As New Lbz
                        Dim right As New Lbz
                        Dim ldis As Double = Double.MaxValue
                        Dim rdis As Double = Double.MaxValue
                        For Each sz As Lbz In szList

                            Dim tpt As PointDouble = sz.comtext.pt
                            Dim lnpt As PointDouble
                            Dim rnpt As PointDouble

                            suport.CenterLine.GetBegEndPoint(lnpt, rnpt)

                            ' Labels are sorted by side of the support centre line, with direction
                            ' 1 as left and -1 as right, and any other direction value is ignored.
                            ' On each side the label with the smallest perpendicular distance to
                            ' that centre line is kept.
                            Dim dirs As Integer = CADCommGraphyClass.GetDirection(tpt, lnpt, rnpt)
                            Dim dis As Double = ComponentMath.CalcDistance(ComponentMath.NormalLineInterSect(tpt, lnpt, rnpt), tpt)
                            If dirs = 1 Then
                                If dis < ldis Then
                                    Left = sz
                                    ldis = dis
                                End If
                            ElseIf dirs = -1 Then
                                If dis < rdis Then
                                    right = sz
                                    rdis = dis
                                End If
                            End If
                        Next
                        ' A side counts as labelled only when its chosen label has a positive
                        ' height. With both sides labelled, the lower of the two heights must not
                        ' exceed the support height: left 600, right 500 and support 550 add the
                        ' support, while left 600, right 700 and support 550 do not. With one side
                        ' labelled, only that side's height is compared.
                        If Left.higth > 0 AndAlso right.higth > 0 Then
                            If Left.higth <= right.higth AndAlso Left.higth <= suport.Height Then  '找左
                                result.Add(suport)
                            ElseIf right.higth <= Left.higth AndAlso right.higth <= suport.Height Then
                                result.Add(suport)

                            End If
                        ElseIf Left.higth > 0 AndAlso Left.higth <= suport.Height Then
                            result.Add(suport)
                        ElseIf right.higth > 0 AndAlso right.higth <= suport.Height Then
                            result.Add(suport)

                        End If
                    Else
                        result.Add(suport)
                    End If

                    '添加该选中支座 
                End If
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' *得到梁
    ''' </summary>
    ''' <param name="GirderData">*梁组数据</param>
    ''' <returns>梁列表</returns>
    Private Function GetGirderSpanList(ByVal GirderData As GirderGroupDataClass) As List(Of Girder)
        ' Each Girder built below carries one span: its chosen label, two side shapes, one
        ' SpanDataClass and the supports found at its ends.
        Dim result As New List(Of Girder)
        Dim gridspans As New List(Of GirderSpanDataClass)
        ' Same tolerance as in GetGirderSupports: at least 300, raised to the widest side-line gap
        ' of the group; half of it later enlarges support outlines.
        Dim delta As Double = 300

        For Each LinGro As LineGroupClass In GirderData.LineGroupList
            ' Every centre line of the group starts as one span record before splitting.
            Dim SpanCl As GraphicsBlock = LinGro.CenterLine1
            Dim spandata As New GirderSpanDataClass
            spandata.GirderSpanGrap = SpanCl
            gridspans.Add(spandata)
            If TypeOf LinGro.GirderLine1 Is PolyLineBlock AndAlso TypeOf LinGro.GirderLine2 Is PolyLineBlock Then
                Dim lineboj1 As GraphicsBlock = LinGro.GirderLine1
                Dim lineboj2 As GraphicsBlock = LinGro.GirderLine2
                Dim linept11 As PointDouble
                Dim linept12 As PointDouble
                Dim linept21 As PointDouble
                Dim linept22 As PointDouble

                lineboj1.GetBegEndPoint(linept11, linept12)
                lineboj2.GetBegEndPoint(linept21, linept22)
                Dim dis As Double = ComponentMath.CalcDistance(ComponentMath.NormalLineInterSect(linept11, linept21, linept22), linept11)
                If dis > delta Then
                    delta = dis
                End If
            ElseIf TypeOf LinGro.GirderLine1 Is ArcBlock AndAlso TypeOf LinGro.GirderLine2 Is ArcBlock Then
                Dim radius1 As Double = ComponentMath.GetRadiusByMbr(CType(LinGro.GirderLine1, ArcBlock).DblMbr)
                Dim radius2 As Double = ComponentMath.GetRadiusByMbr(CType(LinGro.GirderLine2, ArcBlock).DblMbr)
                Dim dis As Double = Math.Abs(radius1 - radius2)
                If dis > delta Then
                    delta = dis
                End If
            End If

        Next

        Dim newGirderSpanList As New List(Of GirderSpanDataClass)
        ' The spans actually built are the records returned by SplitGirderLineBySupport for these
        ' centre-line records and delta, not the raw centre lines.
        newGirderSpanList.AddRange(SplitGirderLineBySupport(GirderData, gridspans, delta))
        '循环生成梁
        For Each girderspan As GirderSpanDataClass In newGirderSpanList
            Dim spangrap As GraphicsBlock = girderspan.GirderSpanGrap
            Dim line1 As PointDouble
            Dim line2 As PointDouble
            spangrap.GetBegEndPoint(line1, line2)
            ' The angle is taken before the end points are reordered and is used only to compare
            ' against label text angles.
            Dim angle As Double = ComponentMath.GetLineAngle(line1, line2)

            '确定下梁走向
            CADCommGraphyClass.GetLocationLeftAndRight(line1, line2, line1, line2)

            ' The end points were ordered left and right just above, so line1 is the left end and
            ' line2 the right end for the support search below.
            Dim newgird As New Girder
            If TypeOf spangrap Is ArcBlock Then
                newgird.isArcGirder = True
            End If

            '先用梁中线来确定本跨梁的尺寸
            For i As Integer = 0 To GirderData.GirderList.Count - 1
                ' A girder's label is taken when any of its centre lines, once extended, crosses
                ' this span. Exit For leaves only the inner loop, so when several girders match,
                ' the last match in GirderList is kept.
                Dim Beam As Lbz = GirderData.GirderList(i).lbz
                Dim centerBeamLineList As List(Of GraphicsBlock) = Beam.LineList  '中心线列表
                '延伸尺寸
                If centerBeamLineList IsNot Nothing Then
                    ' The extension is 500, or the width plus 100 for labels wider than 500; a
                    ' width of 800 extends each centre line by 900.
                    Dim delex As Double = 500
                    If Beam.width <> 0 AndAlso Beam.width > 500 Then
                        delex = Beam.width + 100
                    End If

                    For Each beamline As GraphicsBlock In centerBeamLineList
                        Dim exendBeamLine As GraphicsBlock = LayerObjectClass.GetExtendLineArc(beamline, delex)
                        If exendBeamLine Is Nothing Then
                            exendBeamLine = beamline
                        End If
                        '只要有一个中心线存在相交，就判断为同一根梁
                        If LayerObjectClass.IsIntersection(exendBeamLine, spangrap) Then
                            newgird.lbz = Beam
                            Exit For
                        End If
                    Next
                End If

            Next
            ' An unchanged default Lbz means no girder centre line reached the span.
            If newgird.lbz.Equals(New Lbz) Then  '如果没有找到
                '没有找到，可能是尺寸对去梁中心线的时候延长线没有超过中线，导致梁数量比正确的多
                '重新找最小尺寸
                Dim mindislist As New List(Of Lbz)
                For i As Integer = 0 To GirderData.GirderSizeList.Count - 1
                    Dim BZ As Lbz = GirderData.GirderSizeList(i)
                    '文字角度与梁角度相差大于2°的话，这个文字很可能不是标注
                    If Not CADComponentMath.IsSameAngle(BZ.comtext.angle, angle, 2) Then
                        Continue For
                    End If
                    '提取文字中点
                    Dim comtextpt As PointDouble = CADCommTextClass.GetTextMidPt(BZ.comtext.textObj)
                    Dim npt As PointDouble = ComponentMath.NormalLineInterSect(BZ.comtext.pt, line1, line2)
                    Dim npt2 As PointDouble = ComponentMath.NormalLineInterSect(comtextpt, line1, line2)
                    If ComponentMath.IsOnSect(npt, line1, line2) OrElse ComponentMath.IsOnSect(npt2, line1, line2) Then
                        '判断这个文字是否很靠近梁，至少在垂足一个文字高度之内，最多不要超过4000
                        Dim npdis As Double = ComponentMath.CalcDistance(ComponentMath.NormalLineInterSect(BZ.comtext.pt, line1, line2), BZ.comtext.pt)
                        If npdis < 4000 Then
                            mindislist.Add(BZ)
                        End If
                    End If
                Next

                '再从mindislist中找，谁值最小，最小值不超过 4000 且所选的文字角度与梁角度相差2°以内
                If mindislist.Count > 0 Then
                    ' Among the candidates, the label with the smallest height is chosen, not the
                    ' nearest one.
                    Dim minvalue As Double = Double.MaxValue
                    Dim min As Integer = -1
                    For i As Integer = 0 To mindislist.Count - 1
                        Dim bz As Lbz = mindislist(i)
                        If bz.higth < minvalue Then
                            minvalue = bz.higth
                            min = i
                        End If
                    Next
                    If min <> -1 Then
                        newgird.lbz = mindislist(min)
                    Else
                        newgird.lbz = GirderData.GirderSizeList(0)  '暂定
                    End If

                Else
                    ' With no nearby size label, the lowest girder label in the group is used,
                    ' skipping any with height exactly 10. If none qualifies, the first girder's
                    ' label is taken, which requires GirderList to be non-empty.
                    Dim min As Double = Double.MaxValue
                    Dim minpos As Integer = -1
                    For i As Integer = 0 To GirderData.GirderList.Count - 1
                        Dim bz As Lbz = GirderData.GirderList(i).lbz
                        If bz.higth < min AndAlso bz.higth <> 10 Then
                            min = bz.higth
                            minpos = i
                        End If
                    Next
                    If minpos <> -1 Then
                        newgird.lbz = GirderData.GirderList(minpos).lbz
                    Else
                        newgird.lbz = (GirderData.GirderList(0).lbz)  '暂定
                    End If
                End If
            End If

            '找到整跨的支座列表，再在里面查找是否包括剪梁两件的支座
            Dim girsuplist As New List(Of SupportClass)

            ' The span is lengthened by 205 and its ends reordered left to right, giving a second
            ' pair of end points for supports that stop just short of the span.
            Dim girsupdelta As Double = 205
            Dim extendSpanLine As GraphicsBlock = LayerObjectClass.GetExtendLineArc(spangrap, girsupdelta)
            If extendSpanLine Is Nothing Then
                extendSpanLine = spangrap
            End If
            Dim extendline1 As PointDouble
            Dim extendline2 As PointDouble
            extendSpanLine.GetBegEndPoint(extendline1, extendline2)
            CADCommGraphyClass.GetLocationLeftAndRight(extendline1, extendline2, extendline1, extendline2)
            Dim lsup As Boolean = False
            Dim rSup As Boolean = False
            ' First pass: a support containing the exact left end becomes the left support, and
            ' one containing the exact right end becomes the right support. At most one support is
            ' taken per end, and the left test is tried first for each support.
            For Each sup As SupportClass In GirderData.SupportList
                Dim suptg As GraphicsBlock = sup.SupportGrap
                If OverlayClass.IsPointInGraphy(suptg, line1) AndAlso lsup = False Then
                    girsuplist.Add(sup)
                    lsup = True
                ElseIf OverlayClass.IsPointInGraphy(suptg, line2) AndAlso rSup = False Then
                    girsuplist.Add(sup)
                    rSup = True
                End If
                If lsup AndAlso rSup Then
                    Exit For
                End If
            Next

            ' This second pass runs only when an end is still missing. Supports grown by delta/2
            ' are tested against both the extended and the exact end points, still taking at most
            ' one per end and keeping those already found.
            If lsup = False OrElse rSup = False Then
                For Each sup As SupportClass In GirderData.SupportList
                    '用扩展后的支座和扩展后的梁段进行判断
                    Dim SuportGrap As GraphicsBlock = sup.SupportGrap
                    Dim extendGrap As GraphicsBlock = Nothing
                    LayerObjectClass.GetExtenGraphy(SuportGrap, delta / 2, extendGrap, False)
                    If extendGrap Is Nothing Then
                        extendGrap = SuportGrap
                    End If
                    If (OverlayClass.IsPointInGraphy(extendGrap, extendline1) OrElse OverlayClass.IsPointInGraphy(extendGrap, line1)) AndAlso lsup = False Then
                        girsuplist.Add(sup)
                        lsup = True
                    ElseIf (OverlayClass.IsPointInGraphy(extendGrap, extendline2) OrElse OverlayClass.IsPointInGraphy(extendGrap, line2)) AndAlso rSup = False Then
                        girsuplist.Add(sup)
                        rSup = True
                    End If
                    If lsup AndAlso rSup Then
                        Exit For
                    End If
                Next
            End If

            ' Straight span: the centre line is offset by half the label width to each side to
            ' form two side lines, with llist0 on the positive offset and llist1 on the negative.
            ' A width of 300 puts each side 150 from the centre.
            If TypeOf spangrap Is PolyLineBlock Then  '换成多梁段
                Dim originbeamLine() As PointDouble = {line1, line2}
                Dim originbeamLine1() As PointDouble = {line1, line2}
                ComponentMath.MoveByCross(originbeamLine(0), originbeamLine(1), newgird.lbz.width / 2)
                ComponentMath.MoveByCross(originbeamLine1(0), originbeamLine1(1), -newgird.lbz.width / 2)
                Dim generateLine As GraphicsBlock = LayerObjectClass.ConstructGraphy(originbeamLine(0), originbeamLine(1))
                Dim generateLine1 As GraphicsBlock = LayerObjectClass.ConstructGraphy(originbeamLine1(0), originbeamLine1(1))
                newgird.CenterLine = spangrap

                Dim lineobj As New PublicClass.GirderLineShape
                lineobj.Pt1 = originbeamLine(0)
                lineobj.pt2 = originbeamLine(1)
                lineobj.Angle = ComponentMath.GetLineAngle(originbeamLine(0), originbeamLine(1))
                lineobj.lineObj = generateLine
                newgird.llist0.Add(lineobj)

                Dim lineobj1 As New PublicClass.GirderLineShape
                lineobj1.Pt1 = originbeamLine1(0)
                lineobj1.pt2 = originbeamLine1(1)
                lineobj1.Angle = ComponentMath.GetLineAngle(originbeamLine1(0), originbeamLine1(1))
                lineobj1.lineObj = generateLine1
                newgird.llist1.Add(lineobj1)

                ' The span record and the girder are given the same girsuplist instance, so a
                ' later change to one support list is seen through the other.
                Dim newSpanDate As New SpanDataClass
                newSpanDate.SupportList = girsuplist
                newSpanDate.GirderLine1 = generateLine
                newSpanDate.GirderLine2 = generateLine1
                newSpanDate.Width = newgird.lbz.width
                newSpanDate.Height = newgird.lbz.higth
                newgird.SpanDataList.Add(newSpanDate)
                newgird.SupportList = girsuplist
            ElseIf TypeOf spangrap Is ArcBlock Then  '圆弧生成
                ' Arc span: the centre and radius come from the arc's bounding rectangle, and two
                ' concentric arcs at radius plus and minus half the width become the side arcs.
                ' Radius 5000 with width 300 gives 5150 and 4850.
                Dim originpt As PointDouble = ComponentMath.GetOriginPtByMbr(spangrap.DblMbr)
                Dim radius As Double = ComponentMath.GetRadiusByMbr(spangrap.DblMbr)
                Dim endAng As Double = CType(spangrap, ArcBlock).EndAng
                Dim startang As Double = CType(spangrap, ArcBlock).StartAng
                ' The arcs are built from 360 minus the end angle and 360 minus the start angle;
                ' the side shapes then record the angles read back from the constructed arcs.
                Dim GeneratrixArc As ArcBlock = LayerObjectClass.ConstructGraphy1(originpt, radius + newgird.lbz.width / 2, 360 - endAng, 360 - startang)
                Dim GeneratrixArc1 As ArcBlock = LayerObjectClass.ConstructGraphy1(originpt, radius - newgird.lbz.width / 2, 360 - endAng, 360 - startang)
                newgird.CenterLine = spangrap

                Dim Arcobj As New PublicClass.GirderArcShape
                Arcobj.arcobj = GeneratrixArc
                Arcobj.OriginPt = ComponentMath.GetOriginPtByMbr(GeneratrixArc.DblMbr)
                Arcobj.Radius = ComponentMath.GetRadiusByMbr(GeneratrixArc.DblMbr)
                Arcobj.EndAngle = GeneratrixArc.EndAng
                Arcobj.StartAngle = GeneratrixArc.StartAng

                newgird.llist0.Add(Arcobj)

                Dim ArcObj1 As New PublicClass.GirderArcShape
                ArcObj1.arcobj = GeneratrixArc1
                ArcObj1.OriginPt = ComponentMath.GetOriginPtByMbr(GeneratrixArc1.DblMbr)
                ArcObj1.Radius = ComponentMath.GetRadiusByMbr(GeneratrixArc1.DblMbr)
                ArcObj1.EndAngle = GeneratrixArc1.EndAng
                ArcObj1.StartAngle = GeneratrixArc1.StartAng
                newgird.llist1.Add(ArcObj1)

                Dim newSpanDate As New SpanDataClass
                newSpanDate.SupportList = girsuplist
                newSpanDate.GirderLine1 = GeneratrixArc
                newSpanDate.GirderLine2 = GeneratrixArc1
                newSpanDate.Width = newgird.lbz.width
                newSpanDate.Height = newgird.lbz.higth
                ' The girder keeps the centre arc's own angles, radius and centre, not those of
                ' the side arcs.
                newgird.endAng = CType(spangrap, ArcBlock).EndAng
                newgird.startang = CType(spangrap, ArcBlock).StartAng
                newgird.radius = radius
                newgird.originpt = originpt
                newgird.SpanDataList.Add(newSpanDate)
                newgird.SupportList = girsuplist
            End If
            ' Cantilever test: each found support, grown by delta/2, marks the left end when it
            ' contains the exact or extended left point, and otherwise the right end. A span whose
            ' supports cover only one end, or no end, becomes a cantilever.
            Dim loadgirstarthave As Boolean = False
            Dim loadgiredhave As Boolean = False
            For Each sp As SupportClass In girsuplist
                Dim suppgrap As GraphicsBlock = sp.SupportGrap
                '用扩展后的支座和扩展后的梁段进行判断
                Dim extendGrap As GraphicsBlock = Nothing
                LayerObjectClass.GetExtenGraphy(suppgrap, delta / 2, extendGrap, False)
                If extendGrap Is Nothing Then
                    extendGrap = suppgrap
                End If

                If OverlayClass.IsPointInGraphy(extendGrap, line1) OrElse OverlayClass.IsPointInGraphy(extendGrap, extendline1) Then
                    loadgirstarthave = True

                ElseIf OverlayClass.IsPointInGraphy(extendGrap, line2) OrElse OverlayClass.IsPointInGraphy(extendGrap, extendline2) Then
                    loadgiredhave = True
                Else
                    Continue For
                End If
            Next
            If loadgirstarthave = False OrElse loadgiredhave = False Then
                '有一边没有支座
                newgird.IsCantilever = True
            End If
            result.Add(newgird)
        Next

        Return result
    End Function

    ''' <summary>
    ''' 判断两根悬臂梁是否可以合并为折梁
    ''' </summary>
    ''' <param name="newGirderList"></param>
    ''' <remarks></remarks>
    Private Sub JudgeFoldBeam(ByRef newGirderList As List(Of Girder))
        ' count advances only when gir1 is not merged. After a merge the same index is examined
        ' again, but gir1 is then no longer a cantilever, so it is skipped; each girder therefore
        ' absorbs at most one partner.
        Dim count As Integer = 0
        Do While (count <= newGirderList.Count - 1)
            Dim gir1 As Girder = newGirderList(count)
            Dim isbreak As Boolean = False
            If gir1.IsCantilever = False OrElse gir1.SupportList.Count = 0 Then
                count = count + 1
                Continue Do
            End If

            ' Only later cantilevers that have at least one support are considered as partners.
            For j As Integer = count + 1 To newGirderList.Count - 1
                Dim gir2 As Girder = newGirderList(j)
                If gir2.IsCantilever = False OrElse gir2.SupportList.Count = 0 Then  '悬臂
                    Continue For
                End If
                '判断两个悬臂梁是否包含相同支座，
                Dim issamesup As Boolean = False
                ' Two cantilevers resting on a common support, matched by SupportID, are never
                ' merged with each other.
                For Each supp1 As SupportClass In gir1.SupportList
                    For Each supp2 As SupportClass In gir2.SupportList
                        If supp1.SupportID = supp2.SupportID Then
                            issamesup = True
                        Else
                            Continue For
                        End If
                    Next
                Next
                If issamesup Then '找到了相同的支座，停止，继续循环.下标切换
                    Continue For
                End If

                '判断这两个梁是否长方向在一条线上
                If LayerObjectClass.IsIntersection(LayerObjectClass.GetExtendLineArc(gir1.CenterLine, gir1.lbz.width), LayerObjectClass.GetExtendLineArc(gir2.CenterLine, gir2.lbz.width)) = False Then
                    '判断这两个梁是否是平行四边形
                    If LayerObjectClass.IsParallelObj(gir1.CenterLine, gir2.CenterLine) Then
                        Dim graphy1 As GraphicsBlock = Nothing
                        ' CInt rounds half the width to a whole number: a width of 251 gives a
                        ' band of 126.
                        graphy1 = CADCommGraphyClass.GetAreaObj(gir1.CenterLine, CInt(gir1.lbz.width / 2))
                        Dim graphy2 As GraphicsBlock = Nothing
                        graphy2 = CADCommGraphyClass.GetAreaObj(gir2.CenterLine, CInt(gir2.lbz.width / 2))
                        If graphy1 Is Nothing OrElse graphy2 Is Nothing Then '生成失败，那就跳出继续循环
                            Continue For
                        End If
                        If CADCommGraphyClass.TowGrapsIsIntersect(graphy1, graphy2) Then  '如果相交，合并两梁
                            ' Merging moves gir2's supports and spans into gir1, links gir2 as
                            ' FoldGirder and removes gir2 from the list. For girders built by
                            ' GetGirderSpanList, gir1's support list is shared with its first
                            ' span, so that span's SupportList grows too.
                            gir1.IsCantilever = False
                            gir1.SupportList.AddRange(gir2.SupportList)
                            gir1.SpanDataList.AddRange(gir2.SpanDataList)
                            gir1.FoldGirder = gir2
                            isbreak = True
                            newGirderList.RemoveAt(j)
                            Exit For
                        End If
                    End If
                Else
                    ' Same merge as the parallel case, taken when the extended centre lines meet.
                    gir1.IsCantilever = False
                    gir1.SupportList.AddRange(gir2.SupportList)
                    gir1.SpanDataList.AddRange(gir2.SpanDataList)
                    gir1.FoldGirder = gir2
                    newGirderList.RemoveAt(j)
                    isbreak = True
                    Exit For
                End If
            Next
            ' The removal shifts later items down, so the loop repeats at the same count instead
            ' of advancing.
            If isbreak Then
                Continue Do
            Else
                count = count + 1
            End If
        Loop
    End Sub

End Class
