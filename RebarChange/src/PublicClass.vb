' Orders CAD geometry so later code can walk points, lines, arcs and beam or wall outlines in a
' fixed direction. Most routines choose an axis from a direction angle in degrees. Within a small
' tolerance of 90 or 270 the items are ranked by ascending Y, and otherwise by ascending X. The
' sorts are in-place exchange sorts: slot i is compared with every later slot and swapped when a
' predicate says it belongs later, so each outer pass settles one slot. Point ordering allows 2
' degrees and the line comparisons allow 1 degree, and PublicClass holds the shape records the
' girder and wall sorts read.
Imports CadLib
Imports GraphicsMathLib

''' <summary>
''' All members are Shared and the class keeps no state, so the routines need no setup or call
''' order.
''' </summary>
Public Class OrderClass
    ''' <summary>
    ''' Swaps the caller's two variables when needed so pt1 ends up as the lower point of a
    ''' near-vertical pair (within 2 degrees of 90 or 270) or the left point otherwise; ties leave
    ''' them as given.
    ''' </summary>
    Shared Sub PtOrder(ByRef pt1 As PointDouble, ByRef pt2 As PointDouble)
        ' Copies are taken first because pt1 is overwritten before pt2 is assigned.
        Dim p1 As PointDouble = pt1
        Dim p2 As PointDouble = pt2
        Dim angle As Double = ComponentMath.GetLineAngle(pt1, pt2)
        If Math.Abs(angle - 90) < 2 OrElse Math.Abs(angle - 270) < 2 Then
            If pt1.Y > pt2.Y Then
                pt1 = p2
                pt2 = p1
            End If
        Else
            If pt1.X > pt2.X Then
                pt1 = p2
                pt2 = p1
            End If
        End If
    End Sub


    ''' <summary>
    ''' Returns the begin and end points of both blocks as one 4-point array sorted along lineObj1's
    ''' own direction, since PtOrder reads the angle from ps(0) and ps(1).
    ''' </summary>
    Public Shared Sub GetOrderPs(ByVal lineObj1 As GraphicsBlock, ByVal lineObj2 As GraphicsBlock, ByRef ps() As PointDouble)
        Dim Pt1 As PointDouble = New PointDouble
        Dim Pt12 As PointDouble = New PointDouble
        lineObj1.GetBegEndPoint(Pt1, Pt12)
        Dim Pt2 As PointDouble = New PointDouble
        Dim Pt22 As PointDouble = New PointDouble
        lineObj2.GetBegEndPoint(Pt2, Pt22)
        ' ReDim discards whatever array the caller passed in.
        ReDim ps(3)
        ps(0) = Pt1
        ps(1) = Pt12
        ps(2) = Pt2
        ps(3) = Pt22
        PtOrder(ps)
    End Sub
    ''' <summary>
    ''' Orders LineType items with Compare, which returns True when the line in slot i belongs after
    ''' the one in slot j; after each pass the line settled in slot i also has its endpoints ordered
    ''' by the two-point PtOrder.
    ''' </summary>
    Public Shared Sub LineSort(ByRef linelist As ArrayList)
        If linelist Is Nothing Then
            Exit Sub
        End If
        If linelist.Count <= 1 Then
            Exit Sub
        End If
        Dim temp As Object
        For i As Integer = 0 To linelist.Count - 2

            Dim line As LineType = CType(linelist(i), LineType)
            For j As Integer = i + 1 To linelist.Count - 1
                Dim secondline As LineType = CType(linelist(j), LineType)
                If Compare(line.Pt1, line.Pt2, secondline.Pt1, secondline.Pt2) Then
                    temp = linelist(i)
                    linelist(i) = linelist(j)
                    linelist(j) = temp
                    ' Refreshes the held line so the rest of the inner loop compares against the
                    ' item just moved into slot i.
                    line = CType(linelist(i), LineType)
                End If
            Next
            ' The item is read out, its endpoints are ordered, and it is written back; the last
            ' slot is outside the loop range, so its endpoints keep their original order.
            Dim TmpLine As LineType = CType(linelist(i), LineType)
            PtOrder(TmpLine.Pt1, TmpLine.Pt2)
            linelist(i) = TmpLine

        Next

    End Sub

    ''' <summary>
    ''' 平行线排序
    ''' </summary>
    ''' <param name="linelist"></param>
    ''' <remarks></remarks>
    Public Shared Sub ParallelLineSort(ByRef linelist As ArrayList)
        If linelist Is Nothing Then
            Exit Sub
        End If
        If linelist.Count <= 1 Then
            Exit Sub
        End If
        Dim legthpt1 As PointDouble
        Dim pt1 As PointDouble

        ' Only the first two lines build the reference: pt1 is the first line's start, and
        ' legthpt1 is what NormalLineInterSect returns for that start against the second line, so
        ' pt1 to legthpt1 is the line every start point is measured along.
        Dim line As LineType = CType(linelist(0), LineType)
        Dim secondline As LineType = CType(linelist(1), LineType)
        ''''''''''''''''''''''''''''''''''''''''''
        pt1 = line.Pt1
        legthpt1 = ComponentMath.NormalLineInterSect(line.Pt1, secondline.Pt1, secondline.Pt2)

        '''''''''''''''''''''''''''''''''中点代替坐标点
        Dim orderpts(linelist.Count - 1) As PointType
        ' Each line's start point is mapped onto the reference line and stored as a PointType
        ' whose Tag carries the line itself, so sorting the points carries the lines with them.
        For i As Integer = 0 To linelist.Count - 1
            Dim linei As LineType = CType(linelist(i), LineType)
            Dim ptw As PointDouble = linei.Pt1
            ptw = ComponentMath.NormalLineInterSect(ptw, pt1, legthpt1)

            Dim ptt As New PointType
            ptt.X = ptw.X
            ptt.Y = ptw.Y
            ptt.Tag = linelist(i)
            orderpts(i) = ptt
        Next
        ' PtOrder picks its axis from the first two mapped points; the caller's list is then
        ' cleared and refilled from the Tags in sorted order.
        PtOrder(orderpts)
        linelist.Clear()
        For Each ptt As PointType In orderpts
            linelist.Add(ptt.Tag)
        Next
    End Sub
    ''' <summary>
    ''' 平行线排序
    ''' </summary>
    ''' <param name="linelist"></param>
    ''' <remarks></remarks>
    Public Shared Sub ParallelLineSort(ByRef linelist As List(Of GraphicsBlock))
        If linelist Is Nothing Then Exit Sub
        If linelist.Count <= 1 Then Exit Sub

        ' Same procedure for polylines: every element is cast to PolyLineBlock, the first two
        ' supply ps(0) and ps(1) for the reference, and each element's ps(0) is its sort point.
        Dim line As PolyLineBlock = CType(linelist(0), PolyLineBlock)
        Dim secondline As PolyLineBlock = CType(linelist(1), PolyLineBlock)
        ''''''''''''''''''''''''''''''''''''''''''
        Dim pt1 As PointDouble = line.ps(0)
        Dim legthpt1 As PointDouble = ComponentMath.NormalLineInterSect(line.ps(0), secondline.ps(0), secondline.ps(1))
        '''''''''''''''''''''''''''''''''中点代替坐标点
        Dim orderpts(linelist.Count - 1) As PointType
        For i As Integer = 0 To linelist.Count - 1
            Dim ptw As PointDouble = CType(linelist(i), PolyLineBlock).ps(0)
            ptw = ComponentMath.NormalLineInterSect(ptw, pt1, legthpt1)

            Dim ptt As New PointType
            ptt.X = ptw.X
            ptt.Y = ptw.Y
            ptt.Tag = linelist(i)
            orderpts(i) = ptt
        Next
        PtOrder(orderpts)
        linelist.Clear()
        For Each ptt As PointType In orderpts
            linelist.Add(ptt.Tag)
        Next
    End Sub
    ''' <summary>
    ''' Orders arcs by ascending Radius; equal radii are not swapped.
    ''' </summary>
    Public Shared Sub ArcSort(ByRef Arclist As ArrayList)
        If Arclist Is Nothing Then
            Exit Sub
        End If
        If Arclist.Count <= 1 Then
            Exit Sub
        End If
        Dim temp As Object
        For i As Integer = 0 To Arclist.Count - 2

            Dim line As ArcType = CType(Arclist(i), ArcType)
            For j As Integer = i + 1 To Arclist.Count - 1
                Dim secondline As ArcType = CType(Arclist(j), ArcType)
                If line.Radius > secondline.Radius Then
                    temp = Arclist(i)
                    Arclist(i) = Arclist(j)
                    Arclist(j) = temp
                    line = CType(Arclist(i), ArcType)
                End If
            Next

        Next

    End Sub
    ''' <summary>
    ''' Only GirderLineShape items take part: any other object is skipped both as slot i and as slot
    ''' j, so it keeps its position while the girder lines around it are ordered.
    ''' </summary>
    Public Shared Sub GirderLineSort(ByRef linelist As ArrayList)
        If linelist Is Nothing Then
            Exit Sub
        End If
        If linelist.Count <= 1 Then
            Exit Sub
        End If
        Dim temp As Object
        For i As Integer = 0 To linelist.Count - 2
            If TryCast(linelist(i), PublicClass.GirderLineShape) Is Nothing Then Continue For
            For j As Integer = i + 1 To linelist.Count - 1
                If TryCast(linelist(j), PublicClass.GirderLineShape) Is Nothing Then Continue For

                ' ComporGirderline returns True when slot i already comes first; False, including
                ' ties, swaps the two, and the next j reads the new slot i.
                If ComporGirderline(CType(linelist(i), PublicClass.GirderLineShape), CType(linelist(j), PublicClass.GirderLineShape)) = False Then
                    temp = linelist(i)
                    linelist(i) = linelist(j)
                    linelist(j) = temp
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Every element is cast to WallLineShape without a type check, so an element of another type
    ''' ends the sort with an exception.
    ''' </summary>
    Public Shared Sub WallLineSort(ByRef linelist As ArrayList)
        If linelist Is Nothing Then
            Exit Sub
        End If
        If linelist.Count <= 1 Then
            Exit Sub
        End If
        Dim temp As Object
        For i As Integer = 0 To linelist.Count - 2
            For j As Integer = i + 1 To linelist.Count - 1
                If ComporGirderline(CType(linelist(i), PublicClass.WallLineShape), CType(linelist(j), PublicClass.WallLineShape)) = False Then
                    temp = linelist(i)
                    linelist(i) = linelist(j)
                    linelist(j) = temp
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Nothing entries are skipped and keep their slots.
    ''' </summary>
    Public Shared Sub GirderLineSort(ByRef linelist As List(Of PublicClass.GirderLineShape))
        If linelist Is Nothing Then
            Exit Sub
        End If
        If linelist.Count <= 1 Then
            Exit Sub
        End If
        Dim temp As PublicClass.GirderLineShape
        For i As Integer = 0 To linelist.Count - 2
            If linelist(i) Is Nothing Then Continue For
            For j As Integer = i + 1 To linelist.Count - 1
                If linelist(j) Is Nothing Then Continue For

                If ComporGirderline(linelist(i), linelist(j)) = False Then
                    temp = linelist(i)
                    linelist(i) = linelist(j)
                    linelist(j) = temp
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Orders any GraphicsBlock items through their begin and end points, using the GraphicsBlock
    ''' overload of ComporGirderline.
    ''' </summary>
    Public Shared Sub LineSort(ByRef linelist As List(Of GraphicsBlock))
        If linelist Is Nothing Then
            Exit Sub
        End If
        If linelist.Count <= 1 Then
            Exit Sub
        End If
        Dim temp As GraphicsBlock
        For i As Integer = 0 To linelist.Count - 2
            For j As Integer = i + 1 To linelist.Count - 1

                If ComporGirderline(linelist(i), linelist(j)) = False Then
                    temp = linelist(i)
                    linelist(i) = linelist(j)
                    linelist(j) = temp
                End If
            Next
        Next

    End Sub


    ''' <summary>
    ''' Returns True when line0 should come before line1. Only line0's angle picks the axis (within
    ''' 1 degree of 90 or 270 means Y, else X). Line0's start is compared with line1's start, or
    ''' with line1's end when the two starts coincide. Example: line0 (0,0)-(0,10) is vertical and
    ''' line1 (0,0)-(0,-5) shares its start, so 0 &lt; -5 is tested, giving False and putting line1
    ''' first.
    ''' </summary>
    Shared Function ComporGirderline(ByVal line0 As PublicClass.GirderLineShape, ByVal line1 As PublicClass.GirderLineShape) As Boolean
        Dim angle As Double = GraphicsMathLib.ComponentMath.GetLineAngle(line0.Pt1, line0.pt2)
        If Math.Abs(angle - 90) < 1 OrElse Math.Abs(angle - 270) < 1 Then
            If Not GraphicsMathLib.ComponentMath.IsSamePoint(line0.Pt1, line1.Pt1) Then
                If line0.Pt1.Y < line1.Pt1.Y Then
                    Return True
                Else
                    Return False
                End If
            Else
                If line0.Pt1.Y < line1.pt2.Y Then
                    Return True
                Else
                    Return False
                End If
            End If
        Else

            If Not GraphicsMathLib.ComponentMath.IsSamePoint(line0.Pt1, line1.Pt1) Then
                If line0.Pt1.X < line1.Pt1.X Then
                    Return True
                Else
                    Return False
                End If
            Else
                If line0.Pt1.X < line1.pt2.X Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Same rule as the GirderLineShape overload, applied to the WallLineShape fields.
    ''' </summary>
    Shared Function ComporGirderline(ByVal line0 As PublicClass.WallLineShape, ByVal line1 As PublicClass.WallLineShape) As Boolean
        Dim angle As Double = GraphicsMathLib.ComponentMath.GetLineAngle(line0.Pt1, line0.pt2)
        If Math.Abs(angle - 90) < 1 OrElse Math.Abs(angle - 270) < 1 Then
            If Not GraphicsMathLib.ComponentMath.IsSamePoint(line0.Pt1, line1.Pt1) Then
                If line0.Pt1.Y < line1.Pt1.Y Then
                    Return True
                Else
                    Return False
                End If
            Else
                If line0.Pt1.Y < line1.pt2.Y Then
                    Return True
                Else
                    Return False
                End If
            End If
        Else
            If Not GraphicsMathLib.ComponentMath.IsSamePoint(line0.Pt1, line1.Pt1) Then
                If line0.Pt1.X < line1.Pt1.X Then
                    Return True
                Else
                    Return False
                End If
            Else
                If line0.Pt1.X < line1.pt2.X Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Same rule for any GraphicsBlock, with start and end taken from GetBegEndPoint; line1's end
    ''' is only read when the two starts coincide.
    ''' </summary>
    Shared Function ComporGirderline(ByVal line0 As GraphicsBlock, ByVal line1 As GraphicsBlock) As Boolean
        Dim line0Pt1 As New PointDouble
        Dim line0Pt12 As New PointDouble
        line0.GetBegEndPoint(line0Pt1, line0Pt12)
        Dim angle As Double = GraphicsMathLib.ComponentMath.GetLineAngle(line0Pt1, line0Pt12)
        Dim line1Pt1 As New PointDouble
        Dim line1Pt12 As New PointDouble
        line1.GetBegEndPoint(line1Pt1, line1Pt12)

        If Math.Abs(angle - 90) < 1 OrElse Math.Abs(angle - 270) < 1 Then
            If Not GraphicsMathLib.ComponentMath.IsSamePoint(line0Pt1, line1Pt1) Then
                If line0Pt1.Y < line1Pt1.Y Then
                    Return True
                Else
                    Return False
                End If
            Else
                If line0Pt1.Y < line1Pt12.Y Then
                    Return True
                Else
                    Return False
                End If
            End If
        Else
            If Not GraphicsMathLib.ComponentMath.IsSamePoint(line0Pt1, line1Pt1) Then
                If line0Pt1.X < line1Pt1.X Then
                    Return True
                Else
                    Return False
                End If
            Else
                If line0Pt1.X < line1Pt12.X Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns True when the first segment belongs after the second. Only the first segment's angle
    ''' picks the rule; the second segment's direction is not checked.
    ''' </summary>
    Shared Function Compare(ByVal linept1 As PointDouble, ByVal linept2 As PointDouble, ByVal lePt1 As PointDouble, ByVal lePt2 As PointDouble) As Boolean
        Dim angle As Double = GraphicsMathLib.ComponentMath.GetLineAngle(linept1, linept2)

        ' When IsSameLine reports both segments on one line, each endpoint pair is sorted so that
        ' index 0 is the lower or left end. Vertical segments then compare the first's lower end
        ' with the second's upper end, and other segments compare the left ends.
        If GraphicsMathLib.ComponentMath.IsSameLine(linept1, linept2, lePt1, lePt2) Then
            Dim ptist() As PointDouble = {linept1, linept2}
            Dim PtisLimit() As PointDouble = {lePt1, lePt2}
            PtOrder(ptist, 2)
            PtOrder(PtisLimit, 2)
            If Math.Abs(angle - 90) < 1 OrElse Math.Abs(angle - 270) < 1 Then

                Return ptist(0).Y > PtisLimit(1).Y
            Else
                Return ptist(0).X > PtisLimit(0).X
            End If
        End If

        ' A near-horizontal first segment ranks by the Y of the start points, and the higher one
        ' goes after.
        If angle < 1 OrElse angle > 359 OrElse Math.Abs(angle - 180) < 1 Then
            Return linept1.Y > lePt1.Y
        Else
            ' Other directions rank by where each segment's line meets the X axis, taken as the
            ' line through (0,0) and (100,0). Example: (3,-2)-(5,2) meets it at X 4 and
            ' (1,-1)-(2,1) at X 1.5, and 4 > 1.5 gives True.
            Dim lineY0 As New LineType
            lineY0.Pt1 = New PointDouble(0, 0)
            lineY0.Pt2 = New PointDouble(100, 0)
            Dim ptlinelimst As PointDouble = ComponentMath.GetTowLineIntersecPt(linept1, linept2, lineY0.Pt1, lineY0.Pt2)
            Dim ptlylimst As PointDouble = ComponentMath.GetTowLineIntersecPt(lePt1, lePt2, lineY0.Pt1, lineY0.Pt2)
            Return ptlinelimst.X > ptlylimst.X
        End If


    End Function
    ''' <summary>
    ''' 点集排序
    ''' </summary>
    ''' 
    ''' <param name="pt"></param>
    ''' <param name="wcangle">坐标轴转换角度</param>
    ''' <remarks></remarks>
    Public Shared Sub PtOrder(ByRef pt() As PointDouble, Optional ByVal wcangle As Double = 2)
        If pt Is Nothing Then
            Exit Sub
        End If
        If pt.Length < 2 Then
            Exit Sub
        End If
        Dim p As PointDouble
        ' The axis comes from the first two points alone, and wcangle is the tolerance in degrees
        ' around 90 and 270. Example: with (0,0) then (1,20) the angle is about 87.1, more than 2
        ' away from 90, so the X ordering is used.
        Dim angle As Double = ComponentMath.GetLineAngle(pt(0), pt(1))
        If Math.Abs(angle - 90) < wcangle OrElse Math.Abs(angle - 270) < wcangle Then
            ' Exchange sort by ascending Y; equal values are not swapped, and the X branch below
            ' works the same way.
            For i As Integer = 0 To pt.Length - 2
                For j As Integer = i + 1 To pt.Length - 1
                    If pt(i).Y > pt(j).Y Then
                        p = pt(i)
                        pt(i) = pt(j)
                        pt(j) = p
                    End If
                Next
            Next
        Else
            For i As Integer = 0 To pt.Length - 2
                For j As Integer = i + 1 To pt.Length - 1
                    If pt(i).X > pt(j).X Then
                        p = pt(i)
                        pt(i) = pt(j)
                        pt(j) = p
                    End If
                Next
            Next
        End If

    End Sub
    '' <param name="wcangle">坐标轴转换角度</param>
    Public Shared Sub PtOrder(ByRef ptList As List(Of PointDouble), Optional ByVal wcangle As Double = 2)
        If ptList Is Nothing Then Exit Sub
        If ptList.Count < 2 Then Exit Sub

        Dim p As PointDouble

        ' Same rule as the array overload, swapping through the list indexer.
        Dim angle As Double = ComponentMath.GetLineAngle(ptList(0), ptList(1))
        If Math.Abs(angle - 90) < wcangle OrElse Math.Abs(angle - 270) < wcangle Then
            For i As Integer = 0 To ptList.Count - 2
                For j As Integer = i + 1 To ptList.Count - 1
                    If ptList(i).Y > ptList(j).Y Then
                        p = ptList(i)
                        ptList(i) = ptList(j)
                        ptList(j) = p
                    End If
                Next
            Next
        Else
            For i As Integer = 0 To ptList.Count - 2
                For j As Integer = i + 1 To ptList.Count - 1
                    If ptList(i).X > ptList(j).X Then
                        p = ptList(i)
                        ptList(i) = ptList(j)
                        ptList(j) = p
                    End If
                Next
            Next
        End If

    End Sub
    ''' <summary>
    ''' Orders every pair i&lt;j with the two-point PtOrder, so each pair picks its axis from its
    ''' own direction rather than one axis for the whole array; arrays shorter than two leave both
    ''' loops empty.
    ''' </summary>
    Public Shared Sub PtOrder2(ByRef pt() As PointDouble, Optional ByVal wcangle As Double = 2)
        If pt Is Nothing Then
            Exit Sub
        End If

        For i As Integer = 0 To pt.Length - 2

            For j As Integer = i + 1 To pt.Length - 1

                PtOrder(pt(i), pt(j))
            Next
        Next


    End Sub
    ''' <summary>
    ''' PointType version with a fixed 2 degree tolerance. X and Y are copied into PointDouble only
    ''' to get the angle, and the swaps move whole PointType values so each Tag stays with its
    ''' point.
    ''' </summary>
    Shared Sub PtOrder(ByRef pt() As PointType)
        If pt Is Nothing Then
            Exit Sub
        End If
        If pt.Length < 2 Then
            Exit Sub
        End If
        Dim p As PointType
        Dim pt0 As New PointDouble(pt(0).X, pt(0).Y)
        Dim pt1 As New PointDouble(pt(1).X, pt(1).Y)
        Dim angle As Double = ComponentMath.GetLineAngle(pt0, pt1)
        If Math.Abs(angle - 90) < 2 OrElse Math.Abs(angle - 270) < 2 Then
            For i As Integer = 0 To pt.Length - 2
                For j As Integer = i + 1 To pt.Length - 1
                    If pt(i).Y > pt(j).Y Then
                        p = pt(i)
                        pt(i) = pt(j)
                        pt(j) = p
                    End If
                Next
            Next
        Else
            For i As Integer = 0 To pt.Length - 2
                For j As Integer = i + 1 To pt.Length - 1
                    If pt(i).X > pt(j).X Then
                        p = pt(i)
                        pt(i) = pt(j)
                        pt(j) = p
                    End If
                Next
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns True when pt1 belongs after pt2 along the direction between them, using the same 2
    ''' degree vertical tolerance as PtOrder; equal coordinates on the chosen axis give False.
    ''' </summary>
    Shared Function ComparePt(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble) As Boolean
        Dim angle As Double = ComponentMath.GetLineAngle(pt1, pt2)
        If Math.Abs(angle - 90) < 2 OrElse Math.Abs(angle - 270) < 2 Then
            If pt1.Y > pt2.Y Then
                Return True
            Else
                Return False
            End If
        Else
            If pt1.X > pt2.X Then
                Return True
            Else
                Return False
            End If
        End If

    End Function
    ''' <summary>
    ''' Ranks blocks by the midpoint from GetLineArcMiddlePoint, swapping when slot i's midpoint
    ''' belongs after slot j's; both midpoints are recomputed on every comparison, so a swap is seen
    ''' at once.
    ''' </summary>
    Shared Sub GraphicsSort(ByRef Graphicslist As List(Of GraphicsBlock))
        If Graphicslist Is Nothing Then
            Exit Sub
        End If
        If Graphicslist.Count <= 1 Then
            Exit Sub
        End If
        For i As Integer = 0 To Graphicslist.Count - 2
            For j As Integer = i + 1 To Graphicslist.Count - 1
                Dim pt1 As PointDouble = ComponentMath.GetLineArcMiddlePoint(Graphicslist(i))
                Dim pt2 As PointDouble = ComponentMath.GetLineArcMiddlePoint(Graphicslist(j))
                If ComparePt(pt1, pt2) Then
                    Dim temp As GraphicsBlock = Graphicslist(i)
                    Graphicslist(i) = Graphicslist(j)
                    Graphicslist(j) = temp
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Straight-line distance; for example, (0,0) to (3,4) gives 5.
    ''' </summary>
    Public Shared Function CalcDistance(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble) As Double
        Dim dx, dy As Double
        dx = pt1.X - pt2.X
        dy = pt1.Y - pt2.Y
        Return Math.Sqrt(dx * dx + dy * dy)
    End Function



End Class
''' <summary>
''' Wraps ComparePt as an IComparer so PointDouble lists and arrays can be passed to Sort.
''' </summary>
Public Class ComparerPoint
    Implements System.Collections.Generic.IComparer(Of PointDouble)
    ''' <summary>
    ''' Each pair is ranked on the axis of its own direction, and swapping x and y changes the angle
    ''' by 180, so both calls use the same axis.
    ''' </summary>
    Function Compare(ByVal x As PointDouble, ByVal y As PointDouble) As Integer Implements System.Collections.Generic.IComparer(Of PointDouble).Compare
        ' Equal points, where neither belongs after the other, give 0.
        If OrderClass.ComparePt(x, y) Then Return 1
        If OrderClass.ComparePt(y, x) Then Return -1
        Return 0
    End Function
End Class

''' <summary>
''' Container for the shape records read by the girder and wall sorts.
''' </summary>
Public Class PublicClass
    ''' <summary>
    ''' Common base with no members, giving line and arc girder shapes one shared type.
    ''' </summary>
    Public MustInherit Class GirderShape

    End Class
    ''' <summary>
    ''' Pt1 and pt2 are the points ComporGirderline reads: Pt1 is always tested, and pt2 only when
    ''' two starts coincide.
    ''' </summary>
    Public Class GirderLineShape
        Inherits PublicClass.GirderShape
        Public id As Integer
        Public Pt1 As PointDouble
        Public pt2 As PointDouble
        Public Angle As Double
        Public lineObj As PolyLineBlock

    End Class
    Public Class GirderArcShape
        Inherits PublicClass.GirderShape
        Public id As Integer
        Public OriginPt As PointDouble
        Public Radius As Double
        Public StartAngle As Double

        Public EndAngle As Double
        Public arcobj As ArcBlock
    End Class
    ''' <summary>
    ''' Same layout as GirderLineShape but a Structure, so it is boxed when stored in an ArrayList,
    ''' and WallLineSort unboxes each item to compare it.
    ''' </summary>
    Public Structure WallLineShape
        Public id As Integer
        Public Pt1 As PointDouble
        Public pt2 As PointDouble
        Public Angle As Double
        Public lineObj As PolyLineBlock

    End Structure


End Class
