' Static geometry and label-formatting helpers for CAD components, sharing no state between calls.
' Point distances, point-to-line distance and circular-segment area and arc length are computed
' directly. The corner routines find where two lines, or a line and an arc, meet after each is
' offset by a distance. They do this by shifting copies of the lines with MoveByCross or
' GetExtendPt, intersecting them through GetTowLineIntersecPt or GetArcLineIntersectPt, and
' choosing among the candidates. The two CTDbl overloads turn a Double into annotation text by
' rounding on its digit string, and both hand the result to ClearXSLPart to drop trailing zeros.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.ControlChars
Imports MxDrawXLib
Imports CadLib
Partial Public Class ComponentMath

    ''' <summary>
    ''' 计算两点的长度
    ''' </summary>
    Public Shared Function CalcDistance(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble) As Double
        Dim dx As Double, dy As Double
        dx = pt1.X - pt2.X
        dy = pt1.Y - pt2.Y
        Return Math.Sqrt(dx * dx + dy * dy)
    End Function


    ''' <summary>
    ''' Same Euclidean distance as the PointDouble overload, taken from raw coordinates; for (0,0)
    ''' and (3,4) it returns 5.
    ''' </summary>
    Public Shared Function CalcDistance(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        Dim dx As Double, dy As Double
        dx = x1 - x2
        dy = y1 - y2
        Return Math.Sqrt(dx * dx + dy * dy)
    End Function


    ''' <summary>
    ''' 计算点到直线的距离
    ''' </summary>
    Public Shared Function GetPtToLine(ByVal Linept1 As PointDouble, ByVal Linept2 As PointDouble, ByVal pt As PointDouble) As Double
        ' A line whose ends differ by less than 0.1 in X is treated as exactly vertical, so the
        ' result is just the horizontal gap; the next branch does the same for near-horizontal
        ' lines. Both measure to the infinite line, not to the segment.
        If Math.Abs(Linept1.X - Linept2.X) < 0.1 Then
            Return Math.Abs(pt.X - Linept1.X)
        ElseIf Math.Abs(Linept1.Y - Linept2.Y) < 0.1 Then
            Return Math.Abs(pt.Y - Linept1.Y)
        Else
            Dim K, B As Double
            K = Linept1.Y - Linept2.Y
            B = Linept1.X - Linept2.X
            ' K and B are the line's Y and X spans, so this is |K(x−x1) − B(y−y1)| / length. For
            ' the line (0,0)-(4,3) and pt (0,5): K = −3, B = −4, numerator |0 + 20| = 20, divided
            ' by 5 gives 4.
            Return Math.Abs(K * pt.X - B * pt.Y - K * Linept1.X + B * Linept1.Y) / Math.Sqrt(K * K + B * B)
        End If
    End Function

    ''' <summary>
    ''' 两图形之间的距离，目前只考虑两直线之间，两弧之间的距离，其他情况返回-1
    ''' </summary>
    Public Shared Function GetTwoObjDist(ByVal obj1 As GraphicsBlock, ByVal obj2 As GraphicsBlock) As Double
        ' Only two pairings give a distance: polyline with polyline and arc with arc. Any other
        ' pairing, including a polyline and an arc in either order, returns −1, so callers must
        ' treat negative values as "not measured".
        If TypeOf obj1 Is PolyLineBlock Then
            If TypeOf obj2 Is PolyLineBlock Then
                Dim pt1 As PointDouble = CType(obj1, PolyLineBlock).ps(0)
                Dim pt2 As PointDouble = CType(obj1, PolyLineBlock).ps(1)
                Dim pt3 As PointDouble = CType(obj2, PolyLineBlock).ps(0)
                Dim pt4 As PointDouble = CType(obj2, PolyLineBlock).ps(1)
                ' The first two vertices of obj1 define an infinite line, and the result is the
                ' distance from obj2's first vertex to it. Both polylines need at least two points
                ' in ps.
                Return GetPtToLine(pt1, pt2, pt3)
            Else
                Return -1
            End If
        ElseIf TypeOf obj1 Is ArcBlock Then
            If TypeOf obj2 Is ArcBlock Then
                ' Each arc's radius comes from GetRadiusByMbr on its bounding rectangle. The
                ' result is the radius difference, which is the gap between two concentric arcs.
                Dim R1 As Double = GetRadiusByMbr(obj1.DblMbr)
                Dim R2 As Double = GetRadiusByMbr(obj2.DblMbr)
                Return Math.Abs(R1 - R2)
            Else
                Return -1
            End If
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' 如果计数项相同，返回True
    ''' </summary>
    Public Shared Function IsSameCountItem(ByVal countItem1 As String, ByVal countItem2 As String) As Boolean
        ' Identical strings match at once, before any length check, so two empty strings return
        ' True.
        If countItem1 = countItem2 Then
            Return True
        End If

        ' Past this point countItem1 must have at least two characters and countItem2 more than
        ' two; anything shorter that was not identical returns False.
        If countItem1.Length >= 2 AndAlso countItem2.Length > 2 Then

        Else
            Return False
        End If
        ' The first two characters are taken as a type prefix and the rest as the name, whether or
        ' not the prefix is one of the three recognised front count types.
        Dim cType1 As String = countItem1.Substring(0, 2)
        Dim cName1 As String = countItem1.Substring(2, countItem1.Length - 2)
        Dim cType2 As String = countItem2.Substring(0, 2)
        Dim cName2 As String = countItem2.Substring(2, countItem2.Length - 2)
        ' With P standing for any of the three recognised prefixes, "P"+"abc" matches "P"+"abc"
        ' with a different recognised prefix, and also matches a plain "abc" in either argument
        ' order. Two strings that both lack a recognised prefix match only when they are
        ' identical, which was already tested above.
        If cType1 = ComponentChar.frontCountType1 Or cType1 = ComponentChar.frontCountType2 Or cType1 = ComponentChar.frontCountType3 Then
            If cType2 = ComponentChar.frontCountType1 Or cType2 = ComponentChar.frontCountType2 Or cType2 = ComponentChar.frontCountType3 Then
                If cName1 = cName2 Then
                    Return True
                End If
            Else
                If cName1 = countItem2 Then
                    Return True
                Else
                    Return False
                End If
            End If
        Else
            If cType2 = ComponentChar.frontCountType1 Or cType2 = ComponentChar.frontCountType2 Or cType2 = ComponentChar.frontCountType3 Then
                If cName2 = countItem1 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' 直线上下相交,得到交点
    ''' </summary>
    Public Shared Sub GetLineLineIntOutPt(ByVal sPT As PointDouble, ByVal sDist As Double, ByVal dPT As PointDouble, ByVal dDist As Double, ByVal cPT As PointDouble, ByRef rPT As PointDouble)
        Dim sAngle, dAngle As Double
        rPT = Nothing
        sAngle = GetLineAngle(sPT, cPT)
        dAngle = GetLineAngle(dPT, cPT)
        ' Directions within 1 degree of each other, or of being opposite, count as parallel. In
        ' that case the offsets must be equal, or rPT stays Nothing. Otherwise the result is cPT
        ' moved sDist at 90 degrees to the s direction.
        If (Math.Abs(sAngle - dAngle) < 1 Or Math.Abs(Math.Abs(sAngle - dAngle) - 180) < 1) Then
            '两直线平行
            If sDist <> dDist Then Exit Sub
            '找到上平行线上的点
            rPT = GetExtendPt(cPT, sAngle + 90, sDist)
        Else '两直线相交于点
            Dim twoLinesLineAngle As Double
            Dim extendDist As Double
            Dim extendPt1 As PointDouble
            Dim extendPt2 As PointDouble
            Dim extendPt3 As PointDouble
            Dim extendPt4 As PointDouble
            ' With both offsets zero the offset lines are the lines themselves, so they meet at
            ' cPT.
            If sDist = 0 AndAlso dDist = 0 Then
                rPT = cPT
            ElseIf sDist = 0 Then

                twoLinesLineAngle = GetTowLinesAngle(sPT, dPT, cPT)
                ' A line parallel to d at distance dDist crosses line s at dDist / sin(θ) from the
                ' corner, where θ is the angle between the lines in degrees. For θ = 30 and dDist
                ' = 10 that is 20 units along s.
                extendDist = dDist / Math.Sin(twoLinesLineAngle / 180.0F * Math.PI)
                rPT = GetExtendPt(cPT, GetLineAngle(sPT, cPT), extendDist)

            ElseIf dDist = 0 Then
                twoLinesLineAngle = GetTowLinesAngle(sPT, dPT, cPT)
                extendDist = sDist / Math.Sin(twoLinesLineAngle / 180.0F * Math.PI)
                rPT = GetExtendPt(cPT, GetLineAngle(dPT, cPT), extendDist)
            Else
                ' Both offsets are non-zero. extendPt1 lies on s at the distance where the
                ' d-parallel offset line crosses it, and extendPt2 extends 1000 units in d's
                ' direction, giving the offset copy of d. extendPt3 and extendPt4 build the offset
                ' copy of s the same way.
                twoLinesLineAngle = GetTowLinesAngle(sPT, dPT, cPT)
                extendDist = dDist / Math.Sin(twoLinesLineAngle / 180.0F * Math.PI)
                extendPt1 = GetExtendPt(cPT, GetLineAngle(sPT, cPT), extendDist)
                extendPt2 = GetExtendPt(extendPt1, GetLineAngle(dPT, cPT), 1000.0R)

                twoLinesLineAngle = GetTowLinesAngle(sPT, dPT, cPT)
                extendDist = sDist / Math.Sin(twoLinesLineAngle / 180.0F * Math.PI)
                extendPt3 = GetExtendPt(cPT, GetLineAngle(dPT, cPT), extendDist)
                extendPt4 = GetExtendPt(extendPt3, GetLineAngle(sPT, cPT), 1000.0R)

                ' The two offset lines cross at the corner. For perpendicular lines sin θ is 1, so
                ' the result is cPT shifted dDist along s and sDist along d.
                rPT = GetTowLineIntersecPt(extendPt1, extendPt2, extendPt3, extendPt4)

            End If
        End If

    End Sub


    ''' <summary>
    ''' 延伸的两直线上下相交,得到交点,
    ''' 求角最小的长度最短的点
    ''' </summary>
    Public Shared Sub GetLineLineMidPt(ByVal sPT As PointDouble, ByVal sDist As Integer, ByVal dPT As PointDouble, ByVal dDist As Integer, ByVal cPT As PointDouble, ByRef rPT As PointDouble)
        Dim sAngle, dAngle As Double
        rPT = Nothing
        sAngle = GetLineAngle(sPT, cPT)
        dAngle = GetLineAngle(dPT, cPT)

        ' Parallel lines go through the same 1-degree test as GetLineLineIntOutPt. Here the
        ' offsets are Integers and must be equal, or rPT stays Nothing.
        If (Math.Abs(sAngle - dAngle) < 1 Or Math.Abs(Math.Abs(sAngle - dAngle) - 180) < 1) Then
            '两直线平行
            If sDist <> dDist Then Exit Sub
            '找到中间平行线上的点
            Dim tmppPT1, tmppPT2 As PointDouble
            Dim tmpAngle As Double = 0.0R
            ' The s line is shifted by +sDist, and the direction from the shifted cPT back to cPT
            ' is compared with the two line angles. That comparison decides whether the +sDist
            ' shift is kept or redone with −sDist. The two branches apply opposite choices
            ' depending on which line angle is larger.
            If sAngle > dAngle Then
                tmppPT1 = sPT
                tmppPT2 = cPT
                MoveByCross(tmppPT1, tmppPT2, sDist)
                tmpAngle = GetLineAngle(tmppPT2, cPT)
                If tmpAngle > dAngle And tmpAngle < sAngle Then
                    tmppPT1 = sPT
                    tmppPT2 = cPT
                    MoveByCross(tmppPT1, tmppPT2, -sDist)
                    rPT = tmppPT2
                Else
                    rPT = tmppPT2
                End If
            Else
                tmppPT1 = sPT
                tmppPT2 = cPT
                MoveByCross(tmppPT1, tmppPT2, sDist)
                tmpAngle = GetLineAngle(tmppPT2, cPT)
                If tmpAngle > sAngle And tmpAngle < dAngle Then
                    rPT = tmppPT2
                Else
                    tmppPT1 = sPT
                    tmppPT2 = cPT
                    MoveByCross(tmppPT1, tmppPT2, -sDist)
                    rPT = tmppPT2
                End If
            End If

        Else '两直线相交于点
            Dim twoLinesLineAngle As Double
            Dim extendDist As Double
            ' The zero-offset cases reuse the dDist / sin θ construction from GetLineLineIntOutPt.
            ' Only the case where both offsets are non-zero differs.
            If sDist = 0 AndAlso dDist = 0 Then
                rPT = cPT
            ElseIf sDist = 0 Then
                twoLinesLineAngle = GetTowLinesAngle(sPT, dPT, cPT)
                extendDist = dDist / Math.Sin(twoLinesLineAngle / 180.0F * Math.PI)
                rPT = GetExtendPt(cPT, GetLineAngle(sPT, cPT), extendDist)
            ElseIf dDist = 0 Then
                twoLinesLineAngle = GetTowLinesAngle(sPT, dPT, cPT)
                extendDist = sDist / Math.Sin(twoLinesLineAngle / 180.0F * Math.PI)
                rPT = GetExtendPt(cPT, GetLineAngle(dPT, cPT), extendDist)
            Else
                Dim tmpPTone As PointDouble
                Dim tmpPTTwo As PointDouble
                Dim tmpPTThree As PointDouble
                Dim tmpPTFour As PointDouble
                ' The four sign combinations of the two offsets give the four corners where the
                ' offset copies of the lines can meet.
                tmpPTone = GetCrossPt(sPT, sDist, dPT, dDist, cPT)
                tmpPTTwo = GetCrossPt(sPT, sDist, dPT, -dDist, cPT)
                tmpPTThree = GetCrossPt(sPT, -sDist, dPT, dDist, cPT)
                tmpPTFour = GetCrossPt(sPT, -sDist, dPT, -dDist, cPT)

                Dim tmpAngle As Double
                ' When the angle between the lines exceeds 180, both end points are moved 100
                ' units by GetExtendPt and then swapped. The angle tests below are then measured
                ' from the other line.
                If GetTowLinesAngle(sPT, dPT, cPT) > 180 Then
                    sPT = GetExtendPt(sPT, cPT, 100)
                    dPT = GetExtendPt(dPT, cPT, 100)
                    Dim pdPT As PointDouble
                    pdPT = sPT
                    sPT = dPT
                    dPT = pdPT
                End If

                ' The candidate with the smallest GetTowLinesAngle from sPT about cPT wins.
                ' Because the comparisons are strict, a tie keeps the earlier candidate in the
                ' order one, two, three, four.
                tmpAngle = GetTowLinesAngle(sPT, tmpPTone, cPT)
                rPT = tmpPTone
                If tmpAngle > GetTowLinesAngle(sPT, tmpPTTwo, cPT) Then
                    tmpAngle = GetTowLinesAngle(sPT, tmpPTTwo, cPT)
                    rPT = tmpPTTwo
                End If
                If tmpAngle > GetTowLinesAngle(sPT, tmpPTThree, cPT) Then
                    tmpAngle = GetTowLinesAngle(sPT, tmpPTThree, cPT)
                    rPT = tmpPTThree
                End If
                If tmpAngle > GetTowLinesAngle(sPT, tmpPTFour, cPT) Then
                    tmpAngle = GetTowLinesAngle(sPT, tmpPTFour, cPT)
                    rPT = tmpPTFour
                End If


            End If
        End If
    End Sub


    ''' <summary>
    ''' 已知两线的延伸后和夹角，确定的一点的坐标
    ''' </summary>
    Public Shared Function GetCrossPt(ByVal Spt As PointDouble, ByVal Sdist As Double, ByVal Ept As PointDouble, ByVal Edist As Double, ByVal Cpt As PointDouble) As PointDouble
        ' Each line is shifted sideways by its signed distance, where the sign chooses the side.
        ' The result is where the two infinite shifted lines cross, so it is a corner of the
        ' offset lines rather than a point on the original ones.
        Dim pt1, pt2, pt3, pt4 As PointDouble
        pt1 = Spt
        pt2 = Cpt
        MoveByCross(pt1, pt2, Sdist)

        pt3 = Ept
        pt4 = Cpt
        MoveByCross(pt3, pt4, Edist)
        Dim tmpPT As PointDouble
        tmpPT = GetTowLineIntersecPt(pt1, pt2, pt3, pt4)
        Return tmpPT


    End Function


    ''' <summary>
    ''' 把小数变成字符串,标注文字，保留三位小数
    ''' </summary>
    Public Shared Function CTDbl(ByVal value As Double) As String
        If Not IsNumeric(value) Then Return ""
        ' The value is rounded to four places first, then to three places on its digit string. So
        ' 2.34549 becomes 2.3455 and then 2.346.
        value = Math.Round(value, 4, MidpointRounding.AwayFromZero)
        If Math.Abs(value) < 0.0005 Then
            Return "0"
        End If
        Dim ttstr As String
        ' With Option Strict Off the Double is converted to text implicitly. The digit logic below
        ' depends on that text containing "." as the decimal separator.
        ttstr = value
        Dim intstr As String
        Dim xstr As String
        If ttstr.Contains(".") Then
            intstr = ttstr.Substring(0, ttstr.IndexOf("."c))
            xstr = ttstr.Substring(ttstr.IndexOf("."c) + 1, ttstr.Length - 1 - ttstr.IndexOf("."c))
            If xstr.Length > 3 Then
                Dim tstr As String = xstr.Substring(0, 4)
                Dim tint As Integer
                ' Only the fourth fraction digit decides rounding. Below 5 the first three digits
                ' are kept as they are, so 2.3452 gives "2.345".
                tint = CType(tstr.Substring(3, 1), Integer)
                If tint < 5 Then
                    Dim tmpstr As String = ""
                    tmpstr = intstr + "." + tstr.Substring(0, 3)
                    Return ClearXSLPart(tmpstr)
                Else
                    Dim tempint As Integer
                    tempint = CType(tstr.Substring(0, 3), Integer) + 1
                    ' When the three digits plus one reach 1000, the carry goes into the integer
                    ' part. For 1.9995, 999 + 1 = 1000 gives "2". For −0.9996 the integer text is
                    ' "-0", which is handled separately to give "-1".
                    If tempint = 1000 Then
                        If intstr = "-0" Then
                            Return "-1"
                        Else
                            If CType(intstr, Integer) < 0 Then
                                Return CStr(CType(intstr, Integer) - 1)
                            Else
                                Return CStr(CType(intstr, Integer) + 1)
                            End If
                        End If

                    Else
                        Dim tmpstr As String = ""
                        ' The incremented fraction loses its leading zeros when parsed as an
                        ' Integer, so they are restored here. For 0.0125, "012" becomes 12 + 1 =
                        ' 13, which is written back as "0.013".
                        If tempint < 10 Then
                            tmpstr = intstr + ".00" + CStr(tempint)
                            Return ClearXSLPart(tmpstr)
                        ElseIf tempint < 100 Then
                            tmpstr = intstr + ".0" + CStr(tempint)
                            Return ClearXSLPart(tmpstr)
                        Else
                            tmpstr = intstr + "." + CStr(tempint)
                            Return ClearXSLPart(tmpstr)
                        End If

                    End If
                End If


            Else
                Dim tmpstr As String = ""
                tmpstr = intstr + "." + xstr
                Return ClearXSLPart(tmpstr)
            End If
        Else
            Return ttstr
        End If
    End Function

    ''' <summary>
    ''' 把小数变成字符串,标注文字，保留ws位小数
    ''' </summary>
    Public Shared Function CTDbl(ByVal value As Double, ByVal ws As Integer) As String
        ' tmpws is 10^−ws. Values smaller in magnitude than one unit in the last kept place return
        ' "0", so with ws = 2, 0.0051 gives "0". Unlike the three-place overload, there is no
        ' prior Math.Round.
        If Not IsNumeric(value) Then Return ""
        Dim tmpws As Double
        tmpws = 1
        For i As Integer = 1 To ws
            tmpws = tmpws / 10
        Next
        If Math.Abs(value) < tmpws Then Return "0"
        Dim ttstr As String
        ttstr = value
        Dim intstr As String
        Dim xstr As String
        If ttstr.Contains(".") Then
            intstr = ttstr.Substring(0, ttstr.IndexOf("."c))
            xstr = ttstr.Substring(ttstr.IndexOf("."c) + 1, ttstr.Length - 1 - ttstr.IndexOf("."c))

            If xstr.Length > ws Then
                Dim tstr As String = xstr.Substring(0, ws + 1)
                Dim lastInt As Integer
                ' The digit just past the kept places is converted implicitly from text to Integer
                ' under Option Strict Off. For ws = 2 and 3.14159, tstr is "141", the digit is 1,
                ' and the result trims to "3.14".
                lastInt = tstr.Substring(ws, 1)
                If lastInt < 5 Then
                    Dim tmpstr As String = ""
                    tmpstr = intstr + "." + tstr.Substring(0, ws) + "0"
                    Return ClearXSLPart(tmpstr)
                Else
                    Dim tempint As Integer
                    ' The leading "0" keeps the parse valid when ws is 0 and the kept digits are
                    ' empty. For ws = 2 and 5.105, "10" becomes 11, giving "5.11".
                    tempint = CType("0" + tstr.Substring(0, ws), Integer) + 1
                    Dim maxv As Integer = 1
                    For i As Integer = 1 To ws
                        maxv = maxv * 10
                    Next
                    ' maxv is 10^ws, so reaching it means a carry into the integer part. For ws =
                    ' 2 and 3.996, 99 + 1 = 100 gives "4".
                    If tempint = maxv Then
                        If intstr = "-0" Then
                            Return "-1"
                        Else
                            If CType(intstr, Integer) < 0 Then
                                Return CStr(CType(intstr, Integer) - 1)
                            Else
                                Return CStr(CType(intstr, Integer) + 1)
                            End If
                        End If
                    Else
                        Dim strl As String = tempint.ToString
                        Dim strr As String = ""
                        ' The fraction is left-padded with zeros back to ws digits; when it
                        ' already has ws digits the loop does not run. For ws = 2 and 7.0051, the
                        ' digits "00" become 1, which is padded to "01", giving "7.01".
                        For i As Integer = 1 To ws - strl.Length
                            strr = strr + "0"
                        Next
                        strr = strr + tempint.ToString
                        strl = intstr + "." + strr
                        Return ClearXSLPart(strl)
                    End If
                End If


            Else
                Dim tmpstr As String = ""
                tmpstr = intstr + "." + xstr
                Return ClearXSLPart(tmpstr)
            End If
        Else
            Return ttstr
        End If
    End Function

    ''' <summary>
    ''' 求弓形的面积
    ''' </summary>
    Public Shared Function GetHXArea(ByVal Width As Double, ByVal Height As Double) As Double
        Dim R As Double
        ' This is the radius of the circle through the chord ends and the arc top, from R = (h² +
        ' (w/2)²) / (2h). For w = 8 and h = 2, R = 5. A Height of zero divides by zero.
        R = (Height * Height + Width / 2 * (Width / 2)) / Height / 2
        Dim a, b, c As Double
        ' Atan2 gives half the central angle, so a is the sector area, half-angle times R squared.
        ' With w = 2 and h = 1, R - h is 0, Atan2 returns π/2 and the
        ' area is π/2, a half disc.
        a = Math.Atan2(Width / 2, R - Height) * R * R
        ' b is the triangle between the centre and the chord, and the segment is the sector minus
        ' that triangle. When Height exceeds R, R − Height is negative, so b is negative and the
        ' triangle is added. For w = 8 and h = 2: a ≈ 0.9273 × 25 ≈ 23.18, b = 12, and the area is
        ' about 11.18.
        b = Width * (R - Height) / 2
        c = a - b
        Return c
    End Function
    ''' <summary>
    ''' 弓形的弧长
    ''' </summary>
    Public Shared Function GetHXLen(ByVal Width As Double, ByVal Height As Double) As Double
        Dim R As Double
        Dim ChangeValue As Double
        ' The radius is derived the same way as in GetHXArea. For w = 8 and h = 2 the arc length
        ' is 2 × 0.9273 × 5 ≈ 9.27.
        R = (Height * Height + Width / 2 * (Width / 2)) / Height / 2
        ' Arc length is the full angle, twice the Atan2 half-angle, times R. For w = 2 and h = 1
        ' this is π, half of a unit circle.
        ChangeValue = Math.Atan2(Width / 2, R - Height) * R * 2
        Return ChangeValue
    End Function


    ''' <summary>
    ''' 去掉字符串小数部分末尾的0
    ''' </summary>
    Public Shared Function ClearXSLPart(ByVal str As String) As String
        ' Text without "." is returned unchanged, and so is text that uses another decimal
        ' separator.
        If str.Contains(".") Then
            Dim intstr As String
            Dim xstr As String
            intstr = str.Substring(0, str.IndexOf("."c))
            xstr = str.Substring(str.IndexOf("."c) + 1, str.Length - 1 - str.IndexOf("."c))
            ' A fraction that is empty or not numeric makes the whole result "0", so "5." returns
            ' "0".
            If IsNumeric(xstr) Then
                For i As Integer = 0 To xstr.Length - 1
                    If xstr.Substring(xstr.Length - 1 - i, 1) = "0" Then
                        Continue For
                    Else
                        ' The scan runs from the last fraction digit backwards and cuts after the
                        ' first non-zero one. "2.3400" gives "2.34".
                        Return intstr + "." + xstr.Substring(0, xstr.Length - i)
                    End If
                Next
                ' An all-zero fraction leaves just the integer part, so "7.000" gives "7".
                Return intstr
            Else
                Return "0"
            End If
        Else
            Return str
        End If
    End Function

    ''' <summary>
    ''' 计算直线和弧相交的交点
    ''' </summary>
    Public Shared Sub GetLineArcIntOutPt(ByVal sPT As PointDouble, ByVal sDist As Double, ByVal OriginPt As PointDouble, ByVal Radius As Double, ByVal StartAngle As Double, ByVal EndAngle As Double, ByVal eDist As Double, ByVal cPT As PointDouble, ByRef rPT As PointDouble)
        ' rPT is cleared first, so every early exit that sets nothing returns Nothing. tmpAngle is
        ' the angle between the line and the arc at cPT, as GetLineArcAngle computes it.
        rPT = Nothing
        Dim tmpAngle As Double = GetLineArcAngle(sPT, OriginPt, Radius, StartAngle, EndAngle, cPT)
        Dim tempPT1, tempPT2 As PointDouble
        tempPT1 = GetExtendPt(OriginPt, StartAngle, Radius)
        tempPT2 = GetExtendPt(OriginPt, EndAngle, Radius)
        Dim TempArcPT, tmpPT11, tmpPT21, tmpPT31, tmpPT32, tmpPT41, tmpPT42 As PointDouble
        ' If cPT is nearer the arc's start point, the line is matched against a circle of radius
        ' Radius + eDist; otherwise it uses Radius − eDist. GetNearPt returns the end point on a
        ' tie, so a tie takes the second branch. In both cases one candidate is taken with the
        ' line shifted by +sDist and one with −sDist.
        If IsSamePoint(tempPT1, GetNearPt(cPT, tempPT1, tempPT2)) Then
            TempArcPT = GetArcLinePt(sPT, sDist, OriginPt, Radius + eDist, cPT)
            tmpPT21 = GetArcLinePt(sPT, -sDist, OriginPt, Radius + eDist, cPT)

            ' An angle within 0.5 degrees of 0 or 360 means the line meets the arc almost
            ' tangentially. In this branch, a candidate that is Nothing gives way to the other
            ' one.
            If Math.Abs(tmpAngle - 0) < 0.5 Or Math.Abs(tmpAngle - 360) < 0.5 Then
                If IsPtDblNothing(TempArcPT) = True Then
                    rPT = tmpPT21
                    Exit Sub
                End If
                If IsPtDblNothing(tmpPT21) = True Then
                    rPT = TempArcPT
                    Exit Sub
                End If
                Dim tmpblock(1) As PointDouble
                tmpblock(0) = tempPT2
                tmpblock(1) = TempArcPT
                ' When both candidates exist, the +sDist one is kept if it lies on the same side
                ' of the line sPT-cPT as the arc's end point, as IsSameSideToLine judges.
                ' Otherwise the −sDist one is used.
                If IsSameSideToLine(sPT, cPT, tmpblock) = True Then
                    rPT = TempArcPT
                Else
                    rPT = tmpPT21
                End If
                Exit Sub
            End If
        Else
            TempArcPT = GetArcLinePt(sPT, sDist, OriginPt, Radius - eDist, cPT)
            tmpPT21 = GetArcLinePt(sPT, -sDist, OriginPt, Radius - eDist, cPT)
            ' In this branch a near-tangent meeting ends the Sub with rPT still Nothing.
            If Math.Abs(tmpAngle - 0) < 0.5 Or Math.Abs(tmpAngle - 360) < 0.5 Then
                Exit Sub
            End If
        End If
        ' sPT is rotated about cPT by half of tmpAngle, giving a point in the bisecting direction.
        ' GetLinePoint moves a copy of the line by sDist using that point, while MoveByCross moves
        ' another copy by +sDist. If the two moved copies of sPT coincide, the +sDist candidate is
        ' chosen; otherwise the −sDist one is.
        tmpPT11 = sPT
        RotatePoint(tmpPT11, tmpAngle / 2, cPT)

        tmpPT41 = sPT
        tmpPT42 = cPT
        GetLinePoint(tmpPT41, tmpPT42, sDist, tmpPT11)

        tmpPT31 = sPT
        tmpPT32 = cPT
        MoveByCross(tmpPT31, tmpPT32, sDist)

        If IsSamePoint(tmpPT31, tmpPT41) Then
            rPT = TempArcPT
        Else
            rPT = tmpPT21
        End If

    End Sub

    ''' <summary>
    ''' 求线和圆弧的交点
    ''' </summary>
    Public Shared Function GetArcLinePt(ByVal sPT As PointDouble, ByVal sDist As Double, ByVal OriginPt As PointDouble, ByVal Radius As Double, ByVal cPT As PointDouble) As PointDouble
        ' The line sPT-cPT is shifted sideways by sDist and intersected with the full circle
        ' around OriginPt. The parameters are ByVal, so the shift does not reach the caller. If
        ' there is no intersection the result is Nothing. Whenever GetArcLineIntersectPt returns
        ' any points, the code reads two of them.
        Dim Jpt As PointDouble
        Jpt = Nothing
        Dim tmpPTArray() As PointDouble = Nothing
        Dim lineangle As Double = 0
        lineangle = GetLineAngle(sPT, cPT)
        MoveByCross(sPT, cPT, sDist)
        GetArcLineIntersectPt(sPT, cPT, OriginPt, Radius, 0, 360, tmpPTArray)
        If tmpPTArray Is Nothing = False AndAlso tmpPTArray.Length > 0 Then
            Dim tmpD, tmpD1 As Double
            tmpD = CalcDistance(cPT, tmpPTArray(0))
            tmpD1 = CalcDistance(cPT, tmpPTArray(1))
            ' If the two distances from cPT exceed the chord between the crossings by more than 1
            ' unit, cPT lies outside the chord, and the crossing nearer to cPT is taken.
            If Math.Abs(tmpD + tmpD1 - CalcDistance(tmpPTArray(0), tmpPTArray(1))) > 1 Then
                If tmpD > tmpD1 Then
                    Jpt = tmpPTArray(1)
                Else
                    Jpt = tmpPTArray(0)
                End If
            Else
                ' When cPT lies between the crossings, the shifted line is intersected again with
                ' the circle through cPT. tmpcPt is that second crossing, taking index 1 when
                ' index 0 coincides with cPT.
                Dim tmpDist As Double = 0
                Dim tmpArray() As PointDouble = Nothing
                tmpDist = CalcDistance(cPT, OriginPt)
                GetArcLineIntersectPt(sPT, cPT, OriginPt, tmpDist, 0, 360, tmpArray)
                If tmpArray Is Nothing Then
                    Return Nothing
                Else
                    Dim tmpcPt As PointDouble
                    If IsSamePoint(tmpArray(0), cPT) Then
                        tmpcPt = tmpArray(1)
                    Else
                        tmpcPt = tmpArray(0)
                    End If
                    tmpD = CalcDistance(tmpcPt, cPT)
                    tmpD1 = CalcDistance(tmpcPt, tmpPTArray(0))
                    ' If tmpcPt is not between cPT and the first crossing, within 1 unit, the
                    ' first crossing is returned; otherwise the second is returned.
                    If Math.Abs(tmpD + tmpD1 - CalcDistance(cPT, tmpPTArray(0))) > 1 Then
                        Jpt = tmpPTArray(0)
                    Else
                        Jpt = tmpPTArray(1)
                    End If
                End If
            End If
        End If
        Return Jpt
    End Function



    ''' <summary>
    ''' 计算弧与直线相交的交点
    ''' </summary>
    Public Shared Sub GetArcLineIntOutPt(ByVal OriginPt As PointDouble, ByVal Radius As Double, ByVal StartAngle As Double, ByVal EndAngle As Double, ByVal sDist As Double, ByVal ePT As PointDouble, ByVal eDist As Double, ByVal cPT As PointDouble, ByRef rPT As PointDouble)
        ' This mirrors GetLineArcIntOutPt with the arc coming first. Near the start point the
        ' circle radius is Radius − sDist, and near the end it is Radius + sDist. The candidate
        ' lines are ePT-cPT shifted by ±eDist.
        Dim tmpAngle As Double = GetArcLineAngle(OriginPt, Radius, StartAngle, EndAngle, ePT, cPT)

        Dim tempPT1, tempPT2 As PointDouble
        tempPT1 = GetExtendPt(OriginPt, StartAngle, Radius)
        tempPT2 = GetExtendPt(OriginPt, EndAngle, Radius)
        Dim TempArcPT, tmpPT11, tmpPT12, tmpPT21, tmpPT31, tmpPT32, tmpPT41, tmpPT42 As PointDouble
        If IsSamePoint(tempPT1, GetNearPt(cPT, tempPT1, tempPT2)) Then
            TempArcPT = GetArcLinePt(ePT, eDist, OriginPt, Radius - sDist, cPT)
            tmpPT21 = GetArcLinePt(ePT, -eDist, OriginPt, Radius - sDist, cPT)
            ' rPT is not cleared in this method, so this near-tangent exit leaves whatever value
            ' the caller passed in.
            If Math.Abs(tmpAngle - 0) < 0.5 Or Math.Abs(tmpAngle - 360) < 0.5 Then
                Exit Sub
            End If
        Else
            TempArcPT = GetArcLinePt(ePT, eDist, OriginPt, Radius + sDist, cPT)
            tmpPT21 = GetArcLinePt(ePT, -eDist, OriginPt, Radius + sDist, cPT)
            If Math.Abs(tmpAngle - 0) < 0.5 Or Math.Abs(tmpAngle - 360) < 0.5 Then
                If IsPtDblNothing(TempArcPT) = True Then
                    rPT = tmpPT21
                    Exit Sub
                End If
                If IsPtDblNothing(tmpPT21) = True Then
                    rPT = TempArcPT
                    Exit Sub
                End If
                Dim tmpblock(1) As PointDouble
                tmpblock(0) = tempPT2
                tmpblock(1) = TempArcPT
                If IsSameSideToLine(ePT, cPT, tmpblock) = True Then
                    rPT = TempArcPT
                Else
                    rPT = tmpPT21
                End If
                Exit Sub
            End If
        End If


        Dim tmpArcAngle As Double
        ' The arc's tangent direction at cPT, using the mid-angle of the arc, gives a reference
        ' point 1000 units away. That point is then rotated about cPT by half of tmpAngle, in
        ' place of the rotated line end used in GetLineArcIntOutPt.
        tmpArcAngle = LayerObjectClass.GetTangentSlope(cPT, OriginPt, Radius, StartAngle, EndAngle, (StartAngle + EndAngle) / 2)
        tmpPT11 = GetExtendPt(cPT, tmpArcAngle, 1000)

        tmpPT12 = tmpPT11
        RotatePoint(tmpPT12, tmpAngle / 2, cPT)

        tmpPT31 = ePT
        tmpPT32 = cPT
        GetLinePoint(tmpPT31, tmpPT32, eDist, tmpPT12)

        tmpPT41 = ePT
        tmpPT42 = cPT
        MoveByCross(tmpPT41, tmpPT42, eDist)

        ' If the GetLinePoint shift toward the rotated tangent point matches the +eDist
        ' MoveByCross shift, the +eDist candidate is used; otherwise the −eDist one is.
        If IsSamePoint(tmpPT41, tmpPT31) Then
            rPT = TempArcPT
        Else
            rPT = tmpPT21
        End If
    End Sub


    ''' <summary>
    ''' 求cpt最近的pt1，pt2
    ''' </summary>
    Public Shared Function GetNearPt(ByVal cpt As PointDouble, ByVal pt1 As PointDouble, ByVal pt2 As PointDouble) As PointDouble
        Dim tmpd1, tmpd2 As Double
        tmpd1 = CalcDistance(cpt, pt1)
        tmpd2 = CalcDistance(cpt, pt2)
        ' pt1 is returned only when it is strictly closer to cpt, so equal distances return pt2.
        If tmpd1 < tmpd2 Then
            Return pt1
        Else
            Return pt2
        End If
    End Function


End Class
