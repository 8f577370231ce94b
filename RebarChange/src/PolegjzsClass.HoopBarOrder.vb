' Orders drawing objects by position and traces a loop of objects around a hoop or ring outline.
' OrderSameLineObjs turns each group of objects into midpoints, sorts them with the array form of
' Orderps and stores the sorted ids. GetOrderfids joins those sorted id arrays into one array.
' GetRectfids2 moves the outline, gathers the nearby objects on layer fno and walks from point to
' point to build an ordered id list. The private GetMbrValue builds the search box when the
' outline is a single segment.
Imports CadLib
Imports CadLib.CadCore
Imports CadLib.CADMath
Imports CadLib.CADDataTypeClass
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlTypes
Imports GraphicsMathLib.ComponentMath
Imports GraphicsMathLib
Partial Public Class PolegjzsClass

    ''' <summary>
    ''' Each item of sameLineCol is a Collection of fidObj. Every object is reduced to the midpoint
    ''' of its begin and end points, and orderLineObjCol gets one sorted Integer() of fids per
    ''' group, in group order. A new Collection replaces whatever the caller passed in.
    ''' </summary>
    Private Sub OrderSameLineObjs(sameLineCol As Collection, ByRef orderLineObjCol As Collection)

        If sameLineCol Is Nothing Then Exit Sub

        orderLineObjCol = New Collection

        Dim icount As Integer
        Dim i As Integer

        icount = sameLineCol.Count
        For i = 1 To icount

            Dim ps() As PointDouble = Nothing
            Dim fids() As Integer = Nothing

            Dim linecol As Collection
            linecol = sameLineCol(i)

            For j As Integer = 1 To linecol.Count
                Dim fobj As fidObj
                fobj = linecol(j)
                Dim gptpt As PointDouble
                Dim pt1 As PointDouble = Nothing
                Dim pt2 As PointDouble = Nothing

                fobj.obj.GetBegEndPoint(pt1, pt2)

                ' The midpoint stands for the whole object, so objects on one line are ranked by
                ' their centres.
                gptpt = New PointDouble((pt1.X + pt2.X) / 2.0, (pt1.Y + pt2.Y) / 2.0)

                If ps Is Nothing Then
                    ReDim ps(0)
                    ReDim fids(0)
                Else


                    ReDim Preserve ps(UBound(ps) + 1)
                    ReDim Preserve fids(UBound(fids) + 1)
                End If
                ps(UBound(ps)) = gptpt
                fids(UBound(fids)) = fobj.fid
            Next

            ' ps and fids are sorted together so that each fid stays paired with its midpoint. An
            ' empty group leaves both Nothing and adds Nothing to the result.
            Orderps(ps, fids)

            orderLineObjCol.Add(fids)
        Next

    End Sub
    ''' <summary>
    ''' Sorts the integers in place, smallest first, by comparing each slot with every later slot
    ''' and swapping. With n items this makes n(n-1)/2 comparisons, and a Nothing array is left
    ''' alone.
    ''' </summary>
    Private Sub OrderAngle(ByRef Angles As Integer())
        If Angles Is Nothing Then Exit Sub

        Dim x As Integer
        Dim i1 As Integer

        For x = 0 To Angles.Length - 2 Step 1

            For i1 = x + 1 To Angles.Length - 1 Step 1

                If Angles(x) > Angles(i1) Then
                    Dim axx As Integer
                    axx = Angles(x)
                    Angles(x) = Angles(i1)
                    Angles(i1) = axx
                End If
            Next

        Next

    End Sub
    ''' <summary>
    ''' Sorts points in place, smallest first, and applies every swap to fids as well, so fids must
    ''' be at least as long as ps. Fewer than two points are left as they are.
    ''' </summary>
    Private Sub Orderps(ByRef ps As PointDouble(), ByRef fids As Integer())
        If ps Is Nothing Then Exit Sub

        Dim x As Integer
        Dim i As Integer

        If ps.Length < 2 Then Exit Sub

        ' Only the first two points pick the axis. If their X values differ by less than 2, the
        ' group counts as vertical and is sorted by Y; otherwise it is sorted by X. For example,
        ' (10,50) and (11,20) give a sort by Y.
        If Math.Abs(ps(0).X - ps(1).X) < 2 Then

            '线段垂直 以Y值排序

            For x = 0 To ps.Length - 2 Step 1

                For i = x + 1 To ps.Length - 1 Step 1

                    If ps(x).Y > ps(i).Y Then
                        Dim axx As PointDouble
                        axx = ps(x)
                        ps(x) = ps(i)
                        ps(i) = axx

                        Dim aivx As Integer
                        aivx = fids(x)
                        fids(x) = fids(i)
                        fids(i) = aivx
                    End If
                Next

            Next

        Else

            For x = 0 To ps.Length - 2 Step 1

                For i = x + 1 To ps.Length - 1 Step 1

                    If ps(x).X > ps(i).X Then
                        Dim axx As PointDouble
                        axx = ps(x)
                        ps(x) = ps(i)
                        ps(i) = axx

                        Dim aivx As Integer
                        aivx = fids(x)
                        fids(x) = fids(i)
                        fids(i) = aivx
                    End If
                Next

            Next
        End If

    End Sub
    ''' <summary>
    ''' Appends every id from the ordered line arrays to orderfids, line by line, keeping the order
    ''' inside each line. If orderfids already holds ids, the new ones go after them.
    ''' </summary>
    Private Sub GetOrderfids(orderlineObjCol As Collection, ByRef orderfids As Integer())
        If orderlineObjCol Is Nothing Then Exit Sub

        Dim icount As Integer
        Dim i As Integer
        Dim j As Integer

        icount = orderlineObjCol.Count
        For i = 1 To icount
            Dim lineFids As Integer()


            lineFids = orderlineObjCol(i)

            For j = 0 To lineFids.Length - 1
                If orderfids Is Nothing Then
                    ReDim orderfids(0)
                Else
                    ReDim Preserve orderfids(UBound(orderfids) + 1)
                End If

                orderfids(UBound(orderfids)) = lineFids(j)
            Next

        Next

    End Sub
    ''' <summary>
    ''' Puts the two points in order in place, using the same axis rule as the array form. Nearly
    ''' vertical pairs (X within 2) get the lower Y first; all others get the smaller X first.
    ''' </summary>
    Private Sub Orderps(ByRef pt1 As PointDouble, ByRef pt2 As PointDouble)
        If Math.Abs(pt1.X - pt2.X) < 2 Then

            If pt1.Y > pt2.Y Then
                Dim pttmp As PointDouble
                pttmp = pt1
                pt1 = pt2
                pt2 = pttmp

            End If

        Else
            If pt1.X > pt2.X Then
                Dim pttmp As PointDouble
                pttmp = pt1
                pt1 = pt2
                pt2 = pttmp

            End If

        End If

    End Sub
    ''' <summary>
    ''' Returns True only when at least one id is found and, among more than three traced points,
    ''' some point lies off the direction from the first point to the second. On return refids holds
    ''' the traced ids in walk order.
    ''' </summary>
    Public Function GetRectfids2(gjObj As GraphicsBlock, zjr As Double, midpt As PointDouble, ByRef refids As Integer()) As Boolean
        ' GetMoveObj receives the length and angle of the vector from this fixed far point to
        ' midpt, and the moved copy replaces gjObj for the rest of the function.
        Dim farpt As New PointDouble(5000000, 5000000)

        Dim len As Double = OrderClass.CalcDistance(midpt, farpt)


        Dim angle As Double = GetLineAngle(farpt, midpt)

        Dim movobj As GraphicsBlock = Nothing
        Call GraphicsMathLib.LayerObjectClass.GetMoveObj(gjObj, len, angle, movobj)

        gjObj = movobj


        Dim orderobj As GraphicsBlock = Nothing

        Dim modmbr As New CadLib.MBRVar

        ' A union with one member is read as a single polyline segment. Its search box is a band
        ' 3*zjr+1 wide on each side of the segment. Any other shape uses its own bounding box.
        If TypeOf gjObj Is UnionBlock Then
            If CType(gjObj, UnionBlock).data.Count = 1 Then
                Dim apt1 As New CadLib.PointDouble
                Dim apt2 As New CadLib.PointDouble

                Call CType(CType(gjObj, UnionBlock).data(1), PolyLineBlock).GetBegEndPoint(apt1, apt2)

                Call GetMbrValue(apt1, apt2, zjr * 3, modmbr)

            Else
                Call GraphicsMathLib.LayerObjectClass.GetMbrValue(gjObj, modmbr)
            End If

        Else
            Call GraphicsMathLib.LayerObjectClass.GetMbrValue(gjObj, modmbr)
        End If

        Dim fids() As Integer = Nothing

        ' Only objects on layer fno inside the box are candidates. If none are found the function
        ' returns False.
        Call CadObj.GetLayerObj(fno, modmbr.XMin, modmbr.YMin, modmbr.XMax, modmbr.YMax, fids, True)

        If fids Is Nothing Then Return False

        Dim ptcol As New Collection
        Dim fidcol As New Collection
        For Each fid In fids
            Dim [cobj] As GraphicsBlock = CadObj.GetObjValue(fno, fid)
            Dim cobjpt As PointDouble = GetOriginPtByMbr([cobj].DblMbr)
            Dim lens As Double = GraphicsMathLib.ComponentMath.GetPtToObjMinLen(cobjpt, gjObj)
            ' Each object is represented by the origin point of its bounding box, and objects
            ' farther than 3*zjr from the moved outline are dropped. ptcol and fidcol stay
            ' parallel, so index i in one matches index i in the other.
            If lens > zjr * 3 Then
                Continue For
            End If


            fidcol.Add(fid)
            ptcol.Add(cobjpt)

        Next

        Dim minpt As New PointDouble, minpt1 As New PointDouble
        Dim rjs As Double = 360
        ' Ellipses and unions of four or more members are treated as closed rings. The walk starts
        ' at the point with the smallest X, and a point with exactly the same X does not replace
        ' it.
        If TypeOf gjObj Is EllipseBlock OrElse (TypeOf gjObj Is UnionBlock AndAlso CType(gjObj, UnionBlock).data.Count >= 4) Then
            Dim dblTemp1 As Double = Double.MaxValue
            For i As Integer = 1 To ptcol.Count
                Dim xpt As PointDouble = ptcol(i)
                If xpt.X < dblTemp1 Then

                    dblTemp1 = xpt.X
                    minpt = xpt
                End If
            Next

            ' The second point is the one whose direction from the start makes the smallest angle
            ' with the straight-down ray. When two angles are within 2 degrees, the point nearer
            ' the start wins.
            Dim ypt As PointDouble = GetExtendPt(minpt, 270, 1000)

            For i As Integer = 1 To ptcol.Count
                Dim xpt As PointDouble = ptcol(i)
                If GraphicsMathLib.ComponentMath.IsSamePoint(xpt, minpt) Then Continue For
                Dim d As Double = GetTowLinesAngle(ypt, xpt, minpt)
                If d < rjs Then
                    rjs = d
                    minpt1 = xpt
                ElseIf CADComponentMath.IsSameAngle1(d, rjs, 2) Then
                    Dim dblLen1 As Double = OrderClass.CalcDistance(xpt, minpt)
                    Dim dblLen2 As Double = OrderClass.CalcDistance(minpt1, minpt)
                    If dblLen1 < dblLen2 Then
                        minpt1 = xpt
                    End If
                End If
            Next

        Else
            ' For other shapes the two points farthest apart become the pair. Because only
            ' strictly shorter distances are skipped, a later pair of equal length replaces an
            ' earlier one.
            Dim maxlens As Double = Double.MinValue
            For i As Integer = 1 To ptcol.Count
                Dim pti As PointDouble = ptcol(i)
                For j As Integer = i + 1 To ptcol.Count
                    Dim ptj As PointDouble = ptcol(j)
                    Dim lens As Double = GraphicsMathLib.ComponentMath.CalcDistance(pti, ptj)
                    If lens < maxlens Then
                        Continue For
                    End If

                    maxlens = lens
                    minpt = pti
                    minpt1 = ptj
                Next
            Next
        End If
        '取minpt minpt1两点右方所有点中，夹角最小点作为第三点

        Dim anotherptcol As New Collection

        anotherptcol.Add(minpt)
        anotherptcol.Add(minpt1)
        Dim xxj As Integer = 0

        rjs = 360

        Dim childpt1 As New PointDouble
        If TypeOf gjObj Is EllipseBlock OrElse (TypeOf gjObj Is UnionBlock AndAlso CType(gjObj, UnionBlock).data.Count >= 4) Then
            ' Each pass adds the next point after the last two in the walk. It ends when every
            ' point has been added and the start has been reached again, when a set of fewer than
            ' four points has all been added, or when the last point equals the first.
            Do While True
                If ptcol.Count + 1 = anotherptcol.Count OrElse (ptcol.Count < 4 AndAlso ptcol.Count = anotherptcol.Count) Then Exit Do

                xxj += 1
                ' When a pass finds no candidate the walk does not change, so this 200-pass limit
                ' is what ends the loop in that case.
                If xxj > 200 Then Exit Do
                rjs = 360

                Dim mptcol As CadLib.PointDouble = anotherptcol(anotherptcol.Count)

                Dim minpttmp As CadLib.PointDouble = anotherptcol(1)

                If GraphicsMathLib.ComponentMath.IsSamePoint(mptcol, minpttmp, 2) Then Exit Do

                Dim mptcol1 As CadLib.PointDouble = anotherptcol(anotherptcol.Count - 1)

                Dim fpt As CadLib.PointDouble = anotherptcol(anotherptcol.Count)

                For i As Integer = 1 To ptcol.Count

                    Dim mpt As CadLib.PointDouble = ptcol(i)
                    If GraphicsMathLib.ComponentMath.IsSamePoint(mpt, mptcol1) Then Continue For
                    If GraphicsMathLib.ComponentMath.IsSamePoint(mpt, fpt) Then Continue For

                    If CADComponentMath.IsBreakLine(fpt, mpt, mptcol1, 2) Then Continue For

                    Dim d As Double = GetTowLinesAngle(mptcol1, mpt, fpt)
                    ' The angle at the current point between the previous point and the candidate
                    ' must be at least 90 degrees. This rules out sharp turns back toward where
                    ' the walk came from.
                    If d < 90 Then Continue For

                    ' The candidate with the smallest such angle wins. A candidate within 2
                    ' degrees of the best is kept only if IsBreakLine reports it with the current
                    ' best, and then the one closer to the current point wins. The first candidate
                    ' is taken whenever childpt1 is still empty.
                    If (Not CADComponentMath.IsSameAngle1(d, rjs, 2) AndAlso d < rjs AndAlso Not CADComponentMath.IsBreakLine(childpt1, fpt, mpt, 2)) OrElse (d < rjs AndAlso GraphicsMathLib.ComponentMath.IsPtDblNothing(childpt1)) Then
                        rjs = d
                        childpt1 = mpt
                    ElseIf CADComponentMath.IsBreakLine(childpt1, fpt, mpt, 2) Then

                        Dim dblLen1 As Double = OrderClass.CalcDistance(mpt, fpt)
                        Dim dblLen2 As Double = OrderClass.CalcDistance(childpt1, fpt)
                        If dblLen1 < dblLen2 Then
                            childpt1 = mpt
                        End If
                    End If

                Next

                ' childpt1 is reset after each addition so that IsPtDblNothing can tell whether
                ' the next pass found anything.
                If GraphicsMathLib.ComponentMath.IsPtDblNothing(childpt1) Then


                Else
                    anotherptcol.Add(childpt1)
                    childpt1 = New PointDouble
                End If

            Loop

        End If
        If anotherptcol.Count = 0 Then Return False

        refids = Nothing
        Dim refpts() As PointDouble = Nothing

        ' Each walked point is mapped back to the fid of the first matching entry in ptcol. A
        ' point with no match is dropped, and a walk that closes on its start lists the start's
        ' fid twice.
        For i As Integer = 1 To anotherptcol.Count
            Dim pt As PointDouble = anotherptcol(i)
            For j As Integer = 1 To ptcol.Count
                Dim cobjpt As PointDouble = pt
                Dim pt1 As PointDouble = ptcol(j)
                If GraphicsMathLib.ComponentMath.IsSamePoint(cobjpt, pt1) Then
                    If refids Is Nothing Then
                        ReDim refids(0)
                        ReDim refpts(0)
                    Else
                        ReDim Preserve refpts(UBound(refpts) + 1)
                        ReDim Preserve refids(UBound(refids) + 1)
                    End If

                    refids(UBound(refids)) = fidcol(j)
                    refpts(UBound(refpts)) = pt1

                    Exit For
                End If

            Next

        Next

        Dim isShunWise As Boolean

        '获取顺时针
        isShunWise = False
        ' Each point's direction from refpts(0) is compared with the direction to refpts(1). The
        ' flag turns True at the first point whose direction differs, so it stays False when there
        ' are three or fewer points.
        If refpts IsNot Nothing AndAlso refpts.Length > 3 Then

            Dim angle1 As Double = GetLineAngle(refpts(0), refpts(1))

            For Each pt In refpts

                Dim angle2 As Double = GetLineAngle(refpts(0), pt)
                If GraphicsMathLib.ComponentMath.IsSameAngle(angle1, angle2) Then

                Else

                    isShunWise = True
                    Exit For
                End If

            Next

        Else
            isShunWise = False

        End If

        If refpts Is Nothing Then Return False

        ' When there are more than 10 points, any inner point that IsOnSect places on the segment
        ' between its two original neighbours is removed, and the first and last points are always
        ' kept. Only refids gets the reduced list; refpts is not changed.
        If refpts.Length > 2 * 5 Then

            Dim halffids(0) As Integer
            halffids(0) = refids(0)
            Dim halfpts(0) As PointDouble
            halfpts(0) = refpts(0)

            For i As Integer = 1 To refpts.Length - 2
                Dim pt0 As PointDouble = refpts(i - 1)
                Dim pt As PointDouble = refpts(i)
                Dim pt1 As PointDouble = refpts(i + 1)
                If IsOnSect(pt, pt0, pt1) = True Then


                Else


                    ReDim Preserve halfpts(UBound(halfpts) + 1)
                    ReDim Preserve halffids(UBound(halffids) + 1)

                    halfpts(UBound(halfpts)) = refpts(i)
                    halffids(UBound(halffids)) = refids(i)

                End If

            Next

            ReDim Preserve halfpts(UBound(halfpts) + 1)
            ReDim Preserve halffids(UBound(halffids) + 1)

            halfpts(UBound(halfpts)) = refpts(refpts.Length - 1)
            halffids(UBound(halffids)) = refids(refids.Length - 1)
            refids = halffids

        End If

        If refids Is Nothing Then Return False
        ' A list in which every point runs along one direction from the first point returns False,
        ' even though refids has already been filled.
        If isShunWise = False Then Return False

        Return True

    End Function
    ''' <summary>
    ''' Shifts two copies of the segment sideways by zjr+1, one to each side, and returns the
    ''' bounding box that covers both copies. With zjr = 3*r this gives a box reaching 3r+1 on each
    ''' side of the segment.
    ''' </summary>
    Private Sub GetMbrValue(pt1 As PointDouble, pt2 As PointDouble, zjr As Double, ByRef mbr As CadLib.MBRVar)

        Dim pts1(1) As PointDouble
        pts1(0) = pt1
        pts1(1) = pt2
        Dim pts2(1) As PointDouble
        pts2(0) = pt1
        pts2(1) = pt2

        Call GraphicsMathLib.ComponentMath.MoveByCross(pts1(0), pts1(1), zjr + 1)
        Call GraphicsMathLib.ComponentMath.MoveByCross(pts2(0), pts2(1), -zjr - 1)

        Call GraphicsMathLib.LayerObjectClass.GetMbrValue(pts1, pts2, mbr)

    End Sub

End Class
