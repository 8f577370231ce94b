' Matches Lbz entries to pairs of girder lines stored in a shared QuadTreeClass and turns each
' match into a Girder added to col. Entries with leader lines search along their last leader
' segment, extended in 50-unit passes, for a first line. Entries without leaders take the nearest
' line whose angle matches their text. GetOtherLine then picks the partner line by spacing, and
' its rules depend on isppbn and on the entry's widths. On success both line ids are deleted from
' the tree and the entry is removed from its input list, so later entries and calls cannot pick
' them again; maxWidth and minWidth bound every spacing search.
Imports CadLib
Imports GraphicsMathLib

Partial Public Class ComGirderChangeClass

    ''' <summary>
    ''' Finds a first girder line for each Lbz with a leader by scoring candidates near the last
    ''' leader segment, and accepts only a pass whose best hit was never displaced by a later
    ''' candidate.
    ''' </summary>
    Private Sub TextLbzSelectLine_ch_x(ByRef lbztext As List(Of Lbz), ByRef col As List(Of Girder), isppbn As Boolean, quadTree As QuadTreeClass)
        ' non is never assigned, so it keeps the default PointDouble value; a free end equal to it
        ' counts as unset.
        Dim non As PointDouble
        ' Returns at once when there are no entries or the tree holds no graphics, since every
        ' later query would come back empty.
        If lbztext.Count = 0 OrElse quadTree.GetAllGraphy Is Nothing OrElse quadTree.GetAllGraphy.Count = 0 Then Return
        Dim i As Integer = 0
        ' The index is advanced by hand because a matched entry is removed at i, which shifts the
        ' next entry into the same slot.
        Do Until i > lbztext.Count - 1
            Dim curLbz As Lbz = lbztext(i)
            Dim selectLine As GraphicsBlock = curLbz.LineList(curLbz.LineList.Count - 1)
            ' The search box is the segment's box grown by maxWidth + 50, so lines up to one
            ' girder width away are included.
            Dim tempList As List(Of Integer) = quadTree.GetIdListByMBR(CADCommGraphyClass.ExtenMBR(selectLine.DblMbr, maxWidth + 50))
            If tempList Is Nothing OrElse tempList.Count = 0 Then
                i += 1
                Continue Do
            End If
            ' The tree can return the same id more than once, and a duplicate would be scored
            ' twice and raise saveCount.
            tempList = tempList.Distinct().ToList()
            Dim pt1 As PointDouble, pt2 As PointDouble, freePt1 As PointDouble, freePt2 As PointDouble
            selectLine.GetBegEndPoint(pt1, pt2)
            Dim beLine As GraphicsBlock, bPt1 As PointDouble, bPt2 As PointDouble
            ' The end of the last segment that touches the previous segment (on it or at one of
            ' its ends) is the attached end; only the other end is marked free. If the previous
            ' segment is neither polyline nor arc, or neither end touches, both free ends stay
            ' unset.
            If curLbz.LineList.Count > 1 Then
                beLine = curLbz.LineList(curLbz.LineList.Count - 2)
                beLine.GetBegEndPoint(bPt1, bPt2)
                If TypeOf beLine Is PolyLineBlock Then '判断当前线是多段线时 
                    If ComponentMath.IsOnSect(pt1, bPt2, bPt1) OrElse ComponentMath.IsSamePoint(pt1, bPt1) OrElse ComponentMath.IsSamePoint(pt1, bPt2) Then
                        freePt2 = pt2
                    ElseIf ComponentMath.IsOnSect(pt2, bPt2, bPt1) OrElse ComponentMath.IsSamePoint(pt2, bPt1) OrElse ComponentMath.IsSamePoint(pt2, bPt2) Then
                        freePt1 = pt1
                    End If
                ElseIf TypeOf beLine Is ArcBlock Then '判断当前线是圆弧时  
                    If ComponentMath.IsOnArc(pt1, beLine) OrElse ComponentMath.IsSamePoint(pt1, bPt1) OrElse ComponentMath.IsSamePoint(pt1, bPt2) Then
                        freePt2 = pt2
                    ElseIf ComponentMath.IsOnArc(pt2, beLine) OrElse ComponentMath.IsSamePoint(pt2, bPt1) OrElse ComponentMath.IsSamePoint(pt2, bPt2) Then
                        freePt1 = pt1
                    End If
                End If
            Else
                ' A single-segment leader has no attached end, so both ends are free.
                freePt2 = pt2
                freePt1 = pt1
            End If
            Dim dis As Integer = 0
            ' Runs seven passes, with dis at 0, 50, … 300, and lengthens the segment before each
            ' pass.
            While dis <= 300 '射线求交
                ' pt1 is extended away from pt2 first, and pt2 is then extended from the already
                ' moved pt1, so each end gains 50 per pass.
                pt1 = GraphicsMathLib.ComponentMath.GetExtendPt(pt2, pt1, 50)
                pt2 = GraphicsMathLib.ComponentMath.GetExtendPt(pt1, pt2, 50)
                ' Only free ends that were set follow the extension; unset ones stay equal to non,
                ' which keeps the branch choice below the same on every pass.
                If Not freePt1.Equals(non) Then
                    freePt1 = pt1
                End If
                If Not freePt2.Equals(non) Then
                    freePt2 = pt2
                End If
                ' Scores are reset each pass, so a pass decides only on the candidates seen with
                ' the current extension.
                Dim saveCount As Integer = 0
                Dim saveLen As Double = Double.MaxValue
                Dim saveId As Integer
                For Each lineId As Integer In tempList
                    Dim tempLine As GraphicsBlock = quadTree.GetGraphyById(lineId), pt3 As PointDouble, pt4 As PointDouble
                    tempLine.GetBegEndPoint(pt3, pt4)
                    ' AndAlso binds tighter than OrElse: a candidate counts if it crosses the
                    ' extended segment, or if it is parallel to and overlaps the unextended leader
                    ' segment.
                    If ComponentMath.IsLineChLine(pt1, pt2, pt3, pt4) AndAlso
                        ComponentMath.IsSectSectBreak(pt1, pt2, pt3, pt4) OrElse
                            (LayerObjectClass.IsParallelObj(selectLine, tempLine) AndAlso OverlayClass.IsOverLineGraphy(selectLine, tempLine)) Then
                        ' Intersections are taken with the unextended selectLine, not with the
                        ' extended pt1–pt2.
                        Dim PtList As List(Of PointDouble) = CADCommGraphyClass.GetPtByIntersect(selectLine, tempLine)
                        '线线相交有交点时
                        If Not freePt2.Equals(non) AndAlso freePt1.Equals(non) Then
                            If PtList.Count = 0 Then
                                Dim leng As Double = ComponentMath.GetPtToLine(pt3, pt4, freePt2)
                                If leng < saveLen AndAlso leng < 500 Then
                                    saveId = lineId
                                    saveLen = leng
                                    ' saveCount counts improvements of the minimum, not hits. With
                                    ' hits in list order at 120 and then 80 it ends at 2; with 80
                                    ' and then 120 it ends at 1.
                                    saveCount += 1
                                End If
                            Else
                                Dim pt0 As PointDouble = PtList(0)
                                Dim leng As Double = ComponentMath.CalcDistance(freePt2, pt0)
                                If leng < saveLen AndAlso leng < 500 Then
                                    saveId = lineId
                                    saveLen = leng
                                    saveCount += 1
                                End If
                            End If
                        ElseIf Not freePt1.Equals(non) AndAlso freePt2.Equals(non) Then
                            If PtList.Count = 0 Then
                                Dim leng As Double = ComponentMath.GetPtToLine(pt3, pt4, freePt1)
                                If leng < saveLen AndAlso leng < 500 Then
                                    saveId = lineId
                                    saveLen = leng
                                    saveCount += 1
                                End If
                            Else
                                Dim pt0 As PointDouble = PtList(0)
                                Dim leng As Double = ComponentMath.CalcDistance(freePt1, pt0)
                                If leng < saveLen AndAlso leng < 500 Then
                                    saveId = lineId
                                    saveLen = leng
                                    saveCount += 1
                                End If
                            End If
                        Else
                            ' When both ends are free, or neither is known, the nearer of the two
                            ' ends is used.
                            If PtList.Count = 0 Then
                                Dim leng As Double = Math.Min(ComponentMath.GetPtToLine(pt3, pt4, pt1), ComponentMath.GetPtToLine(pt3, pt4, pt2))
                                If leng < saveLen AndAlso leng < 500 Then
                                    saveId = lineId
                                    saveLen = leng
                                    saveCount += 1
                                End If
                            Else
                                Dim pt0 As PointDouble = PtList(0)
                                Dim leng As Double = Math.Min(ComponentMath.CalcDistance(pt1, pt0), ComponentMath.CalcDistance(pt2, pt0))
                                If leng < saveLen AndAlso leng < 500 Then
                                    saveId = lineId
                                    saveLen = leng
                                    saveCount += 1
                                End If
                            End If
                        End If
                    End If
                Next
                ' A pass is accepted only if exactly one candidate ever set the minimum; this
                ' check alone implies saveLen is below 500.
                If saveLen <> Double.MaxValue AndAlso saveCount = 1 Then
                    Dim newGirder As New Girder
                    newGirder.llist0 = New ArrayList
                    newGirder.llist1 = New ArrayList
                    Dim otherId As Integer
                    ' If the partner search fails, the loop goes on to the next, longer pass with
                    ' the same entry.
                    If GetOtherLine(curLbz, saveId, otherId, newGirder.bn, quadTree, isppbn) Then
                        ' Both graphics are read before DeleteObj removes their ids from the tree.
                        Dim firstline As GraphicsBlock = quadTree.GetGraphyById(saveId)
                        Dim secondline As GraphicsBlock = quadTree.GetGraphyById(otherId)
                        ' GetGirderLineShape returns Nothing for a line that is not a polyline, so
                        ' llist0 or llist1 can hold Nothing.
                        Dim shape1 As PublicClass.GirderLineShape = GetGirderLineShape(firstline)
                        Dim shape2 As PublicClass.GirderLineShape = GetGirderLineShape(secondline)
                        newGirder.llist0.Add(shape1)
                        newGirder.llist1.Add(shape2)
                        quadTree.DeleteObj(saveId)
                        quadTree.DeleteObj(otherId)
                        newGirder.lbz = curLbz
                        col.Add(newGirder)
                        ' Continue Do skips i += 1, because the next entry now sits at index i.
                        lbztext.RemoveAt(i)
                        Continue Do
                    End If
                ElseIf saveCount >= 2 Then
                    ' Two or more improvements mean the nearest line is ambiguous; the entry is
                    ' left unmatched rather than extended further.
                    Exit While
                End If
                dis += 50
            End While
            i += 1
        Loop
    End Sub
    ''' <summary>
    ''' Same leader-based search as TextLbzSelectLine_ch_x, but it intersects the extended segment
    ''' itself, drops far candidates between passes, and accepts the best hit without an ambiguity
    ''' check.
    ''' </summary>
    Private Sub TextLbzSelectline_X(ByRef lbztext As List(Of Lbz), ByRef col As List(Of Girder),
                                    isppbn As Boolean, quadTree As QuadTreeClass)
        Dim non As PointDouble
        If lbztext.Count = 0 Then Return
        Dim i As Integer = 0
        Do Until i > lbztext.Count - 1
            Dim curLbz As Lbz = lbztext(i)
            Dim selectLine As GraphicsBlock = curLbz.LineList(curLbz.LineList.Count - 1)
            Dim tempList As List(Of Integer) = quadTree.GetIdListByMBR(CADCommGraphyClass.ExtenMBR(selectLine.DblMbr, maxWidth + 50))

            If tempList Is Nothing OrElse tempList.Count = 0 Then
                i += 1
                Continue Do
            End If
            tempList = tempList.Distinct().ToList()

            Dim pt1 As PointDouble, pt2 As PointDouble '选择线的两个端点
            Dim freePt1 As PointDouble, freePt2 As PointDouble
            selectLine.GetBegEndPoint(pt1, pt2)

            Dim beLine As GraphicsBlock, bPt1 As PointDouble, bPt2 As PointDouble
            If curLbz.LineList.Count > 1 Then
                beLine = curLbz.LineList(curLbz.LineList.Count - 2)
                beLine.GetBegEndPoint(bPt1, bPt2)
                If TypeOf beLine Is PolyLineBlock Then '判断当前线是多段线时 
                    If ComponentMath.IsOnSect(pt1, bPt2, bPt1) OrElse ComponentMath.IsSamePoint(pt1, bPt1) OrElse ComponentMath.IsSamePoint(pt1, bPt2) Then
                        freePt2 = pt2
                    ElseIf ComponentMath.IsOnSect(pt2, bPt2, bPt1) OrElse ComponentMath.IsSamePoint(pt2, bPt1) OrElse ComponentMath.IsSamePoint(pt2, bPt2) Then
                        freePt1 = pt1
                    End If
                ElseIf TypeOf beLine Is ArcBlock Then '判断当前线是圆弧时  
                    If ComponentMath.IsOnArc(pt1, beLine) OrElse ComponentMath.IsSamePoint(pt1, bPt1) OrElse ComponentMath.IsSamePoint(pt1, bPt2) Then
                        freePt2 = pt2
                    ElseIf ComponentMath.IsOnArc(pt2, beLine) OrElse ComponentMath.IsSamePoint(pt2, bPt1) OrElse ComponentMath.IsSamePoint(pt2, bPt2) Then
                        freePt1 = pt1
                    End If
                End If
            Else
                freePt2 = pt2
                freePt1 = pt1
            End If

            ' saveLen stays fixed at 500 as a distance cap; minlen holds the best distance of the
            ' current pass.
            Dim saveLen As Double = 500
            Dim saveId As Integer
            Dim tempSize As Integer = 300
            ' Seven passes with dis = 0, 50, … 300; the extension is cumulative over the passes.
            For dis As Integer = 0 To tempSize Step 50
                pt1 = GraphicsMathLib.ComponentMath.GetExtendPt(pt2, pt1, 50)
                pt2 = GraphicsMathLib.ComponentMath.GetExtendPt(pt1, pt2, 50)
                If Not freePt1.Equals(non) Then
                    freePt1 = pt1
                End If
                If Not freePt2.Equals(non) Then
                    freePt2 = pt2
                End If
                Dim minlen As Double = Double.MaxValue
                '循环判断相交线中哪条线距离选择线最近

                'auto-SelectLine在选择线两端的延长线上求查找另一条构件线
                For j As Integer = tempList.Count - 1 To 0 Step -1
                    ' Candidates are walked backwards so that tempList.RemoveAt(j) does not skip
                    ' the next element.
                    Dim tempId As Integer = tempList(j)
                    Dim tempLine As GraphicsBlock = quadTree.GetGraphyById(tempId), pt3 As PointDouble, pt4 As PointDouble
                    tempLine.GetBegEndPoint(pt3, pt4)

                    ' A temporary segment between the extended ends is built so that intersections
                    ' reflect the current extension.
                    Dim line01 As GraphicsBlock = LayerObjectClass.ConstructGraphy(pt1, pt2)
                    Dim ptList As List(Of PointDouble) = CADCommGraphyClass.GetPtByIntersect(line01, tempLine)
                    If ptList.Count = 0 Then Continue For
                    Dim pt0 As PointDouble = ptList(0)

                    '设立一个条件 当距离
                    If dis <= 300 Then
                        ' A candidate must also pass IsSectSectBreak against the extended ends
                        ' before it is scored.
                        If Not ComponentMath.IsSectSectBreak(pt1, pt2, pt3, pt4) Then Continue For
                    Else
                        If Not ComponentMath.IsOnSect(pt0, pt1, pt2) Then Continue For
                    End If


                    Dim len As Double = Double.MinValue
                    '记录距离选择线最近的线
                    If Not freePt2.Equals(non) AndAlso freePt1.Equals(non) Then
                        ' Distance from the free end to the intersection point decides; with both
                        ' or neither end free, the nearer end is used.
                        len = ComponentMath.CalcDistance(freePt2, pt0)
                        If len < minlen AndAlso len < saveLen Then
                            saveId = tempId
                            minlen = len
                        End If
                    ElseIf Not freePt1.Equals(non) AndAlso freePt2.Equals(non) Then
                        len = ComponentMath.CalcDistance(freePt1, pt0)
                        If len < minlen AndAlso len < saveLen Then
                            saveId = tempId
                            minlen = len
                        End If
                    Else
                        len = Math.Min(ComponentMath.CalcDistance(pt1, pt0), ComponentMath.CalcDistance(pt2, pt0))
                        If len < minlen AndAlso len < saveLen Then
                            saveId = tempId
                            minlen = len
                        End If
                    End If
                    ' A candidate whose hit lies 500 or more away is removed from tempList, so
                    ' later passes do not test it again.
                    If len < saveLen Then Continue For

                    '这个点的变量不在使用
                    tempList.RemoveAt(j)
                Next

                '得到了另一根线(箍筋)后继续往下执行
                If minlen <> Double.MaxValue AndAlso (minlen < tempSize OrElse dis = tempSize) Then
                    ' Reached when the best hit is under 300, or on the final pass (dis = 300),
                    ' which takes any hit under 500. A best hit at 350 on the first pass is
                    ' deferred, and the same 350 hit is accepted at dis = 300.
                    Dim newGirder As New Girder
                    newGirder.llist0 = New ArrayList
                    newGirder.llist1 = New ArrayList
                    Dim otherId As Integer
                    ' If GetOtherLine fails, the For goes on with a longer extension for the same
                    ' entry.
                    If GetOtherLine(curLbz, saveId, otherId, newGirder.bn, quadTree, isppbn) Then
                        Dim line1 As GraphicsBlock = quadTree.GetGraphyById(saveId)
                        Dim line2 As GraphicsBlock = quadTree.GetGraphyById(otherId)
                        Dim shape1 As PublicClass.GirderLineShape = GetGirderLineShape(line1)
                        Dim shape2 As PublicClass.GirderLineShape = GetGirderLineShape(line2)
                        newGirder.llist0.Add(shape1)
                        newGirder.llist1.Add(shape2)
                        quadTree.DeleteObj(saveId)
                        quadTree.DeleteObj(otherId)
                        newGirder.lbz = curLbz
                        col.Add(newGirder)
                        lbztext.RemoveAt(i)
                        Continue Do
                    End If
                End If
            Next
            i += 1
        Loop
    End Sub

    '得到一根线时 构件宽度值 比较大
    Private Sub NoLbzLineTextSelectLine(ByRef textcol As List(Of Lbz), ByRef col As List(Of Girder), isppbn As Boolean, wuchalen As Integer, quadTree As QuadTreeClass)
        ' Handles entries without leaders by taking the nearest line parallel to the text, and
        ' accepts it if that distance is under wuchalen.
        Dim i As Integer = 0
        Do Until i > textcol.Count - 1
            Dim curLbz As Lbz = textcol(i)
            ' Candidates come from the text's own box, not grown, so only lines overlapping it are
            ' considered.
            Dim tempList As List(Of Integer) = quadTree.GetIdListByMBR(curLbz.comtext.textObj.DblMbr)
            If tempList Is Nothing OrElse tempList.Count = 0 Then
                i += 1
                Continue Do
            End If
            tempList = tempList.Distinct().ToList() '没有此行移除重复项的话 似乎过滤很不严格
            Dim saveId As Integer
            Dim minlen As Double = Double.MaxValue

            For Each tempId As Integer In tempList
                Dim tempLine As GraphicsBlock = quadTree.GetGraphyById(tempId), pt1 As PointDouble, pt2 As PointDouble
                tempLine.GetBegEndPoint(pt1, pt2)
                Dim angle As Double = ComponentMath.GetLineAngle(pt1, pt2)
                ' The line's angle must match the text angle within a tolerance of 2.
                If Not CADComponentMath.IsSameAngle(curLbz.comtext.angle, angle, 2) Then Continue For
                ' Read as (IsHaveTheOtherGirder AndAlso isppbn) OrElse Not isppbn: with isppbn
                ' set, a line qualifies only if a partner at a listed width within 2 exists.
                If IsHaveTheOtherGirder(curLbz, tempLine, quadTree, 2) AndAlso isppbn OrElse Not isppbn Then
                    Dim dis01 As Double = CADCommTextClass.GetPtToTextMinlen(curLbz.comtext.textObj, pt1, pt2)
                    ' Ties keep the earlier candidate, because only strictly smaller distances
                    ' replace saveId.
                    If dis01 >= minlen Then Continue For
                    saveId = tempId
                    minlen = dis01
                End If
            Next
            ' minlen stays Double.MaxValue when nothing qualified, so this test also rejects the
            ' empty case.
            If minlen < wuchalen Then
                Dim newGirder As New Girder
                newGirder.llist0 = New ArrayList
                newGirder.llist1 = New ArrayList
                Dim otherId As Integer
                If GetOtherLine(curLbz, saveId, otherId, newGirder.bn, quadTree, isppbn) Then
                    Dim line1 As GraphicsBlock = quadTree.GetGraphyById(saveId)
                    Dim line2 As GraphicsBlock = quadTree.GetGraphyById(otherId)
                    Dim shape1 As PublicClass.GirderLineShape = GetGirderLineShape(line1)
                    Dim shape2 As PublicClass.GirderLineShape = GetGirderLineShape(line2)
                    newGirder.llist0.Add(shape1)
                    newGirder.llist1.Add(shape2)
                    quadTree.DeleteObj(saveId)
                    quadTree.DeleteObj(otherId)
                    newGirder.lbz = curLbz
                    col.Add(newGirder)
                    textcol.RemoveAt(i)
                    Continue Do
                End If
            End If
            i += 1
        Loop
    End Sub

    '判断相应位置上存不存在对应的梁
    Private Function IsHaveTheOtherGirder(lbz As Lbz, line1 As GraphicsBlock, quadTree As QuadTreeClass, wuchalen As Integer) As Boolean

        ' The search uses line1's box grown by maxWidth + 50. A candidate counts when its
        ' projection overlaps line1 and its start point lies a listed width from line1, within
        ' wuchalen.
        Dim tempList As List(Of Integer) = quadTree.GetIdListByMBR(CADCommGraphyClass.ExtenMBR(line1.DblMbr, maxWidth + 50))
        ' An empty query means no partner can exist.
        If tempList Is Nothing OrElse tempList.Count = 0 Then Return False
        tempList = tempList.Distinct().ToList()

        Dim pt1 As PointDouble, pt2 As PointDouble
        line1.GetBegEndPoint(pt1, pt2)
        For Each tempId As Integer In tempList
            Dim tempGraphic As GraphicsBlock = quadTree.GetGraphyById(tempId)
            Dim tempPt1 As PointDouble, tempPt2 As PointDouble
            tempGraphic.GetBegEndPoint(tempPt1, tempPt2)
            If CADComponentMath.LineProjectionline(pt1, pt2, tempPt1, tempPt2, 1) Then
                ' The distance measured is from line1's start point to the candidate's line, and
                ' it is compared with the widths below.
                Dim len As Double = ComponentMath.GetPtToLine(tempPt1, tempPt2, pt1)
                If Not lbz.isOnlyName Then
                    If Math.Abs(lbz.width - len) < wuchalen Then Return True
                Else
                    ' With no width list, the method returns False at once instead of checking the
                    ' remaining candidates.
                    If lbz.widths Is Nothing Then Return False
                    For j As Integer = 0 To lbz.widths.Length - 1
                        If Math.Abs(lbz.widths(j) - len) < wuchalen Then Return True
                    Next
                End If
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' Autoline两条梁中得到一个梁的图元
    ''' </summary>
    Private Function GetGirderLineShape(line1 As GraphicsBlock) As PublicClass.GirderLineShape

        ' Only polylines yield a shape; any other graphic gives Nothing.
        If TypeOf line1 IsNot PolyLineBlock Then
            Return Nothing
        Else
            Dim pt1 As PointDouble, pt2 As PointDouble
            line1.GetBegEndPoint(pt1, pt2)
            Dim shape As New PublicClass.GirderLineShape
            ' The angle comes from the begin and end points, so it follows the line's drawn
            ' direction.
            shape.Angle = ComponentMath.GetLineAngle(pt1, pt2)
            shape.Pt1 = pt1
            shape.pt2 = pt2
            shape.lineObj = CType(line1, PolyLineBlock)
            Return shape
        End If
    End Function
    '得到另一根线的id
    Private Function GetOtherLine(ByRef lbz As Lbz, index As Integer, ByRef tempid As Integer, ByRef GirderBn As Boolean, quadTree As QuadTreeClass, isppbn As Boolean) As Boolean
        ' Without isppbn no width is checked: the spacing-only search runs and GirderBn is set to
        ' False.
        If Not isppbn Then
            GirderBn = False
            Return GetOtherLineNoSize(lbz, index, tempid, quadTree, 1000)
        Else
            ' Entries with a name only and no widths get their width from the found spacing
            ' (GirderBn False); all other entries need a width match within 2 (GirderBn True).
            If lbz.isOnlyName Then
                If lbz.widths Is Nothing OrElse lbz.widths.Length = 0 Then
                    GirderBn = False
                    Return GetOtherLineOnlynameNocu(lbz, index, tempid, quadTree, 1000)
                Else
                    GirderBn = True
                    Return GetOtherLine(lbz, index, tempid, quadTree, 2)
                End If
            Else
                GirderBn = True
                Return GetOtherLine(lbz, index, tempid, quadTree, 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Picks the partner whose length is closest to line1's length, from the candidates at a
    ''' plausible spacing, then fills the entry's width from its list when it has a name only.
    ''' </summary>
    Private Function GetOtherLineNoSize(ByRef lbz As Lbz, id As Integer, ByRef tempid As Integer, quadTree As QuadTreeClass, wuchaLen As Integer) As Boolean
        If quadTree.GetAllGraphy.Count = 0 Then Return False
        ' The search box is built from the id's own graphic grown by maxWidth + 50, so the id must
        ' still be in the tree.
        Dim tempList As List(Of Integer) = quadTree.GetIdListByMBR(CADCommGraphyClass.ExtenMBR(quadTree.GetGraphyById(id).DblMbr, maxWidth + 50))
        If tempList Is Nothing OrElse tempList.Count = 0 Then Return False
        tempList = tempList.Distinct().ToList()
        Dim minlen As Double = Double.MaxValue
        Dim minlen01 As Double = Double.MaxValue
        Dim saveId As Integer
        Dim line1 As GraphicsBlock = quadTree.GetGraphyById(id), line1Pt1 As PointDouble, line1Pt2 As PointDouble
        line1.GetBegEndPoint(line1Pt1, line1Pt2)
        For Each candId As Integer In tempList
            ' line1 lies inside its own box, so it is skipped explicitly.
            If candId = id Then Continue For
            Dim tempLine As GraphicsBlock = quadTree.GetGraphyById(candId), tempPt1 As PointDouble, tempPt2 As PointDouble
            tempLine.GetBegEndPoint(tempPt1, tempPt2)
            ' Only candidates whose projection overlaps line1 are considered parallel partners.
            If CADComponentMath.LineProjectionline(line1Pt1, line1Pt2, tempPt1, tempPt2, 1) Then
                Dim len As Double = GraphicsMathLib.ComponentMath.GetPtToLine(line1Pt1, line1Pt2, tempPt1)
                ' The doubled conditions reduce to len > maxWidth + 1 or len < minWidth - 1, so
                ' the spacing kept lies in [minWidth - 1, maxWidth + 1].
                If len > maxWidth + 1 AndAlso len > maxWidth - 1 OrElse len < minWidth + 1 AndAlso len < minWidth - 1 Then Continue For
                Dim dis As Double = Math.Abs(line1.CalcLen - tempLine.CalcLen)
                ' Equal length differences let the later candidate win, because only a strictly
                ' larger difference is skipped.
                If dis > minlen01 Then Continue For
                minlen01 = dis
                minlen = len
                saveId = candId
            End If
        Next
        If minlen <> Double.MaxValue Then
            ' Entries that are not name-only are accepted without any width check, and the lbz is
            ' left unchanged.
            If Not lbz.isOnlyName Then
                tempid = saveId
                Return True
            End If
            If lbz.widths IsNot Nothing AndAlso lbz.widths.Length > 0 Then
                ' Chooses the listed width nearest to the spacing, and the first index wins on
                ' ties. Widths {200, 300} with spacing 290 give differences 90 and 10, so index 1
                ' is chosen.
                Dim tempcord As Integer = 0, len As Double = Math.Abs(lbz.widths(0) - minlen)
                For j As Integer = 1 To lbz.widths.Length - 1
                    If Math.Abs(lbz.widths(j) - minlen) < len Then
                        tempcord = j
                        len = Math.Abs(lbz.widths(j) - minlen)
                    End If
                Next
                tempid = saveId
                lbz.width = lbz.widths(tempcord)
                ' Reads higths with the same index as widths, so higths needs at least as many
                ' entries as widths.
                lbz.higth = lbz.higths(tempcord)
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    '"字母+数字"标注中 不含（cu、pc）
    Private Function GetOtherLineOnlynameNocu(ByRef lbz As Lbz, id As Integer, ByRef tempid As Integer, quadTree As QuadTreeClass, wuchaLen As Integer) As Boolean
        ' Takes the candidate at the smallest valid spacing and writes that spacing into the entry
        ' as its width.
        If quadTree.GetAllGraphy.Count = 0 Then Return False
        Dim tempList As List(Of Integer) = quadTree.GetIdListByMBR(CADCommGraphyClass.ExtenMBR(quadTree.GetGraphyById(id).DblMbr, maxWidth + 50))
        If tempList Is Nothing OrElse tempList.Count = 0 Then Return False
        tempList = tempList.Distinct().ToList()
        Dim minlen As Double = Double.MaxValue
        Dim minlen01 As Double = Double.MaxValue
        Dim saveId As Integer
        Dim line1 As GraphicsBlock = quadTree.GetGraphyById(id), line1Pt1 As PointDouble, line1Pt2 As PointDouble
        line1.GetBegEndPoint(line1Pt1, line1Pt2)
        For Each candId As Integer In tempList
            If candId = id Then Continue For
            Dim tempLine As GraphicsBlock = quadTree.GetGraphyById(candId), tempPt1 As PointDouble, tempPt2 As PointDouble
            tempLine.GetBegEndPoint(tempPt1, tempPt2)
            If CADComponentMath.LineProjectionline(line1Pt1, line1Pt2, tempPt1, tempPt2, 1) Then
                Dim len As Double = GraphicsMathLib.ComponentMath.GetPtToLine(line1Pt1, line1Pt2, tempPt1)
                If len > maxWidth + 1 AndAlso len > maxWidth - 1 OrElse len < minWidth + 1 AndAlso len < minWidth - 1 Then Continue For
                ' A strictly smaller spacing is needed to replace the best one, so the earlier
                ' candidate wins ties.
                If len >= minlen Then Continue For
                minlen = len
                saveId = candId
            End If
        Next
        If minlen <> Double.MaxValue Then
            tempid = saveId
            ' CInt rounds to the nearest integer, so a spacing of 249.6 gives a width of 250;
            ' higth is set to the constant 10.
            lbz.width = CInt(minlen)
            lbz.higth = 10
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns the first candidate, in tree order, whose spacing matches a width within wuchalen;
    ''' it does not search for the nearest one.
    ''' </summary>
    Private Function GetOtherLine(ByRef lbz As Lbz, id As Integer, ByRef tempid As Integer, quadTree As QuadTreeClass, wuchalen As Integer) As Boolean
        If quadTree.GetAllGraphy.Count = 0 Then Return False
        Dim tempList As List(Of Integer) = quadTree.GetIdListByMBR(CADCommGraphyClass.ExtenMBR(quadTree.GetGraphyById(id).DblMbr, maxWidth + 50))
        If tempList Is Nothing OrElse tempList.Count = 0 Then Return False
        tempList = tempList.Distinct().ToList()
        Dim line1 As GraphicsBlock = quadTree.GetGraphyById(id), line1Pt1 As PointDouble, line1Pt2 As PointDouble
        line1.GetBegEndPoint(line1Pt1, line1Pt2)
        For Each candId As Integer In tempList
            If candId = id Then Continue For
            Dim tempLine As GraphicsBlock = quadTree.GetGraphyById(candId), tempPt1 As PointDouble, tempPt2 As PointDouble
            tempLine.GetBegEndPoint(tempPt1, tempPt2)
            If CADComponentMath.LineProjectionline(line1Pt1, line1Pt2, tempPt1, tempPt2, 1) Then
                Dim len As Double = GraphicsMathLib.ComponentMath.GetPtToLine(line1Pt1, line1Pt2, tempPt1)
                ' Same spacing window as GetOtherLineNoSize: [minWidth - 1, maxWidth + 1].
                If len > maxWidth + 1 AndAlso len > maxWidth - 1 OrElse len < minWidth + 1 AndAlso len < minWidth - 1 Then Continue For
                If Not lbz.isOnlyName Then
                    ' The difference must be strictly below wuchalen: with width 300 and wuchalen
                    ' 2, a spacing of 301.5 matches and 302 does not.
                    If Math.Abs(lbz.width - len) < wuchalen Then
                        tempid = candId
                        Return True
                    End If
                Else
                    ' A name-only entry with no width list fails on the first candidate in the
                    ' window.
                    If lbz.widths Is Nothing Then Return False
                    For j As Integer = 0 To lbz.widths.Length - 1
                        If Math.Abs(lbz.widths(j) - len) < wuchalen Then
                            tempid = candId
                            ' The matched width and its height are written back into the entry,
                            ' which the caller then stores in newGirder.lbz.
                            lbz.width = lbz.widths(j)
                            lbz.higth = lbz.higths(j)
                            Return True
                        End If
                    Next
                End If
            End If
        Next
        Return False
    End Function

End Class
