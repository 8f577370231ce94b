''' <summary>
''' 多段线对象
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class PolyLineExBlock
    Inherits GraphicsBlock
    ''' <summary>
    ''' 点序列
    ''' </summary>
    ''' <remarks></remarks>
    Public ps() As Drawing.Point

    Public Sub New()
        ObjCode = GraphyType.PolyLine
    End Sub

    ''' <summary>
    ''' Fetches and delegates the same way as the arc block. It returns True whenever GetObj yields
    ''' an array.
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
    ''' 从字段数组中读取多段线对象
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Read(ByRef CoreObj As MapFileCoreLib.MIGraphy, ByRef param() As Double) As Boolean
        Dim i As Integer
        Dim x As Double
        Dim y As Double

        ' Layout: pen code, pattern code, then x/y file-coordinate pairs. Eight values give ReDim
        ' ps(2): three points read from indices 2 through 7.
        PenCode = CInt(param(0))
        PatternCode = CInt(param(1))
        ReDim ps(CInt(param.Length / 2 - 2))
        ' Seeding with extreme values lets the first point replace them. With only two values the
        ' point array is empty and the box stays inverted.
        DblMbr.XMin = Integer.MaxValue
        DblMbr.YMin = Integer.MaxValue
        DblMbr.XMax = Integer.MinValue
        DblMbr.YMax = Integer.MinValue
        For i = 0 To ps.Length - 1
            CoreObj.FileToReal(CInt(param(i * 2 + 2)), CInt(param(i * 2 + 3)), x, y)
            ' Points are rounded to integers, while the bounding box keeps the unrounded real
            ' values.
            ps(i).X = CInt(x)
            ps(i).Y = CInt(y)
            DblMbr.XMin = Math.Min(DblMbr.XMin, x)
            DblMbr.YMin = Math.Min(DblMbr.YMin, y)
            DblMbr.XMax = Math.Max(DblMbr.XMax, x)
            DblMbr.YMax = Math.Max(DblMbr.YMax, y)
        Next i
        Return True
    End Function

    Public Overrides Function GetValues() As Double()
        Dim param() As Double
        Dim i As Integer
        ' Returns the rounded coordinate pairs only, without pen and pattern codes.
        ReDim param(ps.Length * 2 - 1)
        For i = 0 To ps.Length - 1
            param(i * 2) = ps(i).X
            param(i * 2 + 1) = ps(i).Y
        Next i
        Return param
    End Function

    Public Overrides Sub GetBegEndPoint(ByRef BegPT As Point, ByRef EndPT As Point)
        ' Needs at least one point.
        BegPT.X = ps(0).X
        BegPT.Y = ps(0).Y
        EndPT.X = ps(ps.Length - 1).X
        EndPT.Y = ps(ps.Length - 1).Y
    End Sub

    Public Overrides Function CalcLen() As Double
        Dim i As Integer
        Dim Result As Double = 0
        ' Sums the segment lengths. A single point gives 0.
        For i = 0 To ps.Length - 2
            Result += MathClass.CalcDistance(ps(i), ps(i + 1))
        Next i
        Return Result
    End Function

    Public Overrides Function CalcArea() As Double
        Return MathClass.CalcArea(ps)
    End Function

    ''' <summary>
    ''' 判断点是否在多段线的左侧
    ''' </summary>
    ''' <param name="pt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function IsOnLeftSide(ByVal pt As Point) As Boolean
        Dim a As Double
        Dim b As Double
        Dim c As Double
        Dim value As Double

        ' Only the first segment is used, so at least two points are needed. Vertical: value =
        ' pt.X − x0, true left of the line. Horizontal: value = y0 − pt.Y, true when pt.Y > y0.
        ' Otherwise value is the line's y at pt.X minus pt.Y. For (0,0)-(2,2) and pt (0,1), value
        ' is −1, so the result is True.
        If ps(0).X = ps(1).X Then
            a = 1
            c = -ps(0).X
            b = 0
        ElseIf ps(0).Y = ps(1).Y Then
            a = 0
            b = 1
            c = ps(0).Y
        Else
            a = (ps(0).Y - ps(1).Y) / (ps(0).X - ps(1).X)
            b = 1
            c = ps(0).Y - a * ps(0).X
        End If

        value = pt.X * a + c - b * pt.Y
        If value < 0 Then Return True
        Return False
    End Function

End Class
