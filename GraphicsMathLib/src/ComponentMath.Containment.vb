' Geometry helpers for deciding how two lines or two arcs overlap, measuring shared lengths,
' comparing points within a tolerance, fitting circles through three points, and drawing lines and
' arcs. Line tests first gate on IsParallel or IsOnLine, then check which endpoints of one segment
' fall on the other. Arc tests first require a shared centre and a near-equal radius, or
' IsArcParallel, then compare sweeps measured from start angles with GetArcAngle. Almost every
' test relies on the IsSamePoint overloads, so their one-unit box tolerance decides when endpoints
' count as touching. CalcSubLen and DrawArc both mirror an arc's stored angles as 360 minus end
' and 360 minus start before passing them on.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports CadLib
Imports System.Math

Partial Public Class ComponentMath
    ''' <summary>
    ''' 2条平行线计算重叠部分
    ''' </summary>
    ''' <param name="line1pt1"></param>
    ''' <param name="line1pt2"></param>
    ''' <param name="line2pt1"></param>
    ''' <param name="line2pt2"></param>
    ''' <param name="Ret"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetOverLineLen(line1pt1 As PointDouble, line1pt2 As PointDouble, line2pt1 As PointDouble, line2pt2 As PointDouble, ByRef Ret As Collection) As Double
        ' Ret is replaced on every call, so any earlier contents from the caller are dropped, and
        ' every path that returns 0 leaves it empty.
        Ret = New Collection
        ' Non-parallel lines count as having no overlap; a crossing point is never reported here.
        If Not IsParallel(line1pt1, line1pt2, line2pt1, line2pt2) Then Return 0
        ' Both ends of line1 coincide with the ends of line2 in either order, within IsSamePoint's
        ' one-unit tolerance, so the overlap is all of line1.
        If (IsSamePoint(line1pt1, line2pt1) Or IsSamePoint(line1pt1, line2pt2)) AndAlso (IsSamePoint(line1pt2, line2pt1) Or IsSamePoint(line1pt2, line2pt2)) Then
            Ret.Add(line1pt1.X) : Ret.Add(line1pt1.Y) : Ret.Add(line1pt2.X) : Ret.Add(line1pt2.Y)
            Return CalcDistance(line1pt1, line1pt2)
        Else
            ' Past this point, GetPtToLine for line2pt1 against line1 must be under 2; parallel
            ' lines that fail it fall through to the final Return 0. The four branches below
            ' handle one shared endpoint, and the last branch handles none.
            If GetPtToLine(line1pt1, line1pt2, line2pt1) < 2 Then
                If IsSamePoint(line1pt1, line2pt1) Then
                    ' Shared start: if line2's far end passes IsBreakLine against line1, the
                    ' overlap runs from the shared point to line2pt2. Ret then holds X, Y of each
                    ' overlap end, in that order.
                    If IsBreakLine(line1pt1, line1pt2, line2pt2) Then
                        '                    |-------------|
                        '                    ▪line1pt1    line1pt2▪
                        '           |--------------------|
                        '     line2pt1▪ line2pt2▪ 
                        Ret.Add(line1pt1.X) : Ret.Add(line1pt1.Y) : Ret.Add(line2pt2.X) : Ret.Add(line2pt2.Y)
                        Return CalcDistance(line1pt1, line2pt2)
                    ElseIf IsBreakLine(line2pt1, line2pt2, line1pt2) Then
                        '                    |-------------|
                        '                    ▪line1pt1    line1pt2▪
                        '           |------------------------------|
                        '     line2pt1▪            line2pt2▪ 
                        Ret.Add(line1pt1.X) : Ret.Add(line1pt1.Y) : Ret.Add(line1pt2.X) : Ret.Add(line1pt2.Y)
                        Return CalcDistance(line1pt1, line1pt2)
                    Else
                        ' The segments share an endpoint but neither far end lies inside the other
                        ' segment, so they only touch, e.g. (0,0)-(5,0) and (0,0)-(-5,0), and
                        ' nothing overlaps.
                        Return 0
                    End If
                ElseIf IsSamePoint(line1pt1, line2pt2) Then
                    If IsBreakLine(line1pt1, line1pt2, line2pt1) Then
                        '                    |--------------------|
                        '                    ▪line1pt1          line1pt2▪
                        '           |--------------|
                        '    line2pt1▪            line2pt2▪ 
                        Ret.Add(line1pt1.X) : Ret.Add(line1pt1.Y) : Ret.Add(line2pt1.X) : Ret.Add(line2pt1.Y)
                        Return CalcDistance(line1pt1, line2pt1)
                    ElseIf IsBreakLine(line2pt1, line2pt2, line1pt2) Then
                        '                    |-------------|
                        '                    ▪line1pt1    line1pt2▪
                        '           |--------------------------------|
                        '     line2pt1▪                    line2pt2▪ 
                        Ret.Add(line1pt1.X) : Ret.Add(line1pt1.Y) : Ret.Add(line1pt2.X) : Ret.Add(line1pt2.Y)
                        Return CalcDistance(line1pt1, line1pt2)
                    Else
                        Return 0
                    End If
                ElseIf IsSamePoint(line1pt2, line2pt1) Then
                    If IsBreakLine(line1pt1, line1pt2, line2pt2) Then
                        '                    |-------------|
                        '                    ▪line1pt1    line1pt2▪
                        '           |--------------------|
                        '     line2pt1▪ line2pt2▪ 
                        Ret.Add(line1pt2.X) : Ret.Add(line1pt2.Y) : Ret.Add(line2pt2.X) : Ret.Add(line2pt2.Y)
                        Return CalcDistance(line1pt2, line2pt2)
                    ElseIf IsBreakLine(line2pt1, line2pt2, line1pt1) Then
                        '                    |-------------|
                        '                    ▪line1pt1    line1pt2▪
                        '           |------------------------------|
                        '     line2pt1▪            line2pt2▪ 
                        Ret.Add(line1pt2.X) : Ret.Add(line1pt2.Y) : Ret.Add(line1pt1.X) : Ret.Add(line1pt1.Y)
                        Return CalcDistance(line1pt2, line1pt1)
                    Else
                        Return 0
                    End If
                ElseIf IsSamePoint(line1pt2, line2pt2) Then
                    If IsBreakLine(line1pt1, line1pt2, line2pt1) Then
                        '                    |--------------------|
                        '                    ▪line1pt1          line1pt2▪
                        '           |--------------|
                        '    line2pt1▪            line2pt2▪ 
                        Ret.Add(line1pt2.X) : Ret.Add(line1pt2.Y) : Ret.Add(line2pt1.X) : Ret.Add(line2pt1.Y)
                        Return CalcDistance(line1pt2, line2pt1)
                    ElseIf IsBreakLine(line2pt1, line2pt2, line1pt1) Then
                        '                    |-------------|
                        '                    ▪line1pt1    line1pt2▪
                        '           |--------------------------------|
                        '     line2pt1▪                    line2pt2▪ 
                        Ret.Add(line1pt1.X) : Ret.Add(line1pt1.Y) : Ret.Add(line1pt2.X) : Ret.Add(line1pt2.Y)
                        ' Here Ret lists line1pt1 first, while most shared-endpoint branches put
                        ' the shared point first, so the point order in Ret varies by branch.
                        Return CalcDistance(line1pt2, line1pt1)
                    Else
                        Return 0
                    End If
                Else
                    ' No shared endpoint: a segment lying wholly inside the other gives the inner
                    ' segment's length.
                    If IsBreakLine(line1pt1, line1pt2, line2pt1) AndAlso IsBreakLine(line1pt1, line1pt2, line2pt2) Then
                        Ret.Add(line2pt1.X) : Ret.Add(line2pt1.Y) : Ret.Add(line2pt2.X) : Ret.Add(line2pt2.Y)
                        Return CalcDistance(line2pt1, line2pt2)
                    ElseIf IsBreakLine(line2pt1, line2pt2, line1pt1) AndAlso IsBreakLine(line2pt1, line2pt2, line1pt2) Then
                        Ret.Add(line1pt1.X) : Ret.Add(line1pt1.Y) : Ret.Add(line1pt2.X) : Ret.Add(line1pt2.Y)
                        Return CalcDistance(line1pt1, line1pt2)
                    ElseIf IsBreakLine(line1pt1, line1pt2, line2pt1) Then
                        If IsBreakLine(line2pt1, line2pt2, line1pt1) Then
                            Ret.Add(line2pt1.X) : Ret.Add(line2pt1.Y) : Ret.Add(line1pt1.X) : Ret.Add(line1pt1.Y)
                            Return CalcDistance(line2pt1, line1pt1)
                        Else
                            Ret.Add(line2pt1.X) : Ret.Add(line2pt1.Y) : Ret.Add(line1pt2.X) : Ret.Add(line1pt2.Y)
                            Return CalcDistance(line2pt1, line1pt2)
                        End If
                    ElseIf IsBreakLine(line1pt1, line1pt2, line2pt2) Then
                        ' Mirror case for line2pt2; in the else branch Ret lists line1pt2 before
                        ' line2pt2.
                        If IsBreakLine(line2pt1, line2pt2, line1pt1) Then
                            Ret.Add(line2pt2.X) : Ret.Add(line2pt2.Y) : Ret.Add(line1pt1.X) : Ret.Add(line1pt1.Y)
                            Return CalcDistance(line2pt2, line1pt1)
                        Else
                            Ret.Add(line1pt2.X) : Ret.Add(line1pt2.Y) : Ret.Add(line2pt2.X) : Ret.Add(line2pt2.Y)
                            Return CalcDistance(line2pt2, line1pt2)
                        End If
                    Else
                        Return 0
                    End If
                End If
            End If
            Return 0
        End If
    End Function
    ''' <summary>
    ''' line1被line2完全包围
    ''' </summary>
    ''' <param name="line1pt1"></param>
    ''' <param name="line1pt2"></param>
    ''' <param name="line2pt1"></param>
    ''' <param name="line2pt2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsLineAtLine(line1pt1 As PointDouble, line1pt2 As PointDouble, line2pt1 As PointDouble, line2pt2 As PointDouble) As Boolean
        ' Both ends of line2 must pass IsOnLine against line1, or the result is False before any
        ' segment test.
        If Not (IsOnLine(line2pt1, line1pt1, line1pt2) And IsOnLine(line2pt2, line1pt1, line1pt2)) Then Return False
        ' True when both ends of either segment pass IsOnSect on the other, so line2 inside line1
        ' and line1 inside line2 are both accepted.
        If IsOnSect(line2pt1, line1pt1, line1pt2) And IsOnSect(line2pt2, line1pt1, line1pt2) Then Return True
        If (IsOnSect(line1pt1, line2pt1, line2pt2)) And (IsOnSect(line1pt2, line2pt1, line2pt2)) Then Return True
        ' With one end of line2 on line1, the result is True unless that end coincides with an end
        ' of line1. For example, (0,0)-(5,0) against (5,0)-(9,0) only touches and gives False.
        If IsOnSect(line2pt1, line1pt1, line1pt2) Then
            If IsSamePoint(line1pt1, line2pt1) Or IsSamePoint(line1pt2, line2pt1) Then Return False
            Return True
        End If
        If IsOnSect(line2pt2, line1pt1, line1pt2) Then
            If IsSamePoint(line2pt2, line1pt1) Or IsSamePoint(line2pt2, line1pt2) Then Return False
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' 线1被线2部分包围
    ''' </summary>
    ''' <param name="line1pt1"></param>
    ''' <param name="line1pt2"></param>
    ''' <param name="line2pt1"></param>
    ''' <param name="line2pt2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsPartLineAtLine(line1pt1 As PointDouble, line1pt2 As PointDouble, line2pt1 As PointDouble, line2pt2 As PointDouble) As Boolean
        ' Uses the same collinearity gate and full-containment shortcuts as IsLineAtLine; only the
        ' single-end case differs.
        If Not (IsOnLine(line2pt1, line1pt1, line1pt2) And IsOnLine(line2pt2, line1pt1, line1pt2)) Then Return False
        If IsOnSect(line2pt1, line1pt1, line1pt2) And IsOnSect(line2pt2, line1pt1, line1pt2) Then Return True
        If IsOnSect(line1pt1, line2pt1, line2pt2) And IsOnSect(line1pt2, line2pt1, line2pt2) Then Return True
        If IsOnSect(line2pt1, line1pt1, line1pt2) Then
            If IsSamePoint(line1pt1, line2pt1) Or IsSamePoint(line1pt2, line2pt1) Then Return False
            ' With line2pt1 inside line1, the shared run goes from line2pt1 to whichever end of
            ' line1 lies on line2, and it must be longer than half of line2. Example: line1
            ' (0,0)-(10,0) and line2 (4,0)-(14,0) share 6, which is over 5, so True; line2
            ' (7,0)-(17,0) shares 3, so False.
            If IsOnSect(line1pt1, line2pt1, line2pt2) Then
                Dim ptLen1 As Double = CalcDistance(line2pt1, line1pt1)
                Dim line2Len As Double = CalcDistance(line2pt1, line2pt2)
                If ptLen1 > line2Len / 2 Then Return True
                Return False
            Else
                Dim ptLen2 As Double = CalcDistance(line2pt1, line1pt2)
                Dim line2Len As Double = CalcDistance(line2pt1, line2pt2)
                If ptLen2 > line2Len / 2 Then Return True
                Return False
            End If
        End If
        ' Mirror of the block above, measured from line2pt2. A run of exactly half still returns
        ' False because the test is strictly greater.
        If IsOnSect(line2pt2, line1pt1, line1pt2) Then
            If IsSamePoint(line2pt2, line1pt1) Or IsSamePoint(line2pt2, line1pt2) Then Return False
            If IsOnSect(line1pt1, line2pt1, line2pt2) Then
                Dim ptLen1 As Double = CalcDistance(line2pt2, line1pt1)
                Dim line2Len As Double = CalcDistance(line2pt1, line2pt2)
                If ptLen1 > line2Len / 2 Then Return True
                Return False
            Else
                Dim ptLen2 As Double = CalcDistance(line2pt2, line1pt2)
                Dim line2Len As Double = CalcDistance(line2pt1, line2pt2)
                If ptLen2 > line2Len / 2 Then Return True
                Return False
            End If
        End If
        Return False
    End Function
    ''' <summary>
    '''  线2被线1部分包围
    ''' </summary>
    ''' <param name="line1pt1"></param>
    ''' <param name="line1pt2"></param>
    ''' <param name="line2pt1"></param>
    ''' <param name="line2pt2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsPartLine2AtLine1(line1pt1 As PointDouble, line1pt2 As PointDouble, line2pt1 As PointDouble, line2pt2 As PointDouble) As Boolean
        ' Same as IsPartLineAtLine but without the line1-inside-line2 shortcut. A short line1
        ' wholly within line2, e.g. (4,0)-(6,0) inside (0,0)-(10,0), reaches neither single-end
        ' block and returns False.
        If Not (IsOnLine(line2pt1, line1pt1, line1pt2) And IsOnLine(line2pt2, line1pt1, line1pt2)) Then Return False
        If IsOnSect(line2pt1, line1pt1, line1pt2) And IsOnSect(line2pt2, line1pt1, line1pt2) Then Return True
        ' One end of line2 inside line1: the run to the end of line1 that lies on line2 must
        ' exceed half of line2's length.
        If IsOnSect(line2pt1, line1pt1, line1pt2) Then
            If IsSamePoint(line1pt1, line2pt1) Or IsSamePoint(line1pt2, line2pt1) Then Return False
            If IsOnSect(line1pt1, line2pt1, line2pt2) Then
                Dim ptLen1 As Double = CalcDistance(line2pt1, line1pt1)
                Dim line2Len As Double = CalcDistance(line2pt1, line2pt2)
                If ptLen1 > line2Len / 2 Then Return True
                Return False
            Else
                Dim ptLen2 As Double = CalcDistance(line2pt1, line1pt2)
                Dim line2Len As Double = CalcDistance(line2pt1, line2pt2)
                If ptLen2 > line2Len / 2 Then Return True
                Return False
            End If
        End If
        If IsOnSect(line2pt2, line1pt1, line1pt2) Then
            If IsSamePoint(line2pt2, line1pt1) Or IsSamePoint(line2pt2, line1pt2) Then Return False
            If IsOnSect(line1pt1, line2pt1, line2pt2) Then
                Dim ptLen1 As Double = CalcDistance(line2pt2, line1pt1)
                Dim line2Len As Double = CalcDistance(line2pt1, line2pt2)
                If ptLen1 > line2Len / 2 Then Return True
                Return False
            Else
                Dim ptLen2 As Double = CalcDistance(line2pt2, line1pt2)
                Dim line2Len As Double = CalcDistance(line2pt1, line2pt2)
                If ptLen2 > line2Len / 2 Then Return True
                Return False
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' 圆弧1被圆弧2完全包围
    ''' </summary>
    ''' <param name="orig1"></param>
    ''' <param name="r1"></param>
    ''' <param name="starang1"></param>
    ''' <param name="endang1"></param>
    ''' <param name="orig2"></param>
    ''' <param name="r2"></param>
    ''' <param name="starang2"></param>
    ''' <param name="endang2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsArcFullContainArc(orig1 As PointDouble, r1 As Double, starang1 As Double, endang1 As Double, orig2 As PointDouble, r2 As Double, starang2 As Double, endang2 As Double) As Boolean
        ' Arcs that fail IsArcParallel are never contained. Otherwise arc1 is sampled at its two
        ' ends from GetArcTowPs and at one middle point, and every sample must pass IsINArc
        ' against arc2.
        If Not IsArcParallel(orig1, r1, starang1, endang1, orig2, r2, 0) Then Return False

        Dim arcPts() As PointDouble = Nothing '圆弧两端点
        GetArcTowPs(orig1, r1, starang1, endang1, arcPts)
        ' The middle point uses the plain mean of the two angles, e.g. 30 and 90 give 60, which
        ' lies between the ends when the end angle is the larger one.
        Dim arcMidPt As PointDouble = GetExtendPt(orig1, (starang1 + endang1) / 2, r1) '圆弧中点

        If IsINArc(arcPts(0), orig2, r2, starang2, endang2, 0) AndAlso IsINArc(arcPts(1), orig2, r2, starang2, endang2, 0) _
            AndAlso IsINArc(arcMidPt, orig2, r2, starang2, endang2, 0) Then Return True

        Return False
    End Function
    ''' <summary>
    ''' 圆弧1被圆弧2部分包围
    ''' </summary>
    ''' <param name="orig1"></param>
    ''' <param name="r1"></param>
    ''' <param name="starang1"></param>
    ''' <param name="endang1"></param>
    ''' <param name="orig2"></param>
    ''' <param name="r2"></param>
    ''' <param name="starang2"></param>
    ''' <param name="endang2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsArcContainArc(orig1 As PointDouble, r1 As Double, starang1 As Double, endang1 As Double, orig2 As PointDouble, r2 As Double, starang2 As Double, endang2 As Double) As Boolean
        ' Uses the same three samples as IsArcFullContainArc, but the result is True as soon as
        ' any one of them passes IsINArc against arc2.
        If Not IsArcParallel(orig1, r1, starang1, endang1, orig2, r2, 0) Then Return False

        Dim arcPts() As PointDouble = Nothing '圆弧两端点
        GetArcTowPs(orig1, r1, starang1, endang1, arcPts)
        Dim arcMidPt As PointDouble = GetExtendPt(orig1, (starang1 + endang1) / 2, r1) '圆弧中点

        If (IsINArc(arcPts(0), orig2, r2, starang2, endang2, 0) OrElse IsINArc(arcPts(1), orig2, r2, starang2, endang2, 0)) _
            Or IsINArc(arcMidPt, orig2, r2, starang2, endang2, 0) Then Return True

        Return False
    End Function
    ''' <summary>
    ''' 判断两条圆弧是否相互重叠
    ''' </summary>
    ''' <param name="orig1"></param>
    ''' <param name="r1"></param>
    ''' <param name="starang1"></param>
    ''' <param name="endang1"></param>
    ''' <param name="orig2"></param>
    ''' <param name="r2"></param>
    ''' <param name="starang2"></param>
    ''' <param name="endang2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsArcOnArc(orig1 As PointDouble, r1 As Double, starang1 As Double, endang1 As Double, orig2 As PointDouble, r2 As Double, starang2 As Double, endang2 As Double) As Boolean
        ' IsArcParallel is called here without the trailing argument that the other arc tests pass
        ' as 0. Each sweep is GetArcAngle from start angle to end angle.
        If Not IsArcParallel(orig1, r1, starang1, endang1, orig2, r2) Then Return False
        Dim arc1Ang As Double = GetArcAngle(starang1, endang1)
        Dim arc2Ang As Double = GetArcAngle(starang2, endang2)
        Dim arc1Pts() As PointDouble = Nothing '圆弧两端点
        Dim arc2Pts() As PointDouble = Nothing '圆弧两端点
        GetArcTowPs(orig1, r1, starang1, endang1, arc1Pts)
        GetArcTowPs(orig2, r2, starang2, endang2, arc2Pts)
        ' An arc whose two ends coincide, such as a full circle or a zero sweep, counts as
        ' overlapping any arc that passed the parallel test.
        If IsSamePoint(arc1Pts(0), arc1Pts(1)) Then Return True
        If IsSamePoint(arc2Pts(0), arc2Pts(1)) Then Return True
        ' Matching starts or matching ends also count as overlap, without any sweep comparison.
        If IsSamePoint(arc1Pts(0), arc2Pts(0)) Then Return True
        If IsSamePoint(arc1Pts(1), arc2Pts(1)) Then Return True
        ' Otherwise the larger arc must hold both of the smaller arc's angles, each measured from
        ' the larger arc's start. Example: arc1 0 to 180 and arc2 30 to 90 give 30 and 90, both
        ' under 180, so True; if one end of the smaller arc falls outside, the result is False.
        If arc1Ang > arc2Ang Then  '找角度大的
            If arc1Ang > GetArcAngle(starang1, starang2) And arc1Ang > GetArcAngle(starang1, endang2) Then Return True
            Return False
        Else
            If arc2Ang > GetArcAngle(starang2, starang1) And arc2Ang > GetArcAngle(starang2, endang1) Then Return True
            Return False
        End If
    End Function
    ''' <summary>
    '''  判断圆弧连接
    ''' </summary>
    ''' <param name="orig1"></param>
    ''' <param name="r1"></param>
    ''' <param name="starang1"></param>
    ''' <param name="endang1"></param>
    ''' <param name="orig2"></param>
    ''' <param name="r2"></param>
    ''' <param name="starang2"></param>
    ''' <param name="endang2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsArcAtArc(orig1 As PointDouble, r1 As Double, starang1 As Double, endang1 As Double, orig2 As PointDouble, r2 As Double, starang2 As Double, endang2 As Double) As Boolean
        Dim arc1Ang As Double = GetArcAngle(starang1, endang1)
        Dim arc2Ang As Double = GetArcAngle(starang2, endang2)
        Dim tempVal As Double = 0
        ' Only concentric pairs can pass, meaning centres within one unit and radii within 0.5;
        ' every other pair returns False.
        If IsSamePoint(orig1, orig2) Then
            If Abs(r1 - r2) < 0.5 Then
                Dim pts() As PointDouble = Nothing
                Dim pts1() As PointDouble = Nothing
                GetArcTowPs(orig1, r1, starang1, endang1, pts)
                GetArcTowPs(orig2, r2, starang2, endang2, pts1)
                If IsSamePoint(pts(0), pts1(0)) AndAlso IsSamePoint(pts(1), pts1(1)) Then Return True
                ' True when either arc's start angle falls within the other arc's sweep, measured
                ' from that other arc's start.
                If arc1Ang > GetArcAngle(starang1, starang2) Or arc2Ang > GetArcAngle(starang2, starang1) Then Return True
                ' A near-zero angle from start1 to end2 means arc2 ends where arc1 begins. That is
                ' a mere touch, so the method returns False at once and never checks the second
                ' pair.
                tempVal = GetArcAngle(starang1, endang2)
                If Abs(tempVal) < 0.1 Then Return False
                If arc1Ang > tempVal Then Return True
                ' The same test for end1 against arc2's sweep.
                tempVal = GetArcAngle(starang2, endang1)
                If Abs(tempVal) < 0.1 Then Return False
                If arc2Ang > tempVal Then Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    '''  判断圆弧与圆弧部分相交
    ''' </summary>
    ''' <param name="orig1"></param>
    ''' <param name="r1"></param>
    ''' <param name="starang1"></param>
    ''' <param name="endang1"></param>
    ''' <param name="orig2"></param>
    ''' <param name="r2"></param>
    ''' <param name="starang2"></param>
    ''' <param name="endang2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsPartArcAtArc(orig1 As PointDouble, r1 As Double, starang1 As Double, endang1 As Double, orig2 As PointDouble, r2 As Double, starang2 As Double, endang2 As Double) As Boolean
        Dim arc1Ang As Double = GetArcAngle(starang1, endang1)
        Dim arc2Ang As Double = GetArcAngle(starang2, endang2)
        ' Concentric pairs only, using the same one-unit centre and 0.5 radius tolerances as
        ' IsArcAtArc.
        If IsSamePoint(orig1, orig2) Then
            If Abs(r1 - r2) < 0.5 Then
                Dim pts() As PointDouble = Nothing
                Dim pts1() As PointDouble = Nothing
                GetArcTowPs(orig1, r1, starang1, endang1, pts)
                GetArcTowPs(orig2, r2, starang2, endang2, pts1)
                If IsSamePoint(pts(0), pts1(0)) AndAlso IsSamePoint(pts(1), pts1(1)) Then Return True
                ' If both of arc2's angles lie within arc1's sweep, arc2 is wholly inside arc1 and
                ' the result is True.
                If arc1Ang > GetArcAngle(starang1, starang2) AndAlso arc1Ang > GetArcAngle(starang1, endang2) Then Return True
                ' Only start2 inside arc1: the shared sweep from start2 to end1 must exceed half
                ' of arc2's sweep. If GetArcAngle gives b − a for these values, arc1 0 to 100 with
                ' arc2 60 to 200 shares 40, under 70, so False; with arc2 30 to 130 it shares 70,
                ' over 50, so True.
                If arc1Ang > GetArcAngle(starang1, starang2) Then
                    If GetArcAngle(starang2, endang1) > arc2Ang / 2 Then Return True
                    Return False
                End If
                ' Only end2 inside arc1: the sweep from start1 to end2 must exceed half of arc2's
                ' sweep.
                If arc1Ang > GetArcAngle(starang1, endang2) Then
                    If GetArcAngle(starang1, endang2) > arc2Ang / 2 Then Return True
                    Return False
                End If
                ' Roles reverse from here: arc1's angles are tested against arc2's sweep, and the
                ' partial cases compare with half of arc1's sweep.
                If arc2Ang > GetArcAngle(starang2, starang1) AndAlso arc1Ang > GetArcAngle(starang2, endang1) Then Return True
                If arc2Ang > GetArcAngle(starang2, starang1) Then
                    If GetArcAngle(starang1, endang2) > arc1Ang / 2 Then Return True
                    Return False
                End If
                If arc2Ang > GetArcAngle(starang2, endang1) Then
                    If GetArcAngle(starang2, endang1) > arc1Ang / 2 Then Return True
                    Return False
                End If
                Return False
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' 计算ARC与直线相交部分的长度
    ''' </summary>
    ''' <param name="Baseobj">基准对象</param>
    ''' <param name="srcObj">源对象,计算它的长度</param>
    ''' <param name="destObj">目标对象 范围对象</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CalcSubLen(Baseobj As GraphicsBlock, ByVal srcObj As GraphicsBlock, ByVal destObj As GraphicsBlock) As Integer
        ' Early exits return Nothing, which is 0 for this Integer result. They cover no range
        ' object, an ellipse range, and bounding rectangles (DblMbr) that do not meet.
        If destObj Is Nothing Then Return Nothing
        If TypeOf destObj Is EllipseBlock Then Return Nothing
        If Not srcObj.DblMbr.InterSectWith(destObj.DblMbr) Then Return Nothing '范围矩形不相交 直接退出
        Dim Len As Double = 0
        ' Any destObj that is not an EllipseBlock is converted to PolyLineBlock here, so it must
        ' be one. Each consecutive pair of its ps points is walked as a segment.
        Dim destLine As PolyLineBlock = destObj
        Dim unrealNum As Integer = 0 '扣掉虚平行线 重合部分
        For Ii As Integer = 0 To destLine.ps.Length - 2
            ' A PolyLineBlock source contributes only its first two points, taken as one line.
            If TypeOf srcObj Is PolyLineBlock Then '直线
                Dim Line1 As PolyLineBlock = srcObj
                Dim unrealPt As PointDouble
                unrealPt = GetTowLineIntersecPt(Line1.ps(0), Line1.ps(1), destLine.ps(Ii), destLine.ps(Ii + 1))
                ' For each crossing that IsLineLineBreak accepts, the method adds the part of the
                ' segment from the crossing to the endpoint IsSameSideToLine places on Baseobj's
                ' side. Example: segment (0,0)-(10,0) crossed at (4,0) adds 4 if (0,0) is on that
                ' side, and 6 otherwise.
                If IsLineLineBreak(Line1.ps(0), Line1.ps(1), destLine.ps(Ii), destLine.ps(Ii + 1), unrealPt) Then
                    If IsSameSideToLine(Baseobj, unrealPt, destLine.ps(Ii)) Then
                        Len += CalcDistance(unrealPt, destLine.ps(Ii))
                    Else
                        Len += CalcDistance(unrealPt, destLine.ps(Ii + 1))
                    End If
                    unrealNum += 1
                End If
            Else '圆弧
                Dim arc1 As ArcBlock = srcObj
                Dim unrealPt() As PointDouble = Nothing
                ' An arc source is rebuilt from its bounding rectangle's centre and radius, with
                ' angles mirrored as 360 − EndAng and 360 − StartAng, as in DrawArc. One segment
                ' may yield several crossings.
                GetArcLineIntersectPt(destLine.ps(Ii), destLine.ps(Ii + 1), GetOriginPtByMbr(arc1.DblMbr), GetRadiusByMbr(arc1.DblMbr), 360 - arc1.EndAng, 360 - arc1.StartAng, unrealPt)
                If unrealPt Is Nothing Then Continue For
                For tempNum As Integer = 0 To unrealPt.Length - 1
                    If IsArcLineBreak(GetOriginPtByMbr(arc1.DblMbr), GetRadiusByMbr(arc1.DblMbr), 360 - arc1.EndAng, 360 - arc1.StartAng, destLine.ps(Ii), destLine.ps(Ii + 1), unrealPt(tempNum)) Then
                        If IsSameSideToLine(Baseobj, unrealPt(tempNum), destLine.ps(Ii)) Then
                            Len += CalcDistance(unrealPt(tempNum), destLine.ps(Ii))
                        Else
                            Len += CalcDistance(unrealPt(tempNum), destLine.ps(Ii + 1))
                        End If
                        unrealNum += 1
                    End If
                Next tempNum
            End If
            ' Two crossings mark the start and end of the measured part, so the walk stops there.
            ' An arc segment that adds two crossings at once can push the count past 2.
            If unrealNum >= 2 Then Exit For '起始点 终点
        Next Ii
        ' Only exactly two crossings produce a length; none, one or more than two give 0. The
        ' Double sum is converted to Integer on return, rounding to nearest with ties to even, so
        ' 10.5 becomes 10.
        If unrealNum = 2 Then Return Len
        Return Nothing
    End Function
    ''' <summary>
    ''' Integer points match when both coordinates differ by at most 1, so all eight neighbouring
    ''' pixels count as the same point.
    ''' </summary>
    Public Shared Function IsSamePoint(pt1 As Point, pt2 As Point) As Boolean
        If Abs(pt1.X - pt2.X) <= 1 And Abs(pt1.Y - pt2.Y) <= 1 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' The same inclusive one-unit box, for single-precision points.
    ''' </summary>
    Public Shared Function IsSamePoint(pt1 As PointF, pt2 As PointF) As Boolean
        If Abs(pt1.X - pt2.X) <= 1 And Abs(pt1.Y - pt2.Y) <= 1 Then
            Return True
        Else
            Return False
        End If
    End Function
    ' 实体相等
    Public Shared Function IsSamePoint(pt1 As PointDouble, pt2 As PointDouble) As Boolean
        ' Points match when each axis differs by at most 1.0: (0,0) and (1,1) match, while (0,0)
        ' and (1.01,0) do not. The line and arc tests above use this overload to decide whether
        ' endpoints touch.
        If Abs(pt1.X - pt2.X) <= 1.0 And Abs(pt1.Y - pt2.Y) <= 1.0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' The two points are one point, by the class's test without a tolerance (IsSamePoint).
    ''' </summary>
    Public Shared Function Point2IsSame(pt1 As PointDouble, pt2 As PointDouble) As Boolean
        ' Delegates to the two-argument PointDouble overload, so the same 1.0 per-axis tolerance
        ' applies.
        Return IsSamePoint(pt1, pt2)
    End Function
    ' 与精度相关
    Public Shared Function IsSamePoint(pt1 As PointDouble, pt2 As PointDouble, wcLen As Double) As Boolean
        ' The tolerance applies per axis and is inclusive. A wcLen of zero demands exact equality,
        ' and a negative wcLen never matches.
        If Abs(pt1.X - pt2.X) <= wcLen And Abs(pt1.Y - pt2.Y) <= wcLen Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Sub DrawArc(OriginPt As PointDouble, ByVal Radius As Double, ByVal StartAngle As Double, ByVal EndAngle As Double, cadobj As CadCore, Optional redPen As Boolean = False)
        ' Both branches apply the same conversion: a zero radius draws nothing; otherwise the
        ' angles are mirrored and swapped, so start 30 and end 90 become start 270 with sweep 60,
        ' drawn in a square of side 2·Radius centred on OriginPt.
        If redPen = False Then
            If Radius = 0 Then Exit Sub
            Dim tempAng As Double = 0
            tempAng = 360 - EndAngle
            EndAngle = 360 - StartAngle
            StartAngle = tempAng
            tempAng = EndAngle - StartAngle
            cadobj.g.DrawArc(Pens.White, CSng(OriginPt.X - Radius), CSng(OriginPt.Y - Radius), CSng(Radius * 2), CSng(Radius * 2), CSng(StartAngle), CSng(tempAng))
        Else
            If Radius = 0 Then Exit Sub
            Dim tempAng As Double = 0
            tempAng = 360 - EndAngle
            EndAngle = 360 - StartAngle
            StartAngle = tempAng
            tempAng = EndAngle - StartAngle
            ' The red variant builds a new pen, 5 units wide, on each call; the white variant uses
            ' the shared system pen.
            Dim redPens As New Pen(System.Drawing.Color.Red, 5)
            cadobj.g.DrawArc(redPens, CSng(OriginPt.X - Radius), CSng(OriginPt.Y - Radius), CSng(Radius * 2), CSng(Radius * 2), CSng(StartAngle), CSng(tempAng))
        End If
    End Sub


    Public Shared Sub DrawLine(pt1 As PointDouble, pt2 As PointDouble, CadObj As CadCore, Optional redPen As Boolean = False)
        If redPen = False Then
            ' Both points are converted with PointDblToPoint before drawing; the red variant uses
            ' a new pen 5 units wide.
            CadObj.g.DrawLine(Pens.White, PointDblToPoint(pt1), PointDblToPoint(pt2))
        Else
            Dim redPens As New Pen(System.Drawing.Color.Red, 5)
            CadObj.g.DrawLine(redPens, PointDblToPoint(pt1), PointDblToPoint(pt2))
        End If
    End Sub


    Public Shared Sub DrawLines(ps() As PointDouble, CadObj As CadCore, Optional redPen As Boolean = False)
        If redPen = False Then
            Dim pts() As Point = Nothing
            ' PsDblToPs fills pts from ps, and then the whole polyline is drawn in one call.
            PsDblToPs(ps, pts)
            CadObj.g.DrawLines(Pens.White, pts)
        Else
            Dim pts() As Point = Nothing
            PsDblToPs(ps, pts)
            Dim redPens As New Pen(System.Drawing.Color.Red, 5)
            CadObj.g.DrawLines(redPens, pts)
        End If
    End Sub

    Public Shared Function ThreeEnsureCircle(pt1 As PointDouble,
                                             pt2 As PointDouble,
                                             pt3 As PointDouble,
                                             ByRef OriginPt As PointDouble,
                                             ByRef Radius As Double,
                                             ByRef StartAngle As Double,
                                             ByRef EndAngle As Double) As Boolean
        ' If any two input points lie within one unit of each other, the method returns False
        ' before EnsureCircle runs and leaves the ByRef outputs unchanged.
        If (IsSamePoint(pt1, pt2) Or IsSamePoint(pt1, pt3) Or IsSamePoint(pt2, pt3)) Then
            '拾取时出现重复点的几率比绘图时大很多
            Return False
        End If
        EnsureCircle(pt1, pt2, pt3, OriginPt, Radius)
        ' EnsureCircle sets OriginPt and Radius; if IsPtDblNothing flags the origin, the result is
        ' False.
        If IsPtDblNothing(OriginPt) Then Return False
        '设置起始角、终止角
        StartAngle = GetLineAngle(pt1, OriginPt)
        ' Each angle is GetLineAngle of its point against the centre. If the angle from pt1 to pt3
        ' about the centre exceeds the one from pt1 to pt2, pt1 stays the start and 360 is added
        ' when needed, so start 350 and end 20 give end 380. Otherwise the arc runs from pt3's
        ' angle: 10 and 200 become start 200 and end 370, while 200 and 10 become start 10 and end
        ' 200.
        EndAngle = GetLineAngle(pt3, OriginPt)
        '根据三点位置的顺逆，调整圆弧的终止角，使之始终大于起始角
        If GetTowLinesAngle(pt1, pt3, OriginPt) > GetTowLinesAngle(pt1, pt2, OriginPt) Then
            If StartAngle > EndAngle Then EndAngle += 360
        Else
            If EndAngle > StartAngle Then
                Dim tmp As Double = EndAngle
                EndAngle = StartAngle + 360
                StartAngle = tmp
            Else
                Dim tmp As Double = EndAngle
                EndAngle = StartAngle
                StartAngle = tmp
            End If
        End If
        Return True
    End Function

    Public Shared Function CalOriginPt(pt1 As PointDouble, pt2 As PointDouble, radius As Double, pt As PointDouble) As PointDouble
        ' The radius argument is not used; the centre comes from the three points alone through
        ' CalcOriginPt.
        Return CalcOriginPt(pt1, pt2, pt)
    End Function
    ''' <summary>
    ''' 求过三点的圆的圆心点。
    ''' </summary>
    ''' <param name="begPt">起点</param>
    ''' <param name="endPt">终点</param>
    ''' <param name="ptOnArc">圆弧线点</param>
    ''' <returns>圆心坐标点</returns>
    ''' <remarks></remarks>
    Public Shared Function CalcOriginPt(ByVal begPt As PointDouble, ByVal endPt As PointDouble, ByVal ptOnArc As PointDouble) As PointDouble
        '圆心到起点的距离等与到上面一点的距离
        '(x - x0)^2 + (y - y0)^2 = (x1 - x0)^2 + (y1 - y0)^2
        '也有
        '(x - x0)^2 + (y - y0)^2 = (x2 - x0)^2 + (y2 - y0)^2

        Dim tempaX As Double = endPt.X - begPt.X
        ' These are the vectors from begPt to the other two points. The centre is begPt plus the
        ' solution of a 2×2 linear system built from them.
        Dim tempaY As Double = endPt.Y - begPt.Y

        Dim tempA As Double = (tempaX * tempaX + tempaY * tempaY) / 2

        Dim tempbX As Double = ptOnArc.X - begPt.X
        Dim tempbY As Double = ptOnArc.Y - begPt.Y

        Dim tempB As Double = (tempbX * tempbX + tempbY * tempbY) / 2


        ' tempD is the cross product of the two vectors. Collinear points make it 0, and the
        ' Double divisions below then give infinite or NaN coordinates instead of raising an
        ' error. Example: begPt (0,0), endPt (2,0) and ptOnArc (0,2) give A = 2, B = 2, D = 4 and
        ' centre (1,1).
        Dim tempD As Double = tempaX * tempbY - tempbX * tempaY


        Dim tempOriginPtX As Double = begPt.X + (tempA * tempbY - tempB * tempaY) / tempD

        Dim tempOriginPtY As Double = begPt.Y + (tempaX * tempB - tempbX * tempA) / tempD

        Dim originPt As New PointDouble(tempOriginPtX, tempOriginPtY)
        Return originPt
    End Function
    ''' <summary>
    ''' 求过三点的圆的半径
    ''' </summary>
    ''' <param name="pt1">起点</param>
    ''' <param name="pt2">终点</param>
    ''' <param name="pt">圆弧曲形点</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CalRadius(pt1 As PointDouble, pt2 As PointDouble, pt As PointDouble) As Double
        Dim X1 As Double = pt1.X
        Dim Y1 As Double = pt1.Y
        Dim X2 As Double = pt2.X
        Dim Y2 As Double = pt2.Y
        Dim X3 As Double = pt.X
        Dim Y3 As Double = pt.Y
        Dim X21 As Double = X1 - X2
        Dim Y21 As Double = Y1 - Y2
        Dim X31 As Double = X1 - X3
        Dim Y31 As Double = Y1 - Y3
        ' F21 and F31 are half the differences of squared distances from the coordinate origin;
        ' together with the coordinate differences they form the linear system whose solution is
        ' the centre (DX0, DY0).
        Dim F21 As Double = (X1 * X1 - X2 * X2 + (Y1 * Y1 - Y2 * Y2)) / 2
        Dim F31 As Double = (X1 * X1 - X3 * X3 + (Y1 * Y1 - Y3 * Y3)) / 2
        Dim D As Double = Y21 * X31 - X21 * Y31
        Dim DX0 As Double
        ' For near-collinear points (|D| under 0.001), the radius is the distance from pt1 to the
        ' point NormalLineInterSect returns for pt against the line through the pt1–pt2 midpoint
        ' and pt1 turned 90 about it.
        If Abs(D) < 0.001 Then
            Dim tempRadius As Double = 0 '共线三点,半径为零

            Dim tempMidPt As New PointDouble((pt1.X + pt2.X) / 2, (pt1.Y + pt2.Y) / 2)

            Dim pt1Rotate90 As PointDouble = pt1
            RotatePoint(pt1Rotate90, 90, tempMidPt)


            Dim pt3SSPt As PointDouble = NormalLineInterSect(pt, tempMidPt, pt1Rotate90)

            tempRadius = CalcDistance(pt3SSPt, pt1)
            Return tempRadius
        Else
            ' Example: (0,0), (2,0) and (0,2) give D = -4, centre (1,1) and radius √2 ≈ 1.414.
            DX0 = (Y21 * F31 - Y31 * F21) / D
            Dim DY0 As Double = (X21 * F31 - X31 * F21) / -D
            Return Sqrt((X1 - DX0) * (X1 - DX0) + (Y1 - DY0) * (Y1 - DY0))
        End If
    End Function
    ''' <summary>
    ''' 求两条直线相切的内切圆对应的圆心角
    ''' </summary>
    ''' <param name="linePt1"></param>
    ''' <param name="linePt2"></param>
    ''' <param name="lineOut"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function EnsurEddyAngle(linePt1 As PointDouble, linePt2 As PointDouble, lineOut As PointDouble) As Double
        '求两线的中点
        Dim midPt As New PointDouble((linePt1.X + linePt2.X) / 2, (linePt1.Y + linePt2.Y) / 2)
        Dim Angle1, Angle2 As Double
        ' Both angles are measured at the midpoint of linePt1–linePt2 by GetTowLinesAngle. If the
        ' angle toward linePt2 is larger than the one toward lineOut, the method returns
        ' GetLineAngle(linePt1, linePt2); otherwise it returns GetLineAngle with the two points
        ' swapped.
        Angle1 = GetTowLinesAngle(linePt1, linePt2, midPt)
        Angle2 = GetTowLinesAngle(linePt1, lineOut, midPt)
        If Angle1 > Angle2 Then
            Return GetLineAngle(linePt1, linePt2)
        End If
        Return GetLineAngle(linePt2, linePt1)
    End Function
End Class
