' Provides plane-geometry helpers for ComponentMath: offsetting arcs and lines, locating points
' relative to lines and circles, comparing angles, and testing lines and arcs for parallelism or
' overlap, plus one routine that measures text. All methods are Shared and work only on their
' arguments and locals, so no state passes between calls. Most of them build on class helpers such
' as GetExtendPt, GetLineAngle, IsSamePoint, GetTowArcIntersectPt, NormalLineInterSect, IsOnSect
' and GetPtToLine. Parallel calls IsParallel first, and the ArcBlock overload of IsArcParallel
' converts its angles and then calls the six-argument overload. Tolerances are fixed in the code:
' about 1 unit for distances, 0.1 to 1 degree for angles, and a 3-unit band for side tests.
Imports System.Math
Imports CadLib
Imports MxDrawXLib
Imports System.Drawing

Partial Public Class ComponentMath
    ''' <param name="OriginPt1">圆1的原点</param>
    ''' <param name="Radius1">圆1的半径</param>
    ''' <param name="StarAngle1">圆1的起始角度</param>
    ''' <param name="EndAngle1">圆1的结束角度</param>
    ''' <param name="OriginPt2">圆2的原点</param>
    ''' <param name="Radius2">圆2的半径</param>
    ''' <param name="StarAngle2">圆2的起始角度</param>
    ''' <param name="EndAngle2">圆2的结束角度</param>
    ''' <remarks>根据两段圆弧的相交点计算</remarks>
    Public Shared Sub GetArcArcIntOutPt(ByVal OriginPt1 As PointDouble, ByVal Radius1 As Double, ByVal StarAngle1 As Double, ByVal EndAngle1 As Double, ByVal sDist As Double, _
                                 ByVal OriginPt2 As PointDouble, ByVal Radius2 As Double, ByVal StarAngle2 As Double, ByVal EndAngle2 As Double, ByVal eDist As Double, _
                                 ByVal cPT As PointDouble, ByRef rPT As PointDouble)
        ' rPT is reset on entry, so each early Exit Sub below returns this default PointDouble
        ' when the offset circles do not meet or no candidate beats the 360 sentinel.
        rPT = New PointDouble
        ' Pt1 and Pt2 are built from arc 1's center, radius and start or end angle, and Pt3 and
        ' Pt4 likewise for arc 2. They are used only to decide which end of each arc is nearer
        ' cPT.
        Dim Pt1 As PointDouble = GetExtendPt(OriginPt1, StarAngle1, Radius1)
        Dim Pt2 As PointDouble = GetExtendPt(OriginPt1, EndAngle1, Radius1)

        Dim Pt3 As PointDouble = GetExtendPt(OriginPt2, StarAngle2, Radius2)
        Dim Pt4 As PointDouble = GetExtendPt(OriginPt2, EndAngle2, Radius2)

        Dim Ps() As PointDouble = Nothing
        ' The nearer ends choose the offset radii. When arc 1's start is nearer cPT its circle
        ' shrinks by sDist, otherwise it grows. When arc 2's start is nearer its circle grows by
        ' eDist, otherwise it shrinks. Example: radii 100 and 50 with sDist 10 and eDist 5, both
        ' starts nearer, gives circles of 90 and 55.
        If IsSamePoint(Pt1, GetNearPt(cPT, Pt1, Pt2)) Then
            If IsSamePoint(Pt3, GetNearPt(cPT, Pt3, Pt4)) Then
                GetTowArcIntersectPt(OriginPt1, Radius1 - sDist, OriginPt2, Radius2 + eDist, Ps)
                If Ps Is Nothing Then Exit Sub

                Dim Pt As PointDouble = GetExtendPt(OriginPt1, StarAngle1, Radius1)
                ' 360 is the sentinel. The loop keeps the candidate with the smallest
                ' GetConnerAngle between it and arc 1's start point about OriginPt1. Because the
                ' test is strict, a tie keeps the earlier candidate.
                Dim tmpAng As Double = 360
                For i As Integer = 0 To Ps.Length - 1
                    Dim Ang As Double = GetConnerAngle(Ps(i), Pt, OriginPt1)
                    If tmpAng > Ang Then
                        tmpAng = Ang
                        rPT = Ps(i)
                    End If
                Next
                Exit Sub
            Else
                GetTowArcIntersectPt(OriginPt1, Radius1 - sDist, OriginPt2, Radius2 - eDist, Ps)
                If Ps Is Nothing Then Exit Sub

                Dim Pt As PointDouble = GetExtendPt(OriginPt1, StarAngle1, Radius1)
                Dim tmpAng As Double = 360
                For i As Integer = 0 To Ps.Length - 1
                    Dim Ang As Double = GetConnerAngle(Ps(i), Pt, OriginPt1)
                    If tmpAng > Ang Then
                        tmpAng = Ang
                        rPT = Ps(i)
                    End If
                Next
                Exit Sub
            End If
        Else
            If IsSamePoint(Pt3, GetNearPt(cPT, Pt3, Pt4)) Then
                Ps = Nothing
                GetTowArcIntersectPt(OriginPt1, Radius1 + sDist, OriginPt2, Radius2 + eDist, Ps)
                If Ps Is Nothing Then Exit Sub

                ' In the end-nearer cases Pt is arc 1's end point and GetConnerAngle receives it
                ' first and the candidate second, the reverse of the start-nearer cases. The angle
                ' is therefore taken from the end point toward the candidate.
                Dim Pt As PointDouble = GetExtendPt(OriginPt1, EndAngle1, Radius1)
                Dim tmpAng As Double = 360
                For i As Integer = 0 To Ps.Length - 1
                    Dim Ang As Double = GetConnerAngle(Pt, Ps(i), OriginPt1)
                    If tmpAng > Ang Then
                        tmpAng = Ang
                        rPT = Ps(i)
                    End If
                Next
                Exit Sub
            Else
                GetTowArcIntersectPt(OriginPt1, Radius1 + sDist, OriginPt2, Radius2 - eDist, Ps)
                If Ps Is Nothing Then Exit Sub

                Dim Pt As PointDouble = GetExtendPt(OriginPt1, EndAngle1, Radius1)
                Dim tmpAng As Double = 360
                For i As Integer = 0 To Ps.Length - 1
                    Dim Ang As Double = GetConnerAngle(Pt, Ps(i), OriginPt1)
                    If tmpAng > Ang Then
                        tmpAng = Ang
                        rPT = Ps(i)
                    End If
                Next
                Exit Sub
            End If
        End If
    End Sub
    ''' <param name="OriginPt1">圆1的原点</param>
    ''' <param name="Radius1">圆1的半径</param>
    ''' <param name="StarAngle1">圆1的起始角度</param>
    ''' <param name="EndAngle1">圆1的结束角度</param>
    ''' <param name="OriginPt2">圆2的原点</param>
    ''' <param name="Radius2">圆2的半径</param>
    ''' <param name="StarAngle2">圆2的起始角度</param>
    ''' <param name="EndAngle2">圆2的结束角度</param>
    Public Shared Sub GetArcArcIntOutPt1(ByVal OriginPt1 As PointDouble, ByVal Radius1 As Double, ByVal StarAngle1 As Double, ByVal EndAngle1 As Double, ByVal sDist As Integer, _
                                 ByVal OriginPt2 As PointDouble, ByVal Radius2 As Double, ByVal StarAngle2 As Double, ByVal EndAngle2 As Double, ByVal eDist As Integer, _
                                 ByVal cPT As PointDouble, ByRef rPT As PointDouble)
        Dim Pt1 As PointDouble = GetExtendPt(OriginPt1, StarAngle1, Radius1)
        Dim Pt2 As PointDouble = GetExtendPt(OriginPt1, EndAngle1, Radius1)

        Dim Pt3 As PointDouble = GetExtendPt(OriginPt2, StarAngle2, Radius2)
        Dim Pt4 As PointDouble = GetExtendPt(OriginPt2, EndAngle2, Radius2)

        ' Unlike GetArcArcIntOutPt, the ends are chosen by direction: the angle of the line from
        ' cPT to each center is compared with that arc's start angle. rPT is not reset here, so on
        ' a path with no result the caller's value stays.
        Dim sAng1 As Double = GetLineAngle(cPT, OriginPt1)
        Dim sAng2 As Double = GetLineAngle(cPT, OriginPt2)

        Dim Ps() As PointDouble = Nothing
        If IsSameAngle1(sAng1, StarAngle1) Then
            ' This test uses IsSameAngle1, which accepts only the same direction. The branch at
            ' 143 uses IsSameAngle, which also accepts directions 180° apart. For example, sAng2 =
            ' 10 and StarAngle2 = 190 pass at 143 but not here.
            If IsSameAngle1(sAng2, StarAngle2) Then
                GetTowArcIntersectPt(OriginPt1, Radius1 - sDist, OriginPt2, Radius2 + eDist, Ps)
                If Ps Is Nothing Then Exit Sub
                Dim Pt As PointDouble = GetExtendPt(OriginPt1, StarAngle1, Radius1)
                Dim tmpAng As Double = 360
                For i As Integer = 0 To Ps.Length - 1
                    Dim Ang As Double = GetConnerAngle(Ps(i), Pt, OriginPt1)
                    If tmpAng > Ang Then
                        tmpAng = Ang
                        rPT = Ps(i)
                    End If
                Next
            Else
                GetTowArcIntersectPt(OriginPt1, Radius1 - sDist, OriginPt2, Radius2 - eDist, Ps)
                ' When the offset circles do not meet, rPT falls back to the point at distance
                ' Radius1 - sDist from OriginPt1 along sAng1. For example, radius 100 with sDist
                ' 10 puts it 90 from the center.
                If Ps Is Nothing Then
                    rPT = GetExtendPt(OriginPt1, sAng1, Radius1 - sDist)
                Else
                    Dim Pt As PointDouble = GetExtendPt(OriginPt1, StarAngle1, Radius1)
                    Dim tmpAng As Double = 360
                    For i As Integer = 0 To Ps.Length - 1
                        Dim Ang As Double = GetConnerAngle(Ps(i), Pt, OriginPt1)
                        If tmpAng > Ang Then
                            tmpAng = Ang
                            rPT = Ps(i)
                        End If
                    Next
                End If

            End If
        Else
            If IsSameAngle(sAng2, StarAngle2) Then
                Ps = Nothing
                GetTowArcIntersectPt(OriginPt1, Radius1 + sDist, OriginPt2, Radius2 + eDist, Ps)
                If Ps Is Nothing Then
                    ' This is the same fallback on the grown circle, at distance Radius1 + sDist
                    ' along sAng1.
                    rPT = GetExtendPt(OriginPt1, sAng1, Radius1 + sDist)
                Else

                    Dim Pt As PointDouble = GetExtendPt(OriginPt1, EndAngle1, Radius1)
                    Dim tmpAng As Double = 360
                    For i As Integer = 0 To Ps.Length - 1
                        Dim Ang As Double = GetConnerAngle(Pt, Ps(i), OriginPt1)
                        If tmpAng > Ang Then
                            tmpAng = Ang
                            rPT = Ps(i)
                        End If
                    Next
                End If

            Else
                GetTowArcIntersectPt(OriginPt1, Radius1 + sDist, OriginPt2, Radius2 - eDist, Ps)
                ' This branch and the first one exit with no fallback, so rPT keeps whatever the
                ' caller passed in.
                If Ps Is Nothing Then Exit Sub
                Dim Pt As PointDouble = GetExtendPt(OriginPt1, EndAngle1, Radius1)
                Dim tmpAng As Double = 360
                For i As Integer = 0 To Ps.Length - 1
                    Dim Ang As Double = GetConnerAngle(Pt, Ps(i), OriginPt1)
                    If tmpAng > Ang Then
                        tmpAng = Ang
                        rPT = Ps(i)
                    End If
                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' 根据pt(Double)的值返回他在AddPs中的索引
    ''' </summary>
    Public Shared Function AllPsIndexOf(ByVal AddPs As ArrayList, ByVal pt As PointDouble) As Integer
        ' An empty list returns -1 without entering the loop. -1 is also the result when no
        ' element matches.
        If AddPs.Count = 0 Then Return -1
        For i As Integer = 0 To AddPs.Count - 1
            Dim tmpObj As Object = AddPs.Item(i)
            Dim tmpPt As PointDouble
            ' A Nothing element is compared as a newly constructed PointDouble rather than
            ' skipped, so it can match pt.
            If tmpObj Is Nothing Then
                tmpPt = New PointDouble
            Else
                ' CType unboxes the element, and any element that is not a PointDouble throws
                ' InvalidCastException.
                tmpPt = CType(tmpObj, PointDouble)
            End If
            ' IsSamePoint decides a match by its own tolerance. The index of the first match is
            ' returned, even if a later element also matches.
            If IsSamePoint(tmpPt, pt) Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <param name="textstr">文字信息</param>
    ''' <param name="strfont">文字字型</param>
    ''' <param name="width">文字框宽度</param>
    ''' <param name="height">文字框高度</param>
    Public Shared Sub GetTextStrBoundWidthHeight(ByVal textstr As String, ByVal strfont As Font, ByRef width As Integer, ByRef height As Integer)
        ' The glyph outlines are added to a path at the origin. The font style is passed as its
        ' Integer value, and strfont.Size, in the font's own unit, serves as the em size.
        Dim g As New Drawing2D.GraphicsPath()
        g.AddString(textstr, strfont.FontFamily, CInt(strfont.Style), strfont.Size, New Point(0, 0), StringFormat.GenericDefault)
        ' GetBounds gives the tight box of the outlines. RectangleF is a structure copied into
        ' rect, so it can still be read after Dispose.
        Dim rect As RectangleF = g.GetBounds
        g.Dispose()
        ' Padding of 30 and 10 is added, and then CInt rounds half to even. Example: bounds of
        ' 100.4 by 20.6 give width 130 and height 31.
        width = CInt(rect.Width + 30)
        height = CInt(rect.Height + 10)
    End Sub

    ''' <summary>
    ''' 求两段圆弧的相交点
    ''' </summary>
    Public Shared Function GetArcArcPt(ByVal OriginPt1 As PointDouble, ByVal Radius1 As Double, ByVal StarAngle1 As Double, _
                                       ByVal EndAngle1 As Double, ByVal OriginPt2 As PointDouble, _
                                       ByVal Radius2 As Double, ByVal StarAngle2 As Double, ByVal EndAngle2 As Double) As PointDouble
        Dim rPT As New PointDouble
        ' For concentric arcs whose radii differ by less than 1, the result is a shared endpoint.
        ' If arc 1's start angle is within 0.1° of arc 2's end angle, arc 1's start point is used.
        ' Otherwise arc 2's start point is used, without checking it against arc 1's end.
        If IsSamePoint(OriginPt1, OriginPt2) And Abs(Radius1 - Radius2) < 1 Then
            If Abs(StarAngle1 - EndAngle2) < 0.1 Then
                rPT = GetExtendPt(OriginPt1, StarAngle1, Radius1)
            Else
                rPT = GetExtendPt(OriginPt1, StarAngle2, Radius2)
            End If
        End If
        Dim Ps() As PointDouble = Nothing
        ' Ps Nothing means the circles do not meet. The function then returns rPT, which
        ' holds the value set in the block above or a new PointDouble.
        GetTowArcIntersectPt(OriginPt1, Radius1, OriginPt2, Radius2, Ps)
        If Ps Is Nothing Then
            Return rPT
        End If
        ' Ps(0) is kept only if its angle about each center lies strictly between that arc's start
        ' and end angles. Any other outcome takes Ps(1), which is not itself tested against either
        ' range. A point exactly at an endpoint angle fails the strict test.
        Dim Angle As Double = GetLineAngle(Ps(0), OriginPt1)
        ' An arc whose end angle is past 360 wraps through 0°, so 360 is added to a point's
        ' angle below the start angle to bring it into the same range. Example: for an arc
        ' from 300 to 420, a point at 30° compares as 390.
        If EndAngle1 > 360 AndAlso Angle < StarAngle1 Then Angle += 360
        If Angle < EndAngle1 AndAlso Angle > StarAngle1 Then
            ' This is the same range test, repeated for arc 2 about OriginPt2.
            Angle = GetLineAngle(Ps(0), OriginPt2)
            If EndAngle2 > 360 AndAlso Angle < StarAngle2 Then Angle += 360
            If Angle < EndAngle2 AndAlso Angle > StarAngle2 Then
                rPT = Ps(0)
            Else
                rPT = Ps(1)
            End If
        Else
            rPT = Ps(1)
        End If
        Return rPT
    End Function

    ''' <summary>
    ''' 通过圆弧求得两端点
    ''' </summary>
    Public Shared Sub GetArcTowPs(ByVal OriginPt As PointDouble, ByVal Radius As Double, ByVal StartAngle As Double, ByVal EndAngle As Double, ByRef Ps() As PointDouble)
        ' ReDim replaces whatever array the caller passed with a new two-element array: index 0
        ' holds the start point and index 1 the end point.
        ReDim Ps(1)
        ' Degrees are converted to radians before Cos and Sin. Example: center (0,0), radius 10
        ' and start 0 give (10,0). An end of 90 gives X ≈ 6e-16, not exactly 0, which is why the
        ' results are passed on to ConstructPointdouble.
        Ps(0).X = OriginPt.X + Math.Cos(StartAngle * Math.PI / 180) * Radius
        Ps(0).Y = OriginPt.Y + Math.Sin(StartAngle * Math.PI / 180) * Radius

        Ps(1).X = OriginPt.X + Math.Cos(EndAngle * Math.PI / 180) * Radius
        Ps(1).Y = OriginPt.Y + Math.Sin(EndAngle * Math.PI / 180) * Radius

        ConstructPointdouble(Ps(0))
        ConstructPointdouble(Ps(1))
    End Sub

    ''' <summary>
    ''' 画线的平行线
    ''' </summary>
    Public Shared Sub GetLinePoint(ByRef pt1 As Point, ByRef pt2 As Point, ByVal distance As Integer, ByVal Flag As Integer)
        ' Both points are moved in place through ByRef by distance, perpendicular to the line.
        ' Flag = 1 picks one side and any other value the opposite side.
        Dim i As Double
        Dim ang As Double
        ' For a vertical line the offset is purely along X: Flag = 1 adds distance and any other
        ' flag subtracts it.
        If pt1.X = pt2.X Then
            If Flag = 1 Then
                pt1.X = pt1.X + distance
                pt2.X = pt2.X + distance
            Else
                pt1.X = pt1.X - distance
                pt2.X = pt2.X - distance
            End If
        Else
            ' With Integer operands, the / operator still gives a Double slope. ang = Atan(-1 / i)
            ' is the perpendicular direction in radians, strictly between -90° and 90°.
            i = (pt1.Y - pt2.Y) / (pt1.X - pt2.X)
            ang = Math.Atan(-1 / i)
            ' Flag = 1 always moves along the perpendicular whose Y component is positive. (cos,
            ' sin) is used when ang > 0, and the negated vector when ang < 0. For a horizontal
            ' line i = 0, so -1 / 0 is -Infinity and Atan gives -π/2, and Flag = 1 adds distance
            ' to Y.
            If Flag = 1 Then
                If ang > 0 Then
                    ' Each component is rounded separately with CInt, so the shift only
                    ' approximates distance. Example: distance 10 at 45° gives 7.07, rounded to 7
                    ' on both axes, a length of about 9.9.
                    pt1.X = pt1.X + CInt(distance * Math.Cos(ang))
                    pt1.Y = pt1.Y + CInt(distance * Math.Sin(ang))
                    pt2.X = pt2.X + CInt(distance * Math.Cos(ang))
                    pt2.Y = pt2.Y + CInt(distance * Math.Sin(ang))
                Else
                    pt1.X = pt1.X - CInt(distance * Math.Cos(ang))
                    pt1.Y = pt1.Y - CInt(distance * Math.Sin(ang))
                    pt2.X = pt2.X - CInt(distance * Math.Cos(ang))
                    pt2.Y = pt2.Y - CInt(distance * Math.Sin(ang))
                End If
            Else
                ' For any flag other than 1 the signs mirror the branch above, moving toward
                ' negative Y, or toward negative X for vertical lines.
                If ang > 0 Then
                    pt1.X = pt1.X - CInt(distance * Math.Cos(ang))
                    pt1.Y = pt1.Y - CInt(distance * Math.Sin(ang))
                    pt2.X = pt2.X - CInt(distance * Math.Cos(ang))
                    pt2.Y = pt2.Y - CInt(distance * Math.Sin(ang))
                Else
                    pt1.X = pt1.X + CInt(distance * Math.Cos(ang))
                    pt1.Y = pt1.Y + CInt(distance * Math.Sin(ang))
                    pt2.X = pt2.X + CInt(distance * Math.Cos(ang))
                    pt2.Y = pt2.Y + CInt(distance * Math.Sin(ang))
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' 画线的平行线
    ''' </summary>
    Public Shared Sub GetLinePoint(ByRef pt1 As PointDouble, ByRef pt2 As PointDouble, ByVal distance As Double, ByVal pt As PointDouble)
        ' This overload chooses the side from the reference point pt instead of a flag. A
        ' near-vertical line (X within 0.1) moves toward +X only when GetDirection reports pt on
        ' the larger-X side, and otherwise moves toward -X, including when pt lies on the line.
        If Math.Abs(pt1.X - pt2.X) < 0.1 Then
            If GetDirection(pt1, pt2, pt) = 1 Then
                pt1.X += distance
                pt2.X += distance
            Else
                pt1.X -= distance
                pt2.X -= distance
            End If
        Else
            ' The perpendicular is the line angle plus 90°. pt3 is a probe point at distance
            ' Abs(distance) along it, used to learn which side that direction faces.
            Dim ang As Double = GetLineAngle(pt1, pt2)
            ang += 90

            Dim pt3 As PointDouble = GetExtendPt(pt1, ang, Math.Abs(distance))
            ' If pt and pt3 fall on the same side, both points move along ang, otherwise along ang
            ' - 180. The shift uses the signed distance while the probe uses its absolute value,
            ' so a negative distance moves away from pt. If pt is inside GetDirection's 3-unit
            ' band it reports 0, which matches pt3 only if pt3 is inside the band too.
            If GetDirection(pt1, pt2, pt) = GetDirection(pt1, pt2, pt3) Then
                pt1 = GetExtendPt(pt1, ang, distance)
                pt2 = GetExtendPt(pt2, ang, distance)
            Else
                ang -= 180
                pt1 = GetExtendPt(pt1, ang, distance)
                pt2 = GetExtendPt(pt2, ang, distance)
            End If

            ConstructPointdouble(pt1)
            ConstructPointdouble(pt2)

        End If
    End Sub

    ''' <summary>
    ''' 求一点相对直线的一面
    ''' </summary>
    Public Shared Function GetDirection(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal pt As PointDouble) As Integer
        ' For a line whose X values differ by less than 1, the side is decided by X alone. Within
        ' 1 unit of pt1.X gives 0, larger X gives 1 and smaller X gives -1.
        If Math.Abs(pt1.X - pt2.X) < 1 Then
            If Math.Abs(pt.X - pt1.X) < 1 Then
                Return 0
            Else
                If pt.X > pt1.X Then
                    Return 1
                Else
                    Return -1
                End If
            End If
        Else
            ' The residual is pt's vertical offset from the line through pt1 at pt.X, not the
            ' perpendicular distance. Beyond 3 units its sign decides the side. Example: line
            ' (0,0) to (10,10) and pt (5,10) give 10 - 0 - 1 × 5 = 5, so the result is 1.
            If Math.Abs(pt.Y - pt1.Y - (pt1.Y - pt2.Y) / (pt1.X - pt2.X) * (pt.X - pt1.X)) > 3 Then
                If pt.Y - pt1.Y - (pt1.Y - pt2.Y) / (pt1.X - pt2.X) * (pt.X - pt1.X) > 0 Then
                    Return 1
                Else
                    Return -1
                End If
            Else
                Return 0
            End If
        End If
    End Function
    ''' <summary>
    ''' 求多点相对直线的方向,一点在直线上表示0，同向表示1，反向表示-1
    ''' </summary>
    Public Shared Function GetDirection(ByVal pt1 As Point, ByVal pt2 As Point, ByVal Ps() As Point) As Integer
        ' A Nothing array returns 0 before any line test.
        If Ps Is Nothing Then Return 0
        Dim Dir As Integer = 0
        ' The result is 1 or -1 only if every point lies strictly on the same side. A point on the
        ' line, or two points on opposite sides, returns 0 at once. For the vertical case, points
        ' with smaller X count as -1 and larger X as 1.
        If Math.Abs(pt1.X - pt2.X) < 0.1 Then
            For i As Integer = 0 To Ps.Length - 1
                If Math.Abs(pt1.X - Ps(i).X) < 0.1 Then
                    Return 0
                End If
                If pt1.X > Ps(i).X Then
                    If Dir = 1 Then
                        Return 0
                    End If
                    Dir = -1
                Else
                    If Dir = -1 Then
                        Return 0
                    End If
                    Dir = 1
                End If
            Next
            If Dir = -1 Then
                Return -1
            ElseIf Dir = 1 Then
                Return 1
            End If
        End If
        ' For a horizontal line the side is read from Y: points with smaller Y than pt1 give -1
        ' and larger Y give 1.
        If Math.Abs(pt1.Y - pt2.Y) < 0.1 Then
            For i As Integer = 0 To Ps.Length - 1
                If Math.Abs(pt1.Y - Ps(i).Y) < 0.1 Then
                    Return 0
                End If
                If pt1.Y > Ps(i).Y Then
                    If Dir = 1 Then
                        Return 0
                    End If
                    Dir = -1
                Else
                    If Dir = -1 Then
                        Return 0
                    End If
                    Dir = 1
                End If
            Next
            If Dir = -1 Then
                Return -1
            ElseIf Dir = 1 Then
                Return 1
            End If
        End If

        ' Other lines use the same vertical residual and 3-unit band as the PointDouble overload.
        ' An empty array also reaches this loop, and falling off the end without Return yields the
        ' Integer default 0.
        For i As Integer = 0 To Ps.Length - 1
            If Math.Abs(Ps(i).Y - pt1.Y - (pt1.Y - pt2.Y) / (pt1.X - pt2.X) * (Ps(i).X - pt1.X)) > 3 Then
                If Ps(i).Y - pt1.Y - (pt1.Y - pt2.Y) / (pt1.X - pt2.X) * (Ps(i).X - pt1.X) > 0 Then
                    If Dir = -1 Then
                        Return 0
                    End If
                    Dir = 1
                Else
                    If Dir = 1 Then
                        Return 0
                    End If
                    Dir = -1
                End If
            Else
                Return 0
            End If
        Next
        If Dir = 1 Then
            Return 1
        ElseIf Dir = -1 Then
            Return -1
        End If
    End Function

    ''' <summary>
    ''' 求一点与圆弧R小的一面
    ''' </summary>
    ''' <param name="Orig">原点</param>
    ''' <param name="R">半径</param>
    ''' <param name="Pt">需要判断的点</param>
    Public Shared Function GetDirection(ByVal Orig As PointDouble, ByVal R As Double, ByVal Pt As PointDouble) As Integer
        ' Distances within 1 of R count as on the circle. Example: for R = 10, distance 10.5 gives
        ' 0, 12 gives 1 (outside) and 8 gives -1 (inside).
        Dim Dist As Double = CalcDistance(Orig, Pt)
        If Math.Abs(Dist - R) < 1 Then
            Return 0
        ElseIf Dist > R Then
            Return 1
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' 判断两条直线是否是平行线
    ''' </summary>
    ''' <param name="line1pt1">第一条直线第一点</param>
    ''' <param name="line1pt2">第一条直线第二点</param>
    ''' <param name="line2pt1">第二条直线第一点</param>
    ''' <param name="line2pt2">第二条直线第二点</param>
    Public Shared Function IsParallel(ByVal line1pt1 As PointDouble, ByVal line1pt2 As PointDouble, _
                               ByVal line2pt1 As PointDouble, ByVal line2pt2 As PointDouble) As Boolean
        '获取直线1的夹角角度
        Dim line1Angle As Double = GetLineAngle(line1pt1, line1pt2)
        '获取直线2的夹角角度
        Dim line2Angle As Double = GetLineAngle(line2pt1, line2pt2)
        '判断这个两个夹角相减时是否小于0.5
        If Math.Abs(line1Angle - line2Angle) < 0.5 _
            Or Math.Abs(line1Angle - line2Angle) > (360 - 0.5) _
            Or Math.Abs(Math.Abs(line1Angle - line2Angle) - 180) < 0.5 _
            Or Math.Abs(Math.Abs(line1Angle - line2Angle) - 180) > (360 - 0.5) Then
            ' The angle test accepts the same or opposite directions within 0.5°, including the
            ' wrap at 0 and 360. Example: 0.2 and 359.9 differ by 359.7, which is more than 359.5,
            ' so they count as parallel.
            Return True
        Else
            '第一条直线1端点对第二条直线引垂足
            Dim normalintsect1 As PointDouble = NormalLineInterSect(line1pt1, line2pt1, line2pt2)
            '第一条直线2端点对第二条直线引垂足
            Dim normalintsect2 As PointDouble = NormalLineInterSect(line1pt2, line2pt1, line2pt2)
            '判断这两个垂足是否在第二条线内
            If IsOnSect(normalintsect1, line2pt1, line2pt2) AndAlso IsOnSect(normalintsect2, line2pt1, line2pt2) Then
                '获取第一条直线的两个端点与第二条直线的距离
                Dim dist1 As Double = GetPtToLine(line2pt1, line2pt2, line1pt1)
                Dim dist2 As Double = GetPtToLine(line2pt1, line2pt2, line1pt2)
                ' This fallback can return True for segments whose angles differ by more than
                ' 0.5°, provided one lies along the other within 1 unit. Example: (10,0) to
                ' (30,0.9) against (0,0) to (100,0) differs by about 2.6°, yet both ends are
                ' within 1.
                If dist1 < 1 AndAlso dist2 < 1 Then
                    Return True
                Else
                    Return False
                End If
            Else
                '判断当两条直线的外包矩形成相交形时。
                '第二条直线的2端点对第一条直线引垂足
                Dim normalintsect11 As PointDouble = NormalLineInterSect(line2pt1, line1pt1, line1pt2)
                Dim normalintsect22 As PointDouble = NormalLineInterSect(line2pt2, line1pt1, line1pt2)
                '判断这两个垂足是否在第一条线内
                If IsOnSect(normalintsect11, line1pt1, line1pt2) AndAlso IsOnSect(normalintsect22, line1pt1, line1pt2) Then
                    Dim dist11 As Double = GetPtToLine(line1pt1, line1pt2, line2pt1)
                    Dim dist22 As Double = GetPtToLine(line1pt1, line1pt2, line2pt2)
                    If dist11 < 1 AndAlso dist22 < 1 Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    ' The result is False when neither segment's endpoint feet both fall on the
                    ' other. For example, (10,0) to (150,0) and (0,0) to (100,0) each extend past
                    ' the other's end.
                    Return False
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' 判断两条直线是否重合
    ''' </summary>
    ''' <param name="line1pt1">第一条端点1</param>
    ''' <param name="line1pt2">第一条端点2</param>
    ''' <param name="line2pt1">第二条端点1</param>
    ''' <param name="line2pt2">第二条端点2</param>
    ''' <returns>true表示重合，false表示不重合</returns>
    Public Shared Function IsChongHe(ByVal line1pt1 As PointDouble, ByVal line1pt2 As PointDouble, _
                                      ByVal line2pt1 As PointDouble, ByVal line2pt2 As PointDouble) As Boolean

        '第一条直线1端点对第二条直线引垂足
        Dim normalintsect1 As PointDouble = NormalLineInterSect(line1pt1, line2pt1, line2pt2)
        '第一条直线2端点对第二条直线引垂足
        Dim normalintsect2 As PointDouble = NormalLineInterSect(line1pt2, line2pt1, line2pt2)
        '判断这两个垂足是否在第二条线内
        If IsOnSect(normalintsect1, line2pt1, line2pt2) AndAlso IsOnSect(normalintsect2, line2pt1, line2pt2) Then
            '获取第一条直线的两个端点与第二条直线的距离
            Dim dist1 As Double = GetPtToLine(line1pt1, line2pt1, line2pt2)
            Dim dist2 As Double = GetPtToLine(line1pt2, line2pt1, line2pt2)
            If dist1 < 1 AndAlso dist2 < 1 Then
                Return True
            Else
                Return False
            End If
        Else
            '判断当两条直线的外包矩形成相交形时。
            '第二条直线的2端点对第一条直线引垂足
            Dim normalintsect11 As PointDouble = NormalLineInterSect(line2pt1, line1pt1, line1pt2)
            Dim normalintsect22 As PointDouble = NormalLineInterSect(line2pt2, line1pt1, line1pt2)
            '判断这两个垂足是否在第一条线内
            If IsOnSect(normalintsect11, line1pt1, line1pt2) AndAlso IsOnSect(normalintsect22, line1pt1, line1pt2) Then
                Dim dist11 As Double = GetPtToLine(line2pt1, line1pt1, line1pt2)
                Dim dist22 As Double = GetPtToLine(line2pt2, line1pt1, line1pt2)
                If dist11 < 1 AndAlso dist22 < 1 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If

    End Function
    ''' <summary>
    ''' 判断两个角度是否相同,相同返回true,不同返回false
    ''' </summary>
    Public Shared Function IsSameAngle(ByVal Angle1 As Double, ByVal Angle2 As Double) As Boolean
        ' Each angle is shifted by 360 at most once. Values between -360 and 720 land in the range
        ' 0 to 360, and anything further out stays out of range.
        If Angle1 < 0 Then
            Angle1 = 360 + Angle1
        End If
        If Angle2 < 0 Then
            Angle2 = 360 + Angle2
        End If
        If Angle1 > 360 Then
            Angle1 = Angle1 - 360
        End If
        If Angle2 > 360 Then
            Angle2 = Angle2 - 360
        End If
        ' The test accepts equal or opposite directions within 1°, including the wrap at 360.
        ' Example: 10 and 190.5 give True, 10 and 191 give False because the difference from 180
        ' is exactly 1, and 359.5 and 0 give True.
        If Math.Abs(Angle1 - Angle2) < 1 Or Math.Abs(Angle1 - Angle2) > (360 - 1) Or Math.Abs(Math.Abs(Angle1 - Angle2) - 180) < 1 Or Math.Abs(Math.Abs(Angle1 - Angle2) - 180) > (360 - 1) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' 判断两个角度是否相同,相同返回true,不同返回false 只能当夹角角度在180度以内的使用,如果大于180要使用IsSameAngle
    ''' </summary>
    Public Shared Function IsSameAngle1(ByVal Angle1 As Double, ByVal Angle2 As Double) As Boolean
        If Angle1 < 0 Then
            Angle1 = 360 + Angle1
        End If
        If Angle2 < 0 Then
            Angle2 = 360 + Angle2
        End If
        If Angle1 > 360 Then
            Angle1 = Angle1 - 360
        End If
        If Angle2 > 360 Then
            Angle2 = Angle2 - 360
        End If
        ' Only the same direction is accepted. Example: 90 and 270 pass IsSameAngle but fail here.
        If Math.Abs(Angle1 - Angle2) < 1 Or Math.Abs(Angle1 - Angle2) > (360 - 1) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' 判断图形的方向是否反了
    ''' </summary>
    Public Shared Function IsSameAngle2(ByVal Angle1 As Double, ByVal Angle2 As Double) As Boolean
        If Angle1 < 0 Then
            Angle1 = 360 + Angle1
        End If
        If Angle2 < 0 Then
            Angle2 = 360 + Angle2
        End If
        If Angle1 > 360 Then
            Angle1 = Angle1 - 360
        End If
        If Angle2 > 360 Then
            Angle2 = Angle2 - 360
        End If


        ' Only directions about 180° apart are accepted. Example: 30 and 210.5 give True, while 30
        ' and 30 give False.
        If Math.Abs(Math.Abs(Angle1 - Angle2) - 180) < 1 Or Math.Abs(Math.Abs(Angle1 - Angle2) - 180) > (360 - 1) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' 获取在圆弧内的点的切线角度
    ''' </summary>
    Public Shared Function GetTangentSlope(ByVal TanPt As PointDouble, ByVal OriginPt As PointDouble, ByVal Radius As Double, ByVal StartAngle As Double, ByVal EndAngle As Double) As Double
        Dim TanSlope As Double = 0
        ' When the point is level with the center the radius is horizontal, so the tangent is
        ' vertical. Returning 90 here also avoids a division by zero.
        If TanPt.Y = OriginPt.Y Then
            TanSlope = 90
            Return TanSlope
        Else
            ' The tangent slope is the negative reciprocal of the radius slope (TanPt.Y -
            ' OriginPt.Y) / (TanPt.X - OriginPt.X).
            TanSlope = -(TanPt.X - OriginPt.X) / ((TanPt.Y - OriginPt.Y))
        End If
        TanSlope = System.Math.Atan(TanSlope) '弧度
        ' Atan gives a value between -90° and 90°. Negative results are shifted by 180, so the
        ' returned angle lies from 0 up to 180. Example: center (0,0) and point (1,1) give slope
        ' -1, then -45°, then 135.
        If TanSlope < 0 Then
            Return TanSlope * 180 / System.Math.PI + 180 '转化成度
        End If
        Return TanSlope * 180 / System.Math.PI
    End Function

    ''' <summary>
    ''' 判断两段圆弧的圆心与半径是否相同
    ''' </summary>
    Public Shared Function IsArcParallel1(ByVal Orign1 As PointDouble, ByVal R1 As Double, _
                                 ByVal Orign2 As PointDouble, ByVal R2 As Double) As Boolean
        ' The centers must match by IsSamePoint. The radii may differ by up to 1 inclusive, so a
        ' difference of exactly 1 still returns True.
        If Not IsSamePoint(Orign1, Orign2) Then
            Return False
        End If
        If Math.Abs(R1 - R2) > 1 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' 判断两段圆弧是否平行
    ''' </summary>
    Public Shared Function IsArcParallel(ByVal ArcObj1 As ArcBlock, ByVal ArcObj2 As ArcBlock) As Boolean
        Dim Orign1 As PointDouble = GetOriginPtByMbr(ArcObj1.DblMbr)
        Dim R1 As Double = GetRadiusByMbr(ArcObj1.DblMbr)
        ' The angles are mirrored with 360 minus the value and swapped, so start stays below end.
        ' Example: StartAng 30 and EndAng 90 become sAng1 = 270 and eAng1 = 330.
        Dim sAng1 As Double = 360 - ArcObj1.EndAng
        Dim eAng1 As Double = 360 - ArcObj1.StartAng
        Dim Orign2 As PointDouble = GetOriginPtByMbr(ArcObj2.DblMbr)
        Dim R2 As Double = GetRadiusByMbr(ArcObj2.DblMbr)
        Return IsArcParallel(Orign1, R1, sAng1, eAng1, Orign2, R2)
    End Function

    ''' <summary>
    ''' 判断圆弧1对圆弧的平行
    ''' </summary>
    Public Shared Function IsArcParallel(ByVal Orign1 As PointDouble, ByVal R1 As Double, ByVal sAng1 As Double, ByVal eAng1 As Double, _
                                 ByVal Orign2 As PointDouble, ByVal R2 As Double) As Boolean

        ' Three samples on arc 1 (start, middle and end) must all lie on circle 2. The tolerance
        ' argument given to IsONCirle here is 0.
        Dim sPt As PointDouble = GetExtendPt(Orign1, sAng1, R1)
        Dim ePt As PointDouble = GetExtendPt(Orign1, eAng1, R1)

        ' The middle sample sits at the average of the two angles. Example: an arc from 30 to 90
        ' is sampled at 60.
        Dim Pt As PointDouble = GetExtendPt(Orign1, (sAng1 + eAng1) / 2, R1)

        If IsONCirle(sPt, Orign2, R2, 0) AndAlso IsONCirle(Pt, Orign2, R2, 0) AndAlso IsONCirle(ePt, Orign2, R2, 0) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' 判断圆弧1对圆弧的平行
    ''' </summary>
    Public Shared Function IsArcParallel(ByVal Orign1 As PointDouble, ByVal R1 As Double, ByVal sAng1 As Double, ByVal eAng1 As Double, _
                                 ByVal Orign2 As PointDouble, ByVal R2 As Double, ByVal wcValue As Integer) As Boolean

        Dim sPt As PointDouble = GetExtendPt(Orign1, sAng1, R1)
        Dim ePt As PointDouble = GetExtendPt(Orign1, eAng1, R1)

        Dim Pt As PointDouble = GetExtendPt(Orign1, (sAng1 + eAng1) / 2, R1)

        ' This uses the same three-sample test, with the caller's wcValue passed to IsONCirle as
        ' the tolerance.
        If IsONCirle(sPt, Orign2, R2, wcValue) AndAlso IsONCirle(Pt, Orign2, R2, wcValue) AndAlso IsONCirle(ePt, Orign2, R2, wcValue) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' 返回两线之间的平行关系 0非平行线,1平行,2为以上两条直线是同一起点引出的平行线
    ''' </summary>
    ''' <param name="line1pt1">直线1点1</param>
    ''' <param name="line1pt2">直线1点2</param>
    ''' <param name="line2pt1">直线2点1</param>
    ''' <param name="line2pt2">直线2点2</param>
    Public Shared Function Parallel(ByVal line1pt1 As PointDouble, ByVal line1pt2 As PointDouble, _
                              ByVal line2pt1 As PointDouble, ByVal line2pt2 As PointDouble) As Integer
        ' The result is 0 unless IsParallel accepts the pair, so all further checks assume the two
        ' lines are parallel.
        If Not IsParallel(line1pt1, line1pt2, line2pt1, line2pt2) Then
            Return 0
        End If
        ' The four endpoint pairings are tried in order, and the first pair that coincides decides
        ' the result, even if another pair also coincides.
        If IsSamePoint(line1pt1, line2pt1) Then
            ' Each line's angle is taken between its far end and the shared point. Agreement
            ' within 0.1° means both lines run the same way from the shared point, not opposite.
            ' Example: (0,0) to (10,0) with (0,0) to (5,0) passes, but with (0,0) to (-5,0) it
            ' gives 0.
            If Math.Abs(GetLineAngle(line1pt2, line1pt1) - GetLineAngle(line2pt2, line2pt1)) < 0.1 Then
                If CalcDistance(line1pt1, line1pt2) > CalcDistance(line2pt1, line2pt2) Then
                    Return 1
                Else
                    Return 2
                End If
            Else
                Return 0
            End If
        ElseIf IsSamePoint(line1pt1, line2pt2) Then
            If Math.Abs(GetLineAngle(line1pt2, line1pt1) - GetLineAngle(line2pt1, line2pt2)) < 0.1 Then
                If CalcDistance(line1pt1, line1pt2) > CalcDistance(line2pt1, line2pt2) Then
                    Return 1
                Else
                    Return 2
                End If
            Else
                Return 0
            End If
        ElseIf IsSamePoint(line1pt2, line2pt1) Then
            If Math.Abs(GetLineAngle(line1pt1, line1pt2) - GetLineAngle(line2pt2, line2pt1)) < 0.1 Then
                If CalcDistance(line1pt1, line1pt2) > CalcDistance(line2pt1, line2pt2) Then
                    Return 1
                Else
                    Return 2
                End If
            Else
                Return 0
            End If
        ElseIf IsSamePoint(line1pt2, line2pt2) Then
            If Math.Abs(GetLineAngle(line1pt1, line1pt2) - GetLineAngle(line2pt1, line2pt2)) < 0.1 Then
                If CalcDistance(line1pt1, line1pt2) > CalcDistance(line2pt1, line2pt2) Then
                    Return 1
                Else
                    Return 2
                End If
            Else
                Return 0
            End If
        Else
            ' Parallel lines that share no endpoint return 0.
            Return 0
        End If

    End Function

End Class
