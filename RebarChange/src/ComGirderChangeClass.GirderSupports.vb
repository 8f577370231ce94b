' Builds support records and girder groups from girder edge geometry. GetGirderSupport walks every
' span of the girders in linelastcol, then every rule girder held in the grouped data. For each
' one it counts candidate supports, merges overlapping ones through SupportIsInter, keeps only
' those matching the requested type, and builds a SupportClass around the midline between the two
' edges. Every support it adds takes the next value of the shared spanID counter. GetPosBzData
' moves each annotation entry into the size or offset list of the nearest straight line group.
' GetGirderGroupData grows connected girder groups from girderList and returns lines it does not
' use to the shared pools.
Imports GraphicsMathLib
Imports CadLib

Partial Public Class ComGirderChangeClass

    ''' <summary>
    ''' The type argument selects spans by their reduced support count: 2 needs at least two, 3
    ''' needs exactly one, 4 needs none. Type 2 produces TypeID 3, and types 3 and 4 produce TypeID
    ''' 4. For any other type no span is skipped by the count test, and TypeID keeps its default
    ''' value.
    ''' </summary>
    Private Function GetGirderSupport(ByVal type As Integer, ByVal GirderDataList As List(Of GirderGroupDataClass)) As List(Of SupportClass)

        Dim result As List(Of SupportClass) = New List(Of SupportClass)()

        ' First pass. Each span of each girder in linelastcol can add at most one support.
        For Each lineGirder As Girder In Me.linelastcol
            Dim grap As CadLib.GraphicsBlock = Nothing
            ' The four slots are overwritten for every span. They hold the begin and end points of
            ' GirderLine1, followed by those of GirderLine2.
            Dim AreaGrabps(3) As CadLib.PointDouble

            For spanIndex As Integer = 0 To lineGirder.SpanDataList.Count - 1
                Dim spanData As SpanDataClass = lineGirder.SpanDataList(spanIndex)
                Dim supportList1 As List(Of SupportClass) = New List(Of SupportClass)()
                Dim interCount As Integer = 0

                ' Only supports with TypeID 2 or lower are counted and passed on for the overlap
                ' check.
                For Each spanSupport As SupportClass In spanData.SupportList
                    If spanSupport.TypeID <= 2 Then
                        interCount += 1
                        supportList1.Add(spanSupport)
                    End If
                Next

                ' Each group of overlapping supports lowers the count. For example, two candidates
                ' whose areas overlap give a count of 1.
                interCount = Me.SupportIsInter(supportList1, interCount)

                ' AndAlso binds tighter than OrElse, so this reads as three separate type and
                ' count pairs. Any one that matches skips the span.
                If type = 2 AndAlso interCount < 2 OrElse type = 3 AndAlso interCount <> 1 OrElse type = 4 AndAlso interCount <> 0 Then
                    Continue For
                End If

                Dim pt1, pt2, pt3, pt4 As PointDouble
                spanData.GirderLine1.GetBegEndPoint(pt1, pt2)
                spanData.GirderLine2.GetBegEndPoint(pt3, pt4)
                AreaGrabps(0) = pt1
                AreaGrabps(1) = pt2
                AreaGrabps(2) = pt3
                AreaGrabps(3) = pt4
                ' The gap between the two edges, measured from the first point of GirderLine1 to
                ' the point NormalLineInterSect returns on GirderLine2.
                Dim dist As Double = ComponentMath.CalcDistance(ComponentMath.NormalLineInterSect(AreaGrabps(0), AreaGrabps(2), AreaGrabps(3)), AreaGrabps(0))
                ' Each edge is shifted by half the gap, with a point on the opposite edge as the
                ' side reference. Points 0 and 3 are then used as the midline. CInt rounds half to
                ' even, so a gap of 301 gives a shift of 150 and a gap of 303 gives 152.
                ComponentMath.MoveByCross(AreaGrabps(0), AreaGrabps(1), CInt(dist / 2.0R), AreaGrabps(2))
                ComponentMath.MoveByCross(AreaGrabps(2), AreaGrabps(3), CInt(dist / 2.0R), AreaGrabps(0))
                ' Orders the four points with tolerance 2.0, so that indexes 0 and 3 are the far
                ' ends used for the midline.
                OrderClass.PtOrder(AreaGrabps, 2.0R)
                Dim tempcenterLine As CadLib.GraphicsBlock = LayerObjectClass.ConstructGraphy(AreaGrabps(0), AreaGrabps(3))

                ' A span whose points give no midline is skipped. No support is added and spanID
                ' does not advance.
                If tempcenterLine Is Nothing Then
                    Continue For
                End If

                Dim support As SupportClass = New SupportClass()
                ' The area is built around the midline with half the label width. If it comes back
                ' Nothing, the span is skipped for types 2, 3 and 4.
                grap = CADCommGraphyClass.GetAreaObj(tempcenterLine, CInt(lineGirder.lbz.width / 2.0R))

                If type = 2 Then
                    If grap Is Nothing Then Continue For
                    support.TypeID = 3
                ElseIf type = 3 OrElse type = 4 Then
                    If grap Is Nothing Then Continue For
                    support.TypeID = 4
                End If

                ' Parameter 0.5 takes the point halfway along the midline as the support's
                ' location.
                Dim midPt As CadLib.PointDouble = ComponentMath.GetPointOnLineArc(tempcenterLine, 0.5R)
                support.pt = midPt
                support.name = lineGirder.lbz.name

                ' A SpanDataID of 0 means the span carries no ID of its own, so the current spanID
                ' counter value is used instead.
                If spanData.SpanDataID = 0 Then
                    support.SupportID = Me.spanID
                Else
                    support.SupportID = spanData.SpanDataID
                End If

                support.SupportGrap = grap
                support.CenterLine = tempcenterLine

                ' The span's own size is used only when both width and height are nonzero.
                ' Otherwise the girder label's size is used.
                If spanData.Width <> 0 AndAlso spanData.Height <> 0 Then
                    support.Width = spanData.Width
                    support.Height = spanData.Height
                Else
                    support.Width = lineGirder.lbz.width
                    support.Height = lineGirder.lbz.higth
                End If

                support.groupId = lineGirder.groupId
                result.Add(support)
                ' spanID advances after every support added in either pass, whichever ID the
                ' support received.
                Me.spanID += 1
            Next
        Next

        ' Second pass, over the rule girders of each group. Both edge lists are sorted first, so
        ' that the collected points follow the edge order.
        For Each girderdata As GirderGroupDataClass In GirderDataList

            For Each ruleGirder As Girder In girderdata.RuleOneGirderSpandataList
                OrderClass.GirderLineSort(ruleGirder.llist0)
                OrderClass.GirderLineSort(ruleGirder.llist1)
                Dim Girdersupports As List(Of SupportClass) = New List(Of SupportClass)()
                Dim interCount As Integer = 0

                ' Same candidate filter and overlap reduction as the first pass, applied to the
                ' girder's own support list.
                For Each Girdersupport As SupportClass In ruleGirder.SupportList
                    If Girdersupport.TypeID <= 2 Then
                        interCount += 1
                        Girdersupports.Add(Girdersupport)
                    End If
                Next

                interCount = SupportIsInter(Girdersupports, interCount)

                If type = 2 AndAlso interCount < 2 OrElse type = 3 AndAlso interCount <> 1 OrElse type = 4 AndAlso interCount <> 0 Then
                    Continue For
                End If

                ' These arrays start as Nothing and are grown one slot at a time with ReDim
                ' Preserve while the edge shapes are read.
                Dim AreaGrabps() As CadLib.PointDouble = Nothing
                Dim bottomAreaGrabps() As CadLib.PointDouble = Nothing
                Dim TopAreaLines() As PublicClass.GirderArcShape = Nothing
                Dim bottomAreaLines() As PublicClass.GirderArcShape = Nothing
                Dim Grapbloks() As CadLib.GraphicsBlock = Nothing

                For Each Girdershape As PublicClass.GirderShape In ruleGirder.llist0

                    ' Grapbloks gets one block per shape, the llist0 shapes first and then the
                    ' llist1 shapes. Only element 0 is inspected below, to choose between the
                    ' straight branch and the arc branch.
                    If Grapbloks Is Nothing Then
                        ReDim Grapbloks(0)
                    Else
                        ReDim Preserve Grapbloks(Grapbloks.Length)
                    End If

                    If TypeOf Girdershape Is PublicClass.GirderLineShape Then
                        Grapbloks(Grapbloks.Length - 1) = DirectCast(Girdershape, PublicClass.GirderLineShape).lineObj

                        ' Each line shape appends two points. ReDim AreaGrabps(1) gives length 2,
                        ' the next ReDim Preserve(3) gives length 4, and so on. Length-2 and
                        ' Length-1 are always the two new slots.
                        If AreaGrabps Is Nothing Then
                            ReDim AreaGrabps(1)
                        Else
                            ReDim Preserve AreaGrabps(AreaGrabps.Length + 1)
                        End If

                        AreaGrabps(AreaGrabps.Length - 2) = DirectCast(Girdershape, PublicClass.GirderLineShape).Pt1
                        AreaGrabps(AreaGrabps.Length - 1) = DirectCast(Girdershape, PublicClass.GirderLineShape).pt2
                    Else
                        Grapbloks(Grapbloks.Length - 1) = DirectCast(Girdershape, PublicClass.GirderArcShape).arcobj

                        If TopAreaLines Is Nothing Then
                            ReDim TopAreaLines(0)
                        Else
                            ReDim Preserve TopAreaLines(TopAreaLines.Length)
                        End If

                        TopAreaLines(TopAreaLines.Length - 1) = DirectCast(Girdershape, PublicClass.GirderArcShape)
                    End If
                Next

                ' The second edge, llist1, is collected the same way into bottomAreaGrabps and
                ' bottomAreaLines.
                For Each Girdershape As PublicClass.GirderShape In ruleGirder.llist1
                    If Grapbloks Is Nothing Then
                        ReDim Grapbloks(0)
                    Else
                        ReDim Preserve Grapbloks(Grapbloks.Length)
                    End If

                    If TypeOf Girdershape Is PublicClass.GirderLineShape Then
                        Grapbloks(Grapbloks.Length - 1) = DirectCast(Girdershape, PublicClass.GirderLineShape).lineObj

                        If bottomAreaGrabps Is Nothing Then
                            ReDim bottomAreaGrabps(1)
                        Else
                            ReDim Preserve bottomAreaGrabps(bottomAreaGrabps.Length + 1)
                        End If

                        bottomAreaGrabps(bottomAreaGrabps.Length - 2) = DirectCast(Girdershape, PublicClass.GirderLineShape).Pt1
                        bottomAreaGrabps(bottomAreaGrabps.Length - 1) = DirectCast(Girdershape, PublicClass.GirderLineShape).pt2
                    Else
                        Grapbloks(Grapbloks.Length - 1) = DirectCast(Girdershape, PublicClass.GirderArcShape).arcobj

                        If bottomAreaLines Is Nothing Then
                            ReDim bottomAreaLines(0)
                        Else
                            ReDim Preserve bottomAreaLines(bottomAreaLines.Length)
                        End If

                        bottomAreaLines(bottomAreaLines.Length - 1) = DirectCast(Girdershape, PublicClass.GirderArcShape)
                    End If
                Next

                Dim support As SupportClass = New SupportClass()
                Dim grap As CadLib.GraphicsBlock = Nothing
                Dim temcenterLine As CadLib.GraphicsBlock = Nothing

                ' If the first block is a polyline, the edges are treated as straight and handled
                ' like the first pass. Otherwise the first shape of each edge list is cast to an
                ' arc.
                If TypeOf Grapbloks(0) Is CadLib.PolyLineBlock Then
                    ' After ordering, the first and last points of each edge are its outer ends.
                    ' They form the same four-point layout the first pass uses.
                    OrderClass.PtOrder(AreaGrabps, 2.0R)
                    OrderClass.PtOrder(bottomAreaGrabps, 2.0R)
                    Dim pts(3) As CadLib.PointDouble
                    pts(0) = AreaGrabps(0)
                    pts(1) = AreaGrabps(AreaGrabps.Length - 1)
                    pts(2) = bottomAreaGrabps(0)
                    pts(3) = bottomAreaGrabps(bottomAreaGrabps.Length - 1)
                    Dim dist As Double = ComponentMath.CalcDistance(ComponentMath.NormalLineInterSect(pts(0), pts(2), pts(3)), pts(0))
                    ComponentMath.MoveByCross(pts(0), pts(1), CInt(dist / 2.0R), pts(2))
                    ComponentMath.MoveByCross(pts(2), pts(3), CInt(dist / 2.0R), pts(0))
                    OrderClass.PtOrder(pts, 2.0R)
                    temcenterLine = LayerObjectClass.ConstructGraphy(pts(0), pts(3))
                    ' Unlike the first pass, the area half-width here comes from the measured edge
                    ' gap, not from the label width.
                    grap = CADCommGraphyClass.GetAreaObj(temcenterLine, CInt(dist / 2.0R))
                Else
                    ' For arcs, the gap is the difference of the two radii taken from the bounding
                    ' rectangles. Radii of 5000 and 4700 give a gap of 300, so the half-width is
                    ' 150. The girder's stored CenterLine serves as the midline.
                    Dim raduis As Double = ComponentMath.GetRadiusByMbr(DirectCast(ruleGirder.llist0(0), PublicClass.GirderArcShape).arcobj.DblMbr)
                    Dim ro As Double = ComponentMath.GetRadiusByMbr(DirectCast(ruleGirder.llist1(0), PublicClass.GirderArcShape).arcobj.DblMbr)
                    Dim dist As Double = Math.Abs(raduis - ro)
                    temcenterLine = ruleGirder.CenterLine
                    grap = CADCommGraphyClass.GetAreaObj(temcenterLine, CInt(dist / 2.0R))
                End If

                If type = 2 Then
                    support.TypeID = 3
                ElseIf type = 3 OrElse type = 4 Then
                    support.TypeID = 4
                End If

                Dim midPt As CadLib.PointDouble = ComponentMath.GetPointOnLineArc(temcenterLine, 0.5R)
                support.pt = midPt
                support.name = ruleGirder.lbz.name
                support.SupportGrap = grap
                support.CenterLine = temcenterLine
                ' Rule girders always draw their ID from the counter. They take their group ID
                ' from the group data, not from the girder.
                support.SupportID = Me.spanID
                support.Width = ruleGirder.lbz.width
                support.Height = ruleGirder.lbz.higth
                support.groupId = girderdata.id
                result.Add(support)
                Me.spanID += 1
            Next

        Next

        Return result
    End Function

    ''' <summary>
    ''' Returns interCount minus one for each index i that starts a new overlap group. Suppose A
    ''' overlaps B and B overlaps C: i=0 forms {0,1}, i=1 forms {1,2}, and 3 becomes 1. If A, B and
    ''' C all overlap each other, i=0 forms {0,1,2} and every later pair is already grouped, so 3
    ''' becomes 2.
    ''' </summary>
    Private Function SupportIsInter(ByVal supportList1 As List(Of SupportClass), ByVal interCount As Integer) As Integer

        ' With no candidates, the count is returned unchanged.
        If supportList1.Count = 0 Then
            Return interCount
        End If

        Dim ListGroup As List(Of List(Of Integer)) = New List(Of List(Of Integer))()

        For i As Integer = 0 To supportList1.Count - 1
            Dim support As SupportClass = supportList1(i)
            Dim ib As List(Of Integer) = New List(Of Integer)()

            For j As Integer = i + 1 To supportList1.Count - 1
                Dim support1 As SupportClass = supportList1(j)

                ' Overlap is tested on the support area objects, SupportGrap, not on their points.
                If CADCommGraphyClass.IsObjsOver(support.SupportGrap, support1.SupportGrap) Then
                    Dim isextis As Boolean = False

                    ' A pair that already sits together in an earlier group is not grouped again.
                    ' Otherwise the same overlap would lower the count twice.
                    For Each sg As List(Of Integer) In ListGroup
                        If sg.Contains(i) AndAlso sg.Contains(j) Then
                            isextis = True
                            Exit For
                        End If
                    Next

                    If isextis Then
                    Else

                        If Not ib.Contains(i) Then
                            ib.Add(i)
                        End If

                        If Not ib.Contains(j) Then
                            ib.Add(j)
                        End If
                    End If
                End If
            Next

            ' A group lowers the count by one whatever its size.
            If ib.Count > 0 Then
                ListGroup.Add(ib)
                interCount -= 1
            End If
        Next

        Return interCount
    End Function

    ''' <summary>
    ''' Removes GirderLineShape entries that are parallel to another line shape and lie on it within
    ''' tolerance 2.0. The longer line is kept, and on equal length the entry at i is removed.
    ''' Entries of other types are never compared or removed. The list is changed in place.
    ''' </summary>
    Private Sub DeleLineByOver(ByRef lines As ArrayList)

        Dim isdel As Boolean = False
        Dim i As Integer = 0

        While i <= lines.Count - 1
            isdel = False

            If Not TypeOf lines(i) Is PublicClass.GirderLineShape Then
                i += 1
                Continue While
            End If

            Dim linei As PublicClass.GirderLineShape = DirectCast(lines(i), PublicClass.GirderLineShape)
            Dim j As Integer = i + 1

            While j <= lines.Count - 1
                If Not TypeOf lines(j) Is PublicClass.GirderLineShape Then
                    j += 1
                    Continue While
                End If

                Dim linej As PublicClass.GirderLineShape = DirectCast(lines(j), PublicClass.GirderLineShape)

                If LayerObjectClass.IsParallelObj(linei.lineObj, linej.lineObj) Then
                    ' The result of IsLineOnLine is used as a Boolean. The name dist does not hold
                    ' a distance.
                    Dim dist = CADComponentMath.IsLineOnLine(linei.Pt1, linei.pt2, linej.Pt1, linej.pt2, 2.0R)

                    If dist Then
                        isdel = True

                        If linei.lineObj.CalcLen() > linej.lineObj.CalcLen() Then
                            lines.RemoveAt(j)
                        Else
                            lines.RemoveAt(i)
                        End If

                        ' After a removal the inner scan stops and i is not advanced. If i was
                        ' removed, the next entry has moved into i. If j was removed, line i is
                        ' checked again against what remains.
                        Exit While
                    End If
                End If

                j += 1
            End While

            If isdel Then
                Continue While
            End If

            i += 1
        End While
    End Sub

    ''' <summary>
    ''' For each annotation entry, finds the nearest straight line group whose inner line runs at
    ''' the text angle within 2.0. When isSameWidth is set, the group's edge gap must also be within
    ''' 50 of the entry's width. Entries matched within 1500 are moved into that group's
    ''' GirderSizeList when sizeOroffset is 1, and into GirderOffsetList otherwise. Unmatched
    ''' entries stay in posBZList.
    ''' </summary>
    Private Sub GetPosBzData(ByVal GirderDataList As List(Of GirderGroupDataClass), ByRef posBZList As List(Of Lbz), ByVal isSameWidth As Boolean, Optional ByVal sizeOroffset As Integer = 1)

        If posBZList.Count = 0 OrElse GirderDataList.Count = 0 Then
            Return
        End If

        Dim dist As Double = 0.0R
        Dim k As Integer = 0

        While k <= posBZList.Count - 1
            Dim dz As Lbz = posBZList(k)
            ' distance is reset for each entry. If no group qualifies, it stays at Double.MaxValue
            ' and fails the 1500 test, so the default mid of 1 is never used.
            Dim distance As Double = Double.MaxValue
            Dim mid As Integer = 1

            ' Groups are scanned from the last index down. Because the test is strict less-than, a
            ' tie goes to the higher index, which is found first.
            For i As Integer = GirderDataList.Count - 1 To 0 Step -1

                Dim girderData As GirderGroupDataClass = GirderDataList(i)

                For Each linegroup As LineGroupClass In girderData.LineGroupList
                    Dim innerLine As GraphicsBlock = linegroup.GirderLine1
                    Dim outerLine As GraphicsBlock = linegroup.GirderLine2

                    ' Line groups with an arc on either edge are skipped entirely.
                    If TypeOf innerLine Is ArcBlock OrElse TypeOf outerLine Is ArcBlock Then
                        Continue For
                    End If

                    Dim ZpolyPts(1) As PointDouble
                    innerLine.GetBegEndPoint(ZpolyPts(0), ZpolyPts(1))
                    Dim innerAngle As Double = ComponentMath.GetLineAngle(ZpolyPts(0), ZpolyPts(1))

                    ' Only the inner line's angle is compared with the text angle. The outer line
                    ' is assumed to be parallel to it.
                    If Not CADComponentMath.IsSameAngle(dz.comtext.angle, innerAngle, 2.0R) Then
                        Continue For
                    End If

                    If isSameWidth Then
                        Dim width As Double = ComponentMath.GetTwoObjDist(innerLine, outerLine)

                        If Math.Abs(dz.width - width) > 50.0R Then
                            Continue For
                        End If
                    End If

                    ' An entry without leader lines is measured from its text. The insertion point
                    ' is projected onto the edge first, and the text midpoint is used only when
                    ' that projection falls outside the segment.
                    If dz.LineList Is Nothing OrElse dz.LineList.Count = 0 Then
                        For Each text As TextObjectBlock In dz.comtext.textObjList
                            Dim textpt As PointDouble = CADCommTextClass.GetTextMidPt(text)
                            Dim zsz As PointDouble = New PointDouble(text.X, text.Y)
                            Dim pt0 As PointDouble = ComponentMath.NormalLineInterSect(zsz, ZpolyPts(0), ZpolyPts(1))
                            Dim pt1 As PointDouble = ComponentMath.NormalLineInterSect(textpt, ZpolyPts(0), ZpolyPts(1))

                            If ComponentMath.IsOnSect(pt0, ZpolyPts(0), ZpolyPts(1)) Then
                                dist = ComponentMath.CalcDistance(pt0, zsz)

                                If dist < distance Then
                                    distance = dist
                                    mid = i
                                End If
                            ElseIf ComponentMath.IsOnSect(pt1, ZpolyPts(0), ZpolyPts(1)) Then
                                dist = ComponentMath.CalcDistance(pt1, textpt)

                                If dist < distance Then
                                    distance = dist
                                    mid = i
                                End If
                            End If
                        Next
                    Else
                        ' An entry with leader lines uses only its last line. That line must cross
                        ' the edge, and the distance is the smaller of its two endpoint distances
                        ' to the edge line.
                        Dim lineblock As GraphicsBlock = dz.LineList(dz.LineList.Count - 1)
                        Dim minlineblock1 As PointDouble = Nothing
                        Dim maxlineblock1 As PointDouble = Nothing
                        lineblock.GetBegEndPoint(minlineblock1, maxlineblock1)

                        If ComponentMath.IsSectSectBreak(ZpolyPts(0), ZpolyPts(1), minlineblock1, maxlineblock1) Then
                            dist = Math.Min(ComponentMath.GetPtToLine(ZpolyPts(0), ZpolyPts(1), minlineblock1), ComponentMath.GetPtToLine(ZpolyPts(0), ZpolyPts(1), maxlineblock1))

                            If dist < distance Then
                                distance = dist
                                mid = i
                            End If
                        End If
                    End If

                    ' ZpolyPts is reused for the outer line, and the same measurements are
                    ' repeated, so either edge can supply the minimum.
                    outerLine.GetBegEndPoint(ZpolyPts(0), ZpolyPts(1))

                    If dz.LineList Is Nothing OrElse dz.LineList.Count = 0 Then
                        For Each textObj As TextObjectBlock In dz.comtext.textObjList
                            Dim textpt As PointDouble = CADCommTextClass.GetTextMidPt(textObj)
                            Dim zsz1 As PointDouble = New PointDouble(textObj.X, textObj.Y)
                            Dim pt0 As PointDouble = ComponentMath.NormalLineInterSect(zsz1, ZpolyPts(0), ZpolyPts(1))
                            Dim pt1 As PointDouble = ComponentMath.NormalLineInterSect(textpt, ZpolyPts(0), ZpolyPts(1))

                            If ComponentMath.IsOnSect(pt0, ZpolyPts(0), ZpolyPts(1)) Then
                                dist = ComponentMath.CalcDistance(pt0, zsz1)

                                If dist < distance Then
                                    distance = dist
                                    mid = i
                                End If
                            ElseIf ComponentMath.IsOnSect(pt1, ZpolyPts(0), ZpolyPts(1)) Then
                                dist = ComponentMath.CalcDistance(pt1, textpt)

                                If dist < distance Then
                                    distance = dist
                                    mid = i
                                End If
                            End If
                        Next
                    Else
                        Dim line As GraphicsBlock = dz.LineList(dz.LineList.Count - 1)
                        Dim minDzPt As PointDouble = Nothing
                        Dim maxDzPt As PointDouble = Nothing
                        line.GetBegEndPoint(minDzPt, maxDzPt)

                        If ComponentMath.IsSectSectBreak(ZpolyPts(0), ZpolyPts(1), minDzPt, maxDzPt) Then
                            dist = Math.Min(ComponentMath.GetPtToLine(ZpolyPts(0), ZpolyPts(1), minDzPt), ComponentMath.GetPtToLine(ZpolyPts(0), ZpolyPts(1), maxDzPt))

                            If dist < distance Then
                                distance = dist
                                mid = i
                            End If
                        End If
                    End If
                Next
            Next

            ' A matched entry is removed at k without advancing k, so the next entry moves into
            ' slot k.
            If distance <= 1500.0R Then
                If sizeOroffset = 1 Then
                    GirderDataList(mid).GirderSizeList.Add(dz)
                Else
                    GirderDataList(mid).GirderOffsetList.Add(dz)
                End If

                posBZList.RemoveAt(k)
            Else
                k += 1
            End If
        End While
    End Sub

    ''' <summary>
    ''' Repeatedly takes the first remaining girder from girderList as the seed of a new group and
    ''' walks the group as it grows. For each member it builds inner and outer edge lines, gathers
    ''' its supports and nearby lines, and finds adjoining girders. ExcludeGirder then decides
    ''' whether the member stays. Lines and girders that are not used are handed back to the pools
    ''' through AddNonUserLine and AddNonUserGirderLine. Finally, empty lists are removed from
    ''' girderLists.
    ''' </summary>
    Private Sub GetGirderGroupData(ByRef girderList As List(Of Girder), ByVal lineShapeList As List(Of List(Of PublicClass.GirderLineShape)), ByRef girderLists As List(Of List(Of Girder)), ByVal GirderDataList As List(Of GirderGroupDataClass), ByVal SupportGrapsList As List(Of SupportClass), ByRef arcGirderList As List(Of ArcGirder))

        Dim k As Integer = 0

        While k <= girderList.Count - 1
            Dim group As List(Of Girder) = New List(Of Girder)()
            group.Add(girderList(k))
            ' The seed is removed from girderList so it cannot seed another group.
            girderList.RemoveAt(k)
            Dim otherGroup As List(Of Girder) = New List(Of Girder)()
            Dim i As Integer = 0

            While i <= group.Count - 1
                Dim curGirder As Girder = group(i)
                GetGirderLineByProjectLine(curGirder, lineShapeList)
                Dim innerGrabp As List(Of CadLib.GraphicsBlock) = New List(Of CadLib.GraphicsBlock)()
                Dim outerGrabp As List(Of CadLib.GraphicsBlock) = New List(Of CadLib.GraphicsBlock)()

                ' k is reused here as an index into the edge lists. The outer loop depends on k
                ' being reset to 0 at the end of each group.
                k = 0

                While k <= curGirder.llist0.Count - 1
                    If TypeOf curGirder.llist0(k) Is PublicClass.GirderLineShape Then
                        Dim Girdershape As PublicClass.GirderLineShape = DirectCast(curGirder.llist0(k), PublicClass.GirderLineShape)
                        innerGrabp.Add(Girdershape.lineObj)
                    Else
                        Dim Girdershape As PublicClass.GirderArcShape = DirectCast(curGirder.llist0(k), PublicClass.GirderArcShape)
                        innerGrabp.Add(Girdershape.arcobj)
                    End If

                    k += 1
                End While

                k = 0

                While k <= curGirder.llist1.Count - 1
                    If TypeOf curGirder.llist1(k) Is PublicClass.GirderLineShape Then
                        Dim Girdershape As PublicClass.GirderLineShape = DirectCast(curGirder.llist1(k), PublicClass.GirderLineShape)
                        outerGrabp.Add(Girdershape.lineObj)
                    Else
                        Dim Girdershape As PublicClass.GirderArcShape = DirectCast(curGirder.llist1(k), PublicClass.GirderArcShape)
                        outerGrabp.Add(Girdershape.arcobj)
                    End If

                    k += 1
                End While

                ' Straight edge pieces are merged with LianTongGirder2 only for non-arc girders.
                ' Element 0 of each list is then used as the whole edge.
                If curGirder.isArcGirder = False Then
                    LianTongGirder2(innerGrabp)
                    LianTongGirder2(outerGrabp)
                End If

                ConnectJoinGirder(innerGrabp, outerGrabp)
                Dim Innerline As CadLib.GraphicsBlock = Nothing
                Dim outerline As CadLib.GraphicsBlock = Nothing

                ' For an arc girder, the chord between the arc's end points stands in for each
                ' edge line.
                If curGirder.isArcGirder = False Then
                    Innerline = innerGrabp(0)
                    outerline = outerGrabp(0)
                Else
                    Dim pt1, pt2, pt3, pt4 As CadLib.PointDouble
                    Dim Innerarc As CadLib.ArcBlock = DirectCast(innerGrabp(0), CadLib.ArcBlock)
                    Dim outerarc As CadLib.ArcBlock = DirectCast(outerGrabp(0), CadLib.ArcBlock)
                    Innerarc.GetBegEndPoint(pt1, pt2)
                    outerarc.GetBegEndPoint(pt3, pt4)
                    Innerline = LayerObjectClass.ConstructGraphy(pt1, pt2)
                    outerline = LayerObjectClass.ConstructGraphy(pt3, pt4)
                End If

                Dim Girdersupports As List(Of SupportClass) = GetGirderSupports(curGirder, SupportGrapsList)
                Dim lineList As List(Of PublicClass.GirderLineShape) = New List(Of PublicClass.GirderLineShape)()
                GetGirderLine(lineShapeList, Innerline, outerline, lineList, Girdersupports)
                Dim GirderGroup As List(Of List(Of PublicClass.GirderLineShape)) = New List(Of List(Of PublicClass.GirderLineShape))()

                ' Clusters the nearby lines. The last line is the seed, and every remaining line
                ' that is not on the same line as the seed, but projects onto it, joins its
                ' cluster. The scan runs backward so RemoveAt does not skip entries.
                While lineList.Count >= 1
                    Dim suerLinei As PublicClass.GirderLineShape = lineList(lineList.Count - 1)
                    Dim suerLineGrouplist As List(Of PublicClass.GirderLineShape) = New List(Of PublicClass.GirderLineShape)()
                    suerLineGrouplist.Add(suerLinei)
                    lineList.RemoveAt(lineList.Count - 1)

                    For j As Integer = lineList.Count - 1 To 0 Step -1
                        Dim suerLinei1 As PublicClass.GirderLineShape = lineList(j)

                        If CADComponentMath.IsOnTheSameLine(suerLinei.Pt1, suerLinei.pt2, suerLinei1.Pt1, suerLinei1.pt2, 1.0R, 3) OrElse Not CADComponentMath.LineProjectionline(suerLinei.Pt1, suerLinei.pt2, suerLinei1.Pt1, suerLinei1.pt2, 1.0R) Then
                            Continue For
                        End If

                        suerLineGrouplist.Add(suerLinei1)
                        lineList.RemoveAt(j)
                    Next

                    GirderGroup.Add(suerLineGrouplist)
                End While

                Dim tempGirderGroupDatalist = New List(Of Girder)()
                GetGirderGroupData(Innerline, outerline, curGirder, GirderGroup, tempGirderGroupDatalist)
                Dim arcGirders As List(Of ArcGirder) = New List(Of ArcGirder)()
                ' Arc girder lines are searched only when arcGirderList or arcLastcol holds arcs.
                If arcGirderList.Count > 0 OrElse arcLastcol.Count > 0 Then
                    GetArcGirderLine(arcGirderList, Innerline, outerline, arcGirders, Girdersupports)
                End If
                GetArcGirder(curGirder, arcGirders, tempGirderGroupDatalist)

                For Each tempGirderGroupData As List(Of Girder) In girderLists
                    GetGirderByNameGirder(tempGirderGroupData, Innerline, outerline, tempGirderGroupDatalist, Girdersupports)
                Next

                Dim girders As List(Of Girder) = New List(Of Girder)()
                Dim outgirders As List(Of Girder) = New List(Of Girder)()
                ' Candidates are split into two lists, girders and outgirders. Each list is
                ' filtered by projection into otherGroup, and the largest-angle candidates are
                ' then picked from it.
                GetRightOrLeftGirder(curGirder, Innerline, outerline, tempGirderGroupDatalist, girders, outgirders)
                EliminateGirderByProjectHalf(otherGroup, curGirder, girders)
                EliminateGirderByProjectHalf(otherGroup, curGirder, outgirders)
                Dim maxAngleGirders As List(Of Girder) = New List(Of Girder)()
                Dim outMaxAngleGirders As List(Of Girder) = New List(Of Girder)()
                GetMaxAngleGirder(outMaxAngleGirders, Innerline, outerline, outgirders)
                GetMaxAngleGirder(maxAngleGirders, Innerline, outerline, girders)
                EliminateGirder(otherGroup, curGirder, maxAngleGirders, outMaxAngleGirders)

                If GirderGroup.Count > 0 Then

                    For Each sgl As List(Of PublicClass.GirderLineShape) In GirderGroup
                        AddNonUserLine(sgl, lineShapeList)
                    Next
                End If

                AddNonUserGirderLine(lineShapeList, girderLists, arcGirderList, outgirders)
                AddNonUserGirderLine(lineShapeList, girderLists, arcGirderList, girders)
                Dim tempGirderlist = New List(Of Girder)()

                ' Collects the other members of the group, leaving out the current one, for
                ' ExcludeGirder to compare against.
                For j As Integer = 0 To group.Count - 1
                    If i = j Then
                        Continue For
                    End If

                    Dim girder1 As Girder = group(j)
                    tempGirderlist.Add(girder1)
                Next

                ' If it returns True, the current girder stays and its chosen neighbours are
                ' appended, so later passes of this loop process them too. If it returns False,
                ' the girder is removed without advancing i and its neighbours are returned to the
                ' pools.
                If ExcludeGirder(tempGirderlist, otherGroup, curGirder, Innerline, outerline, Girdersupports, maxAngleGirders, outMaxAngleGirders) Then
                    group.AddRange(maxAngleGirders)
                    group.AddRange(outMaxAngleGirders)
                    i += 1
                Else
                    group.RemoveAt(i)
                    AddNonUserGirderLine(lineShapeList, girderLists, arcGirderList, outMaxAngleGirders)
                    AddNonUserGirderLine(lineShapeList, girderLists, arcGirderList, maxAngleGirders)
                End If
            End While

            ' Only a group that still has members is stored as group data. Girders set aside in
            ' otherGroup are returned to the pools.
            If group.Count > 0 Then
                AddGirderGroupData(GirderDataList, group)
            End If

            If otherGroup.Count > 0 Then
                AddNonUserGirderLine(lineShapeList, girderLists, arcGirderList, otherGroup)
            End If

            ' Resets k so the next seed is again the first remaining girder, after the inner loops
            ' reused k.
            k = 0
        End While

        ' The loop runs backward so that RemoveAt does not shift lists that have not yet been
        ' checked.
        For listIndex As Integer = girderLists.Count - 1 To 0 Step -1
            Dim tempGirderGroupData As List(Of Girder) = girderLists(listIndex)

            If tempGirderGroupData.Count = 0 Then
                girderLists.RemoveAt(listIndex)
            End If
        Next
    End Sub

End Class
