' Matches label texts in a CAD drawing to the line and arc geometry near them, then pairs parallel
' lines into Girder records. QuadTreeMethod loads leader lines and arcs into a QuadTreeClass and
' drops overlapping duplicates and texts repeated at one spot. Through TextSelectLine and
' GetlbzLineList it then attaches to each label the chain of leader segments it sits beside.
' GetGirderLineGraphy builds a second quad tree from the girder lines, runs label-driven passes
' that take matched line pairs out of it, and regroups what remains by angle into lineShapeList.
' The quad tree is the shared state: each matched graphic is deleted from it, so the order of the
' passes decides which label claims a contested line.
Imports System.Math
Imports CADCommandClass.ComClass.ACHClass
Imports PublicClass
Imports CadLib
Imports GraphicsMathLib
Imports RebarChange.ComGirderChangeClass

Partial Public Class ComGirderChangeClass
    ''' <summary>
    ''' Groups segments into Girder objects. The first remaining line of list seeds a group, and
    ''' each pass gathers every line in list and templist that projects onto or overlaps the seed,
    ''' widening the seed to cover it; a pass that gathers nothing closes the group. Lines from list
    ''' go to llist0 and lines from templist go to llist1.
    ''' </summary>
    Protected Sub GetGirders(ByRef gs As Collection, list As ArrayList, templist As ArrayList)
        Dim lineGirder As GirderLineShape
        Dim isS As Boolean
        Dim ii As Integer
        Dim llist0 As New ArrayList
        Dim llist1 As New ArrayList
        While (1)
            ' Either source running empty ends the whole grouping, even if the other still holds
            ' lines.
            If list.Count = 0 Or templist.Count = 0 Then
                Exit Sub
            End If
            lineGirder = list(0)
            llist0 = New ArrayList
            llist1 = New ArrayList
            ' Puts the seed's ends in OrderClass order before it is compared with other lines and
            ' extended by them.
            OrderClass.PtOrder(lineGirder.Pt1, lineGirder.pt2)
            llist0.Add(lineGirder)
            list.RemoveAt(0)
            ' Repeats until a full pass over both lists adds nothing, because widening the seed
            ' can bring lines that did not project onto it before within reach.
            While 1
                ii = 0
                isS = False
                While ii < list.Count
                    Dim linetemp As GirderLineShape = list(ii)
                    OrderClass.PtOrder(linetemp.Pt1, linetemp.pt2)
                    If CADComponentMath.LineProjectionline(lineGirder.Pt1, lineGirder.pt2, linetemp.Pt1, linetemp.pt2, 1) = True OrElse CADComponentMath.IsLineOverLine(lineGirder.Pt1, lineGirder.pt2, linetemp.Pt1, linetemp.pt2) Then
                        llist0.Add(list(ii))
                        ' The seed grows to the union of both extents, so the remaining
                        ' comparisons use the longer seed.
                        GetMaxLenPT(lineGirder, linetemp)
                        list.RemoveAt(ii)
                        isS = True
                    End If
                    ii += 1
                End While
                ii = 0
                While ii < templist.Count
                    Dim lineTemp1 As GirderLineShape = templist(ii)

                    If CADComponentMath.LineProjectionline(lineGirder.Pt1, lineGirder.pt2, lineTemp1.Pt1, lineTemp1.pt2, 1) = True OrElse CADComponentMath.IsLineOverLine(lineGirder.Pt1, lineGirder.pt2, lineTemp1.Pt1, lineTemp1.pt2) Then

                        llist1.Add(templist(ii))
                        GetMaxLenPT(lineGirder, lineTemp1)
                        templist.RemoveAt(ii)
                        isS = True
                    End If
                    ii += 1
                End While
                ' No line joined in this pass, so the group is final and is stored with whatever
                ' it collected from each list.
                If isS = False Then
                    Dim girderss As New Girder
                    girderss.llist0 = llist0
                    girderss.llist1 = llist1
                    gs.Add(girderss)
                    Exit While
                End If

            End While
            ' A group with no templist partner ends the method, leaving any lines still in list
            ' ungrouped.
            If llist1.Count = 0 Then

                Exit Sub
            End If
        End While
    End Sub
    ''' <summary>
    ''' Extends le along its own line so that it covers temple. Temple's ends are projected
    ''' perpendicularly onto le's line, the four points are ordered, and the outer two become le's
    ''' new ends. If PtOrder sorts them along the line, le (0,0)-(10,0) with temple (8,1)-(15,1)
    ''' projects to (8,0) and (15,0), and le becomes (0,0)-(15,0).
    ''' </summary>
    Protected Sub GetMaxLenPT(ByRef le As GirderLineShape, temple As GirderLineShape)
        ' An upper bound of 3 gives four slots: le's two ends and temple's two projected ends.
        Dim tempPt(2 - 1 + 2) As PointDouble
        tempPt(0) = le.Pt1
        tempPt(1) = le.pt2
        tempPt(2) = ComponentMath.NormalLineInterSect(temple.Pt1, le.Pt1, le.pt2)
        tempPt(3) = ComponentMath.NormalLineInterSect(temple.pt2, le.Pt1, le.pt2)
        OrderClass.PtOrder(tempPt, 2)
        le.Pt1 = tempPt(0)
        le.pt2 = tempPt(3)
    End Sub
    ''' <summary>
    ''' Builds the girder-line quad tree and runs the label matching passes against it. Straight
    ''' girders go to col and arc girders to arcGirdercol, and lineShapeList is rebuilt from the
    ''' lines no pass claimed.
    ''' </summary>
    Private Function GetGirderLineGraphy(ByRef col As List(Of Girder), ByRef arcGirdercol As List(Of ArcGirder)) As QuadTreeClass
        Dim dwgObj As List(Of GirderLineShape)
        Dim quadTree = New QuadTreeClass
        Dim lineobjs As New Collection
        For Each dwgObj In lineShapeList
            For Each item As GirderShape In dwgObj
                quadTree.InsertObj(DirectCast(item, GirderLineShape).lineObj)
            Next
        Next
        DeleteLineByOver(quadTree)
        ' Pass order matters because each match deletes its lines from the tree. Labels in bncol
        ' are tried first with isppbn True, then the arc girders, then isppbn False. After that
        ' come lbztextList entries, then name-only labels, and finally the position-based match in
        ' GetPosbzGirder.
        TextLbzSelectLine_angle_ch_x(bncol, col, True, quadTree)
        TextLbzSelectLine_ch_x(bncol, col, True, quadTree)
        TextLbzSelectline_X(bncol, col, True, quadTree)
        ArcGirderSelectLbz_x(bncol, arcGirdercol)
        TextLbzSelectLine_angle_ch_x(bncol, col, False, quadTree)
        TextLbzSelectLine_ch_x(bncol, col, False, quadTree)
        TextLbzSelectline_X(bncol, col, False, quadTree)

        NoLbzLineTextSelectLine(lbztextList, col, True, 1000, quadTree)
        NoLbzLineTextSelectLine(lbztextList, col, False, 1000, quadTree)
        TextLbzSelectLine_angle_ch_x(onlynamebncol, col, True, quadTree)
        TextLbzSelectLine_ch_x(onlynamebncol, col, True, quadTree)
        TextLbzSelectline_X(onlynamebncol, col, True, quadTree)
        ArcGirderSelectLbz_x(onlynamebncol, arcGirdercol)

        GetPosbzGirder(quadTree, col, 1000)

        ' The old groups are discarded; only graphics still in the tree after all passes are
        ' regrouped.
        lineShapeList = New List(Of List(Of GirderLineShape))
        Dim quadAllGra As Dictionary(Of Integer, GraphicsBlock) = quadTree.GetAllGraphy
        For Each quadinfo As GraphicsBlock In quadAllGra.Values
            Dim llus As New List(Of GirderLineShape)
            Dim GirderLineTp = GetGirderLineShape(quadinfo)
            Dim b As Boolean = False
            ' Each graphic joins the first group whose first line has the same angle within
            ' tolerance 2; otherwise it starts a new group. Because only the first member is
            ' compared, angles 0, 1.5 and 3 in the tolerance's units give the groups {0, 1.5} and
            ' {3}.
            For Each ls In lineShapeList
                If Not CADComponentMath.IsSameAngle(GirderLineTp.Angle, ls(0).Angle, 2) Then
                    Continue For
                End If
                ls.Add(GirderLineTp)
                b = True
                Exit For
            Next
            If b Then Continue For
            llus.Add(GirderLineTp)
            lineShapeList.Add(llus)
        Next

        Return quadTree
    End Function
    ''' <summary>
    ''' Pairs each name label in LbzNameList with two lines by position alone. The first is the
    ''' nearest line with the label's angle whose perpendicular foot from the label point passes
    ''' IsBreakLine and lies within exLen. The second is the nearest line that is parallel to it,
    ''' projects onto it, is not collinear with it and sits at a distance inside the width range.
    ''' </summary>
    Private Sub GetPosbzGirder(quadTree As QuadTreeClass, ByRef dataCol As List(Of Girder), exLen As Double)
        If LbzNameList Is Nothing = True Then Exit Sub
        If LbzNameList.Count = 0 Then Exit Sub
        If quadTree.GetAllGraphy() Is Nothing = True Then
            Exit Sub
        End If
        If quadTree.GetAllGraphy().Count = 0 Then
            Exit Sub
        End If
        ' Walks backwards so that RemoveAt(ii) on a matched label does not shift the labels still
        ' to be visited.
        For ii = LbzNameList.Count - 1 To 0 Step -1
            Dim bzcol = LbzNameList(ii)
            Dim midpt = bzcol.comtext.pt
            Dim minlen = Double.MaxValue
            Dim girdId0 = -1
            Dim girdId1 = -1
            Dim minLen1 = Double.MaxValue
            Dim minLenline1 = Double.MaxValue

            ' Fetched for each label, so lines deleted for an earlier label are no longer
            ' candidates.
            Dim allGra As Dictionary(Of Integer, GraphicsBlock) = quadTree.GetAllGraphy()
            For jj = allGra.Count - 1 To 0 Step -1
                Dim girder = allGra.ElementAt(jj).Value
                Dim pt, pt1 As PointDouble
                girder.GetBegEndPoint(pt, pt1)
                Dim girderAngle = ComponentMath.GetLineAngle(pt, pt1)
                If CADComponentMath.IsSameAngle(bzcol.comtext.angle, girderAngle, 2) = False Then Continue For
                Dim normalPt = ComponentMath.NormalLineInterSect(midpt, pt, pt1)
                If ComponentMath.IsBreakLine(pt, pt1, normalPt) = False Then Continue For
                Dim normallen = ComponentMath.CalcDistance(midpt, normalPt)
                ' Using <= lets a later candidate at equal distance replace an earlier one; since
                ' jj counts down, ties go to the lower position.
                If normallen <= minlen AndAlso normallen <= exLen Then
                    minlen = normallen
                    girdId0 = jj
                End If
            Next
            If girdId0 = -1 Then Continue For
            For jj = allGra.Count - 1 To 0 Step -1
                If girdId0 = jj Then Continue For
                Dim girderPre = allGra.ElementAt(girdId0).Value
                Dim pt00, pt01 As PointDouble
                girderPre.GetBegEndPoint(pt00, pt01)

                Dim girderCur = allGra.ElementAt(jj).Value
                Dim pt10, pt11 As PointDouble
                girderCur.GetBegEndPoint(pt10, pt11)

                ' The partner must run parallel and overlap in projection without lying on the
                ' same line, which rules out collinear pieces of the same edge.
                If (CADComponentMath.LineProjetAndParallHalf(pt00, pt01, pt10, pt11, 2) And CADComponentMath.IsOnTheSameLine(pt00, pt01, pt10, pt11, 0.5, 5) = False) Then
                    Dim le As Double = ComponentMath.GetPtToLine(pt00, pt01, pt10)
                    ' The two tests reduce to le > maxWidth + 1 or le < minWidth - 1, so distances
                    ' up to 1 unit outside the range still pass. With minWidth 200 and maxWidth
                    ' 400, 199.5 and 400.8 pass, while 198 and 402 are rejected.
                    If ((le > maxWidth + 1 AndAlso le > maxWidth - 1) OrElse (le < minWidth + 1 AndAlso le < minWidth - 1)) Then Continue For

                    ' Keeps the nearest qualifying partner; a tie replaces the earlier choice.
                    If le > minLenline1 Then Continue For
                    minLenline1 = le

                    girdId1 = jj
                End If
            Next
            ' minLenline1 changes only when girdId1 is set, so both indexes are valid here.
            If minLenline1 <> Double.MaxValue Then
                Dim girder As New Girder
                girder.bn = False
                girder.llist0 = New ArrayList
                girder.llist1 = New ArrayList
                Dim lineGir0 = GetGirderLineShape(allGra.ElementAt(girdId0).Value)
                Dim lineGir1 = GetGirderLineShape(allGra.ElementAt(girdId1).Value)
                girder.llist0.Add(lineGir0)
                girder.llist1.Add(lineGir1)

                girder.lbz = bzcol
                LbzNameList.RemoveAt(ii)
                ' A label without a width takes the measured line spacing, rounded by CInt to the
                ' nearest integer with halves going to even, so 250.5 becomes 250.
                If girder.lbz.width = 0 Then girder.lbz.width = CInt(minLenline1)
                If girder.lbz.isOnlyName Then
                    girder.lbz.higth = 10
                End If
                dataCol.Add(girder)

                ' Deleting the entry at the higher position first keeps the lower ElementAt
                ' position pointing at the same entry if allGra reflects the deletion.
                If girdId0 > girdId1 Then
                    quadTree.DeleteObj(allGra.ElementAt(girdId0).Key)
                    quadTree.DeleteObj(allGra.ElementAt(girdId1).Key)
                Else
                    quadTree.DeleteObj(allGra.ElementAt(girdId1).Key)
                    quadTree.DeleteObj(allGra.ElementAt(girdId0).Key)
                End If

            End If
        Next
    End Sub
    ''' <summary>
    ''' Attaches leader geometry to label texts. Lbz lines and arcs go into a fresh quad tree, and
    ''' overlaps and repeated texts are removed. TextSelectLine passes then move matched texts from
    ''' lbztextList into pbCol and from LbzNameList into onlynamebncol.
    ''' </summary>
    Private Sub QuadTreeMethod(ByRef pbCol As List(Of Lbz), ByRef onlynamebncol As List(Of Lbz))
        Dim quadTree As New QuadTreeClass
        For i = 0 To lbzlineList.Count - 1

            quadTree.InsertObj(DirectCast(lbzlineList(i), GirderLineShape).lineObj)
        Next
        For Each obj In lbzArcList
            quadTree.InsertObj(DirectCast(obj, GirderArcShape).arcobj)
        Next
        DeleteLineByOver(quadTree)
        '选择文字框
        DeleteTextBySamePoint(lbztextList)
        DeleteTextBySamePoint(LbzNameList)
        DeleteTextBySamePoint(posSizeBZList)
        DeleteTextBySamePoint(offsetList)

        ' Passes run from strict to loose. First come perpendicular leaders needing a single
        ' candidate, with pbCol lines as a fallback, then perpendicular taking the nearest, then
        ' parallel with the fallback. Last come parallel taking the nearest at 1000, 1500 and
        ' 2000, so a text settles for a looser match only when no stricter one existed.
        TextSelectLine(quadTree, lbztextList, pbCol, False, True, 1000, False)
        TextSelectLine(quadTree, lbztextList, pbCol, False, False, 1000, True)
        TextSelectLine(quadTree, lbztextList, pbCol, True, True, 1000, False)
        TextSelectLine(quadTree, lbztextList, pbCol, True, False, 1000, True)
        TextSelectLine(quadTree, lbztextList, pbCol, True, False, 1500, True)
        TextSelectLine(quadTree, lbztextList, pbCol, True, False, 2000, True)

        TextSelectLine(quadTree, LbzNameList, onlynamebncol, False, True, 1000, False)
        TextSelectLine(quadTree, LbzNameList, onlynamebncol, False, False, 1000, True)
        TextSelectLine(quadTree, LbzNameList, onlynamebncol, True, True, 1000, False)
        TextSelectLine(quadTree, LbzNameList, onlynamebncol, True, False, 1000, True)
        TextSelectLine(quadTree, LbzNameList, onlynamebncol, True, False, 1500, True)
        TextSelectLine(quadTree, LbzNameList, onlynamebncol, True, False, 2000, True)

        SetPosBz(quadTree)

    End Sub
    ''' <summary>
    ''' Removes repeated labels: an entry is dropped when an earlier entry has the same text string
    ''' and lies within 2 units in both X and Y, so the first occurrence survives. With "A" at
    ''' (0,0), (1,1) and (5,5), only the one at (1,1) is removed.
    ''' </summary>
    Public Shared Sub DeleteTextBySamePoint(TextList As List(Of Lbz))
        ' Runs backwards and compares only with lower indexes, so RemoveAt(i) never disturbs an
        ' entry still to be compared.
        For i = TextList.Count - 1 To 0 Step -1
            Dim tx As TextObjectBlock = TextList(i).comtext.textObj
            For j = i - 1 To 0 Step -1
                Dim tx1 As TextObjectBlock = TextList(j).comtext.textObj
                If tx.TextStr = tx1.TextStr AndAlso Math.Abs(tx.X - tx1.X) < 2 AndAlso Math.Abs(tx.Y - tx1.Y) < 2 Then
                    TextList.RemoveAt(i)
                    Exit For
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' For each text, finds the nearest tree line within pdlen, perpendicular to the text or
    ''' parallel when isSameAngle is set. When findCol is set and none is found, it may take a
    ''' leader line from a label already in pbCol if the text is closer to it than that label was. A
    ''' match is accepted when exactly one candidate qualified, or the nearest is taken when oneLen
    ''' is set.
    ''' </summary>
    Private Sub TextSelectLine(ByRef quadTree As QuadTreeClass, ByRef textcol As List(Of Lbz), ByRef pbCol As List(Of Lbz), isSameAngle As Boolean, findCol As Boolean, ByVal pdlen As Double, oneLen As Boolean)
        If quadTree.GetAllGraphy().Count = 0 Then
            Exit Sub
        End If
        If textcol.Count = 0 Then
            Exit Sub
        End If

        ' jj advances only on a miss; a match removes textcol(jj), so the next text moves into
        ' that slot.
        Dim jj = 0
        While jj <= textcol.Count - 1
            Dim tempLen = Double.MaxValue
            Dim count As Integer = 0
            Dim index As Integer
            Dim tempbz = textcol(jj)
            Dim pt = CADCommTextClass.GetTextMidPt(tempbz.comtext.textObj)
            ' The query box is the text's bounding box grown by pdlen, the same distance as the
            ' limit applied below.
            Dim exbbx = CADCommGraphyClass.ExtenMBR(tempbz.comtext.textObj.DblMbr, pdlen)
            Dim ids = quadTree.GetIdListByMBR(exbbx)
            If ids Is Nothing OrElse ids.Count = 0 Then
                jj += 1
                Continue While
            End If
            ids = ids.Distinct().ToList
            For ii As Integer = 0 To ids.Count - 1
                Dim id = ids(ii)

                Dim line = quadTree.GetGraphyById(id)
                Dim pt1, pt12 As PointDouble
                line.GetBegEndPoint(pt1, pt12)
                Dim lineangle = ComponentMath.GetLineAngle(pt1, pt12)
                Dim normalpt = ComponentMath.NormalLineInterSect(pt, pt1, pt12)
                Dim normalpt_text = ComponentMath.NormalLineInterSect(tempbz.comtext.pt, pt1, pt12)

                ' A line is skipped only when the perpendicular feet of both the text midpoint and
                ' the text's own point fail IsBreakLine against it.
                If Not ComponentMath.IsBreakLine(pt1, pt12, normalpt_text) AndAlso Not ComponentMath.IsBreakLine(pt1, pt12, normalpt) Then Continue For

                If isSameAngle Then
                    If Not CADComponentMath.IsParallelAngle(lineangle, tempbz.comtext.angle, 5) Then
                        Continue For
                    End If
                Else
                    If Not CADComponentMath.IsVerticalAngle(lineangle, tempbz.comtext.angle, 6) Then
                        Continue For
                    End If
                End If
                ' count includes every candidate within pdlen, not just the nearest. With oneLen
                ' False, two lines in range make the text ambiguous, and it is left for a later
                ' pass.
                Dim len1 = CADCommTextClass.GetPtToTextMinlen(tempbz.comtext.textObj, pt1, pt12)
                If len1 < pdlen Then
                    count += 1
                    If len1 < tempLen Then
                        ' Here index is a position in ids, but it becomes a position in pbCol when
                        ' the fallback below wins; Ppbind tells the two apart.
                        index = ii
                        tempLen = len1
                    End If
                End If

            Next
            Dim Ppbind As Integer = -1
            ' The fallback considers leader lines already attached to labels in pbCol, in either
            ' orientation. It only takes a line the text is closer to than that label's recorded
            ' distanceLen.
            If tempLen = Double.MaxValue AndAlso findCol = True Then
                For i = 0 To pbCol.Count - 1
                    Dim lbz = pbCol(i)
                    For j = 0 To lbz.LineList.Count - 1
                        Dim ppbLine As GraphicsBlock = lbz.LineList(j)

                        Dim ppbpt1, ppbpt12 As PointDouble
                        ppbLine.GetBegEndPoint(ppbpt1, ppbpt12)
                        Dim lineangle = ComponentMath.GetLineAngle(ppbpt1, ppbpt12)
                        Dim normalpt = ComponentMath.NormalLineInterSect(pt, ppbpt1, ppbpt12)
                        Dim normalpt_text = ComponentMath.NormalLineInterSect(tempbz.comtext.pt, ppbpt1, ppbpt12)
                        If Not ComponentMath.IsBreakLine(ppbpt1, ppbpt12, normalpt_text) AndAlso Not ComponentMath.IsBreakLine(ppbpt1, ppbpt12, normalpt) Then Continue For

                        If Not CADComponentMath.IsVerticalAngle(lineangle, tempbz.comtext.angle, 5) AndAlso Not CADComponentMath.IsParallelAngle(lineangle, tempbz.comtext.angle, 5) Then
                            Continue For
                        Else
                            Dim len1 = CADCommTextClass.GetPtToTextMinlen(tempbz.comtext.textObj, ppbpt1, ppbpt12)
                            If len1 >= pdlen OrElse len1 >= lbz.distanceLen Then
                                Continue For
                            End If
                            count += 1
                            If len1 >= tempLen Then
                                Continue For
                            End If
                            Ppbind = j
                            tempLen = len1
                            index = i
                        End If

                    Next
                Next
            End If
            If tempLen < pdlen AndAlso (count = 1 OrElse oneLen) Then
                tempbz.distanceLen = tempLen
                ' Takes the line from its former label. That label's remaining lines go back into
                ' the tree, and it leaves pbCol with distanceLen 0 and an empty line list. It is
                ' then appended to textcol so a later round of this loop can match it again.
                If Ppbind <> -1 Then
                    Dim tempbz1 = pbCol(index)
                    tempbz.LineList = New List(Of GraphicsBlock)
                    tempbz.LineList.Add(tempbz1.LineList(Ppbind))
                    tempbz1.LineList.RemoveAt(Ppbind)
                    tempbz1.distanceLen = 0
                    For i = 0 To tempbz1.LineList.Count - 1
                        Dim quadObj As GraphicsBlock = tempbz1.LineList(i)
                        ' Reinserting before GetlbzLineList lets the new label's chain pick up
                        ' segments connected to the taken line.
                        quadTree.InsertObj(quadObj)
                    Next
                    GetlbzLineList(tempbz, quadTree)
                    pbCol.RemoveAt(index)
                    pbCol.Add(tempbz)
                    textcol.RemoveAt(jj)
                    tempbz1.LineList = New List(Of GraphicsBlock)
                    textcol.Add(tempbz1)
                Else

                    ' The chosen line leaves the tree before GetlbzLineList runs; otherwise the
                    ' chain search would find the starting line as its own neighbour.
                    Dim girder As GraphicsBlock = quadTree.GetGraphyById(ids(index))
                    tempbz.LineList = New List(Of GraphicsBlock)
                    tempbz.LineList.Add(girder)
                    quadTree.DeleteObj(ids(index))

                    GetlbzLineList(tempbz, quadTree)
                    pbCol.Add(tempbz)
                    textcol.RemoveAt(jj)
                End If
            Else
                jj += 1
            End If
        End While

    End Sub

    ''' <summary>
    ''' Grows a label's leader chain. Starting from the last line, it repeatedly adds one tree
    ''' graphic that touches the newest piece and deletes that graphic from the tree, until nothing
    ''' touches. Only the newest piece is extended each round, so branches from earlier pieces are
    ''' not followed. The starting line must already be out of the tree.
    ''' </summary>
    Private Sub GetlbzLineList(ByRef lbz As Lbz, ByRef quadTree As QuadTreeClass)
        If lbz.LineList Is Nothing OrElse lbz.LineList.Count = 0 Then
            Exit Sub
        End If
        While 1
            Dim boolS As Boolean = False
            Dim la As GraphicsBlock = lbz.LineList(lbz.LineList.Count - 1)
            Dim pr As PointDouble, pr1 As PointDouble
            la.GetBegEndPoint(pr, pr1)

            ' Neighbours are searched within the piece's bounding box grown by 100.
            Dim mbr = CADCommGraphyClass.ExtenMBR(la.DblMbr, 100)
            Dim idlist = quadTree.GetIdListByMBR(mbr)
            If idlist Is Nothing OrElse idlist.Count = 0 Then
                Exit While
            End If
            idlist = idlist.Distinct.ToList
            For i = idlist.Count - 1 To 0 Step -1
                Dim id As Integer = idlist(i)
                Dim girder As GraphicsBlock = quadTree.GetGraphyById(id)

                Dim pt1, pt12 As PointDouble
                girder.GetBegEndPoint(pt1, pt12)
                ' A polyline piece connects when any pair of endpoints coincides within 2, or when
                ' an endpoint of one lies on the other segment.
                If TypeOf girder Is PolyLineBlock Then
                    If CADComponentMath.IsSamePoint(pt1, pr, 2) OrElse CADComponentMath.IsSamePoint(pt1, pr1, 2) OrElse CADComponentMath.IsSamePoint(pt12, pr, 2) OrElse CADComponentMath.IsSamePoint(pt12, pr1, 2) OrElse ComponentMath.IsOnSect(pr, pt1, pt12) OrElse ComponentMath.IsOnSect(pr1, pt1, pt12) OrElse ComponentMath.IsOnSect(pt1, pr, pr1) OrElse ComponentMath.IsOnSect(pt12, pr, pr1) Then
                        lbz.LineList.Add(girder)
                        quadTree.DeleteObj(id)
                        boolS = True
                        Exit For
                    End If
                Else
                    ' Anything that is not a PolyLineBlock is handled as an ArcBlock. Its centre
                    ' and radius come from DblMbr, and its angles are mirrored as 360 minus the
                    ' opposite end, so an arc stored from 30 to 120 is tested over 240 to 330.
                    Dim arc As ArcBlock = girder
                    Dim cen = ComponentMath.GetOriginPtByMbr(arc.DblMbr)
                    Dim r = ComponentMath.GetRadiusByMbr(arc.DblMbr)
                    Dim startAng = 360 - arc.EndAng
                    Dim endAng = 360 - arc.StartAng
                    ' An arc connects on a shared endpoint within 2, or when either end of the
                    ' current piece lies on the arc within 2. The arc's own endpoints lying on the
                    ' current piece are not tested.
                    If CADComponentMath.IsSamePoint(pt1, pr, 2) OrElse CADComponentMath.IsSamePoint(pt1, pr1, 2) OrElse CADComponentMath.IsSamePoint(pt12, pr, 2) OrElse CADComponentMath.IsSamePoint(pt12, pr1, 2) OrElse ComponentMath.IsOnArc(pr, cen, r, startAng, endAng, 2) OrElse ComponentMath.IsOnArc(pr1, cen, r, startAng, endAng, 2) Then
                        lbz.LineList.Add(arc)
                        quadTree.DeleteObj(id)
                        boolS = True
                        Exit For
                    End If
                End If
            Next
            If boolS = False Then
                Exit While
            End If

        End While
    End Sub

    ''' <summary>
    ''' Removes overlapping duplicates. For each graphic, others in its bounding box that overlap it
    ''' within tolerance 5 are compared by length and the shorter one is deleted. Of two overlapping
    ''' lines of 500 and 300, the 300 one goes whichever is visited first; on equal length the
    ''' neighbour is deleted and the current one kept.
    ''' </summary>
    Private Sub DeleteLineByOver(quadTree As QuadTreeClass)
        Dim quadAllGra As Dictionary(Of Integer, GraphicsBlock) = quadTree.GetAllGraphy()
        If quadAllGra Is Nothing Then
            Exit Sub
        End If
        If quadAllGra.Count = 0 Then
            Exit Sub
        End If
        Dim pp As Integer = 0
        While pp <= quadAllGra.Count - 1
            Dim kvPair = quadAllGra.ElementAt(pp)
            Dim key = kvPair.Key
            Dim value = kvPair.Value
            Dim idlist = quadTree.GetIdListByMBR(value.DblMbr)
            If idlist Is Nothing OrElse idlist.Count = 0 Then
                pp += 1
                Continue While
            End If
            idlist = idlist.Distinct.ToList
            For i = idlist.Count - 1 To 0 Step -1
                Dim id As Integer = idlist(i)
                ' The query can return the graphic itself, which must not be compared with itself.
                If id = key Then
                    Continue For
                End If
                Dim graphy As GraphicsBlock = quadTree.GetGraphyById(id)
                If graphy Is Nothing Then
                    Continue For
                End If
                If CADComponentMath.IsOverLineGraphy(graphy, value, 5) = False Then
                    Continue For
                End If

                If graphy.CalcLen() > value.CalcLen() Then
                    quadTree.DeleteObj(key)
                    ' Not advancing pp after the current graphic is deleted relies on quadAllGra
                    ' reflecting the tree's deletions, so that the next graphic now sits at pp.
                    Continue While
                End If
                quadTree.DeleteObj(id)
            Next
            pp += 1
        End While

    End Sub


    ''' <summary>
    ''' Matches each label to a straight girder, starting from the last piece of its leader chain.
    ''' Among tree lines with the label's angle that cross that piece or lie parallel over it, it
    ''' takes the nearest one. GetOtherLine then supplies the partner line and girder.bn, and on
    ''' success both lines leave the tree and the label leaves lbztext.
    ''' </summary>
    Private Sub TextLbzSelectLine_angle_ch_x(ByRef lbztext As List(Of Lbz), ByRef col As List(Of Girder), isppbn As Boolean, quadTree As QuadTreeClass)
        If lbztext.Count = 0 Then
            Exit Sub
        End If
        Dim jj = 0
        While jj <= lbztext.Count - 1
            Dim bzword = lbztext(jj)
            ' Requires a non-empty LineList; the last piece is the one GetlbzLineList appended
            ' last.
            Dim ppblinen = bzword.LineList(bzword.LineList.Count - 1)
            Dim pt1, pt12 As PointDouble
            ppblinen.GetBegEndPoint(pt1, pt12)

            ' Candidates are searched within the leader piece's box grown by maxWidth + 50.
            Dim mainMbr = CADCommGraphyClass.ExtenMBR(ppblinen.DblMbr, maxWidth + 50)
            Dim ids = quadTree.GetIdListByMBR(mainMbr)
            If ids Is Nothing OrElse ids.Count = 0 Then
                jj += 1
                Continue While
            End If
            ids = ids.Distinct.ToList
            Dim count As Integer = 0
            Dim minlen = Double.MaxValue


            Dim index As Integer
            For ii As Integer = 0 To ids.Count - 1
                Dim id = ids(ii)

                Dim ppbn As GraphicsBlock = quadTree.GetGraphyById(id)
                Dim pt, pt2 As PointDouble
                ppbn.GetBegEndPoint(pt, pt2)
                Dim angle = ComponentMath.GetLineAngle(pt, pt2)
                If CADComponentMath.IsSameAngle(bzword.comtext.angle, angle, 2) = False Then Continue For

                If (ComponentMath.IsLineChLine(pt1, pt12, pt, pt2) AndAlso ComponentMath.IsSectSectBreak(pt1, pt12, pt, pt2)) OrElse (LayerObjectClass.IsParallelObj(ppblinen, ppbn) AndAlso OverlayClass.IsOverLineGraphy(ppblinen, ppbn)) Then
                    ' The distance is from whichever end of the leader piece is nearer to the
                    ' candidate's line.
                    Dim layer = Min(ComponentMath.GetPtToLine(pt, pt2, pt1), ComponentMath.GetPtToLine(pt, pt2, pt12))
                    ' count grows each time a candidate ties or beats the current minimum. The
                    ' label is therefore accepted only if no later candidate ties or improves on
                    ' the first qualifying one: distances 10 then 20 give count 1, while 20 then
                    ' 10 give count 2 and the label waits for a later pass.
                    If layer <= minlen Then
                        count += 1
                        ' index holds the tree id itself rather than a position in ids, so it goes
                        ' straight to GetOtherLine and DeleteObj.
                        index = id
                        minlen = layer
                    End If
                End If
            Next
            If minlen <> Double.MaxValue AndAlso count = 1 Then
                Dim girder As New Girder
                girder.llist0 = New ArrayList
                girder.llist1 = New ArrayList
                Dim index1 As Integer
                If GetOtherLine(bzword, index, index1, girder.bn, quadTree, isppbn) Then
                    ' Both lines are read from the tree before either is deleted.
                    Dim g1 = quadTree.GetGraphyById(index)
                    Dim g2 = quadTree.GetGraphyById(index1)
                    Dim gi = GetGirderLineShape(g1)
                    Dim gi1 = GetGirderLineShape(g2)
                    girder.llist0.Add(gi)
                    girder.llist1.Add(gi1)
                    quadTree.DeleteObj(index)
                    quadTree.DeleteObj(index1)
                    girder.lbz = bzword
                    col.Add(girder)
                    lbztext.RemoveAt(jj)
                    ' jj stays put because the removal moved the next label into this slot.
                    Continue While
                End If

            End If
            jj += 1
        End While
    End Sub


End Class
