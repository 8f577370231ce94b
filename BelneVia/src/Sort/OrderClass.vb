' Orders and groups drawing points, lines and arcs. Two-point helpers compare or swap points by X,
' treating X values closer than a tolerance as equal and then deciding by Y: lower Y first in
' PtOrder and IsMaxPt, higher Y first in LoopPtOrder and IsMaxLoopPt. TransOrderPs rotates a
' closed point list so that it starts at its leftmost point. The Order subs sort lists in place
' through private IComparer classes, several of which rank through IsMaxPt. The grouping functions
' split line lists into groups, returned as a Collection of List(Of CxLine).
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath
Imports MxDrawXLib

Namespace Sort
Public Class OrderClass
    ''' <summary>
    ''' 使pt1为最左下点
    ''' </summary>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    ''' <param name="precision"></param>
    ''' <returns>原顺序返回false</returns>
    ''' <remarks></remarks>
    Public Shared Function PtOrder(ByRef pt1 As MxDrawPoint, ByRef pt2 As MxDrawPoint, Optional precision As Double = 2) As Boolean
        ' X values within precision (default 2) count as equal, and Y decides so pt1 ends with the
        ' smaller Y; otherwise pt1 ends with the smaller X. Example: pt1=(10,5), pt2=(11,3) differ
        ' by 1 in X, and 5>3, so they swap. The function returns True only when a swap happens.
        If Math.Abs(pt1.X - pt2.X) < precision Then
            If pt1.Y > pt2.Y Then
                ' Both parameters are ByRef, so the swap is visible to the caller.
                Dim mpt As MxDrawPoint = pt1
                pt1 = pt2
                pt2 = mpt
                Return True
            End If
        Else
            If pt1.X > pt2.X Then
                Dim mpt As MxDrawPoint = pt1
                pt1 = pt2
                pt2 = mpt
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' 使pt1为最左下点
    ''' </summary>
    ''' <param name="maxPt"></param>
    ''' <param name="minPt"></param>
    ''' <param name="precision"></param>
    ''' <returns>原坐标返回false</returns>
    ''' <remarks></remarks>
    Public Shared Function IsMaxPt(maxPt As MxDrawPoint, minPt As MxDrawPoint, Optional precision As Double = 2) As Boolean
        ' Returns True when maxPt would sort after minPt under PtOrder's rule. Example: (5,9)
        ' against (6,2) has X within 2 and 9>2, so the result is True. Points that tie return
        ' False in both directions.
        If Math.Abs(maxPt.X - minPt.X) < precision Then
            Return maxPt.Y > minPt.Y
        Else
            Return maxPt.X > minPt.X
        End If
    End Function

    ''' <summary>
    ''' 使pt1为最左上点
    ''' </summary>
    ''' <param name="maxPt"></param>
    ''' <param name="minPt"></param>
    ''' <returns>原坐标返回false</returns>
    ''' <remarks></remarks>
    Public Shared Function IsMaxLoopPt(maxPt As MxDrawPoint, minPt As MxDrawPoint) As Boolean
        ' Uses a fixed tolerance of 2 with Y reversed: among near-equal X the higher point ranks
        ' first, so True means maxPt is lower.
        If Math.Abs(maxPt.X - minPt.X) < 2 Then
            Return maxPt.Y < minPt.Y
        Else
            Return maxPt.X > minPt.X
        End If
    End Function

    ''' <summary>
    ''' 使pt1为最左上点
    ''' </summary>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    ''' <returns>原顺序返回false</returns>
    ''' <remarks></remarks>
    Public Shared Function LoopPtOrder(ByRef pt1 As MxDrawPoint, ByRef pt2 As MxDrawPoint) As Boolean
        ' The counterpart of IsMaxLoopPt: pt1 ends with the smaller X, or with the larger Y when
        ' the X values are within 2.
        If Math.Abs(pt1.X - pt2.X) < 2 Then
            If pt1.Y < pt2.Y Then
                Dim mpt As MxDrawPoint = pt1
                pt1 = pt2
                pt2 = mpt
                Return True
            End If
        Else
            If pt1.X > pt2.X Then
                Dim mpt As MxDrawPoint = pt1
                pt1 = pt2
                pt2 = mpt
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    '''  起点为最左下点
    ''' </summary>
    ''' <param name="ps"></param>
    ''' <returns></returns>
    ''' <remarks>默认首尾为一点的点集，首尾为同一点 则删掉尾点</remarks>
    Public Shared Function TransOrderPs(ps As MxDrawPoints) As MxDrawPoints
        ' When the last point repeats the first within 2, the ring is closed, and the last point
        ' is removed from the caller's collection so it is not duplicated after rotation.
        If ps.Count > 1 AndAlso ps.Item(0).IsEqualTo(ps.Item(ps.Count - 1), 2) Then
            ps.Remove(ps.Count - 1)
        End If
        Dim startIndex As Integer = 0
        Dim mPt = ClonePoint(ps.Item(0))
        For i = 1 To ps.Count - 1
            Dim p As MxDrawPoint = ps.Item(i)
            Dim a As Double = Math.Abs(mPt.X - ps.Item(i).X)
            ' Uses a tolerance of 1, not 2. Each point is compared with the current best, not the
            ' first point: an X within 1 wins on larger Y, and otherwise a smaller X wins.
            ' Example: (0,0),(0.5,4),(3,1) gives startIndex 1.
            If Math.Abs(mPt.X - p.X) < 1 Then
                If mPt.Y < p.Y Then
                    startIndex = i
                    mPt = ClonePoint(p)
                Else

                End If
            Else
                If mPt.X > p.X Then
                    startIndex = i
                    mPt = ClonePoint(p)
                Else

                End If
            End If
        Next
        ' Rotates without reversing: with 4 points and startIndex 2 the output order is 2,3,0,1.
        Dim cps As MxDrawPoints = New MxDrawPoints
        For i = startIndex To ps.Count - 1
            cps.Add2(ps.Item(i))
        Next
        For i = 0 To startIndex - 1
            cps.Add2(ps.Item(i))
        Next
        Return cps
    End Function


    ''' <summary>
    ''' Needs a non-empty list. The reference segment runs 100 units from the first line's start
    ''' point at first.Angle minus 90, converted to radians. Each line is ranked by the point where
    ''' GetTwoLineIntersectPoint meets that segment's line.
    ''' </summary>
    Public Shared Sub OrderListParallelCxLine(ByRef list As List(Of BelneVia.Geometry.CxLine))
        Dim first = list(0)
        Dim mRadian = AngleToRadian(first.Angle - 90)
        Dim p2 = GetExtendPoint(first.StartPt, mRadian, 100.0)
        Dim m As New OrderCxLineClass(first.StartPt, p2)
        Try
            list.Sort(m)
        Catch ex As Exception
            Dim a = 0
        End Try

    End Sub

    ''' <summary>
    ''' Orders lines by start point through OrderSameCxLineClass.
    ''' </summary>
    Public Shared Sub OrderListSameCxLine(ByRef list As List(Of BelneVia.Geometry.CxLine))
        Dim m As New OrderSameCxLineClass
        list.Sort(m)
    End Sub

    ''' <summary>
    ''' Orders arcs by the smaller of their two endpoint angles.
    ''' </summary>
    Public Shared Sub OrderListSameCxArc(ByRef list As List(Of BelneVia.Geometry.CxArc))
        Dim m As New OrderSameCxArcClass
        list.Sort(m)
    End Sub
    ''' <summary>
    ''' Each line joins the first group whose first member's angle is the same or reversed within a
    ''' tolerance of 1; otherwise it starts a new group. Since only first members are tested, the
    ''' groups depend on input order.
    ''' </summary>
    Public Shared Function GetGroupByParallel(mListLe As List(Of BelneVia.Geometry.CxLine)) As Collection
        Dim groupList As New Collection
        For Each cxLine In mListLe
            Dim ishas As Boolean = False
            For Each groups As List(Of BelneVia.Geometry.CxLine) In groupList
                If IsSameOrInverseAngle(cxLine.Angle, groups(0).Angle, 1) Then
                    groups.Add(cxLine)
                    ishas = True
                    Exit For
                End If
            Next
            If ishas = False Then
                Dim t As New List(Of BelneVia.Geometry.CxLine)
                t.Add(cxLine)
                groupList.Add(t)
            End If
        Next
        Return groupList
    End Function


    ''' <summary>
    ''' Removes every item from mListLe. Each group starts with the current head and takes the
    ''' following lines while each one's distance from the previous member's StartPt lies within
    ''' [inMinDist, inMaxDist]. The first line out of range ends the group. Example: with min 100
    ''' and max 500, distances 200, 250, 900 group three lines, and the fourth starts the next
    ''' group.
    ''' </summary>
    Public Shared Function GetGroupByDist(mListLe As List(Of BelneVia.Geometry.CxLine), inMaxDist As Double, inMinDist As Double) As Collection
        Dim groupList As New Collection
        Do While True
            If mListLe.Count = 0 Then Exit Do
            Dim groups As New List(Of BelneVia.Geometry.CxLine)
            groups.Add(mListLe(0))
            mListLe.RemoveAt(0)
            Dim i As Integer = 0
            ' i stays 0 because each accepted line is removed, so the loop always tests the new
            ' head.
            Do While i < mListLe.Count
                Dim cxline = mListLe(i)
                Dim dist As Double = GetPointToLineDistance(groups(groups.Count - 1).StartPt, cxline.StartPt, cxline.EndPt, True)
                If dist > inMaxDist OrElse dist < inMinDist Then
                    Exit Do
                End If
                groups.Add(cxline)
                mListLe.RemoveAt(i)
            Loop
            groupList.Add(groups)
        Loop
        Return groupList
    End Function

    ''' <summary>
    ''' Sorts ascending by exact X, then by exact Y, with no tolerance.
    ''' </summary>
    Public Shared Sub OrderListSameLinePt(ByRef list As List(Of MxDrawPoint))
        Dim m As New OrderSameLinePtClass
        list.Sort(m)
    End Sub
    Private Class OrderSameLinePtClass
        Implements IComparer(Of MxDrawPoint)
        Public Function Compare(x As MxDrawPoint, y As MxDrawPoint) As Integer Implements IComparer(Of MxDrawPoint).Compare
            If x.X = y.X Then
                If x.Y = y.Y Then
                    Return 0
                ElseIf x.Y > y.Y Then
                    Return 1
                Else
                    Return -1
                End If
            Else
                If x.X = y.X Then Return 0
                If x.X > y.X Then
                    Return 1
                Else
                    Return -1
                End If
            End If
        End Function
    End Class

    Private Class OrderSameCxArcClass
        Implements IComparer(Of BelneVia.Geometry.CxArc)
        Public Function Compare(x As BelneVia.Geometry.CxArc, y As BelneVia.Geometry.CxArc) As Integer Implements IComparer(Of BelneVia.Geometry.CxArc).Compare
            ' The sort key is the smaller angle from GetLineAngle between the centre and each
            ' endpoint. Equal keys compare as 0.
            Dim a = GetJudgeAngle(x)
            Dim b = GetJudgeAngle(y)
            If a = b Then
                Return 0
            ElseIf x Is Nothing OrElse y Is Nothing Then
                Return 0
            ElseIf a > b Then
                Return 1
            Else
                Return -1
            End If
        End Function

        ''' <summary>
        ''' Returns the lower of the start-point and end-point angles.
        ''' </summary>
        Public Function GetJudgeAngle(arc As BelneVia.Geometry.CxArc) As Double
            Dim a As Double = GetLineAngle(arc.GetStartPoint, arc.Center)
            Dim b As Double = GetLineAngle(arc.GetEndPoint, arc.Center)
            Dim mangle As Double
            If a > b Then
                mangle = b
            Else
                mangle = a
            End If
            Return mangle
        End Function
    End Class

    Private Class OrderSameCxLineClass
        Implements IComparer(Of BelneVia.Geometry.CxLine)
        Public Function Compare(x As BelneVia.Geometry.CxLine, y As BelneVia.Geometry.CxLine) As Integer Implements IComparer(Of BelneVia.Geometry.CxLine).Compare
            ' Lines that IsSameLine treats as the same within 1 tie. Otherwise IsMaxPt orders them
            ' by start point, and start points equal within 2 also tie.
            If IsSameLine(x.StartPt, x.EndPt, y.StartPt, y.EndPt, 1) Then
                Return 0
            ElseIf x Is Nothing OrElse y Is Nothing Then
                Return 0
            ElseIf IsMaxPt(x.StartPt, y.StartPt) Then
                Return 1
            Else
                If x.StartPt.IsEqualTo(y.StartPt, 2) Then
                    Return 0
                Else
                    Return -1
                End If
            End If
        End Function
    End Class

    Private Class OrderCxLineClass
        Implements IComparer(Of BelneVia.Geometry.CxLine)
        ''' <summary>
        ''' The reference segment is set once and reused for every comparison in a sort.
        ''' </summary>
        Private mPt1 As MxDrawPoint
        Private mPt2 As MxDrawPoint
        Public Sub New(pt1 As MxDrawPoint, pt2 As MxDrawPoint)
            mPt1 = pt1
            mPt2 = pt2
        End Sub
        Public Function Compare(x As BelneVia.Geometry.CxLine, y As BelneVia.Geometry.CxLine) As Integer Implements IComparer(Of BelneVia.Geometry.CxLine).Compare
            If x Is Nothing OrElse y Is Nothing Then
                Return 0
            ElseIf x.Equals(y) Then
                Return 0
            Else
                Dim p1 As MxDrawPoint = GetTwoLineIntersectPoint(mPt1, mPt2, x.StartPt, x.EndPt)
                Dim p2 As MxDrawPoint = GetTwoLineIntersectPoint(mPt1, mPt2, y.StartPt, y.EndPt)
                ' When either crossing point is Nothing, the pair compares as equal.
                If p1 Is Nothing OrElse p2 Is Nothing Then
                    Return 0
                Else

                End If
                ' Testing both directions gives 0 when neither point ranks after the other, for
                ' example X within 2 and the same Y.
                If IsMaxPt(p1, p2) Then
                    Return 1
                ElseIf IsMaxPt(p2, p1) Then
                    Return -1
                Else
                    Return 0
                End If
            End If
        End Function
    End Class

    ''' <summary>
    ''' The same rule as OrderSameCxLineClass, applied to MxDrawLine.
    ''' </summary>
    Private Class OrderSameMxLineClass
        Implements IComparer(Of MxDrawLine)
        Public Function Compare(x As MxDrawLine, y As MxDrawLine) As Integer Implements IComparer(Of MxDrawLine).Compare
            If IsSameLine(x.StartPoint, x.EndPoint, y.StartPoint, y.EndPoint, 1) Then
                Return 0
            ElseIf x Is Nothing OrElse y Is Nothing Then
                Return 0
            ElseIf IsMaxPt(x.StartPoint, y.StartPoint) Then
                Return 1
            Else
                If x.StartPoint.IsEqualTo(y.StartPoint, 2) Then
                    Return 0
                Else
                    Return -1
                End If
            End If
        End Function
    End Class
    Private Class OrderMxLineClass
        Implements IComparer(Of MxDrawLine)
        Private mPt1 As MxDrawPoint
        Private mPt2 As MxDrawPoint
        Public Sub New(pt1 As MxDrawPoint, pt2 As MxDrawPoint)
            mPt1 = pt1
            mPt2 = pt2
        End Sub
        Public Function Compare(x As MxDrawLine, y As MxDrawLine) As Integer Implements IComparer(Of MxDrawLine).Compare
            If x Is Nothing OrElse y Is Nothing Then
                Return 0
            ElseIf x.Equals(y) Then
                Return 0
            Else
                Dim p1 As MxDrawPoint = GetTwoLineIntersectPoint(mPt1, mPt2, x.StartPoint, x.EndPoint)
                Dim p2 As MxDrawPoint = GetTwoLineIntersectPoint(mPt1, mPt2, y.StartPoint, y.EndPoint)
                If p1 Is Nothing OrElse p2 Is Nothing Then
                    Return 0
                Else

                End If
                ' Unlike the CxLine version, this returns -1 whenever p1 does not rank after p2,
                ' including ties.
                If IsMaxPt(p1, p2) Then
                    Return 1
                Else
                    Return -1
                End If
            End If
        End Function
    End Class
End Class
End Namespace
