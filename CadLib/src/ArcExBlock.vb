''' <summary>
''' 椭圆图元
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class ArcExBlock
    Inherits GraphicsBlock

    ''' <summary>
    ''' 起始角度
    ''' </summary>
    ''' <remarks></remarks>
    Public StartAng As Double
    ''' <summary>
    ''' 终止角度
    ''' </summary>
    ''' <remarks></remarks>
    Public EndAng As Double
    Public Sub New()
        ObjCode = GraphyType.Arc
    End Sub
    ''' <summary>
    ''' Asks CoreObj.GetObj for this object's parameter array and returns False when nothing comes
    ''' back. Otherwise it casts the result to Double() and passes it to the array overload. That
    ''' overload's own result is ignored, and True is returned.
    ''' </summary>
    Public Overrides Function Read(ByRef CoreObj As MapFileCoreLib.MIGraphy, ByVal fno As Integer, ByVal fid As Integer, ByRef rec As GraphyRec) As Boolean
        Dim Param() As Double = Nothing
        Dim ob As Object = Nothing
        CoreObj.GetObj(fno, fid, rec.caption, rec.type, rec.status, ObjCode, ob)
        If ob Is Nothing Then Return False
        Param = ob
        Read(CoreObj, Param)
        Param = Nothing
        Return True
    End Function
    ''' <summary>
    ''' 从字段数组中读取椭圆弧对象
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Read(ByRef CoreObj As MapFileCoreLib.MIGraphy, ByRef param() As Double) As Boolean
        ' Expected layout: 0 start angle, 1 end angle, 2-3 and 4-5 the file coordinates of two
        ' opposite box corners, 6 pen code, 7 pattern code, so at least eight entries. Angles pass
        ' through CInt, so 30.6 is stored as 31.
        StartAng = CInt(param(0))
        EndAng = CInt(param(1))
        ' FileToReal writes the real coordinates straight into the bounding box. The ellipse is
        ' the one inscribed in that box.
        CoreObj.FileToReal(CInt(param(2)), CInt(param(3)), DblMbr.XMin, DblMbr.YMin)
        CoreObj.FileToReal(CInt(param(4)), CInt(param(5)), DblMbr.XMax, DblMbr.YMax)
        PenCode = CInt(param(6))
        PatternCode = CInt(param(7))
        Return True
    End Function

    ''' <summary>
    ''' Returns six values: both angles, then the box corners in real coordinates. Pen and pattern
    ''' codes are left out.
    ''' </summary>
    Public Overrides Function GetValues() As Double()
        Dim vals(5) As Double
        vals(0) = StartAng
        vals(1) = EndAng
        vals(2) = DblMbr.XMin
        vals(3) = DblMbr.YMin
        vals(4) = DblMbr.XMax
        vals(5) = DblMbr.YMax
        Return vals
    End Function

    ''' <summary>
    ''' Both points lie on the ellipse inscribed in DblMbr, at the stored angles.
    ''' </summary>
    Public Overrides Sub GetBegEndPoint(ByRef BegPT As Point, ByRef EndPT As Point)
        BegPT = MathClass.GetEllipseAnglePT(DblMbr, StartAng)
        EndPT = MathClass.GetEllipseAnglePT(DblMbr, EndAng)
    End Sub

    ''' <summary>
    ''' 获得中点
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMediaPoint() As Point
        Dim Jd As Double
        ' Sweep wraps through 360 when the end angle is smaller. Start 300, end 60 gives
        ' 360-300+60=120, so the middle is 300+60=360, which the next step wraps to 0.
        If EndAng >= StartAng Then
            Jd = EndAng - StartAng
        Else
            Jd = 360 - StartAng + EndAng
        End If
        Jd = StartAng + Jd / 2
        ' One subtraction is enough if both angles lie in 0..360, since the start is below 360 and
        ' half a sweep is at most 180.
        If Jd >= 360 Then Jd -= 360
        Return MathClass.GetEllipseAnglePT(DblMbr, Jd)
    End Function

    ''' <summary>
    ''' Treats the arc as circular, with diameter equal to the box width; the height is ignored.
    ''' Width 10 and sweep 90 give 10·π·90/360 ≈ 7.85.
    ''' </summary>
    Public Overrides Function CalcLen() As Double
        Dim Result As Double
        If EndAng >= StartAng Then
            Result = (DblMbr.XMax - DblMbr.XMin) * Math.PI * (EndAng - StartAng) / 360
        Else
            Result = (DblMbr.XMax - DblMbr.XMin) * Math.PI * (360 - StartAng + EndAng) / 360
        End If
        Return Result
    End Function

    Public Overrides Function CalcArea() As Double
        Dim ang As Double
        Dim R As Double
        If EndAng >= StartAng Then
            ang = EndAng - StartAng
        Else
            ang = 360 - StartAng + EndAng
        End If
        R = (DblMbr.XMax - DblMbr.XMin) / 2
        ' Starts from the sector area, then adjusts by the chord triangle to give the circular
        ' segment. R=2 and sweep 90 give π−0.5·4·1 ≈ 1.14. Above 180, sin(ang−180) equals
        ' −sin(ang), so both branches apply the same segment formula. At exactly 180 no triangle
        ' is applied.
        Dim Result As Double = R * R * Math.PI * ang / 360
        If ang > 180 Then
            ang -= 180
            Result += 0.5 * R * R * Math.Sin(ang * Math.PI / 180)
        ElseIf ang < 180 Then
            Result -= 0.5 * R * R * Math.Sin(ang * Math.PI / 180)
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Measures the angle of the line from the point to the box centre, which is rounded to
    ''' integers. An equal start and end fall into the wrapping branch and accept every angle. Start
    ''' 300 and end 60 accept both 350 and 10.
    ''' </summary>
    Public Function IsBetweenAngle(ByVal x As Integer, ByVal y As Integer) As Boolean
        Dim tmpAng As Integer
        tmpAng = MathClass.GetLineAngle(x, y, CInt((DblMbr.XMin + DblMbr.XMax) / 2), CInt((DblMbr.YMin + DblMbr.YMax) / 2))
        If StartAng < EndAng Then
            If tmpAng >= StartAng AndAlso tmpAng <= EndAng Then Return True
            Return False
        Else
            If tmpAng <= EndAng OrElse tmpAng >= StartAng Then Return True
            Return False
        End If
    End Function

    Public Overrides Function IsOnLeftSide(ByVal pt As Point) As Boolean
        Dim r As Double
        Dim ry As Double
        Dim x As Double
        Dim y As Double
        Dim value As Double

        ' r and ry come out negative, but they are only squared. The point is on the left side
        ' only when it lies strictly inside the ellipse.
        x = (DblMbr.XMin + DblMbr.XMax) / 2
        y = (DblMbr.YMin + DblMbr.YMax) / 2
        r = (DblMbr.XMin - DblMbr.XMax) / 2
        ry = (DblMbr.YMin - DblMbr.YMax) / 2
        '在曲线中的点相当于在直线的左边
        value = Math.Pow(pt.X - x, 2) / Math.Pow(r, 2) + Math.Pow(pt.Y - y, 2) / Math.Pow(ry, 2) - 1
        If value < 0 Then Return True
        Return False
    End Function

End Class
