' Orders 2D points, shifts points and segments sideways, and tests how points, segments and arcs
' lie against each other, all within a fixed tolerance. The in-place sorts are exchange sorts over
' PointDouble arrays in which values within 0.1 on the main axis count as equal. OrderLine and
' OrderLineArc choose among those sorts from a segment's direction, or reorder the points by their
' sweep around an arc. The angle helpers build on GetTowLinesAngle, which turns two GetLineAngle
' directions into a 0–360 sweep. The membership tests stack tolerances, with IsOnSect narrowing
' IsOnLine to a segment and the arc tests pairing a radial band with an angular or arc-length
' check; no fields are declared, so results come back through return values and ByRef parameters.
Imports CadLib.Consts
Imports CadLib.Draw
Imports CadLib.Math
Imports CadLib.HatchStyle
Imports CadLib.FillHatch
Imports MxDrawXLib
Imports CadLib

Partial Public Class ComponentMath
    ''' <summary>
    ''' 得到一群点的最左边点排序后的点集
    ''' </summary>
    ''' <param name="ps">点集</param>
    ''' <param name="orderPs">最左下开始逆时针方向点集</param>
    ''' <remarks></remarks>
    Public Shared Sub GetOrderPs(ps As Collection, ByRef orderPs As Collection)
        ' The start point is found with a strict less-than on X, so among points sharing the
        ' smallest X the first one in the collection wins; with an empty collection temppt stays a
        ' new PointDouble.
        Dim temppt As New PointDouble
        Dim cpt As PointDouble
        Dim minx As Double = Double.MaxValue
        Dim p As PointDouble
        For i = 1 To ps.Count
            p = ps(i)
            If p.X < minx Then
                minx = p.X
                temppt = p
            End If
        Next

        Dim tempnextpt As New PointDouble
        Dim extPt As PointDouble
        ' The first edge is chosen by measuring, with GetTowLinesAngle about the start point, the
        ' sweep from a reference point placed 1000 units away at 270 degrees to each candidate;
        ' the smallest sweep wins, and IsSameAngle1 ties go to the candidate nearer the start.
        extPt = GetExtendPt(temppt, 270, 1000)
        Dim angle As Double = 360.0

        For i = 1 To ps.Count
            p = ps(i)
            If IsSamePoint(p, temppt) Then Continue For
            cpt = p
            Dim tempangle As Double = GetTowLinesAngle(extPt, cpt, temppt)
            If tempangle < angle Then
                angle = tempangle
                tempnextpt = cpt
            Else
                If IsSameAngle1(tempangle, angle) Then
                    Dim d1, d2 As Double
                    d1 = CalcDistance(cpt, temppt)
                    d2 = CalcDistance(tempnextpt, temppt)
                    If d1 < d2 Then
                        tempnextpt = cpt
                    End If
                End If
            End If
        Next
        ' When no second point was picked, as when every point matches the start by IsSamePoint,
        ' the result holds the start point alone.
        If IsPtDblNothing(tempnextpt) Then
            orderPs = New Collection
            orderPs.Add(temppt)
            Exit Sub
        End If

        orderPs = New Collection
        orderPs.Add(temppt)
        orderPs.Add(tempnextpt)
        Dim closeNextPt As New PointDouble
        Dim count As Integer = 0
        Dim targetpt As PointDouble
        ' Each pass extends the chain from its last edge pt1→pt2; the walk stops once the newest
        ' point equals the first, and count caps it at 200 passes so it also ends if the chain
        ' never returns to the start.
        Do
            count += 1
            If count > 200 Then
                Exit Do
            End If
            angle = 360.0

            targetpt = orderPs(orderPs.Count)
            Dim firstpt As PointDouble = orderPs(1)
            If IsSamePoint(targetpt, firstpt) Then
                Exit Do
            End If

            Dim pt1 As PointDouble = orderPs(orderPs.Count - 1)
            Dim pt2 As PointDouble = orderPs(orderPs.Count)

            ''求取一个最小夹角且不在线段上的那个点
            For i = 1 To ps.Count
                Dim p1 As PointDouble = ps(i)
                If IsSamePoint(p1, pt1) Then Continue For
                If IsSamePoint(p1, pt2) Then Continue For
                ' Candidates lying on the current edge itself are skipped, so the walk cannot fold
                ' back along the edge it just took.
                If IsOnSect(pt1, p1, pt2) Then
                    Continue For
                Else
                    Dim linesangle As Double
                    linesangle = GetTowLinesAngle(pt1, p1, pt2)
                    ' Only candidates whose sweep from pt1 to them about pt2 is at least 90
                    ' degrees are considered; among those the smallest sweep is kept.
                    If linesangle < 90.0 Then
                        Continue For
                    End If
                    ''当有最小角度，且这个点不是最近的那个点时
                    ''当有最小角度，是要查最近的那个点时
                    If (((linesangle < angle) AndAlso Not IsOnLine(p1, closeNextPt, pt2)) OrElse ((linesangle < angle) AndAlso IsPtDblNothing(closeNextPt))) Then
                        angle = linesangle
                        closeNextPt = p1
                    ElseIf IsOnSect(p1, closeNextPt, pt2) Then
                        Dim distance1 As Double
                        Dim distance2 As Double
                        distance1 = CalcDistance(p1, pt2)
                        distance2 = CalcDistance(closeNextPt, pt2)
                        If distance1 < distance2 Then
                            closeNextPt = p1
                        End If
                    End If
                End If
            Next
            ' closeNextPt is reset after each append so the IsPtDblNothing test in the next pass
            ' starts with no pick; a pass that finds no pick appends nothing.
            If Not IsPtDblNothing(closeNextPt) Then
                orderPs.Add(closeNextPt)
                closeNextPt = New PointDouble
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Exchange sort into ascending X; X values within 0.1 count as equal and then the lower Y goes
    ''' first. Example: (5,3) and (5.05,1) differ by 0.05 in X, so (5.05,1) is placed first. Arrays
    ''' with zero or one element are left as they are because the outer bound num - 2 is negative;
    ''' ps.Length is read without a Nothing check.
    ''' </summary>
    Public Shared Sub MinPointToX(ByRef ps() As PointDouble)
        Dim num As Integer
        Dim num1 As Integer
        Dim temp As PointDouble

        num = ps.Length
        Dim num11 As Integer = num - 2
        For num1 = 0 To num11
            Dim num2 As Integer = num1 + 1
            Dim num12 As Integer = num - 1
            Dim num21 As Integer = num2
            Dim num3 As Integer = num12
            For num4 = num21 To num3
                If (Math.Abs(ps(num1).X - ps(num4).X) >= 0.1) Then
                    If (ps(num1).X > ps(num4).X) Then
                        temp = ps(num1)
                        ps(num1) = ps(num4)
                        ps(num4) = temp
                    End If
                ElseIf (ps(num1).Y <= ps(num4).Y) Then
                    Continue For
                Else
                    temp = ps(num1)
                    ps(num1) = ps(num4)
                    ps(num4) = temp
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Mirror of MinPointToX: descending X, and for X within 0.1 the higher Y first. Example:
    ''' (2,1),(9,4),(9.02,7) becomes (9.02,7),(9,4),(2,1), since 9 and 9.02 tie and Y 7 beats 4.
    ''' </summary>
    Public Shared Sub MaxPointToX(ByRef ps() As PointDouble)
        Dim num As Integer
        Dim num1 As Integer
        Dim temp As PointDouble

        num = ps.Length
        Dim num11 As Integer = num - 2
        For num1 = 0 To num11
            Dim num2 As Integer = num1 + 1
            Dim num12 As Integer = num - 1
            For num4 As Integer = num2 To num12
                If (Math.Abs(ps(num1).X - ps(num4).X) >= 0.1) Then
                    If (ps(num1).X < ps(num4).X) Then
                        temp = ps(num1)
                        ps(num1) = ps(num4)
                        ps(num4) = temp
                    End If
                ElseIf (ps(num1).Y >= ps(num4).Y) Then
                    Continue For
                Else
                    temp = ps(num1)
                    ps(num1) = ps(num4)
                    ps(num4) = temp
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' 由左到右，由下到上排序
    ''' </summary>
    ''' <param name="ps"></param>
    ''' <param name="types"></param>
    ''' <remarks></remarks>
    Public Shared Sub MinPointToX(ByRef ps() As PointDouble, ByRef types() As Integer)
        ' Same ordering as the one-argument MinPointToX, but every swap in ps is repeated in types
        ' so each type stays with its point; types must have at least as many elements as ps.
        Dim temp As PointDouble
        Dim tempType As Integer = 0
        Dim num11 As Integer
        Dim num As Integer
        num = ps.Length
        num11 = num - 2
        For num1 As Integer = 0 To num11
            Dim num2 As Integer = num1 + 1
            Dim num12 As Integer = num - 1
            For num3 As Integer = num2 To num12
                If (Math.Abs(ps(num1).X - ps(num3).X) >= 0.1) Then
                    If (ps(num1).X > ps(num3).X) Then
                        temp = ps(num1)
                        ps(num1) = ps(num3)
                        ps(num3) = temp
                        tempType = types(num1)
                        types(num1) = types(num3)
                        types(num3) = tempType
                    End If
                ElseIf (ps(num1).Y <= ps(num3).Y) Then
                    Continue For
                Else
                    temp = ps(num1)
                    ps(num1) = ps(num3)
                    ps(num3) = temp
                    tempType = types(num1)
                    types(num1) = types(num3)
                    types(num3) = tempType
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' 将线段调整成左下开始到右上
    ''' </summary>
    ''' <param name="Pt1"></param>
    ''' <param name="pt2"></param>
    ''' <remarks></remarks>
    Public Shared Sub OrderLine(ByRef Pt1 As PointDouble, ByRef pt2 As PointDouble)
        Dim Ps(1) As PointDouble
        Ps(0) = Pt1
        Ps(1) = pt2
        ' Endpoints whose X values differ by less than 1 are treated as a vertical segment and
        ' ordered bottom-up by MinPointToY; otherwise they go left to right by MinPointToX.
        ' Example: (10,50) and (10.4,5) differ by 0.4 in X, so (10.4,5) becomes Pt1.
        If Math.Abs(Ps(0).X - Ps(1).X) < 1 Then
            MinPointToY(Ps)
        Else
            MinPointToX(Ps)
        End If
        Pt1 = Ps(0)
        pt2 = Ps(1)

    End Sub


    ''' <summary>
    ''' 将线段或是弧形排序
    ''' </summary>
    ''' <param name="Ps">点集合</param>
    ''' <param name="pttypes">类型集合</param>
    ''' <param name="Obj">点所在的Obj</param>
    ''' <remarks></remarks>
    Public Shared Sub OrderLineArc(ByRef Ps() As PointDouble, ByRef pttypes() As Integer, Obj As GraphicsBlock)
        ' Nothing, fewer than two points or no owning block leave both arrays unchanged, and so
        ' does a block that is neither a PolyLineBlock nor an ArcBlock.
        If Ps Is Nothing Then
            Exit Sub
        End If
        If Ps.Length < 2 Then
            Exit Sub
        End If

        If Obj Is Nothing Then
            Exit Sub
        End If
        If TypeOf Obj Is PolyLineBlock Then
            ''当线段情况更大时
            If Math.Abs(Ps(0).X - Ps(1).X) + 0.00001 < Math.Abs(Ps(0).Y - Ps(1).Y) Then
                MinPointToY(Ps, pttypes)
            Else
                MinPointToX(Ps, pttypes)
            End If
        ElseIf TypeOf Obj Is ArcBlock Then
            Dim outpt As New PointDouble
            Dim OPt As New PointDouble
            ''通过将第一个点和第二个点与圆心每隔一定的角度地判断
            Dim tempAngle As Double = 360 - CType(Obj, ArcBlock).EndAng
            Dim tempangle1 As Double = 360 - CType(Obj, ArcBlock).StartAng
            Dim Cenpt As PointDouble = GetOriginPtByMbr(Obj.DblMbr)
            Dim Radius As Double = GetRadiusByMbr(Obj.DblMbr)
            outpt = GetExtendPt(Cenpt, tempAngle, Radius)
            OPt = GetExtendPt(Cenpt, tempangle1, Radius)
            Dim tempOutPtAngle As Double = GetTowLinesAngle(outpt, OPt, Cenpt)
            Dim codeAngles() As Double = Nothing
            Dim codeIdx() As Integer = Nothing
            For i = 0 To Ps.Length - 1
                ' Each point's key is its sweep from outpt about the centre. Points matching outpt
                ' or OPt are always kept; any other point is kept only when its sweep is below
                ' tempOutPtAngle, and skipped points stay where they were.
                Dim curAngle As Double = GetTowLinesAngle(outpt, Ps(i), Cenpt)
                ''当上述两点在起点或是终点处时，作特殊处理
                If IsSamePoint(Ps(i), outpt) Or IsSamePoint(Ps(i), OPt) Then
                    If codeAngles Is Nothing Then
                        ReDim Preserve codeAngles(0)
                    Else
                        ReDim Preserve codeAngles(codeAngles.Length)
                    End If
                    codeAngles(codeAngles.Length - 1) = curAngle
                Else
                    If tempOutPtAngle > curAngle Then
                        If codeAngles Is Nothing Then
                            ReDim Preserve codeAngles(0)
                        Else
                            ReDim Preserve codeAngles(codeAngles.Length)
                        End If
                        codeAngles(codeAngles.Length - 1) = curAngle
                    Else
                        ''未处理
                        Continue For
                    End If
                End If
                ' codeIdx grows in step with codeAngles, so codeIdx(k) holds the index in Ps of
                ' the point whose key is codeAngles(k).
                ReDim Preserve codeIdx(codeAngles.Length - 1)
                codeIdx(codeAngles.Length - 1) = i

            Next
            ' With no point kept there is nothing to reorder.
            If codeAngles Is Nothing Then
                Exit Sub
            End If
            ' Exchange sort of the keys into ascending order; each key swap also swaps the Ps and
            ' pttypes entries at positions codeIdx(i) and codeIdx(j), while codeIdx itself is left
            ' as built. Because j starts at i, each pass also compares a key with itself, which
            ' never swaps.
            For i = 0 To codeAngles.Length - 2
                For j = i To codeAngles.Length - 1
                    If codeAngles(i) > codeAngles(j) Then
                        Dim tempCodeAngle As Double = 0.0
                        tempCodeAngle = codeAngles(i)
                        codeAngles(i) = codeAngles(j)
                        codeAngles(j) = tempCodeAngle
                        Dim temppt As New PointDouble
                        temppt = Ps(codeIdx(i))
                        Ps(codeIdx(i)) = Ps(codeIdx(j))
                        Ps(codeIdx(j)) = temppt
                        Dim temptype As Integer = pttypes(codeIdx(i))
                        pttypes(codeIdx(i)) = pttypes(codeIdx(j))
                        pttypes(codeIdx(j)) = temptype
                    Else
                        Continue For
                    End If
                Next
            Next

        Else

        End If
    End Sub

    ''' <summary>
    ''' 将线段或是弧形排序
    ''' </summary>
    ''' <param name="Ps">点集合</param>
    ''' <param name="Obj">点所在的Obj</param>
    ''' <remarks></remarks>
    Public Shared Sub OrderLineArc(ByRef Ps() As PointDouble, Obj As GraphicsBlock)
        ' The guards are the same as in the overload with types. For a PolyLineBlock the direction
        ' comes from the polyline's own first two vertices when it has at least two, and otherwise
        ' from the first two entries of Ps.
        If Ps Is Nothing Then
            Exit Sub
        End If
        If Ps.Length < 2 Then
            Exit Sub
        End If

        If Obj Is Nothing Then
            Exit Sub
        End If
        If TypeOf Obj Is PolyLineBlock Then
            Dim obj1 As PolyLineBlock = CType(Obj, PolyLineBlock)
            If obj1.ps Is Nothing OrElse obj1.ps.Count < 2 Then
                ''当线段情况更大时
                If Math.Abs(Ps(0).X - Ps(1).X) + 0.00001 < Math.Abs(Ps(0).Y - Ps(1).Y) Then
                    If Ps(0).Y < Ps(1).Y Then
                        MinPointToY(Ps)
                    Else
                        MaxPointToY(Ps)
                    End If

                Else
                    If Ps(0).X < Ps(1).X Then
                        MinPointToX(Ps)
                    Else
                        MinPointToX(Ps)
                    End If

                End If
            Else
                ' Same choice with obj1.ps(0) and obj1.ps(1) as the reference. Example: vertices
                ' (0,10),(1,0) give |dx| 1 < |dy| 10 and a falling Y, so Ps is sorted top-down by
                ' MaxPointToY.
                If Math.Abs(obj1.ps(0).X - obj1.ps(1).X) + 0.00001 < Math.Abs(obj1.ps(0).Y - obj1.ps(1).Y) Then
                    If obj1.ps(0).Y < obj1.ps(1).Y Then
                        MinPointToY(Ps)
                    Else
                        MaxPointToY(Ps)
                    End If
                Else
                    If obj1.ps(0).X < obj1.ps(1).X Then
                        MinPointToX(Ps)
                    Else
                        MinPointToX(Ps)
                    End If
                End If

            End If


        ElseIf TypeOf Obj Is ArcBlock Then
            Dim outpt As New PointDouble
            Dim OPt As New PointDouble
            ''通过将第一个点和第二个点与圆心每隔一定的角度地判断
            Dim tempAngle As Double = 360 - CType(Obj, ArcBlock).EndAng
            Dim tempangle1 As Double = 360 - CType(Obj, ArcBlock).StartAng
            Dim Cenpt As PointDouble = GetOriginPtByMbr(Obj.DblMbr)
            Dim Radius As Double = GetRadiusByMbr(Obj.DblMbr)
            outpt = GetExtendPt(Cenpt, tempAngle, Radius)
            OPt = GetExtendPt(Cenpt, tempangle1, Radius)
            Dim tempOutPtAngle As Double = GetTowLinesAngle(outpt, OPt, Cenpt)
            Dim codeAngles() As Double = Nothing
            Dim codeIdx() As Integer = Nothing
            For i = 0 To Ps.Length - 1
                Dim curAngle As Double = GetTowLinesAngle(outpt, Ps(i), Cenpt)
                ''当上述两点在起点或是终点处时，作特殊处理
                If IsSamePoint(Ps(i), outpt) Or IsSamePoint(Ps(i), OPt) Then
                    If codeAngles Is Nothing Then
                        ReDim Preserve codeAngles(0)
                    Else
                        ReDim Preserve codeAngles(codeAngles.Length)
                    End If
                    codeAngles(codeAngles.Length - 1) = curAngle
                Else
                    If tempOutPtAngle > curAngle Then
                        If codeAngles Is Nothing Then
                            ReDim Preserve codeAngles(0)
                        Else
                            ReDim Preserve codeAngles(codeAngles.Length)
                        End If
                        codeAngles(codeAngles.Length - 1) = curAngle
                    Else
                        ''未处理
                        Continue For
                    End If
                End If
                ReDim Preserve codeIdx(codeAngles.Length - 1)
                codeIdx(codeAngles.Length - 1) = i

            Next
            If codeAngles Is Nothing Then
                Exit Sub
            End If
            For i = 0 To codeAngles.Length - 2
                For j = i To codeAngles.Length - 1
                    If codeAngles(i) > codeAngles(j) Then
                        Dim tempCodeAngle As Double = 0.0
                        tempCodeAngle = codeAngles(i)
                        codeAngles(i) = codeAngles(j)
                        codeAngles(j) = tempCodeAngle
                        Dim temppt As New PointDouble
                        temppt = Ps(codeIdx(i))
                        Ps(codeIdx(i)) = Ps(codeIdx(j))
                        Ps(codeIdx(j)) = temppt

                    Else
                        Continue For
                    End If
                Next
            Next

        Else

        End If


    End Sub
    ''' <summary>
    ''' Exchange sort into ascending Y; Y values within 0.1 count as equal and then the lower X goes
    ''' first, so for a vertical run the bottom point ends up at index 0.
    ''' </summary>
    Public Shared Sub MinPointToY(ByRef ps() As PointDouble)
        Dim num As Integer
        Dim num1 As Integer
        Dim temp As PointDouble

        num = ps.Length
        Dim num11 As Integer = num - 2
        For num1 = 0 To num11
            Dim num2 As Integer = num1 + 1
            Dim num12 As Integer = num - 1
            Dim num21 As Integer = num2
            Dim num3 As Integer = num12
            For num4 = num21 To num3
                If (Math.Abs(ps(num1).Y - ps(num4).Y) >= 0.1) Then
                    If (ps(num1).Y > ps(num4).Y) Then
                        temp = ps(num1)
                        ps(num1) = ps(num4)
                        ps(num4) = temp
                    End If
                ElseIf (ps(num1).X <= ps(num4).X) Then
                    Continue For
                Else
                    temp = ps(num1)
                    ps(num1) = ps(num4)
                    ps(num4) = temp
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Descending Y, and for Y within 0.1 the higher X first. Example: (1,0),(4,8),(2,8.05) becomes
    ''' (4,8),(2,8.05),(1,0), because 8 and 8.05 tie and X 4 beats 2.
    ''' </summary>
    Public Shared Sub MaxPointToY(ByRef ps() As PointDouble)
        Dim num As Integer
        Dim num1 As Integer
        Dim temp As PointDouble

        num = ps.Length
        Dim num11 As Integer = num - 2
        For num1 = 0 To num11
            Dim num2 As Integer = num1 + 1
            Dim num12 As Integer = num - 1
            Dim num21 As Integer = num2
            Dim num3 As Integer = num12
            For num4 = num21 To num3
                If (Math.Abs(ps(num1).Y - ps(num4).Y) >= 0.1) Then
                    If (ps(num1).Y < ps(num4).Y) Then
                        temp = ps(num1)
                        ps(num1) = ps(num4)
                        ps(num4) = temp
                    End If
                ElseIf (ps(num1).X >= ps(num4).X) Then
                    Continue For
                Else
                    temp = ps(num1)
                    ps(num1) = ps(num4)
                    ps(num4) = temp
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' 由左到右，由下到上排序
    ''' </summary>
    ''' <param name="ps"></param>
    ''' <param name="types"></param>
    ''' <remarks></remarks>
    Public Shared Sub MinPointToY(ByRef ps() As PointDouble, ByRef types() As Integer)
        ' Ordering as in the one-argument MinPointToY, with every swap repeated in types so the
        ' types stay paired with their points.
        Dim temp As PointDouble
        Dim tempType As Integer = 0
        Dim num11 As Integer
        Dim num As Integer
        num = ps.Length
        num11 = num - 2
        For num1 As Integer = 0 To num11
            Dim num2 As Integer = num1 + 1
            Dim num12 As Integer = num - 1
            For num3 As Integer = num2 To num12
                If (Math.Abs(ps(num1).Y - ps(num3).Y) >= 0.1) Then
                    If (ps(num1).Y > ps(num3).Y) Then
                        temp = ps(num1)
                        ps(num1) = ps(num3)
                        ps(num3) = temp
                        tempType = types(num1)
                        types(num1) = types(num3)
                        types(num3) = tempType
                    End If
                ElseIf (ps(num1).X <= ps(num3).X) Then
                    Continue For
                Else
                    temp = ps(num1)
                    ps(num1) = ps(num3)
                    ps(num3) = temp
                    tempType = types(num1)
                    types(num1) = types(num3)
                    types(num3) = tempType
                End If
            Next
        Next
    End Sub

    Public Shared Sub MoveByCross(ByRef pt1 As PointDouble, ByRef pt2 As PointDouble, distance As Double)
        ' Coincident points have no direction, so both are simply raised by distance in Y.
        If IsSamePoint(pt1, pt2) Then
            pt1.Y += distance
            pt2.Y += distance
        Else

            Dim angle As Double = 0
            ' The offset direction is the angle GetLineAngle reports for pt2 to pt1 plus 90
            ' degrees, converted to radians, and both points move the same distance along it. If
            ' that angle is 0, the shift is about (0, distance) since cos 90° is 0 and sin 90° is
            ' 1; a negative distance shifts to the other side.
            angle = GetLineAngle(pt2, pt1) ''线1的起始点是pt2
            angle += 90
            angle = angle * Math.PI / 180.0
            pt1.X += distance * Math.Cos(angle)
            pt1.Y += distance * Math.Sin(angle)
            pt2.X += distance * Math.Cos(angle)
            pt2.Y += distance * Math.Sin(angle)
        End If
        ConstructPointdouble(pt1)
        ConstructPointdouble(pt2)

    End Sub

    Public Shared Sub MoveByCross(ByRef OriginPt As PointDouble, StartAngle As Double, EndAngle As Double, distance As Integer)
        ' The centre moves by minus distance along the mean of the two angles through GetExtendPt;
        ' for 30 and 90 the direction is 60. The mean is not wrapped, so 350 and 10 give 180
        ' rather than 0.
        Dim tempAngle As Double = (StartAngle + EndAngle) / 2.0
        OriginPt = GetExtendPt(OriginPt, tempAngle, -distance)

    End Sub


    Public Shared Sub MoveByCross(ByRef pt1 As PointDouble, ByRef pt2 As PointDouble, distance As Integer, outpt As PointDouble)
        Dim tempAngle As Double = EnsurEddyAngle(pt1, pt2, outpt) + 90
        ' Both points are moved the same distance through GetExtendPt, along the angle
        ' EnsurEddyAngle derives from pt1, pt2 and outpt plus 90 degrees.
        pt1 = GetExtendPt(pt1, tempAngle, distance)
        pt2 = GetExtendPt(pt2, tempAngle, distance)
    End Sub
    Public Shared Function GetLeftPoint(pt1 As System.Drawing.Point, pt2 As System.Drawing.Point) As System.Drawing.Point
        ' When the X values are equal pt2 is returned, and GetRightPoint below also returns pt2 on
        ' a tie.
        If pt1.X < pt2.X Then
            Return pt1
        Else
            Return pt2
        End If
    End Function

    Public Shared Function GetRightPoint(pt1 As System.Drawing.Point, pt2 As System.Drawing.Point) As System.Drawing.Point
        If pt1.X > pt2.X Then
            Return pt1
        Else
            Return pt2
        End If
    End Function

    Public Shared Sub Getfids(fids1() As Integer, fids2() As Integer, ByRef fids() As Integer)
        ''当fids1与fids都合并了，再来重复去除重
        Dim temp As Integer() = Nothing
        ' fids2 is appended to fids1 before PickdIstinct removes duplicates. ReDim Preserve
        ' allocates a new array each time, so the caller's fids1 is not changed even though temp
        ' starts as the same reference. When fids1 is Nothing or empty, fids2 is passed to
        ' PickdIstinct directly, even if it is Nothing.
        If Not fids1 Is Nothing AndAlso fids1.Length > 0 Then
            temp = fids1
            If Not fids2 Is Nothing AndAlso fids2.Length > 0 Then
                For i = 0 To fids2.Length - 1
                    ReDim Preserve temp(temp.Length)
                    temp(temp.Length - 1) = fids2(i)
                Next
            End If
            PickdIstinct(temp, fids)

        Else
            PickdIstinct(fids2, fids)
        End If


    End Sub
    ''' <summary>
    ''' 求二条线间的夹角
    ''' </summary>
    ''' <param name="StartPt"></param>
    ''' <param name="EndPt"></param>
    ''' <param name="CrossPt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetTowLinesAngle(StartPt As PointDouble, EndPt As PointDouble, CrossPt As PointDouble) As Double
        Dim tempangle As Double = 0.0
        Dim tempangle1 As Double = 0.0
        ' Returns the sweep from the StartPt direction to the EndPt direction, both taken about
        ' CrossPt by GetLineAngle, with a negative difference wrapped once by adding 360. Example:
        ' directions 350 and 10 give 10 - 350 = -340, returned as 20; swapping StartPt and EndPt
        ' gives 340, so argument order matters.
        tempangle = GetLineAngle(StartPt, CrossPt)
        tempangle1 = GetLineAngle(EndPt, CrossPt)

        Dim retAngle As Double
        retAngle = tempangle1 - tempangle
        If retAngle < 0.0 Then
            Return retAngle + 360.0
        End If
        Return retAngle
    End Function
    ''' <summary>
    ''' 求线段1穿过圆心点求平行线1与线段2平行两线间的夹角 
    ''' </summary>
    ''' <param name="vert1"></param>
    ''' <param name="vert2"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function GetTwoDimensionalVertAngle(vert1 As PointDouble, vert2 As PointDouble) As Double
        Dim down As Double
        Dim up1 As Double
        Dim up2 As Double
        Dim down1 As Double
        Dim down2 As Double
        Dim retAngle As Double

        ' The dot product over the product of the vector lengths gives the cosine, which Acos
        ' turns into radians and then degrees, rounded to a whole degree; the result lies in
        ' 0..180 with no sign. Example: (1,0) and (1,1) give 1 / (1 × 1.414) ≈ 0.7071, so 45. A
        ' zero-length vector makes 0/0, and the result is NaN.
        down1 = vert1.X * vert2.X
        down2 = vert1.Y * vert2.Y
        down = down1 + down2 ''分子部分方法一样
        up1 = vert1.X * vert1.X + vert1.Y * vert1.Y
        up1 = Math.Sqrt(up1)  ''角度1的长度
        up2 = vert2.X * vert2.X + vert2.Y * vert2.Y
        up2 = Math.Sqrt(up2)
        Dim up As Double
        up = up1 * up2   ''分母部分
        retAngle = 180.0 * Math.Acos(down / up) / Math.PI
        retAngle = Math.Round(retAngle)
        Return retAngle
    End Function

    ''' <summary>
    ''' 求弧与线间的角度
    ''' </summary>
    ''' <param name="Orign">圆心</param>
    ''' <param name="Radius">半径</param>
    ''' <param name="StartAngle">起始角度</param>
    ''' <param name="EndAngle">终止角度</param>
    ''' <param name="pt">另一点，非切点</param>
    ''' <param name="cpt">切点</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetArcLineAngle(Orign As PointDouble, Radius As Double, StartAngle As Double, EndAngle As Double, pt As PointDouble, cpt As PointDouble) As Double
        ' The tangent direction at cpt comes from LayerObjectClass.GetTangentSlope given the arc's
        ' mean angle; a point 1000 units along it stands for the tangent ray, and the result is
        ' the sweep from that ray to pt about cpt.
        Dim tangent As Double = LayerObjectClass.GetTangentSlope(cpt, Orign, Radius, StartAngle, EndAngle, ((StartAngle + EndAngle) / 2))
        Dim otherpt As PointDouble = GetExtendPt(cpt, tangent, 1000)
        Return GetTowLinesAngle(otherpt, pt, cpt)
    End Function
    ''' <summary>
    ''' 求弧与线间的角度
    ''' </summary>
    ''' <param name="pt">线上点</param>
    ''' <param name="Orign">圆心</param>
    ''' <param name="Radius">半径</param>
    ''' <param name="StartAngle">起始角度</param>
    ''' <param name="EndAngle">终止角度</param>
    ''' <param name="cpt">切点</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetLineArcAngle(pt As PointDouble, Orign As PointDouble, Radius As Double, StartAngle As Double, EndAngle As Double, cpt As PointDouble) As Double
        ' Uses the same tangent ray as GetArcLineAngle but measures from pt to the tangent, so for
        ' a non-zero sweep a the two functions return a and 360 - a.
        Dim tangent As Double = LayerObjectClass.GetTangentSlope(cpt, Orign, Radius, StartAngle, EndAngle, ((StartAngle + EndAngle) / 2))
        Dim otherpt As PointDouble = GetExtendPt(cpt, tangent, 1000)
        Return GetTowLinesAngle(pt, otherpt, cpt)
    End Function
    ''' <summary>
    ''' 求三点中依中点的角度
    ''' </summary>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    ''' <param name="Cpt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetConnerAngle(pt1 As PointDouble, pt2 As PointDouble, Cpt As PointDouble) As Double
        Dim tempangle As Double = GetTowLinesAngle(pt1, pt2, Cpt)
        ' Folds the 0–360 sweep into 0–180 so that the order of pt1 and pt2 does not matter; a
        ' sweep of 270 is returned as 90.
        If tempangle > 180 Then
            tempangle = 360 - tempangle
        End If
        Return tempangle
    End Function
    ''' <summary>
    ''' 得到圆弧曲线上的角度 求二条线时，一条是固定线，另一条是变化的
    ''' </summary>
    ''' <param name="ori">圆心</param>
    ''' <param name="r">半径</param>
    ''' <param name="sAng">起始角度</param>
    ''' <param name="eAng">终止角度</param>
    ''' <param name="pt">所求点</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetArcAngleByPt(ori As PointDouble, r As Double, sAng As Double, eAng As Double, pt As PointDouble) As Double
        Dim Orign As PointDouble = ori
        Dim Radius As Double = r
        Dim StartAngle As Double = sAng
        Dim EndAngle As Double = eAng

        ' The points on the circle at the start and end angles are the fixed references for the
        ' sweeps below.
        Dim extSAng As PointDouble = GetExtendPt(Orign, StartAngle, Radius)
        Dim extEndAngle As PointDouble = GetExtendPt(Orign, EndAngle, Radius)
        ''求起始角至另一个起始点的角度
        Dim startToPtAngle As Double = GetTowLinesAngle(extSAng, pt, Orign)
        ''求起始角至终止角的角度值
        Dim startToendAngle As Double = EndAngle - StartAngle
        ' When pt's sweep from the start point lies within the span eAng - sAng plus 0.5 degrees
        ' of slack, the result is sAng plus that sweep. The span is not wrapped, so it is negative
        ' when eAng is below sAng.
        If startToPtAngle <= startToendAngle + 0.5 Then
            Return sAng + startToPtAngle
        End If
        ''继续求其它的角度值
        Dim s1ToPtAngle As Double
        Dim ptToE1Angle As Double
        ' Outside the span pt is assigned to the nearer end: a sweep back of 10 from the start
        ' against 50 past the end returns sAng - 10, and the reverse would return eAng + 10, so
        ' results can fall below sAng or above eAng.
        s1ToPtAngle = GetTowLinesAngle(pt, extSAng, ori)
        ptToE1Angle = GetTowLinesAngle(extEndAngle, pt, ori)
        If s1ToPtAngle < ptToE1Angle Then
            Return sAng - s1ToPtAngle
        Else
            Return eAng + ptToE1Angle
        End If
    End Function

    Public Shared Function IsOnLine(target As PointDouble, pt1 As PointDouble, pt2 As PointDouble) As Boolean
        ' Matching either endpoint counts directly; otherwise the target is on the line when
        ' GetPtToLine reports a distance under 1 unit.
        If IsSamePoint(target, pt1) Or IsSamePoint(target, pt2) Then
            Return True
        End If
        Dim Distan As Double = GetPtToLine(pt1, pt2, target)
        If Distan < 1 Then
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsLineOnArc(pt1 As PointDouble, pt2 As PointDouble, arcObj As ArcBlock) As Boolean
        If IsSamePoint(pt1, pt2) Then
            Return False
        End If

        Dim Orign As PointDouble = GetOriginPtByMbr(arcObj.DblMbr)
        Dim Radius As Double = GetRadiusByMbr(arcObj.DblMbr)

        ' The stored end and start angles are mapped to 360 minus each, as in OrderLineArc and
        ' IsOnArc, and IsBreakArc receives that mirrored span.
        Dim Startangle As Double = 360 - arcObj.EndAng
        Dim EndAngle As Double = 360 - arcObj.StartAng
        Dim ptM As PointDouble
        ' Checking the midpoint as well as the ends rejects most chords, whose endpoints can both
        ' sit on the circle while their middle lies inside it by more than the 2-unit band.
        ptM.X = (pt1.X + pt2.X) / 2
        ptM.Y = (pt1.Y + pt2.Y) / 2
        ' Both ends and the midpoint must be within 2 units of the circle, since WCValue is 0.
        ' The midpoint must also fall within the arc's angular span.
        If IsONCirle(pt1, Orign, Radius, 0) AndAlso IsONCirle(pt2, Orign, Radius, 0) AndAlso IsONCirle(ptM, Orign, Radius, 0) AndAlso IsBreakArc(Orign, Radius, Startangle, EndAngle, ptM) Then
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsArcOnLine(pt1 As PointDouble, pt2 As PointDouble, arcObj As ArcBlock) As Boolean
        ' A zero-length segment or an arc whose begin and end points coincide returns False;
        ' otherwise the arc's begin, middle and end must all pass IsOnSect against pt1–pt2, so the
        ' arc must lie along the segment within 1 unit.
        If IsSamePoint(pt1, pt2) Then
            Return False
        End If

        Dim ptT As New PointDouble

        Dim ptM As PointDouble = GetLineArcMiddlePoint(arcObj)
        Dim pt3 As New PointDouble
        Call arcObj.GetBegEndPoint(ptT, pt3)
        If IsSamePoint(ptT, pt3) Then
            Return False
        End If

        If IsOnSect(ptT, pt1, pt2) AndAlso IsOnSect(ptM, pt1, pt2) AndAlso IsOnSect(pt3, pt1, pt2) Then
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsOnArc(target As PointDouble, arcObj As ArcBlock) As Boolean
        Dim pt1 As PointDouble, p2 As PointDouble
        Call arcObj.GetBegEndPoint(pt1, p2)

        Dim Orign As PointDouble = GetOriginPtByMbr(arcObj.DblMbr)
        Dim Radius As Double = GetRadiusByMbr(arcObj.DblMbr)

        ' Angular membership is left to IsBreakArc with the mirrored span; the radial check here
        ' allows 1 unit, tighter than the 2 units of IsONCirle.
        Dim Startangle As Double = 360 - arcObj.EndAng
        Dim EndAngle As Double = 360 - arcObj.StartAng
        If IsBreakArc(Orign, Radius, Startangle, EndAngle, target) Then
            Dim Distan As Double = CalcDistance(target, Orign)
            If Math.Abs(Distan - Radius) < 1 Then
                Return True
            End If
        End If

        Return False
    End Function
    ''' <summary>
    ''' 偏差在2以内算是同一圆上的,2用此值来用定义。
    ''' </summary>
    ''' <param name="target"></param>
    ''' <param name="Orign"></param>
    ''' <param name="r"></param>
    ''' <param name="WCValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsONCirle(target As PointDouble, Orign As PointDouble, r As Double, WCValue As Integer) As Boolean
        Dim Distan As Double = CalcDistance(target, Orign)

        ' The band is 2 plus WCValue units around the radius: with r 100 and a distance of 101.5
        ' the test passes at WCValue 0 and fails at WCValue -1, where the band shrinks to 1.
        If Math.Abs(Distan - r) < 2 + WCValue Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    '''偏差在2以内算是同一圆上的
    ''' 
    '''证A点弧距大于B点弧距，且小于圆周-A点弧距
    ''' 值越小，精度越高
    ''' </summary>
    ''' <param name="target"></param>
    ''' <param name="Orign"></param>
    ''' <param name="r"></param>
    ''' <param name="sAng">起始角度</param>
    ''' <param name="eAng"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsOnArc(target As PointDouble, Orign As PointDouble, r As Double, sAng As Double, eAng As Double, WCValue As Integer) As Boolean
        Dim Distan As Double = CalcDistance(target, Orign)
        ' Same radial band as IsONCirle; the arc-length checks below are reached only for points
        ' inside it.
        If Not (Math.Abs(Distan - r) < 2 + WCValue) Then
            Return False
        End If

        Dim arcLen As Double  ''弧度长度
        arcLen = GetArcLen(Orign, r, sAng, eAng)

        Dim slopeAngle As Double
        slopeAngle = GetLineAngle(target, Orign)
        ' The target angle is raised by 360 when below sAng so the sweep from sAng is measured
        ' forwards; with sAng 300 and a target at 10 degrees the measured end is 370, 70 degrees
        ' past the start.
        If slopeAngle < sAng Then
            slopeAngle = slopeAngle + 360
        End If
        Dim tempArcLen As Double
        tempArcLen = GetArcLen(Orign, r, sAng, slopeAngle)
        ' Arc-length tests: within 2 of the start, within the arc length plus 2, or within 2 of a
        ' full circumference (just short of wrapping back to the start) all count as on the arc,
        ' so both ends get 2 units of slack.
        If tempArcLen < 0.0 Then
            Return False
        ElseIf tempArcLen < 2 Then
            Return True
        ElseIf tempArcLen < arcLen + 2.0 Then
            Return True
        Else
            Dim circleLen As Double
            circleLen = GetArcLen(Orign, r, 0, 360)
            If circleLen - tempArcLen <= 2.0 Then
                Return True
            Else
                Return False
            End If

        End If
    End Function

    ''' <summary>
    ''' Like IsOnArc but strictly interior: after the radial check, points within 2 units of arc
    ''' length from either end are rejected, and no wrap-around allowance is made.
    ''' </summary>
    Public Shared Function IsINArc(target As PointDouble, Orign As PointDouble, r As Double, sAng As Double, eAng As Double, Optional WCValue As Integer = 0) As Boolean
        Dim Distan As Double = CalcDistance(target, Orign)
        If Not (Math.Abs(Distan - r) < 2 + WCValue) Then
            Return False
        End If

        Dim arcLen As Double  ''弧度长度
        arcLen = GetArcLen(Orign, r, sAng, eAng)

        Dim slopeAngle As Double
        slopeAngle = GetLineAngle(target, Orign)
        If slopeAngle < sAng Then
            slopeAngle = slopeAngle + 360
        End If
        Dim tempArcLen As Double
        tempArcLen = GetArcLen(Orign, r, sAng, slopeAngle)
        If tempArcLen < 2.0 Then
            Return False
        ElseIf tempArcLen < arcLen - 2.0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function IsOnSect(target As PointDouble, pt1 As PointDouble, pt2 As PointDouble) As Boolean
        ' IsOnLine bounds only the distance to the line, so the target must also lie between the
        ' endpoints along the segment's longer axis, with 1 unit of slack. VB's And binds tighter
        ' than Or, so each test reads as (within pt1..pt2) Or (within pt2..pt1) and accepts either
        ' endpoint order. Example: pt1 (0,0) and pt2 (0,10) are steep, and a target at (0,10.5)
        ' passes because 10.5 is no more than pt2.Y + 1.
        If IsOnLine(target, pt1, pt2) Then
            Dim dist As Double
            dist = CalcDistance(pt1, pt2)

            If Math.Abs(pt1.X - pt2.X) < Math.Abs(pt1.Y - pt2.Y) Then
                If (target.Y >= pt1.Y - 1 And target.Y <= pt2.Y + 1) Or (target.Y + 1) >= pt2.Y And target.Y <= (pt1.Y + 1) Then
                    Return True
                End If
            Else
                If (target.X + 1 >= pt1.X And target.X <= pt2.X + 1) Or (target.X + 1 >= pt2.X And target.X <= pt1.X + 1) Then
                    Return True
                End If
            End If
        Else
            Return False
        End If
        Return False
    End Function
End Class
