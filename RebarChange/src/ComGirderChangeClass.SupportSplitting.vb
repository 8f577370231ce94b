' Splits girder span lines where they cross supports and filters the resulting pieces, then
' matches offset labels to girders by distance, and pairs unlabeled parallel lines into unnamed
' girders. SplitGirderLineBySupport handles one support at a time and hands each pass's output
' list to the next pass, so later supports cut pieces made by earlier ones. The two
' lineSelectOffsetText overloads and offsetBZColSelectLine share one pattern. For each label they
' find the nearest qualifying girder line, write the label text into that girder's
' lbz.offsetValue, move the girder to the end of its list and drop the label. GetnoNameLine passes
' each group in the class-level lineShapeList to GetNolbzGirder, which removes paired lines from
' that group and appends new girders to noSizeLineCol.
Imports System.Math
Imports CadLib
Imports GraphicsMathLib
Imports CADDrawTool
Imports CADCommDlgClass
Imports CADGraphicsClass.BaseShapeClass
Imports CADGraphicsClass.ImportClass

Partial Public Class ComGirderChangeClass

    ''' <summary>
    ''' 根据Support数据，确定跟GirderSpan有没有交点，有交点的话，按支座信息分割GirderSpan的图元
    ''' </summary>
    Private Function SplitGirderLineBySupport(ByVal GirderData As GirderGroupDataClass, _
                    ByVal GirderSpanDataList As List(Of GirderSpanDataClass), ByVal l As Double) As List(Of GirderSpanDataClass)

        '检查【GirderData】中的【Support】，在【GirderSpanDataList】里有没有交点，
        '确定是要怎么样分割前者

        Dim LbzCount As Integer = 0         '梁的中线数量
        ' Sums lbz.num over every girder in the group; the total is compared with the current span
        ' count to decide when supports with TypeID above 2 stop being processed.
        For i As Integer = GirderData.GirderList.Count - 1 To 0 Step -1
            Dim g_Girder As Girder = GirderData.GirderList(i)
            Dim num As Integer = 0
            num = g_Girder.lbz.num
            LbzCount += num
        Next

        For Each sup As SupportClass In GirderData.SupportList

            ' Once the span list holds at least as many spans as the summed lbz.num, the first
            ' support with TypeID above 2 ends the whole support loop, so no later support of any
            ' type is handled. The count is re-read for each support because earlier splits grow
            ' the list.
            If GirderSpanDataList.Count >= LbzCount Then
                If sup.TypeID > 2 Then
                    Exit For
                End If
            End If

            Dim expSupGrap As CadLib.GraphicsBlock = Nothing

            ' Grows the support outline by half of l so that span ends stopping just short of it
            ' still count as inside; if the helper yields nothing, the raw outline is used.
            Call LayerObjectClass.GetExtenGraphy(sup.SupportGrap, l / 2, expSupGrap, False)

            If expSupGrap Is Nothing Then

                expSupGrap = sup.SupportGrap
            End If

            '开始逐个遍历梁
            Dim GirderSide0DataListTmp0 As New List(Of GirderSpanDataClass)   '分割后的梁段
            ' succ becomes True only when this support actually cuts some span; only then do the
            ' cantilever, hanging-beam and backing-line filters below run.
            Dim succ As Boolean = False
            For Each girderSpan As GirderSpanDataClass In GirderSpanDataList
                Dim gpSpan As CadLib.GraphicsBlock = girderSpan.GirderSpanGrap
                Dim gs0 As PointDouble, gs1 As PointDouble
                Dim g0 As PointDouble, g1 As PointDouble
                ' gs0/gs1 are the true span ends and give the cut geometry; g0/g1 are the ends
                ' after a 205 extension and are used for the intersection and containment tests.
                gpSpan.GetBegEndPoint(gs0, gs1)
                '把梁线延长一段距离，取延长后的端点
                Dim expSpanGrap As CadLib.GraphicsBlock = LayerObjectClass.GetExtendLineArc(gpSpan, 205)
                If expSpanGrap Is Nothing Then
                    expSpanGrap = gpSpan
                End If
                expSpanGrap.GetBegEndPoint(g0, g1)

                ' Reorders the extended end points in place into left/right order.
                CADCommGraphyClass.GetLocationLeftAndRight(g0, g1, g0, g1)

                ' Every span yields at least one entry in the new list; an uncut span is rewrapped
                ' in a fresh GirderSpanDataClass that carries only the graphic.
                If Not LayerObjectClass.IsIntersection(expSpanGrap, expSupGrap) Then
                    '如果没有交点，则不分割
                    Dim gsdc1 As New GirderSpanDataClass
                    gsdc1.GirderSpanGrap = gpSpan
                    GirderSide0DataListTmp0.Add(gsdc1)

                ElseIf Not (Not OverlayClass.IsPointInGraphy(expSupGrap, gs0) AndAlso Not OverlayClass.IsPointInGraphy(expSupGrap, gs1) AndAlso Not OverlayClass.IsPointInGraphy(expSupGrap, g0)) OrElse _
                    OverlayClass.IsPointInGraphy(expSupGrap, g1) Then
                    '梁段端点已在支座内，不需要分割

                    Dim gsdc As New GirderSpanDataClass
                    ' The test above reduces to "any of gs0, gs1, g0 or g1 lies inside the grown
                    ' support", meaning the span already ends at this support and is kept whole.
                    gsdc.GirderSpanGrap = gpSpan
                    GirderSide0DataListTmp0.Add(gsdc)

                ElseIf TypeOf gpSpan Is CadLib.PolyLineBlock Then

                    ' Polyline spans are cut at one computed point; any other graphic, such as an
                    ' arc, falls through to the fragment-based cut in the last branch.
                    Dim checkPt As PointDouble
                    Dim splitPt As PointDouble

                    ' Types 0 and 1, or a support whose centre line is parallel to the span, are
                    ' cut through the middle of the support outline; other supports are cut where
                    ' the extended span meets the extended centre line.
                    If sup.TypeID = 0 OrElse sup.TypeID = 1 OrElse LayerObjectClass.IsParallelObj(sup.CenterLine, gpSpan) Then
                        '支座边线和延长后的梁线的交点
                        Dim liPts As New List(Of PointDouble)
                        ' Treats SupportGrap as a UnionBlock and collects the hits of each of its
                        ' pieces with the extended span.
                        For Each grLine As CadLib.GraphicsBlock In CType(sup.SupportGrap, CadLib.UnionBlock).data
                            liPts.AddRange(CADCommGraphyClass.GetTowObjsIntersectPts(expSpanGrap, grLine))
                        Next
                        ' With fewer than two hits there is no chord across the support, so the
                        ' centre of the grown outline's bounding box stands in.
                        If liPts.Count < 2 Then
                            checkPt = ComponentMath.GetOriginPtByMbr(expSupGrap.DblMbr)
                        Else
                            '检查交点连线的中点是否在支座内
                            OrderClass.PtOrder(liPts, 2)
                            Dim TmpSucc As Boolean = False
                            ' After sorting, the first pair of hits whose midpoint lies inside the
                            ' ungrown outline wins. For example, hits at (0,0) and (400,0) give
                            ' checkPt (200,0).
                            For i1 As Integer = 0 To liPts.Count - 2
                                Dim gp As PointDouble = liPts(i1)
                                For j As Integer = i1 + 1 To liPts.Count - 1
                                    Dim gp1 As PointDouble = liPts(j)
                                    checkPt = New PointDouble((gp.X + gp1.X) / 2, (gp.Y + gp1.Y) / 2)
                                    If OverlayClass.IsPointInGraphy(sup.SupportGrap, checkPt) Then
                                        TmpSucc = True
                                        Exit For
                                    End If
                                Next
                                If TmpSucc Then
                                    Exit For
                                End If
                            Next
                            If Not TmpSucc Then
                                '一般这个不会成立
                                checkPt = ComponentMath.GetOriginPtByMbr(expSupGrap.DblMbr)
                            End If
                        End If
                        ' Projects checkPt perpendicularly onto the line through the true span
                        ' ends, so the cut lies on the span even when checkPt is off it. For ends
                        ' (0,0)-(1000,0) and checkPt (200,30), splitPt is (200,0).
                        splitPt = ComponentMath.NormalLineInterSect(checkPt, gs0, gs1)
                    Else
                        ' Span and centre line are both stretched by 100000 so that they still
                        ' meet when the centre line stops well short of the span.
                        Dim expSup As CadLib.GraphicsBlock = LayerObjectClass.GetExtendLineArc(gpSpan, 100000)
                        If expSup Is Nothing Then
                            expSup = gpSpan
                        End If

                        Dim expCenter As CadLib.GraphicsBlock = LayerObjectClass.GetExtendLineArc(sup.CenterLine, 100000)
                        If expCenter Is Nothing Then
                            expCenter = sup.CenterLine
                        End If

                        Dim liPts As List(Of PointDouble) = CADCommGraphyClass.GetTowObjsIntersectPts(expSup, expCenter)
                        ' Only the first intersection is used; with none, splitPt keeps its
                        ' default value and the span is kept whole below.
                        If liPts.Count > 0 Then
                            splitPt = liPts(0)
                        End If

                    End If

                    '有分割点，在【splitPt】处，把梁线分割开
                    If Not splitPt.Equals(New PointDouble) Then

                        '分割线，生成两个Span
                        Dim gp0 As CadLib.GraphicsBlock = LayerObjectClass.ConstructGraphy(gs0, splitPt)
                        ' The second piece runs from the far end back to splitPt, reversing its
                        ' direction; the filters below reorder end points before comparing them.
                        Dim gp1 As CadLib.GraphicsBlock = LayerObjectClass.ConstructGraphy(gs1, splitPt)
                        Dim gsdc As New GirderSpanDataClass
                        gsdc.GirderSpanGrap = gp0
                        GirderSide0DataListTmp0.Add(gsdc)

                        gsdc = New GirderSpanDataClass
                        gsdc.GirderSpanGrap = gp1
                        GirderSide0DataListTmp0.Add(gsdc)

                        succ = True
                    Else

                        Dim sdsc As New GirderSpanDataClass
                        sdsc.GirderSpanGrap = gpSpan
                        GirderSide0DataListTmp0.Add(sdsc)
                    End If

                Else
                    '按支座轮廓分割梁线

                    Dim removeGrLinecol0 As New List(Of CadLib.GraphicsBlock)
                    ' The support outline is the cutter; GetFragment puts the parts of the span
                    ' that survive the cut into resgrLines0.
                    removeGrLinecol0.Add(sup.SupportGrap)
                    Dim resgrLines0 As New List(Of CadLib.GraphicsBlock)  '分割后的线段

                    Call CADCommGraphyClass.GetFragment(gpSpan, removeGrLinecol0, resgrLines0)
                    ' An empty result keeps the span whole and leaves succ unchanged.
                    If resgrLines0 IsNot Nothing AndAlso resgrLines0.Count > 0 Then
                        For Each grLine As CadLib.GraphicsBlock In resgrLines0
                            Dim gsdc As New GirderSpanDataClass
                            gsdc.GirderSpanGrap = grLine
                            GirderSide0DataListTmp0.Add(gsdc)
                        Next
                        succ = True

                    Else
                        Dim gsdc As New GirderSpanDataClass
                        gsdc.GirderSpanGrap = gpSpan
                        GirderSide0DataListTmp0.Add(gsdc)
                    End If
                End If
            Next

            ' The filters walk backwards so that RemoveAt does not shift entries that have not
            ' been visited yet.
            If succ Then
                For i As Integer = GirderSide0DataListTmp0.Count - 1 To 0 Step -1
                    Dim gsp_i As GirderSpanDataClass = GirderSide0DataListTmp0(i)
                    Dim gp As CadLib.GraphicsBlock = gsp_i.GirderSpanGrap
                    Dim p0 As PointDouble
                    Dim p1 As PointDouble
                    Dim sp0 As PointDouble
                    Dim sp1 As PointDouble
                    ' Each piece is tested against every support in the group, not only the one
                    ' that just cut it.
                    gp.GetBegEndPoint(p0, p1)

                    CADCommGraphyClass.GetLocationLeftAndRight(p0, p1, p0, p1)

                    ' The same 205 extension used in the intersection test lets an end lying
                    ' within that distance of a support still count as resting on it.
                    Dim expSp As CadLib.GraphicsBlock = LayerObjectClass.GetExtendLineArc(gp, 205)
                    If expSp Is Nothing Then
                        expSp = gp
                    End If
                    expSp.GetBegEndPoint(sp0, sp1)

                    Dim bg0 As Boolean = False
                    Dim bg1 As Boolean = False
                    Dim g0SupportList As New List(Of SupportClass)
                    Dim g1SupportList As New List(Of SupportClass)
                    For Each g_sp As SupportClass In GirderData.SupportList
                        Dim expSupGrp As CadLib.GraphicsBlock = Nothing

                        ' A support whose centre line runs parallel to the piece lies alongside it
                        ' rather than across an end, so it is not taken as an end support.
                        If g_sp.CenterLine IsNot Nothing AndAlso LayerObjectClass.IsParallelObj(g_sp.CenterLine, gp) Then
                            '和中线平行的就不再判断
                        Else
                            Call LayerObjectClass.GetExtenGraphy(g_sp.SupportGrap, l / 2, expSupGrp, False)
                            If expSupGrp Is Nothing Then
                                expSupGrp = g_sp.SupportGrap
                            End If
                            CADCommGraphyClass.GetLocationLeftAndRight(sp0, sp1, sp0, sp1)

                            ' The near end is tested first, so a support covering both ends is
                            ' recorded only as a near-end support.
                            If OverlayClass.IsPointInGraphy(expSupGrp, p0) OrElse OverlayClass.IsPointInGraphy(expSupGrp, sp0) Then
                                bg0 = True
                                g0SupportList.Add(g_sp)

                            ElseIf OverlayClass.IsPointInGraphy(expSupGrp, p1) OrElse OverlayClass.IsPointInGraphy(expSupGrp, sp1) Then
                                bg1 = True
                                g1SupportList.Add(g_sp)

                            End If
                        End If
                    Next


                    ' A piece without a support at both ends is flagged as a cantilever, and the
                    ' hanging-beam test below does not remove it.
                    If Not bg0 OrElse Not bg1 Then
                        '某边不在支座上

                        gsp_i.IsCantilever = True
                    End If

                    If GirderSide0DataListTmp0(i).IsCantilever Then     '该部分是不是悬挑梁
                        Continue For
                    End If

                    '是标准梁的情况下，如果两端支座相交且存在平行的边线，那么这根梁有可能是悬挂梁

                    Dim succResBool As Boolean = False
                    ' A piece counts as hanging when some near-end support and some far-end
                    ' support overlap and have at least one pair of parallel edges. The nested
                    ' Exit For statements stop at the first such pair.
                    For Each g0_sp As SupportClass In g0SupportList

                        For Each g1_sp As SupportClass In g1SupportList

                            If Not CADCommGraphyClass.TowGrapsIsIntersect(g0_sp.SupportGrap, g1_sp.SupportGrap) Then
                                Continue For
                            End If

                            '进一步确定两者存在对边上的平行线
                            Dim succInParallel As Boolean = False

                            ' Both support graphics are treated as UnionBlocks so that their edges
                            ' can be compared piece by piece.
                            For Each gp0_sp As CadLib.GraphicsBlock In CType(g0_sp.SupportGrap, CadLib.UnionBlock).data
                                For Each gp1_sp As CadLib.GraphicsBlock In CType(g1_sp.SupportGrap, CadLib.UnionBlock).data
                                    If Not LayerObjectClass.IsParallelObj(gp0_sp, gp1_sp) Then
                                        Continue For
                                    End If

                                    succInParallel = True

                                    Exit For

                                Next

                                If succInParallel Then
                                    Exit For
                                End If
                            Next

                            If succInParallel Then
                                succResBool = True
                                Exit For
                            End If
                        Next
                        If succResBool Then
                            Exit For
                        End If
                    Next

                    ' Removing at i is safe here because the loop runs backwards.
                    If succResBool Then
                        '是悬挂梁的话，这条分割线应该删除
                        GirderSide0DataListTmp0.RemoveAt(i)
                    End If
                Next

                ' A second filter: a piece survives only if a straight side line of some girder in
                ' GirderGroupList runs parallel to it and overlaps it, as judged by
                ' LineProjetAndParallHalf with tolerance 2.
                For ij As Integer = GirderSide0DataListTmp0.Count - 1 To 0 Step -1
                    Dim g0 As CadLib.GraphicsBlock = GirderSide0DataListTmp0(ij).GirderSpanGrap
                    Dim p0 As PointDouble
                    Dim p1 As PointDouble
                    ' Arc pieces are kept without this check.
                    If TypeOf g0 Is CadLib.PolyLineBlock Then
                        g0.GetBegEndPoint(p0, p1)
                    ElseIf TypeOf g0 Is CadLib.ArcBlock Then
                        '弧线不需要判断
                        Continue For
                    End If

                    Dim bok As Boolean = False
                    Dim sp0 As PointDouble
                    Dim sp1 As PointDouble

                    For Each ghe As Girder In GirderData.GirderGroupList
                        For Each lineShape As PublicClass.GirderShape In ghe.llist0
                            If TypeOf (lineShape) Is PublicClass.GirderLineShape Then
                                CType(lineShape, PublicClass.GirderLineShape).lineObj.GetBegEndPoint(sp0, sp1)

                            ElseIf TypeOf (lineShape) Is PublicClass.GirderArcShape Then
                                Continue For
                            End If
                            ' Side lines shorter than 100 are ignored, so short stubs cannot keep
                            ' a piece alive.
                            If ComponentMath.CalcDistance(sp0, sp1) < 100 Then
                                Continue For
                            End If
                            If CADComponentMath.LineProjetAndParallHalf(p0, p1, sp0, sp1, 2) Then
                                bok = True
                            End If
                        Next
                        If bok Then
                            Exit For
                        End If

                        ' The same test is repeated against the girder's other side.
                        For Each lineShape As PublicClass.GirderShape In ghe.llist1
                            If TypeOf (lineShape) Is PublicClass.GirderLineShape Then
                                CType(lineShape, PublicClass.GirderLineShape).lineObj.GetBegEndPoint(sp0, sp1)

                            ElseIf TypeOf (lineShape) Is PublicClass.GirderArcShape Then
                                Continue For
                            End If
                            If ComponentMath.CalcDistance(sp0, sp1) < 100 Then
                                Continue For
                            End If
                            If CADComponentMath.LineProjetAndParallHalf(p0, p1, sp0, sp1, 2) Then
                                bok = True
                            End If
                        Next
                        If bok Then
                            Exit For
                        End If
                    Next
                    ' A piece that no girder side line backs is dropped.
                    If Not bok Then
                        GirderSide0DataListTmp0.RemoveAt(ij)
                    End If
                Next
            End If

            ' The filtered list replaces the input, so the next support works on these pieces;
            ' when succ is False the list holds the same graphics in new wrappers.
            GirderSpanDataList = GirderSide0DataListTmp0
        Next

        Return GirderSpanDataList
    End Function

    '文字标注来源于 ：相邻、文字位置
    Private Sub lineSelectOffsetText(ByRef offsetcol As List(Of Lbz), ByRef Col As List(Of Girder), ByVal pdlen As Integer)
        ' With no girders to match, offsetcol is left untouched.
        If Col.Count = 0 Then Exit Sub
        Dim i As Integer = 0
        ' i advances only when a label finds no girder; a matched label is removed, and the next
        ' label slides into index i.
        While Not (i > offsetcol.Count - 1)
            Dim ct As ComText = offsetcol(i).comtext
            Dim len As Double = Double.MaxValue
            Dim Index As Integer
            ' A second reference point for the label: the insertion point pushed along the text
            ' angle by the absolute XMax of the text's bounding box, so distance can be taken to
            ' either end of the text.
            Dim pt As PointDouble = ComponentMath.GetExtendPt(ct.pt, ct.angle, Abs(ct.MBR.XMax))
            Dim j = 0
            While Not (j > Col.Count - 1)
                Dim lbzData As New Lbz
                Dim lb As Girder = Col(j)
                lbzData = lb.lbz
                ' Girders without label lines cannot be matched.
                If lbzData.LineList Is Nothing OrElse lbzData.LineList.Count = 0 Then j += 1 : Continue While
                For Each line As CadLib.GraphicsBlock In lbzData.LineList
                    Dim st As PointDouble
                    Dim ed As PointDouble
                    Dim lbzbgp As PointDouble
                    Dim lbzendp As PointDouble
                    line.GetBegEndPoint(st, ed)
                    Dim ptAngle As Double = ComponentMath.GetLineAngle(st, ed)
                    Dim lbzLineAngle As Double = lbzData.comtext.angle
                    ' Feet of the perpendiculars from the insertion point and from the text
                    ' midpoint onto the label line; the line is skipped when IsBreakLine rejects
                    ' both feet.
                    lbzbgp = ComponentMath.NormalLineInterSect(ct.pt, st, ed)
                    Dim lbzendp1 As PointDouble = CADCommTextClass.GetTextMidPt(ct.textObj)
                    lbzendp = ComponentMath.NormalLineInterSect(lbzendp1, st, ed)
                    If Not ComponentMath.IsBreakLine(st, ed, lbzbgp) AndAlso _
                        Not ComponentMath.IsBreakLine(st, ed, lbzendp) Then Continue For '不是一个文字
                    ' The girder's own label must run within 5 degrees of the offset text.
                    If Not CADComponentMath.IsParallelAngle(lbzLineAngle, ct.angle, 5) Then Continue For
                    ' Label lines perpendicular or parallel to the text, within 5 degrees, are
                    ' scored the same way; lines at other angles are ignored.
                    If CADComponentMath.IsVerticalAngle(ptAngle, ct.angle, 5) Then
                        Dim ptToLineLen As Double = ComponentMath.CalcDistance(lbzbgp, ct.pt)
                        Dim ptToLineLen1 As Double = ComponentMath.CalcDistance(lbzbgp, pt)
                        ' Both distances are measured from the insertion-point foot. The line is
                        ' ignored when both exceed pdlen; otherwise the smaller one competes with
                        ' the best so far. With pdlen 500, distances 300 and 700 score 300.
                        If ptToLineLen > pdlen AndAlso ptToLineLen1 > pdlen Then Continue For
                        If ptToLineLen <= ptToLineLen1 AndAlso ptToLineLen < len Then
                            len = ptToLineLen : Index = j
                        ElseIf ptToLineLen1 < ptToLineLen AndAlso ptToLineLen1 < len Then
                            len = ptToLineLen1 : Index = j
                        End If
                    ElseIf CADComponentMath.IsParallelAngle(ptAngle, ct.angle, 5) Then
                        Dim ptToLineLen As Double = ComponentMath.CalcDistance(lbzbgp, ct.pt)
                        Dim ptToLineLen1 As Double = ComponentMath.CalcDistance(lbzbgp, pt)
                        If ptToLineLen > pdlen AndAlso ptToLineLen1 > pdlen Then Continue For
                        If ptToLineLen <= ptToLineLen1 AndAlso ptToLineLen < len Then
                            len = ptToLineLen : Index = j
                        ElseIf ptToLineLen1 < ptToLineLen AndAlso ptToLineLen1 < len Then
                            len = ptToLineLen1 : Index = j
                        End If

                    End If
                Next
                j += 1
            End While
            ' Index is read only when len was lowered, which also set Index. The matched girder
            ' gets the label text and moves to the end of Col, where it can still match later
            ' labels.
            If len < pdlen Then
                Dim afg As Girder = Col(Index)
                afg.lbz.offsetValue = ct.str
                Col.RemoveAt(Index)
                Col.Add(afg)
                offsetcol.RemoveAt(i)
            Else
                i += 1
            End If

        End While
    End Sub
    '文字标注来源于 ：相邻、文字位置
    Private Sub lineSelectOffsetText(ByRef offsetcol As List(Of Lbz), ByRef Col As List(Of ArcGirder), ByVal pdlen As Integer)
        ' Same matching as the Girder overload, applied to arc girders.
        If Col.Count = 0 Then Exit Sub
        Dim i As Integer = 0
        While Not (i > offsetcol.Count - 1)
            Dim ct As ComText = offsetcol(i).comtext
            Dim len As Double = Double.MaxValue
            Dim Index As Integer
            Dim pt As PointDouble = ComponentMath.GetExtendPt(ct.pt, ct.angle, Abs(ct.MBR.XMax))
            Dim j = 0
            While Not (j > Col.Count - 1)
                Dim lbzData As New Lbz
                Dim lb As ArcGirder = Col(j)
                lbzData = lb.lbz
                If lbzData.LineList Is Nothing OrElse lbzData.LineList.Count = 0 Then j += 1 : Continue While
                For Each line As CadLib.GraphicsBlock In lbzData.LineList
                    Dim st As PointDouble
                    Dim ed As PointDouble
                    Dim lbzbgp As PointDouble
                    Dim lbzendp As PointDouble
                    line.GetBegEndPoint(st, ed)
                    Dim ptAngle As Double = ComponentMath.GetLineAngle(st, ed)
                    Dim lbzLineAngle As Double = lbzData.comtext.angle
                    lbzbgp = ComponentMath.NormalLineInterSect(ct.pt, st, ed)
                    Dim lbzendp1 As PointDouble = CADCommTextClass.GetTextMidPt(ct.textObj)
                    lbzendp = ComponentMath.NormalLineInterSect(lbzendp1, st, ed)
                    If Not ComponentMath.IsBreakLine(st, ed, lbzbgp) AndAlso _
                        Not ComponentMath.IsBreakLine(st, ed, lbzendp) Then Continue For '不是一个文字
                    If Not CADComponentMath.IsParallelAngle(lbzLineAngle, ct.angle, 5) Then Continue For
                    If CADComponentMath.IsVerticalAngle(ptAngle, ct.angle, 5) Then
                        Dim ptToLineLen As Double = ComponentMath.CalcDistance(lbzbgp, ct.pt)
                        Dim ptToLineLen1 As Double = ComponentMath.CalcDistance(lbzbgp, pt)
                        If ptToLineLen > pdlen AndAlso ptToLineLen1 > pdlen Then Continue For
                        If ptToLineLen <= ptToLineLen1 AndAlso ptToLineLen < len Then
                            len = ptToLineLen : Index = j
                        ElseIf ptToLineLen1 < ptToLineLen AndAlso ptToLineLen1 < len Then
                            len = ptToLineLen1 : Index = j
                        End If
                    ElseIf CADComponentMath.IsParallelAngle(ptAngle, ct.angle, 5) Then
                        Dim ptToLineLen As Double = ComponentMath.CalcDistance(lbzbgp, ct.pt)
                        Dim ptToLineLen1 As Double = ComponentMath.CalcDistance(lbzbgp, pt)
                        If ptToLineLen > pdlen AndAlso ptToLineLen1 > pdlen Then Continue For
                        If ptToLineLen <= ptToLineLen1 AndAlso ptToLineLen < len Then
                            len = ptToLineLen : Index = j
                        ElseIf ptToLineLen1 < ptToLineLen AndAlso ptToLineLen1 < len Then
                            len = ptToLineLen1 : Index = j
                        End If

                    End If
                Next
                j += 1
            End While
            If len < pdlen Then
                Dim afg As ArcGirder = Col(Index)
                afg.lbz.offsetValue = ct.str
                Col.RemoveAt(Index)
                Col.Add(afg)
                offsetcol.RemoveAt(i)
            Else
                i += 1
            End If

        End While
    End Sub
    '位置标注来源 交点
    Private Sub offsetBZColSelectLine(ByVal offsetCol As List(Of Lbz), ByRef linelastcol As List(Of Girder))

        ' Either list empty means nothing to match.
        If offsetCol.Count = 0 OrElse linelastcol.Count = 0 Then Exit Sub
        Dim Index As Integer
        Dim i As Integer = 0
        While Not (i > offsetCol.Count - 1)
            Dim ct As ComText = offsetCol(i).comtext
            ' Distances are taken to both the insertion point and the text midpoint, and the
            ' smaller one is kept.
            Dim pt As PointDouble = CADCommTextClass.GetTextMidPt(ct.textObj)
            Dim Lentext As Double = Double.MaxValue
            For j As Integer = 0 To linelastcol.Count - 1
                Dim lastgd As Girder = linelastcol(j)
                ' Girders missing a side are skipped. The first line of llist0 sets the girder's
                ' direction, which must match the text angle within 2.
                If lastgd.llist0.Count = 0 OrElse lastgd.llist1.Count = 0 Then Continue For
                Dim obj As PublicClass.GirderLineShape = lastgd.llist0(0)
                If Not CADComponentMath.IsSameAngle(ct.angle, obj.Angle, 2) Then Continue For
                For k As Integer = 0 To lastgd.llist0.Count - 1
                    obj = lastgd.llist0(k)
                    ' Only feet that land on the segment count, so lines that do not run alongside
                    ' the text are ignored.
                    Dim ptline As PointDouble = ComponentMath.NormalLineInterSect(ct.pt, obj.Pt1, obj.pt2)
                    If ComponentMath.IsOnSect(ptline, obj.Pt1, obj.pt2) Then
                        Dim Lent As Double = ComponentMath.CalcDistance(ptline, ct.pt)
                        Dim Lent1 As Double = ComponentMath.CalcDistance(ptline, pt)
                        If Lent <= Lent1 AndAlso Lent < Lentext Then
                            Lentext = Lent : Index = j
                        ElseIf Lent1 < Lent AndAlso Lent1 < Lentext Then
                            Lentext = Lent1 : Index = j
                        End If
                    End If
                Next
                For k As Integer = 0 To lastgd.llist1.Count - 1
                    obj = lastgd.llist1(k)
                    Dim ptline As PointDouble = ComponentMath.NormalLineInterSect(ct.pt, obj.Pt1, obj.pt2)
                    If ComponentMath.IsOnSect(ptline, obj.Pt1, obj.pt2) Then
                        Dim Lent As Double = ComponentMath.CalcDistance(ptline, ct.pt)
                        Dim Lent1 As Double = ComponentMath.CalcDistance(ptline, pt)
                        If Lent <= Lent1 AndAlso Lent < Lentext Then
                            Lentext = Lent : Index = j
                        ElseIf Lent1 < Lent AndAlso Lent1 < Lentext Then
                            Lentext = Lent1 : Index = j
                        End If
                    End If
                Next

            Next
            ' A fixed 2000 cut-off applies here instead of a pdlen argument. A matched girder
            ' moves to the end of linelastcol, and the label is dropped without advancing i.
            If Lentext < 2000 Then
                Dim lb As Girder = linelastcol(Index)
                linelastcol.RemoveAt(Index)
                lb.lbz.offsetValue = ct.str
                linelastcol.Add(lb)
                offsetCol.RemoveAt(i)
            Else
                i += 1
            End If
        End While
    End Sub

    ''' <summary>
    ''' Groups of one line cannot form a pair and are skipped. Each group list is passed by
    ''' reference to GetNolbzGirder, which shrinks it in place.
    ''' </summary>
    Private Sub GetnoNameLine()

        Dim i As Integer = 0
        Do While i <= lineShapeList.Count - 1
            Dim rline As List(Of PublicClass.GirderLineShape) = lineShapeList(i)
            If rline.Count <= 1 Then i += 1 : Continue Do
            GetNolbzGirder(rline)
            i += 1
        Loop

    End Sub

    Private Sub GetNolbzGirder(ByRef col As List(Of PublicClass.GirderLineShape))
        If col.Count <= 1 Then Exit Sub
        Dim w As Integer
        Dim i As Integer = 0
        ' i advances only when col(i) finds no partner; after a pair is removed, the next line
        ' slides into index i.
        Do While i <= col.Count - 1
            Dim len As Double = Double.MaxValue
            Dim girShape1 As PublicClass.GirderLineShape = col(i)
            Dim j As Integer = 0
            Do While j <= col.Count - 1
                If j = i Then j += 1 : Continue Do
                Dim girShape2 As PublicClass.GirderLineShape = col(j)
                ' A partner must overlap col(i) by projection and must not lie on the same line;
                ' its gap is the distance from its Pt1 to the line through col(i).
                If CADComponentMath.LineProjectionline(girShape1.Pt1, girShape1.pt2, girShape2.Pt1, girShape2.pt2, 1) _
                       And Not CADComponentMath.IsOnTheSameLine(girShape1.Pt1, girShape1.pt2, girShape2.Pt1, girShape2.pt2, 0.5, 5) Then

                    Dim llen As Double = ComponentMath.GetPtToLine(girShape1.Pt1, girShape1.pt2, girShape2.Pt1)
                    ' Because AndAlso binds tighter than OrElse, this rejects llen above
                    ' maxWidth+1 or below minWidth-1. With minWidth 200 and maxWidth 400, 199 and
                    ' 401 pass, while 198 and 402 are rejected.
                    If llen > maxWidth + 1 AndAlso llen > maxWidth - 1 OrElse _
                    llen < minWidth + 1 AndAlso llen < minWidth - 1 Then j += 1 : Continue Do
                    ' Keeps the nearest qualifying partner in w.
                    If len > llen Then
                        len = llen : w = j
                    End If
                End If
                j += 1
            Loop
            If len <> Double.MaxValue Then
                Dim gird As New Girder
                gird.bn = False
                gird.llist0 = New ArrayList()
                gird.llist1 = New ArrayList()
                gird.llist0.Add(col(i))
                gird.llist1.Add(col(w))
                ' The higher index is removed first so that the lower index still points at the
                ' intended line.
                If i < w Then
                    col.RemoveAt(w)
                    col.RemoveAt(i)
                Else
                    col.RemoveAt(i)
                    col.RemoveAt(w)
                End If

                If gird.llist0.Count = 0 Or gird.llist1.Count = 0 Then
                    i += 1
                    Continue Do
                End If
                gird.lbz = New Lbz
                ' CInt rounds to the nearest integer, with halves going to the even value, so a
                ' gap of 299.6 gives width 300; the same rounded value goes into the name.
                gird.lbz.width = CInt(len)
                gird.lbz.higth = 10
                gird.lbz.NonName = True
                ' Without defaultName, the prefix comes from cptclass_name; any class name other
                ' than the two handled leaves name and classname unset.
                If String.IsNullOrEmpty(defaultName) Then
                    If cptclass_name = "comgankgjintu" Then
                        gird.lbz.name = "ng-" & CInt(len) & "宽内弯钢筋大样"
                        gird.lbz.classname = "comgankgjintu"
                    ElseIf cptclass_name = "comganyuweigjd" Then
                        gird.lbz.name = "ng+" & CInt(len) & "宽内弯钢筋大样"
                        gird.lbz.classname = "comganyuweigjd"
                    End If
                Else
                    'btgNormalBZ   XZN-2000宽内弯钢筋大样
                    gird.lbz.name = defaultName & "-" & CInt(len) & "宽内弯钢筋大样"
                End If

                ' Each new pair is appended to noSizeLineCol, while the two lines it used are
                ' already gone from col.
                noSizeLineCol.Add(gird)

            Else
                i += 1
            End If
        Loop
    End Sub
End Class
