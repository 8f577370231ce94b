' Filters and assembles the girders around one girder whose two edges are line1 and line2.
' Candidates are split into left and right groups, scored by how they cross those edges, and
' rejected ones are moved into a caller-supplied noUserGirderList. GetMatchGirder makes the
' keep-or-drop decision by calling GetGirderByNameGirder and then GetRightOrLeftGirder.
' GetRightOrLeftGirder also rewrites the CenterLine of a straight girder, and EliminateGirder and
' EliminateGirderByProjectHalf read that CenterLine. GetGirderLineByProjectLine grows the edge
' lists llist0 and llist1 by taking lines out of the shared LineQuadTree, which AddNonUserLine
' refills, and arcs out of the shared arcShapes list. Supports touching a girder's edges are found
' by intersection tests on each edge and on its 200-unit extension.
Imports GraphicsMathLib
Imports CadLib
Imports PublicClass
Imports CADCommGraphy
Imports CADTransFormLib
Imports Grapsh
Imports ClsCommon

Partial Public Class ComGirderChangeClass


    '按投影法剔除梁
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Sub EliminateGirderByProjectHalf(ByVal noUserGirderList As List(Of Girder), ByVal girder As Girder, ByVal newGirders As List(Of Girder))
        ' A straight girder uses its stored CenterLine, while an arc girder's centre is rebuilt
        ' from origin, radius and start/end angles; each candidate below is compared against this.
        Dim centLine As GraphicsBlock
        If girder.isArcGirder Then
            centLine = LayerObjectClass.ConstructGraphy1(girder.originpt, girder.radius, girder.startang, girder.endAng)
        Else
            centLine = girder.CenterLine
        End If

        Dim num As Integer
        Dim t As Girder
        ' The loop walks backwards so that RemoveAt does not shift candidates that are still to be
        ' visited.
        For num = newGirders.Count - 1 To 0 Step -1
            t = newGirders.Item(num)
            Dim obj2 As GraphicsBlock
            Dim obj As GraphicsBlock
            Dim CenterLine As GraphicsBlock

            ' Only the second output of GetGirderGrap is used here, as the candidate's centre
            ' line.
            GetGirderGrap(t, CenterLine, obj2, obj)
            ' An arc on either side is never removed by this method; for straight pairs, llist0(0)
            ' of both girders must be a GirderLineShape or the DirectCast throws.
            If Not girder.isArcGirder AndAlso Not t.isArcGirder Then
                If CADComponentMath.IsSameAngle(DirectCast(girder.llist0(0), GirderLineShape).Angle, DirectCast(t.llist0(0), GirderLineShape).Angle, 2.0) Then
                    Dim Lpt1 As PointDouble
                    Dim Lpt2 As PointDouble
                    Dim pt1 As PointDouble
                    Dim pt2 As PointDouble

                    centLine.GetBegEndPoint(Lpt1, Lpt2)
                    CenterLine.GetBegEndPoint(pt1, pt2)
                    ' A candidate running within 2 degrees of the girder whose centre line
                    ' overlaps the girder's centre line by projection (tolerance 2) leaves
                    ' newGirders for noUserGirderList.
                    If LineProjetAndParallHalf(Lpt1, Lpt2, pt1, pt2, 2) Then
                        noUserGirderList.Add(t)
                        newGirders.RemoveAt(num)
                    End If
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Wraps each ArcGirder as an arc Girder appended to newGirders, so arc neighbours go through
    ''' the same filtering as straight ones; arcObj1 and arcObj2 become the first entries of the two
    ''' edge lists.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Sub GetArcGirder(ByVal girder As Girder, ByVal girderArcList As List(Of ArcGirder), ByVal newGirders As List(Of Girder))
        For Each arcGirder As ArcGirder In girderArcList
            Dim girder4 As New Girder
            girder4.CenterLine = arcGirder.arcCenterObj
            girder4.mainGirder = arcGirder.mainGirder
            ' A secondary arc girder inherits lbz from the girder being processed; only a main arc
            ' girder keeps its own lbz.
            If Not girder4.mainGirder Then
                girder4.lbz = girder.lbz
            Else
                girder4.lbz = arcGirder.lbz
            End If
            girder4.llist0.Add(arcGirder.arcObj1)
            girder4.llist1.Add(arcGirder.arcObj2)
            girder4.bn = arcGirder.bn
            girder4.endAng = arcGirder.endAng
            girder4.startang = arcGirder.startang
            girder4.radius = arcGirder.radius
            girder4.originpt = arcGirder.originpt
            ' isArcGirder makes later tests rebuild the centre from originpt, radius and the two
            ' angles rather than use CenterLine.
            girder4.isArcGirder = True
            newGirders.Add(girder4)
        Next
    End Sub

    ''' <summary>
    ''' Removes from both side lists the candidates whose centre line meets the girder's centre
    ''' line, except straight candidates parallel to a straight girder.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Sub EliminateGirder(ByVal noUserGirderList As List(Of Girder), ByVal girder As Girder, ByVal newRightGirders As List(Of Girder), ByVal newLeftGirders As List(Of Girder))
        ' Without a list to receive rejected girders, nothing is removed and both side lists stay
        ' unchanged.
        If noUserGirderList Is Nothing Then
            Exit Sub
        End If
        Dim CenterLine As GraphicsBlock
        If girder.isArcGirder Then
            CenterLine = LayerObjectClass.ConstructGraphy1(girder.originpt, girder.radius, girder.startang, girder.endAng)
        Else
            CenterLine = girder.CenterLine
        End If
        Dim index As Integer
        Dim girder2 As Girder
        ' The loop runs backwards so that RemoveAt leaves unvisited indices intact; the right list
        ' below is handled the same way.
        For index = newLeftGirders.Count - 1 To 0 Step -1
            girder2 = newLeftGirders.Item(index)

            Dim obj3 As GraphicsBlock
            Dim centLine2 As GraphicsBlock
            Dim obj1 As GraphicsBlock
            GetGirderGrap(girder2, obj1, centLine2, obj3)

            ' A straight candidate within 2 degrees of a straight girder is always kept here,
            ' whatever its position.
            If Not girder.isArcGirder AndAlso Not girder2.isArcGirder Then
                If CADComponentMath.IsSameAngle(DirectCast(girder.llist0(0), GirderLineShape).Angle, DirectCast(girder2.llist0(0), GirderLineShape).Angle, 2.0) Then
                    Continue For
                End If
            End If

            ' The test uses the candidate's second GetGirderGrap output against the girder's
            ' centre line built above.
            If InterPtOnCenterLine(CenterLine, obj1) Then
                noUserGirderList.Add(girder2)
                newLeftGirders.RemoveAt(index)
            End If
        Next
        For n = newRightGirders.Count - 1 To 0 Step -1
            girder2 = newRightGirders.Item(n)
            Dim obj3 As GraphicsBlock
            Dim centLine2 As GraphicsBlock
            Dim obj1 As GraphicsBlock
            GetGirderGrap(girder2, obj1, centLine2, obj3)

            If Not girder.isArcGirder AndAlso Not girder2.isArcGirder Then
                If CADComponentMath.IsSameAngle(DirectCast(girder.llist0(0), GirderLineShape).Angle, DirectCast(girder2.llist0(0), GirderLineShape).Angle, 2.0) Then
                    Continue For
                End If
            End If

            If InterPtOnCenterLine(CenterLine, obj1) Then
                noUserGirderList.Add(girder2)
                newRightGirders.RemoveAt(n)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Puts each shape's edge line back into LineQuadTree, where GetGirderLineByProjectLine can
    ''' find it again; an empty list returns at once.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Sub AddNonUserLine(ByRef list As List(Of GirderLineShape), ByVal lineShapeList As List(Of List(Of GirderLineShape)))
        If list.Count = 0 Then Return

        For Each line As GirderLineShape In list
            Me.LineQuadTree.InsertObj(line.lineObj)
        Next
    End Sub

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Sub AddNonUserLine(ByRef list As ArrayList, ByVal lineShapeList As List(Of List(Of GirderLineShape)))
        ' Works like the typed overload, but every ArrayList element must be a GirderLineShape or
        ' the For Each conversion throws InvalidCastException.
        If list.Count = 0 Then Return

        For Each line As GirderLineShape In list
            Me.LineQuadTree.InsertObj(line.lineObj)
        Next
    End Sub

    '排除不相关梁
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Function ExcludeGirder(ByVal girders As List(Of Girder), ByVal noUserGirderList As List(Of Girder), ByVal girder As Girder, ByVal line1 As GraphicsBlock, ByVal line2 As GraphicsBlock,
                         ByVal interSupportList As List(Of SupportClass), ByVal rightGirders As List(Of Girder), ByVal leftGirders As List(Of Girder)) As Boolean
        ' With no candidate neighbours the girder is kept (True) and noUserGirderList is left
        ' untouched.
        If girders.Count = 0 Then
            Return True
        End If

        Return GetMatchGirder(girders, noUserGirderList, girder, line1, line2, interSupportList, rightGirders, leftGirders)
    End Function

    ''' <summary>
    ''' Decides whether girder survives by comparing, side by side, the crossing scores of the
    ''' neighbours it finds itself with those of the neighbours passed in. It returns False and adds
    ''' girder to noUserGirderList when it loses. Whenever a side is compared, the passed-in list
    ''' for that side is emptied into noUserGirderList.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Function GetMatchGirder(ByVal girders As List(Of Girder), ByVal noUserGirderList As List(Of Girder), ByRef girder As Girder, ByVal line1 As GraphicsBlock, ByVal line2 As GraphicsBlock,
                                    ByVal interSupportList As List(Of SupportClass), ByVal rightGirders As List(Of Girder), ByVal leftGirders As List(Of Girder)) As Boolean
        Dim rGirders As New List(Of Girder)
        Dim lGirders As New List(Of Girder)
        Dim nameGirders As New List(Of Girder)

        ' Candidates are first narrowed by GetGirderByNameGirder using both edges and the
        ' supports, then split into sides; for a straight girder the split also replaces
        ' girder.CenterLine, and the ByRef parameter carries that change back.
        GetGirderByNameGirder(girders, line1, line2, nameGirders, interSupportList)
        GetRightOrLeftGirder(girder, line1, line2, nameGirders, rGirders, lGirders)

        Dim lineBeg As PointDouble, lineEnd As PointDouble, LineBeg1 As PointDouble, LineEnd1 As PointDouble
        line1.GetBegEndPoint(lineBeg, lineEnd)
        line2.GetBegEndPoint(LineBeg1, LineEnd1)

        Dim isNoright As Boolean = True
        Dim isNoleft As Boolean = True

        Dim blNoRight As Boolean = False
        Dim blNoleft As Boolean = False
        ' The reference direction col is the angle of line1's first segment, so line1 must be a
        ' PolyLineBlock for the CType to succeed.
        Dim col As Double = ComponentMath.GetLineAngle(CType(line1, PolyLineBlock).ps(0), CType(line1, PolyLineBlock).ps(1))
        ' The right side is compared only when both the found and the passed-in right lists have
        ' members; otherwise it is marked empty (blNoRight) and left unflagged.
        If rGirders.Count > 0 AndAlso rightGirders.Count > 0 Then
            ' num30 ends as the highest crossing score among the found right girders; arcs are
            ' measured by their chord.
            Dim num30 As Double = 0
            Dim num28 As Integer = rGirders.Count - 1
            For num31 As Integer = num28 To 0 Step -1
                Dim tmp As Girder = rGirders(num31)
                Dim ang As Double
                Dim pt1, pt2 As PointDouble
                If TypeOf tmp.llist0(0) Is GirderArcShape Then
                    Dim arc As GirderArcShape = CType(tmp.llist0(0), GirderArcShape)
                    arc.arcobj.GetBegEndPoint(pt1, pt2)
                    ang = ComponentMath.GetLineAngle(pt1, pt2)
                Else
                    Dim line As GirderLineShape = CType(tmp.llist0(0), GirderLineShape)
                    pt1 = line.Pt1
                    pt2 = line.pt2
                    ang = line.Angle
                End If
                Dim num39, num41 As Double
                num39 = 0
                num41 = 0
                ' Scoring rule, repeated for all four groups: a neighbour within 2 degrees of col
                ' scores 360 at once. Otherwise each angle to an edge above 181 is folded to 360
                ' minus the angle, and anything within 2 of 0, 180 or 360 becomes 360; the largest
                ' value is kept. For example, 270 folds to 90, 200 folds to 160, and 179 becomes
                ' 360.
                If CADComponentMath.IsSameAngle(ang, col, 2) Then
                    num30 = 360
                Else
                    num39 = LineLineAngle(lineBeg, lineEnd, pt1, pt2)
                    If num39 > 53 + 128 Then
                        num39 = System.Math.Abs(360 - num39)
                    End If
                    num41 = LineLineAngle(LineBeg1, LineEnd1, pt1, pt2)
                    If num41 > 53 + 128 Then
                        num41 = System.Math.Abs(360 - num41)
                    End If
                    If (num39 <= 2 OrElse Math.Abs(num39 - 180) <= 2) OrElse num39 >= 358 Then
                        num39 = 360
                    End If
                    If (num41 <= 2 OrElse Math.Abs(num41 - 180) <= 2) OrElse num41 >= 358 Then
                        num41 = 360
                    End If
                    If num30 < num39 Then
                        num30 = num39
                    End If
                    If num30 < num41 Then
                        num30 = num41
                    End If
                End If
            Next
            ' num32 is the same maximum score, taken over the passed-in right girders.
            Dim num32 As Double = 0
            Dim num33 As Integer = rightGirders.Count - 1
            For num34 As Integer = num33 To 0 Step -1
                Dim girder15 As Girder = rightGirders(num34)
                Dim ang2 As Double
                Dim pt1, pt2 As PointDouble
                If TypeOf girder15.llist0(0) Is GirderArcShape Then
                    Dim arc As GirderArcShape = CType(girder15.llist0(0), GirderArcShape)

                    arc.arcobj.GetBegEndPoint(pt1, pt2)
                    ang2 = ComponentMath.GetLineAngle(pt1, pt2)

                Else
                    Dim line As GirderLineShape = CType(girder15.llist0(0), GirderLineShape)
                    pt1 = line.Pt1
                    pt2 = line.pt2
                    ang2 = line.Angle

                End If
                Dim num40 As Double = 0
                Dim num42 As Double = 0
                If CADComponentMath.IsSameAngle(ang2, col, 2.0) Then
                    num32 = 360

                Else
                    num40 = LineLineAngle(lineBeg, lineEnd, pt1, pt2)
                    If num40 > 53 + 128 Then
                        num40 = System.Math.Abs(360 - num40)
                    End If
                    num42 = LineLineAngle(LineBeg1, LineEnd1, pt1, pt2)
                    If num42 > 53 + 128 Then
                        num42 = System.Math.Abs(360 - num42)
                    End If
                    If (num40 <= 2 OrElse Math.Abs(num40 - 180) <= 2) OrElse num40 >= 358 Then
                        num40 = 360

                    End If
                    If (num42 <= 2 OrElse Math.Abs(num42 - 180) <= 2) OrElse num42 >= 358 Then
                        num42 = 360
                    End If
                    If num32 < num40 Then
                        num32 = num40
                    End If
                    If num32 < num42 Then
                        num32 = num42
                    End If

                End If
            Next
            ' The right side is flagged only when the passed-in score beats the found score by
            ' more than the tolerance of 2, e.g. num32 = 360 against num30 = 90.
            If Not CADComponentMath.IsSameAngle(num32, num30, 2) AndAlso num32 > num30 Then
                isNoright = True
            Else
                isNoright = False
            End If
            ' Passed-in right girders are discarded whichever way the comparison went.
            noUserGirderList.AddRange(rightGirders)
            rightGirders.Clear()
        Else
            blNoRight = True
            isNoright = False
        End If
        '左
        If lGirders.Count > 0 AndAlso leftGirders.Count > 0 Then
            ' col2 and num7 mirror num30 and num32 for the left side, still measured against col
            ' from line1.
            Dim col2 As Double = 0.0
            Dim num14 As Integer = lGirders.Count - 1
            For num15 As Integer = num14 To 0 Step -1
                Dim girder3 As Girder = lGirders(num15)
                Dim pt1, pt2 As PointDouble
                Dim ang As Double
                If TypeOf girder3.llist0(0) Is GirderArcShape Then
                    Dim arc As GirderArcShape = CType(girder3.llist0(0), GirderArcShape)
                    arc.arcobj.GetBegEndPoint(pt1, pt2)
                    ang = ComponentMath.GetLineAngle(pt1, pt2)
                Else
                    Dim line As GirderLineShape = CType(girder3.llist0(0), GirderLineShape)
                    pt1 = line.Pt1
                    pt2 = line.pt2
                    ang = line.Angle
                End If
                Dim num17 As Double = 0
                Dim num19 As Double = 0
                If CADComponentMath.IsSameAngle(ang, col, 2.0) Then
                    col2 = 360.0

                Else
                    num17 = LineLineAngle(lineBeg, lineEnd, pt1, pt2)
                    If num17 > 53 + 128 Then
                        num17 = System.Math.Abs(360 - num17)
                    End If
                    num19 = LineLineAngle(LineBeg1, LineEnd1, pt1, pt2)
                    If num19 > 53 + 128 Then
                        num19 = System.Math.Abs(360 - num19)
                    End If
                    If (num17 <= 2 OrElse Math.Abs(num17 - 180) <= 2) OrElse num17 >= 358 Then
                        num17 = 360

                    End If
                    If (num19 <= 2 OrElse Math.Abs(num19 - 180) <= 2) OrElse num19 >= 358 Then
                        num19 = 360
                    End If
                    If col2 < num17 Then
                        col2 = num17
                    End If
                    If col2 < num19 Then
                        col2 = num19
                    End If
                End If

            Next
            Dim num7 As Double = 0.0
            Dim num8 As Integer = leftGirders.Count - 1
            For num9 As Integer = num8 To 0 Step -1
                Dim girder4 As Girder = leftGirders(num9)
                Dim pt1, pt2 As PointDouble
                Dim ang As Double
                If TypeOf girder4.llist0(0) Is GirderArcShape Then
                    Dim arc As GirderArcShape = CType(girder4.llist0(0), GirderArcShape)
                    arc.arcobj.GetBegEndPoint(pt1, pt2)
                    ang = ComponentMath.GetLineAngle(pt1, pt2)
                Else
                    Dim line As GirderLineShape = CType(girder4.llist0(0), GirderLineShape)
                    pt1 = line.Pt1
                    pt2 = line.pt2
                    ang = line.Angle
                End If
                If CADComponentMath.IsSameAngle(ang, col, 2.0) Then
                    num7 = 360.0

                Else
                    Dim num10 As Double = LineLineAngle(lineBeg, lineEnd, pt1, pt2)
                    If num10 > 53 + 128 Then
                        num10 = System.Math.Abs(360 - num10)
                    End If
                    Dim num11_0 As Double = LineLineAngle(LineBeg1, LineEnd1, pt1, pt2)
                    If num11_0 > 53 + 128 Then
                        num11_0 = System.Math.Abs(360 - num11_0)
                    End If
                    If (num10 <= 2 OrElse Math.Abs(num10 - 180) <= 2) OrElse num10 >= 358 Then
                        num10 = 360

                    End If
                    If (num11_0 <= 2 OrElse Math.Abs(num11_0 - 180) <= 2) OrElse num11_0 >= 358 Then
                        num11_0 = 360
                    End If
                    If num7 < num10 Then
                        num7 = num10
                    End If
                    If num7 < num11_0 Then
                        num7 = num11_0
                    End If

                End If

            Next


            ' The left side is flagged under the same rule, with num7 for the passed-in girders
            ' against col2 for the found ones.
            If Not CADComponentMath.IsSameAngle(num7, col2, 2.0) AndAlso num7 > col2 Then
                isNoleft = True
            Else
                isNoleft = False
            End If
            noUserGirderList.AddRange(leftGirders)
            leftGirders.Clear()
        Else
            isNoleft = False
            blNoleft = True
        End If

        ' girder is dropped when both sides are flagged, or when one side is flagged and the other
        ' had nothing to compare. For example, isNoright True with blNoleft True drops it, while
        ' isNoright True beside a compared but unflagged left side keeps it.
        If ((blNoleft OrElse isNoleft) AndAlso isNoright) OrElse ((blNoRight OrElse isNoright) AndAlso isNoleft) Then
            noUserGirderList.Add(girder)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Sorts newGirders into left and right lists by which ordered end of the girder's first edge
    ''' each candidate's first end lies nearer to. Nothing is removed from newGirders. For a
    ''' straight girder it also builds a new CenterLine between line1 and line2 and stores it on the
    ''' girder.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Sub GetRightOrLeftGirder(ByRef Girder As Girder, ByVal line1 As GraphicsBlock, ByVal line2 As GraphicsBlock, ByVal newGirders As List(Of Girder), ByVal rightGirders As List(Of Girder), ByVal leftGirders As List(Of Girder))
        Dim splinePt As PointDouble
        Dim pt1, pt2, pt3 As PointDouble
        Dim centLine As GraphicsBlock

        If Not Girder.isArcGirder Then
            line1.GetBegEndPoint(splinePt, pt1)
            line2.GetBegEndPoint(pt2, pt3)
            ' Both edges' ends are put into the order GetLocationLeftAndRight defines, so splinePt
            ' and pt1 are comparable first and second ends for the side test below.
            CADCommGraphyClass.GetLocationLeftAndRight(splinePt, pt1, splinePt, pt1)
            CADCommGraphyClass.GetLocationLeftAndRight(pt2, pt3, pt2, pt3)
            Dim pts(3) As PointDouble
            pts(0) = splinePt
            pts(1) = pt1
            pts(2) = pt2
            pts(3) = pt3

            ' num22 is the distance from line1's first end to the point NormalLineInterSect gives
            ' for line2's line, i.e. the gap between the edges.
            Dim num22 As Double = ComponentMath.CalcDistance(ComponentMath.NormalLineInterSect(pts(0), pts(2), pts(3)), pts(0))

            ' Each edge is shifted with MoveByCross by half the gap, relative to a point of the
            ' other edge. CInt rounds halves to even, so a gap of 301 gives 150. PtOrder then
            ' sorts the points, and the centre line runs from pts(0) to pts(3).
            ComponentMath.MoveByCross(pts(0), pts(1), CInt(num22 / 2), pts(2))
            ComponentMath.MoveByCross(pts(2), pts(3), CInt(num22 / 2), pts(0))
            OrderClass.PtOrder(pts, 2)
            centLine = LayerObjectClass.ConstructGraphy(pts(0), pts(3))
            Girder.CenterLine = centLine
        Else
            ' For an arc girder both edge lists must start with a GirderArcShape; the ordered arc
            ' ends become splinePt and pt1, and Girder.CenterLine is left as it was.
            Dim arc1 As GirderArcShape = DirectCast(Girder.llist0(0), GirderArcShape)
            Dim arc2 As GirderArcShape = DirectCast(Girder.llist1(0), GirderArcShape)

            arc1.arcobj.GetBegEndPoint(splinePt, pt1)
            arc2.arcobj.GetBegEndPoint(pt2, pt3)
            CADCommGraphyClass.GetLocationLeftAndRight(splinePt, pt1, splinePt, pt1)
            CADCommGraphyClass.GetLocationLeftAndRight(pt2, pt3, pt2, pt3)
            centLine = LayerObjectClass.ConstructGraphy1(Girder.originpt, Girder.radius, Girder.startang, Girder.endAng)

        End If

        Dim num As Integer
        Dim t As Girder
        For num = newGirders.Count - 1 To 0 Step -1
            t = newGirders.Item(num)
            Dim qpt1, qpt2 As PointDouble
            Dim qspt1, qspt2 As PointDouble
            ' A candidate's ends are ordered with the same GetLocationLeftAndRight rule as the
            ' girder's, so qpt1 matches splinePt in kind.
            If TypeOf t.llist0(0) Is GirderLineShape Then
                Dim line1_0 As GirderLineShape = DirectCast(t.llist0(0), GirderLineShape)
                Dim line2_0 As GirderLineShape = DirectCast(t.llist1(0), GirderLineShape)

                line1_0.lineObj.GetBegEndPoint(qpt1, qpt2)
                line2_0.lineObj.GetBegEndPoint(qspt1, qspt2)
                CADCommGraphyClass.GetLocationLeftAndRight(qpt1, qpt2, qpt1, qpt2)
                CADCommGraphyClass.GetLocationLeftAndRight(qspt1, qspt2, qspt1, qspt2)
            ElseIf TypeOf t.llist0(0) Is GirderArcShape Then
                Dim arc1 As GirderArcShape = DirectCast(t.llist0(0), GirderArcShape)
                Dim arc2 As GirderArcShape = DirectCast(t.llist1(0), GirderArcShape)

                arc1.arcobj.GetBegEndPoint(qpt1, qpt2)
                arc2.arcobj.GetBegEndPoint(qspt1, qspt2)
                CADCommGraphyClass.GetLocationLeftAndRight(qpt1, qpt2, qpt1, qpt2)
                CADCommGraphyClass.GetLocationLeftAndRight(qspt1, qspt2, qspt1, qspt2)
            End If
            ' A candidate whose first end is strictly nearer splinePt goes left, and ties go
            ' right. E.g. with splinePt (0,0), pt1 (1000,0) and qpt1 (200,50), the distances are
            ' 206 against 801, so the candidate goes left.
            Dim num3 As Double = ComponentMath.CalcDistance(splinePt, qpt1)
            Dim num6 As Double = ComponentMath.CalcDistance(pt1, qpt1)

            If num3 < num6 Then
                leftGirders.Add(t)
            Else
                rightGirders.Add(t)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Grows a girder's two edge lists with further segments lying along the same edges: from
    ''' LineQuadTree for straight girders and from arcShapes for arc girders. Each absorbed segment
    ''' is taken out of its source, so it cannot join another girder.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Sub GetGirderLineByProjectLine(ByVal Girder As Girder, ByVal lineShapeList As List(Of List(Of GirderLineShape)))
        Dim num As Integer = 0
        Dim num2 As Integer = 0

        If TypeOf Girder.llist0(0) Is GirderLineShape Then
            ' The While conditions re-read Count, so shapes appended during the scan get their own
            ' neighbour search, and the girder extends along a chain of collinear pieces.
            While num <= Girder.llist0.Count - 1
                Dim girder2 As GirderLineShape = CType(Girder.llist0(num), GirderLineShape)
                num2 = 0
                While num2 <= Girder.llist1.Count - 1
                    Dim girder3 As GirderLineShape = CType(Girder.llist1(num2), GirderLineShape)
                    Dim list As New List(Of Integer)

                    ' The search window is both edge boxes widened by maxWidth + 10; ids found
                    ' through both boxes are merged, and Distinct drops the repeats.
                    list.AddRange(Me.LineQuadTree.GetIdListByMBR(CADCommGraphyClass.ExtenMBR(girder2.lineObj.DblMbr, maxWidth + 10)))
                    list.AddRange(Me.LineQuadTree.GetIdListByMBR(CADCommGraphyClass.ExtenMBR(girder3.lineObj.DblMbr, maxWidth + 10)))
                    If list Is Nothing OrElse list.Count = 0 Then
                        num2 += 1
                        Continue While
                    End If

                    list = list.Distinct.ToList()
                    For n = list.Count - 1 To 0 Step -1
                        Dim id As Integer = list(n)
                        Dim line As GraphicsBlock = Me.LineQuadTree.GetGraphyById(id)
                        ' An id with no graphic in the tree is skipped.
                        If line Is Nothing Then
                            Continue For
                        End If
                        Dim qpt1, qpt2 As PointDouble
                        line.GetBegEndPoint(qpt1, qpt2)
                        Dim doublee As Double = ComponentMath.GetLineAngle(qpt1, qpt2)
                        ' Every candidate must run within 2 degrees of the llist0 edge, whichever
                        ' list it later joins.
                        If Not CADComponentMath.IsSameAngle(girder2.Angle, doublee, 2.0) Then
                            Continue For
                        End If
                        ' A segment on the llist0 edge's line (tolerances 2 and 5) joins llist0
                        ' only if it overlaps the opposite edge by projection, and likewise for
                        ' llist1. Deleting it from the tree stops its reuse.
                        If IsOnTheSameLine(girder2.Pt1, girder2.pt2, qpt1, qpt2, 2, 5) Then
                            If CADComponentMath.LineProjetAndParallHalf(girder3.Pt1, girder3.pt2, qpt1, qpt2, 2) Then
                                Girder.llist0.Add(GetGirderLineShape(line))
                                Me.LineQuadTree.DeleteObj(id)
                            End If
                        ElseIf IsOnTheSameLine(girder3.Pt1, girder3.pt2, qpt1, qpt2, 2, 5) Then
                            If CADComponentMath.LineProjetAndParallHalf(girder2.Pt1, girder2.pt2, qpt1, qpt2, 2) Then
                                Girder.llist1.Add(GetGirderLineShape(line))
                                Me.LineQuadTree.DeleteObj(id)
                            End If
                        End If

                    Next
                    num2 += 1
                End While
                num += 1
            End While
        ElseIf TypeOf Girder.llist0(0) Is GirderArcShape Then
            While num <= Girder.llist0.Count - 1

                Dim girder2 As GirderArcShape = CType(Girder.llist0(num), GirderArcShape)
                num2 = 0
                While num2 <= Girder.llist1.Count - 1
                    Dim girder3 As GirderArcShape = CType(Girder.llist1(num2), GirderArcShape)
                    Dim networkNum As Integer = 0
                    ' networkNum advances only when nothing matched; after RemoveAt the next arc
                    ' slides into the same index.
                    While networkNum <= arcShapes.Count - 1
                        Dim girder4 As GirderArcShape = arcShapes(networkNum)
                        ' Both arcs lie on girder2's circle, one over girder2's span and one over
                        ' girder4's, so GetCrossPartObj yields their angular overlap. That overlap
                        ' must reach half the length of either arc, e.g. 600 passes against a
                        ' girder2 arc 1000 long.
                        Dim obj As GraphicsBlock = LayerObjectClass.ConstructGraphy1(girder2.OriginPt, girder2.Radius, girder2.StartAngle, girder2.EndAngle)
                        Dim obj2 As GraphicsBlock = LayerObjectClass.ConstructGraphy1(girder2.OriginPt, girder2.Radius, girder4.StartAngle, girder4.EndAngle)
                        Dim crossPartObj As GraphicsBlock = LayerObjectClass.GetCrossPartObj(obj, obj2)
                        ' An arc overlapping girder2 that is parallel to girder3 goes into llist1;
                        ' failing that, the same test on girder3's circle, with parallelism to
                        ' girder2, puts it in llist0.
                        If Not crossPartObj Is Nothing AndAlso (crossPartObj.CalcLen() >= girder2.arcobj.CalcLen() / 2.0 OrElse crossPartObj.CalcLen() >= girder4.arcobj.CalcLen() / 2.0) AndAlso ComponentMath.IsArcParallel(girder3.arcobj, girder4.arcobj) Then
                            Girder.llist1.Add(girder4)
                            arcShapes.RemoveAt(networkNum)
                        Else
                            obj = LayerObjectClass.ConstructGraphy1(girder3.OriginPt, girder3.Radius, girder3.StartAngle, girder3.EndAngle)
                            obj2 = LayerObjectClass.ConstructGraphy1(girder3.OriginPt, girder3.Radius, girder4.StartAngle, girder4.EndAngle)
                            crossPartObj = LayerObjectClass.GetCrossPartObj(obj, obj2)
                            If Not crossPartObj Is Nothing AndAlso (crossPartObj.CalcLen() >= girder3.arcobj.CalcLen() / 2.0 OrElse crossPartObj.CalcLen() >= girder4.arcobj.CalcLen() / 2.0) AndAlso ComponentMath.IsArcParallel(girder2.arcobj, girder4.arcobj) Then
                                Girder.llist0.Add(girder4)
                                arcShapes.RemoveAt(networkNum)
                            Else
                                networkNum += 1
                            End If
                        End If
                    End While
                    num2 += 1
                End While
                num += 1
            End While
        End If
    End Sub

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Function GetGirderLineByInterSupport(ByVal interSupportList As List(Of SupportClass), ByVal line1 As GraphicsBlock) As Boolean
        ' Reports whether line1, or its 200-unit extension from GetExtendLineArc, meets any
        ' support graphic. When no extension is returned, line1 is tested twice, and an empty
        ' support list gives False.
        Dim ext As GraphicsBlock = LayerObjectClass.GetExtendLineArc(line1, 200)
        If ext Is Nothing Then
            ext = line1
        End If
        For Each item As SupportClass In interSupportList
            Dim SupportGrap As GraphicsBlock = item.SupportGrap
            If LayerObjectClass.IsIntersection(line1, SupportGrap) Then
                Return True
            End If
            If LayerObjectClass.IsIntersection(ext, SupportGrap) Then
                Return True
            End If
        Next
        Return False
    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Shared Function GetGirderSupports(ByVal Girder As Girder, ByVal SupportGrapsList As List(Of SupportClass)) As List(Of SupportClass)
        ' Collects the supports touched by any edge of the girder, llist0 edges first and then
        ' llist1. Each edge is tested both as drawn and extended by 200 when GetExtendLineArc
        ' returns an extension. The Contains check keeps each support once, in order of first hit,
        ' and the method is Shared, so it reads no instance state.
        Dim list As New List(Of SupportClass)
        For Each girderShape As GirderShape In Girder.llist0
            Dim obj As GraphicsBlock
            If TypeOf girderShape Is GirderLineShape Then
                obj = CType(girderShape, GirderLineShape).lineObj
            ElseIf TypeOf girderShape Is GirderArcShape Then
                obj = CType(girderShape, GirderArcShape).arcobj
            End If
            Dim extendLineArc As GraphicsBlock = LayerObjectClass.GetExtendLineArc(obj, 200)
            If extendLineArc Is Nothing Then
                extendLineArc = obj
            End If
            For Each support As SupportClass In SupportGrapsList
                Dim SupportGrap As GraphicsBlock = support.SupportGrap
                If list.Contains(support) Then
                    Continue For
                End If
                If LayerObjectClass.IsIntersection(obj, SupportGrap) Then
                    list.Add(support)
                ElseIf LayerObjectClass.IsIntersection(extendLineArc, SupportGrap) Then
                    list.Add(support)
                End If
            Next
        Next
        ' The opposite edges are checked with the same test, so a support touching only llist1 is
        ' still collected after all llist0 hits.
        For Each girderShape2 As GirderShape In Girder.llist1
            Dim obj As GraphicsBlock
            If TypeOf girderShape2 Is GirderLineShape Then
                obj = CType(girderShape2, GirderLineShape).lineObj
            ElseIf TypeOf girderShape2 Is GirderArcShape Then
                obj = CType(girderShape2, GirderArcShape).arcobj
            End If
            Dim extendLineArc As GraphicsBlock = LayerObjectClass.GetExtendLineArc(obj, 200)
            If extendLineArc Is Nothing Then
                extendLineArc = obj
            End If
            For Each support As SupportClass In SupportGrapsList
                Dim SupportGrap As GraphicsBlock = support.SupportGrap
                If list.Contains(support) Then
                    Continue For
                End If
                If LayerObjectClass.IsIntersection(obj, SupportGrap) Then
                    list.Add(support)
                    Continue For
                End If

                If LayerObjectClass.IsIntersection(extendLineArc, SupportGrap) Then
                    list.Add(support)
                    Continue For
                End If
            Next
        Next
        Return list
    End Function

End Class
