''' <summary>
''' Plane geometry helpers for the CadLib shapes. Angles are in degrees from +X: GetEndPoint's run
''' counter-clockwise; GetLineAngle's, an ellipse's and LineArc's run clockwise (Y down), as an
''' arc keeps its angles.
''' An ellipse (or arc of one) is the one inscribed in an MBR; its angle is the parametric one,
''' so for a circle it is the plain polar angle.
''' </summary>
Public Class MathClass

    ''' <summary>Rounds a computed length or area to 4 decimals (half away from zero).</summary>
    Public Shared Function CTDbl(ByVal value As Double) As Double
        Return Math.Round(value, 4, MidpointRounding.AwayFromZero)
    End Function

    Public Shared Function CalcDistance(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble) As Double
        Return CalcDistance(pt1.X, pt1.Y, pt2.X, pt2.Y)
    End Function
    Public Shared Function CalcDistance(ByVal pt1 As Point, ByVal pt2 As Point) As Double
        Return CalcDistance(pt1.X, pt1.Y, pt2.X, pt2.Y)
    End Function
    Public Shared Function CalcDistance(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        Return Math.Sqrt((x2 - x1) * (x2 - x1) + (y2 - y1) * (y2 - y1))
    End Function

    ''' <summary>Area of the ring (shoelace; the last point joins the first), whatever its winding.</summary>
    Public Shared Function CalcArea(ByVal ps() As PointDouble) As Double
        If ps Is Nothing OrElse ps.Length < 3 Then Return 0
        Return CTDbl(Math.Abs(SignedArea(ps)))
    End Function
    Public Shared Function CalcArea(ByVal ps() As Point) As Double
        If ps Is Nothing Then Return 0
        Return CalcArea(Array.ConvertAll(ps, Function(p) New PointDouble(p.X, p.Y)))
    End Function

    ''' <summary>True when the ring runs counter-clockwise (positive signed area, Y up).</summary>
    Public Shared Function GetPtsDirect(ByVal ps() As PointDouble) As Boolean
        If ps Is Nothing OrElse ps.Length < 3 Then Return True
        Return SignedArea(ps) >= 0
    End Function

    Private Shared Function SignedArea(ByVal ps() As PointDouble) As Double
        Dim s As Double = 0
        For i As Integer = 0 To ps.Length - 1
            Dim j As Integer = (i + 1) Mod ps.Length
            s += ps(i).X * ps(j).Y - ps(j).X * ps(i).Y
        Next
        Return s / 2
    End Function

    ''' <summary>Direction of the line from Orig to pt, clockwise, in [0, 360). Equal points give 0.</summary>
    Public Shared Function GetLineAngle(ByVal pt As Point, ByVal Orig As Point) As Double
        Return GetLineAngle(CDbl(pt.X), CDbl(pt.Y), CDbl(Orig.X), CDbl(Orig.Y))
    End Function
    Public Shared Function GetLineAngle(ByVal x As Double, ByVal y As Double, ByVal origX As Double, ByVal origY As Double) As Double
        If x = origX AndAlso y = origY Then Return 0
        Dim a As Double = Math.Atan2(origY - y, x - origX) * 180 / Math.PI
        If a < 0 Then a += 360
        If a >= 360 Then a -= 360
        Return a
    End Function

    ''' <summary>The point Length away from pt in the direction Angle.</summary>
    Public Shared Function GetEndPoint(ByVal pt As PointDouble, ByVal Angle As Double, ByVal Length As Double) As PointDouble
        Return New PointDouble(pt.X + Length * Math.Cos(Angle * Math.PI / 180), pt.Y + Length * Math.Sin(Angle * Math.PI / 180))
    End Function

    ''' <summary>
    ''' Point at Angle on the ellipse inscribed in mbr. An arc's angles are kept as 360 minus the
    ''' drawing's (ConstructGraphy), so the angle runs clockwise: 90 is the bottom of the box.
    ''' </summary>
    Public Shared Function GetEllipseAnglePTDbl(ByVal mbr As MBRDoubleVar, ByVal Angle As Double) As PointDouble
        Dim r As Double = Angle * Math.PI / 180
        Return New PointDouble((mbr.XMin + mbr.XMax) / 2 + (mbr.XMax - mbr.XMin) / 2 * Math.Cos(r),
                               (mbr.YMin + mbr.YMax) / 2 - (mbr.YMax - mbr.YMin) / 2 * Math.Sin(r))
    End Function
    Public Shared Function GetEllipseAnglePT(ByVal mbr As MBRDoubleVar, ByVal Angle As Double) As Point
        Dim p As PointDouble = GetEllipseAnglePTDbl(mbr, Angle)
        Return New Point(CInt(Math.Round(p.X)), CInt(Math.Round(p.Y)))
    End Function

    ''' <summary>
    ''' Crossing of line p1-p2 with line p3-p4. With OnSegment the crossing must lie on both
    ''' segments. Returns False for parallel lines or no crossing, and then sets Cross to
    ''' (Integer.MaxValue, Integer.MaxValue), so a caller looking for the nearest crossing passes it by.
    ''' </summary>
    Public Shared Function LineCross(ByVal p1 As Point, ByVal p2 As Point, ByVal p3 As Point, ByVal p4 As Point, ByRef Cross As Point, Optional ByVal OnSegment As Boolean = True) As Boolean
        Dim dx1 As Double = CDbl(p2.X) - p1.X, dy1 As Double = CDbl(p2.Y) - p1.Y
        Dim dx2 As Double = CDbl(p4.X) - p3.X, dy2 As Double = CDbl(p4.Y) - p3.Y
        Dim den As Double = dx1 * dy2 - dy1 * dx2
        Cross = New Point(Integer.MaxValue, Integer.MaxValue)
        If den = 0 Then Return False
        Dim t As Double = ((CDbl(p3.X) - p1.X) * dy2 - (CDbl(p3.Y) - p1.Y) * dx2) / den
        Dim u As Double = ((CDbl(p3.X) - p1.X) * dy1 - (CDbl(p3.Y) - p1.Y) * dx1) / den
        If OnSegment AndAlso (t < 0 OrElse t > 1 OrElse u < 0 OrElse u > 1) Then Return False
        Cross = New Point(CInt(Math.Round(p1.X + t * dx1)), CInt(Math.Round(p1.Y + t * dy1)))
        Return True
    End Function

    ''' <summary>
    ''' Crossings of line (x1,y1)-(x2,y2) with the arc from StartAng to EndAng (clockwise)
    ''' of the ellipse inscribed in (xMin,yMin)-(xMax,yMax). Each crossing adds its X then its Y to
    ''' rs, nearest to (x1,y1) first. With OnSegment only crossings on the segment count.
    ''' </summary>
    Public Shared Sub LineArc(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double,
                              ByVal xMin As Double, ByVal yMin As Double, ByVal xMax As Double, ByVal yMax As Double,
                              ByVal StartAng As Double, ByVal EndAng As Double, ByRef rs As Collection, Optional ByVal OnSegment As Boolean = True)
        Dim a As Double = (xMax - xMin) / 2, b As Double = (yMax - yMin) / 2
        If a = 0 OrElse b = 0 Then Exit Sub
        Dim cx As Double = (xMin + xMax) / 2, cy As Double = (yMin + yMax) / 2
        ' In the unit circle's frame: u = (x - cx) / a, v = (y - cy) / b.
        Dim u0 As Double = (x1 - cx) / a, v0 As Double = (y1 - cy) / b
        Dim du As Double = (x2 - x1) / a, dv As Double = (y2 - y1) / b
        Dim qa As Double = du * du + dv * dv
        If qa = 0 Then Exit Sub
        Dim qb As Double = 2 * (u0 * du + v0 * dv), qc As Double = u0 * u0 + v0 * v0 - 1
        Dim disc As Double = qb * qb - 4 * qa * qc
        If disc < 0 Then Exit Sub
        Dim sq As Double = Math.Sqrt(disc)
        Dim ts() As Double = If(sq = 0, {-qb / (2 * qa)}, {(-qb - sq) / (2 * qa), (-qb + sq) / (2 * qa)})
        Dim sweep As Double = EndAng - StartAng
        If sweep <= 0 Then sweep += 360
        For Each t As Double In ts
            If OnSegment AndAlso (t < 0 OrElse t > 1) Then Continue For
            Dim ang As Double = Math.Atan2(-(v0 + t * dv), u0 + t * du) * 180 / Math.PI - StartAng
            ang = ang - Math.Floor(ang / 360) * 360
            If ang <= sweep + 0.000001 OrElse ang >= 360 - 0.000001 Then
                rs.Add(x1 + t * (x2 - x1))
                rs.Add(y1 + t * (y2 - y1))
            End If
        Next
    End Sub
End Class
