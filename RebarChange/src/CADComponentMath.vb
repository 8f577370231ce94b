' Shared geometry helpers for CAD drawing blocks. They measure point-to-object distances; test
' whether segments and arcs are parallel, collinear, overlapping or contained; check points
' against segments, arcs and boxes; merge arcs into full circles; and build rectangle checks and
' band outlines. Many of the segment tests follow one path: read begin and end points from a
' block, project endpoints onto the other segment with ComponentMath.NormalLineInterSect, then
' decide with IsOnSect or IsSamePoint, each with a tolerance in drawing units. Arc helpers take
' centre and radius from the block's bounding rectangle and mirror stored angles as 360 minus the
' value, so the mirrored end angle becomes the start. The class has no fields and every method is
' Shared, although GetPsByUnion writes into the segments it is given.
Imports CadLib
Imports GraphicsMathLib
Imports GraphicsMathLib.ComponentMath
Imports GraphicsMathLib.LayerObjectClass
Imports MxBase
Public Class CADComponentMath

#Region "点到线的最短距离"
    ''' <summary>
    '''  计算点到对象最近距离
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetPtToObjMinLen(pt1 As PointDouble, obj As GraphicsBlock) As Double
        ' Starts at Double.MaxValue so the first measured piece always replaces it; an object
        ' whose type is not handled below comes back as Double.MaxValue.
        Dim minlen As Double = Double.MaxValue
        If TypeOf obj Is UnionBlock Then
            Dim objUnion As UnionBlock = obj
            Dim index As Integer = -1
            ' The union's data collection is indexed from 1 to Count; each polyline member is
            ' measured by its first two points only, and every other member is handled as an
            ' ArcBlock.
            For i As Integer = 1 To objUnion.data.Count
                Dim s As GraphicsBlock = objUnion.data(i)
                If TypeOf s Is PolyLineBlock Then
                    Dim PolyLine As PolyLineBlock = objUnion.data(i)
                    ' Foot of the perpendicular from pt1 onto the member's first segment. When it
                    ' lands on the segment (IsOnSect allows about one unit past either end), the
                    ' perpendicular distance is used; otherwise the nearer endpoint is used.
                    ' Example: segment (0,0)-(10,0) and point (15,3): the foot (15,0) is off the
                    ' segment, so the result is the distance to (10,0), √34 ≈ 5.83.
                    Dim line1 As CadLib.PointDouble = ComponentMath.NormalLineInterSect(pt1, PolyLine.ps(0), PolyLine.ps(1))
                    Dim rlen As Double = 0
                    If ComponentMath.IsOnSect(line1, PolyLine.ps(0), PolyLine.ps(1)) Then
                        rlen = ComponentMath.GetPtToLine(PolyLine.ps(0), PolyLine.ps(1), pt1)
                    Else
                        Dim rlen1 As Double = ComponentMath.CalcDistance(pt1, PolyLine.ps(0))
                        Dim rlen2 As Double = ComponentMath.CalcDistance(pt1, PolyLine.ps(1))
                        If rlen1 < rlen2 Then
                            rlen = rlen1
                        Else
                            rlen = rlen2
                        End If
                    End If
                    ' Keeps the smallest distance over all members; index records which member
                    ' gave it.
                    If minlen > rlen Then
                        index = i
                        minlen = rlen
                    End If
                Else
                    Dim ArcBlock As ArcBlock = objUnion.data(i)
                    Dim Beg As New PointDouble
                    Dim [End] As New PointDouble
                    ArcBlock.GetBegEndPoint(Beg, [End])
                    ' Centre and radius come from the arc's bounding rectangle, and Beg and End
                    ' are filled in by GetBegEndPoint just above.
                    Dim Origin As PointDouble = GetOriginPtByMbr(ArcBlock.DblMbr)
                    Dim Radius As Double = GetRadiusByMbr(ArcBlock.DblMbr)
                    Dim EndAngle As Double = 360 - ArcBlock.EndAng
                    Dim StartAngle As Double = 360 - ArcBlock.StartAng
                    ' Angle swept about the centre from Beg to End, the reference against which
                    ' the query point's angle from Beg is compared.
                    Dim BegAndEndAngle As Double = ComponentMath.GetTowLinesAngle(Beg, [End], Origin)
                    Dim BegAndPtAngle As Double = ComponentMath.GetTowLinesAngle(Beg, pt1, Origin)
                    Dim rlen As Double = 0
                    ' A point whose angle from Beg about the centre is below that of End is
                    ' measured radially, as the absolute gap between its distance to the centre
                    ' and the radius. Otherwise the nearer arc end is used.
                    If BegAndPtAngle < BegAndEndAngle Then
                        rlen = Math.Abs(ComponentMath.CalcDistance(Origin, pt1) - Radius)
                    Else
                        Dim rlen1 As Double = ComponentMath.CalcDistance(pt1, Beg)
                        Dim rlen2 As Double = ComponentMath.CalcDistance(pt1, [End])
                        If rlen1 < rlen2 Then
                            rlen = rlen1
                        Else
                            rlen = rlen2
                        End If
                    End If
                    If minlen > rlen Then
                        index = i
                        minlen = rlen
                    End If
                End If
            Next
        ElseIf TypeOf obj Is PolyLineBlock Then
            ' Every consecutive vertex pair of a standalone polyline is one segment, so n points
            ' give n − 1 segments; a single-point polyline skips the loop and returns
            ' Double.MaxValue.
            For i As Integer = 0 To CType(obj, PolyLineBlock).ps.Length - 2
                Dim line1 As CadLib.PointDouble = ComponentMath.NormalLineInterSect(pt1, CType(obj, PolyLineBlock).ps(i), CType(obj, PolyLineBlock).ps(i + 1))
                Dim rlen As Double = 0
                If ComponentMath.IsOnSect(line1, CType(obj, PolyLineBlock).ps(i), CType(obj, PolyLineBlock).ps(i + 1)) Then
                    rlen = ComponentMath.GetPtToLine(CType(obj, PolyLineBlock).ps(i), CType(obj, PolyLineBlock).ps(i + 1), pt1)
                Else
                    Dim rlen1 As Double = ComponentMath.CalcDistance(pt1, CType(obj, PolyLineBlock).ps(i))
                    Dim rlen2 As Double = ComponentMath.CalcDistance(pt1, CType(obj, PolyLineBlock).ps(i + 1))
                    If rlen1 < rlen2 Then
                        rlen = rlen1
                    Else
                        rlen = rlen2
                    End If
                End If
                If minlen > rlen Then
                    minlen = rlen
                End If
            Next
        ElseIf TypeOf obj Is ArcBlock Then
            ' A single arc uses the same rule as an arc inside a union: inside the Beg-to-End
            ' sweep the radial gap counts, outside it the nearer end point does.
            Dim ArcBlock As ArcBlock = obj
            Dim Beg As New PointDouble
            Dim [End] As New PointDouble
            ArcBlock.GetBegEndPoint(Beg, [End])
            Dim Origin As PointDouble = GetOriginPtByMbr(ArcBlock.DblMbr)
            Dim Radius As Double = GetRadiusByMbr(ArcBlock.DblMbr)
            Dim EndAngle As Double = 360 - ArcBlock.EndAng
            Dim StartAngle As Double = 360 - ArcBlock.StartAng
            Dim BegAndEndAngle As Double = ComponentMath.GetTowLinesAngle(Beg, [End], Origin)
            Dim BegAndPtAngle As Double = ComponentMath.GetTowLinesAngle(Beg, pt1, Origin)
            Dim rlen As Double = 0
            If BegAndPtAngle < BegAndEndAngle Then
                rlen = Math.Abs(ComponentMath.CalcDistance(Origin, pt1) - Radius)
            Else
                Dim rlen1 As Double = ComponentMath.CalcDistance(pt1, Beg)
                Dim rlen2 As Double = ComponentMath.CalcDistance(pt1, [End])
                If rlen1 < rlen2 Then
                    rlen = rlen1
                Else
                    rlen = rlen2
                End If
            End If
            If minlen > rlen Then
                minlen = rlen
            End If
        ElseIf TypeOf obj Is EllipseBlock Then
            ' An ellipse is measured as a circle whose centre and radius come from its bounding
            ' rectangle, so the result is the distance to the centre minus the radius, taken
            ' absolute; e.g. centre (0,0), radius 10 and point (3,4) give |5 − 10| = 5.
            Dim Origin As PointDouble = GetOriginPtByMbr(obj.DblMbr)
            Dim Radius As Double = GetRadiusByMbr(obj.DblMbr)
            Dim rLen As Double = ComponentMath.CalcDistance(pt1, Origin)
            minlen = Math.Abs(rLen - Radius)
        End If
        Return minlen
    End Function
#End Region

#Region "线线最近端点长度"
    ''' <summary>
    '''  获取两条线段中点相距最小长度
    ''' </summary>
    ''' <param name="lineObj1"></param>
    ''' <param name="lineObj2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSectToSectMinLen(lineObj1 As PolyLineBlock, lineObj2 As PolyLineBlock) As Double
        ' Reads each polyline's begin and end point and hands the four points to
        ' ComponentMath.GetSectToSectMinLen, which produces the result.
        Dim line1Beg As PointDouble
        Dim line1Ends As PointDouble
        lineObj1.GetBegEndPoint(line1Beg, line1Ends)

        Dim line2Beg As PointDouble
        Dim line2Ends As PointDouble
        lineObj2.GetBegEndPoint(line2Beg, line2Ends)

        Return ComponentMath.GetSectToSectMinLen(line1Beg, line1Ends, line2Beg, line2Ends)
    End Function
#End Region

#Region "角度"
    ''' <summary>
    ''' 判断两个角度是否垂直
    ''' </summary>
    ''' <param name="angle1">其中一个角度</param>
    ''' <param name="angle2">其中另一个角度</param>
    ''' <param name="wuchaNum">误差值</param>
    ''' <returns></returns>
    Public Shared Function IsVerticalAngle(angle1 As Double, angle2 As Double, Optional wuchaNum As Integer = 2) As Boolean
        ' Negative angles are shifted up by one turn, which brings values above −360 into 0–360. A
        ' difference within wuchaNum of 90 or 270 then counts as perpendicular. Example: −90
        ' becomes 270, and |270 − 0| = 270 matches the 270 case.
        If (angle1 < 0.0#) Then
            angle1 += 360.0#
        End If

        If (angle2 < 0.0#) Then
            angle2 += 360.0#
        End If

        If Math.Abs(Math.Abs(angle1 - angle2) - 90.0#) < wuchaNum OrElse Math.Abs(Math.Abs(angle1 - angle2) - 270.0#) < wuchaNum Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' 判断两个角度是否平行
    ''' </summary>
    ''' <param name="angle1">其中一个角度</param>
    ''' <param name="angle2">其中另一个角度</param>
    ''' <param name="wuchaNum">误差值</param>
    ''' <returns></returns>
    Public Shared Function IsParallelAngle(angle1 As Double, angle2 As Double, Optional wuchaNum As Integer = 1) As Boolean
        ' Same normalisation as IsVerticalAngle; a difference within wuchaNum of 0 or of 180
        ' counts as parallel. Example: 10 and 189.5 differ by 179.5, which is 0.5 from 180 and
        ' passes the default tolerance of 1.
        If (angle1 < 0.0#) Then
            angle1 += 360.0#
        End If

        If (angle2 < 0.0#) Then
            angle2 += 360.0#
        End If

        If Math.Abs(Math.Abs(angle1 - angle2)) < wuchaNum OrElse Math.Abs(Math.Abs(angle1 - angle2) - 180.0#) < wuchaNum Then
            Return True
        End If
        Return False
    End Function
#End Region

    ''' <summary>
    '''  计算一个线，在另一个线的投影，形成的新线，是否到另一个线的范围
    ''' </summary>
    ''' <param name="pt0">基础线的端点0</param>
    ''' <param name="pt1">基础线的端点1</param>
    '''  <param name="linept0">进入计算是否的线的端点0</param>
    ''' <param name="linept1">进入计算是否的线的端点1</param>
    ''' <returns></returns>
    Public Shared Function LineProjectionlineNoParall(pt0 As PointDouble, pt1 As PointDouble, linept0 As PointDouble, linept1 As PointDouble) As Boolean
        ' Projects both endpoints of the pt0-pt1 line onto the linept0-linept1 line. No parallel
        ' check is made here, so the answer depends only on where the projections fall.
        Dim line1pt0PTline1 As CadLib.PointDouble = ComponentMath.NormalLineInterSect(pt0, linept0, linept1)
        Dim line1pt1PTline1 As CadLib.PointDouble = ComponentMath.NormalLineInterSect(pt1, linept0, linept1)
        '第一种情况
        '    ———————
        '           ﹨
        ' |--------------|
        If ComponentMath.IsOnSect(line1pt0PTline1, linept0, linept1) And ComponentMath.IsOnSect(line1pt1PTline1, linept0, linept1) Then
            Return True
            '第二种情况
            'line1pt1PTline1
            '|------------|
            '    |-------------|
        ElseIf ComponentMath.IsOnSect(linept0, line1pt0PTline1, line1pt1PTline1) And ComponentMath.IsOnSect(linept1, line1pt1PTline1, line1pt0PTline1) Then
            Return True
        ElseIf ComponentMath.IsOnSect(line1pt0PTline1, linept0, linept1) Then
            Return True
        ElseIf ComponentMath.IsOnSect(line1pt1PTline1, linept0, linept1) Then
            Return True
        ElseIf ComponentMath.IsOnSect(linept0, line1pt0PTline1, line1pt1PTline1) Then
            Return True
        ElseIf ComponentMath.IsOnSect(linept1, line1pt0PTline1, line1pt1PTline1) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' 计算一个线，在另一个线的投影，形成的新线，是否到另一个线的范围 并且平行
    ''' </summary>
    ''' <param name="pt0">基础线的端点0</param>
    ''' <param name="pt1">基础线的端点1</param>
    '''  <param name="linept0">进入计算是否的线的端点0</param>
    ''' <param name="linept1">进入计算是否的线的端点1</param>
    ''' <returns></returns>
    Public Shared Function LineProjectionline(pt0 As PointDouble, pt1 As PointDouble, linept0 As PointDouble, linept1 As PointDouble, Optional ByVal wuchaAngle As Double = 1) As Boolean
        '并行Start
        If IsParallel(pt0, pt1, linept0, linept1, wuchaAngle) Then
            ' Nothing is tested unless the two directions agree within wuchaAngle degrees (this
            ' class's IsParallel), so non-parallel input always returns False.
            Dim line1pt0PTline1 As CadLib.PointDouble = ComponentMath.NormalLineInterSect(pt0, linept0, linept1)
            '得到线1的起始和终止端点在线2上的投影点位置(line1pt0PTline1,line1pt1PTline1)
            Dim line1pt1PTline1 As CadLib.PointDouble = ComponentMath.NormalLineInterSect(pt1, linept0, linept1)
            '第一种情况
            '    ———————
            '           ﹨
            ' |--------------|
            If ComponentMath.IsOnSect(line1pt0PTline1, linept0, linept1) And ComponentMath.IsOnSect(line1pt1PTline1, linept0, linept1) Then
                Return True
                '第二种情况
                'line1pt1PTline1
                '|------------|
                '    |-------------|
            ElseIf ComponentMath.IsOnSect(linept0, line1pt0PTline1, line1pt1PTline1) And ComponentMath.IsOnSect(linept1, line1pt1PTline1, line1pt0PTline1) Then
                Return True
            End If
            '第三种情况 
            '   ———————
            '  ﹨   ︱  ﹨（按照投影）
            ' |--------------|
            '并且排除临界点
            If ComponentMath.IsOnSect(line1pt0PTline1, linept0, linept1) Then
                ' A projection that coincides with an end of the other segment (within
                ' IsSamePoint's default of 1 unit) is ignored, so segments that merely touch end
                ' to end do not count. Example: (0,0)-(10,0) against (10,0)-(20,0): the projection
                ' (10,0) equals linept0, and the later test of linept0 also matches a projection,
                ' so the result is False.
                If Not ComponentMath.IsSamePoint(line1pt0PTline1, linept0) And Not ComponentMath.IsSamePoint(line1pt0PTline1, linept1) Then
                    Return True
                End If
            End If

            If ComponentMath.IsOnSect(line1pt1PTline1, linept0, linept1) Then
                If Not ComponentMath.IsSamePoint(line1pt1PTline1, linept0) And Not ComponentMath.IsSamePoint(line1pt1PTline1, linept1) Then
                    Return True
                End If
            End If
            '第四种情况
            '   ———————
            '       ︱    但在另一条线的投影上 
            '       ————————
            If ComponentMath.IsOnSect(linept0, line1pt0PTline1, line1pt1PTline1) Then
                ' Here an endpoint of the other segment must lie inside the projected span of the
                ' first line and differ from both projected endpoints.
                If Not ComponentMath.IsSamePoint(line1pt0PTline1, linept0) And Not ComponentMath.IsSamePoint(line1pt1PTline1, linept0) Then
                    Return True
                End If
            End If

            If ComponentMath.IsOnSect(linept1, line1pt0PTline1, line1pt1PTline1) Then
                If Not ComponentMath.IsSamePoint(line1pt0PTline1, linept1) And Not ComponentMath.IsSamePoint(line1pt1PTline1, linept1) Then
                    Return True
                End If
            End If
        End If
        '并行End
        Return False
    End Function

    ''' <summary>
    ''' 看pt0与pt1线 与 linept0，linept1线 平行，且短线在长线上的投影全部在长线上 返回True
    ''' </summary>
    ''' <param name="pt0"></param>
    ''' <param name="pt1"></param>
    ''' <param name="linept0"></param>
    ''' <param name="linept1"></param>
    ''' <param name="wuchaAngle"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function LineProjetAndParall(pt0 As PointDouble, pt1 As PointDouble, linept0 As PointDouble, linept1 As PointDouble, Optional ByVal wuchaAngle As Double = 2) As Boolean
        ' Lengths decide the direction: the shorter segment is projected onto the longer one, and
        ' equal lengths take the first branch. True needs both projected endpoints on the longer
        ' segment, so the shorter lies within the longer one's span; how far apart the lines lie
        ' is not tested.
        Dim Linelen1 As Double = ComponentMath.CalcDistance(pt0, pt1)
        Dim Linelen2 As Double = ComponentMath.CalcDistance(linept0, linept1)

        If Linelen1 <= Linelen2 Then
            '向对方投影
            If IsParallel(pt0, pt1, linept0, linept1, wuchaAngle) Then
                Dim line1pt0PTline1 As CadLib.PointDouble = ComponentMath.NormalLineInterSect(pt0, linept0, linept1)
                Dim line1pt1PTline1 As CadLib.PointDouble = ComponentMath.NormalLineInterSect(pt1, linept0, linept1)
                If ComponentMath.IsOnSect(line1pt0PTline1, linept0, linept1) AndAlso ComponentMath.IsOnSect(line1pt1PTline1, linept0, linept1) Then
                    Return True
                End If
            End If
        Else
            '向自己投影
            If IsParallel(pt0, pt1, linept0, linept1, wuchaAngle) Then
                Dim line1pt0PTline1 As CadLib.PointDouble = ComponentMath.NormalLineInterSect(linept0, pt0, pt1)
                Dim line1pt1PTline1 As CadLib.PointDouble = ComponentMath.NormalLineInterSect(linept1, pt0, pt1)
                If ComponentMath.IsOnSect(line1pt0PTline1, pt0, pt1) AndAlso ComponentMath.IsOnSect(line1pt1PTline1, pt0, pt1) Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' 看pt0与pt1线 与 linept0，linept1线 平行，且短线的一个端点和中点在长线上的投影在长线上 返回True
    ''' </summary>
    ''' <param name="pt0"></param>
    ''' <param name="pt1"></param>
    ''' <param name="linept0"></param>
    ''' <param name="linept1"></param>
    ''' <param name="wuchaAngle"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function LineProjetAndParallHalf(pt0 As PointDouble, pt1 As PointDouble, linept0 As PointDouble, linept1 As PointDouble, Optional ByVal wuchaAngle As Double = 2) As Boolean
        ' Like LineProjetAndParall, but the shorter segment only needs its midpoint and one of its
        ' endpoints to project onto the longer one, so about half of it overlapping is enough.
        ' Example: short (0,5)-(10,5) over long (4,0)-(30,0): the end (10,5) projects to (10,0)
        ' and the midpoint to (5,0), both inside the long span, so True.
        Dim Linelen1 As Double = ComponentMath.CalcDistance(pt0, pt1)
        Dim Linelen2 As Double = ComponentMath.CalcDistance(linept0, linept1)
        Dim line1pt0PTline1 As CadLib.PointDouble = Nothing
        Dim line1pt1PTline1 As CadLib.PointDouble = Nothing
        Dim line1Center As CadLib.PointDouble = Nothing
        If Linelen1 <= Linelen2 Then
            '向对方投影
            If IsParallel(pt0, pt1, linept0, linept1, wuchaAngle) Then
                line1pt0PTline1 = ComponentMath.NormalLineInterSect(pt0, linept0, linept1)
                line1pt1PTline1 = ComponentMath.NormalLineInterSect(pt1, linept0, linept1)

                ' The midpoint comes from building a temporary two-point graphic with
                ' ConstructGraphy and asking GetLineArcMiddlePoint for its middle; that point is
                ' then projected like the endpoints.
                Dim linetmp As CadLib.PointDouble = GetLineArcMiddlePoint(ConstructGraphy(pt0, pt1))
                line1Center = ComponentMath.NormalLineInterSect(linetmp, linept0, linept1)


                If ComponentMath.IsOnSect(line1pt0PTline1, linept0, linept1) AndAlso ComponentMath.IsOnSect(line1Center, linept0, linept1) Then
                    Return True
                End If
                If ComponentMath.IsOnSect(line1pt1PTline1, linept0, linept1) AndAlso ComponentMath.IsOnSect(line1Center, linept0, linept1) Then
                    Return True
                End If

            End If
        Else
            '向自己投影
            If IsParallel(pt0, pt1, linept0, linept1, wuchaAngle) Then
                line1pt0PTline1 = ComponentMath.NormalLineInterSect(linept0, pt0, pt1)
                line1pt1PTline1 = ComponentMath.NormalLineInterSect(linept1, pt0, pt1)

                Dim linetmp As CadLib.PointDouble = GetLineArcMiddlePoint(ConstructGraphy(linept0, linept1))
                line1Center = ComponentMath.NormalLineInterSect(linetmp, pt0, pt1)


                If ComponentMath.IsOnSect(line1pt0PTline1, pt0, pt1) AndAlso ComponentMath.IsOnSect(line1Center, pt0, pt1) Then
                    Return True
                End If
                If ComponentMath.IsOnSect(line1pt1PTline1, pt0, pt1) AndAlso ComponentMath.IsOnSect(line1Center, pt0, pt1) Then
                    Return True
                End If

            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' 看lineObj1与lineObj2 平行，且短线的一个端点和中点在长线上的投影在长线上 返回True
    ''' </summary>
    ''' <param name="lineObj1"></param>
    ''' <param name="lineObj2"></param>
    ''' <param name="wuchaAngle"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function LineProjetAndParallHalf(lineObj1 As PolyLineBlock, lineObj2 As PolyLineBlock, Optional ByVal wuchaAngle As Double = 2) As Boolean
        ' Overload for two polyline blocks: reads their begin and end points, then applies the
        ' same endpoint-plus-midpoint rule as the point overload.
        Dim pt0 As PointDouble
        Dim pt1 As PointDouble
        lineObj1.GetBegEndPoint(pt0, pt1)
        Dim linept0 As PointDouble
        Dim linept1 As PointDouble
        lineObj2.GetBegEndPoint(linept0, linept1)

        Dim Linelen1 As Double = ComponentMath.CalcDistance(pt0, pt1)
        Dim Linelen2 As Double = ComponentMath.CalcDistance(linept0, linept1)
        Dim line1pt0PTline1 As CadLib.PointDouble = Nothing
        Dim line1pt1PTline1 As CadLib.PointDouble = Nothing
        Dim line1Center As CadLib.PointDouble = Nothing
        If Linelen1 <= Linelen2 Then
            '向对方投影
            If IsParallel(pt0, pt1, linept0, linept1, wuchaAngle) Then
                line1pt0PTline1 = ComponentMath.NormalLineInterSect(pt0, linept0, linept1)
                line1pt1PTline1 = ComponentMath.NormalLineInterSect(pt1, linept0, linept1)

                Dim linetmp As CadLib.PointDouble = GetLineArcMiddlePoint(ConstructGraphy(pt0, pt1))
                line1Center = ComponentMath.NormalLineInterSect(linetmp, linept0, linept1)


                If ComponentMath.IsOnSect(line1pt0PTline1, linept0, linept1) AndAlso ComponentMath.IsOnSect(line1Center, linept0, linept1) Then
                    Return True
                End If
                If ComponentMath.IsOnSect(line1pt1PTline1, linept0, linept1) AndAlso ComponentMath.IsOnSect(line1Center, linept0, linept1) Then
                    Return True
                End If

            End If
        Else
            '向自己投影
            If IsParallel(pt0, pt1, linept0, linept1, wuchaAngle) Then
                line1pt0PTline1 = ComponentMath.NormalLineInterSect(linept0, pt0, pt1)
                line1pt1PTline1 = ComponentMath.NormalLineInterSect(linept1, pt0, pt1)

                Dim linetmp As CadLib.PointDouble = GetLineArcMiddlePoint(ConstructGraphy(linept0, linept1))
                line1Center = ComponentMath.NormalLineInterSect(linetmp, pt0, pt1)


                If ComponentMath.IsOnSect(line1pt0PTline1, pt0, pt1) AndAlso ComponentMath.IsOnSect(line1Center, pt0, pt1) Then
                    Return True
                End If
                If ComponentMath.IsOnSect(line1pt1PTline1, pt0, pt1) AndAlso ComponentMath.IsOnSect(line1Center, pt0, pt1) Then
                    Return True
                End If

            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' 看line1与line2线 在 另一条线 上的投影线 是否在自身上
    ''' </summary>
    ''' <param name="line1"></param>
    ''' <param name="line2"></param>
    ''' <param name="wuchaAngle"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function LineProjetAndParallNoLen(line1 As PolyLineBlock, line2 As PolyLineBlock, Optional ByVal wuchaAngle As Double = 2) As Boolean
        ' Projects line2's endpoints onto line1 whatever the lengths. True means line2 is parallel
        ' within wuchaAngle and its span falls inside line1's span; a line2 longer than line1 by
        ' more than the end margins cannot pass.
        Dim linept0 As PointDouble
        Dim linept1 As PointDouble
        line1.GetBegEndPoint(linept0, linept1)
        Dim pt0 As PointDouble
        Dim pt1 As PointDouble
        line2.GetBegEndPoint(pt0, pt1)
        If IsParallel(linept0, linept1, pt0, pt1, wuchaAngle) Then
            Dim line1pt0PTline1 As CadLib.PointDouble = ComponentMath.NormalLineInterSect(pt0, linept0, linept1)
            Dim line1pt1PTline1 As CadLib.PointDouble = ComponentMath.NormalLineInterSect(pt1, linept0, linept1)
            If ComponentMath.IsOnSect(line1pt0PTline1, linept0, linept1) AndAlso ComponentMath.IsOnSect(line1pt1PTline1, linept0, linept1) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    '''  计算两线到另一线的 投影的 竖向距离 是否超过 指定的比例
    ''' </summary>
    ''' <returns>True:投影长度大于指定比例</returns>
    ''' <param name="projectRatio">默认是0.5</param>
    Public Shared Function CalcProjectTwoLine(ByVal pt0 As PointDouble, ByVal pt1 As PointDouble, ByVal linept0 As PointDouble, ByVal linept1 As PointDouble, _
                         Optional ByVal projectRatio As Double = 0.5) As Boolean
        ' Measures how much two parallel segments overlap along their common direction and
        ' compares that overlap with projectRatio of the segment lengths.
        Dim linelen1 As Double = ComponentMath.CalcDistance(pt0, pt1)
        Dim linelen2 As Double = ComponentMath.CalcDistance(linept0, linept1)
        Dim line1pt0PTline1 As CadLib.PointDouble = Nothing
        Dim line1pt1PTline1 As CadLib.PointDouble = Nothing
        Dim line1PTLenth As Double
        ' Uses ComponentMath.IsParallel with its own tolerance rather than this class's
        ' five-argument IsParallel.
        If ComponentMath.IsParallel(pt0, pt1, linept0, linept1) Then
            line1pt0PTline1 = ComponentMath.NormalLineInterSect(pt0, linept0, linept1)
            line1pt1PTline1 = ComponentMath.NormalLineInterSect(pt1, linept0, linept1)

            ' Line1 lies within line2, so the projected length is compared with line2's length.
            ' Example: a projection 60 long on a line2 of 100 gives 0.6 > 0.5, so True.
            If ComponentMath.IsOnSect(line1pt0PTline1, linept0, linept1) AndAlso ComponentMath.IsOnSect(line1pt1PTline1, linept0, linept1) Then
                line1PTLenth = ComponentMath.CalcDistance(line1pt0PTline1, line1pt1PTline1)
                If line1PTLenth / linelen2 > projectRatio Then
                    Return True
                Else
                    Return False
                End If
            ElseIf ComponentMath.IsOnSect(linept0, line1pt0PTline1, line1pt1PTline1) AndAlso ComponentMath.IsOnSect(linept1, line1pt1PTline1, line1pt0PTline1) Then
                line1PTLenth = linelen2
                If line1PTLenth / linelen1 > projectRatio Then
                    Return True
                Else
                    Return False
                End If
            End If
            ' For a partial overlap, the overlap runs from the projected endpoint inside line2 to
            ' whichever end of line2 lies in the projected span, and it must exceed projectRatio
            ' of both lengths. Example: line1 (0,5)-(80,5), line2 (30,0)-(130,0): (80,0) lies
            ' inside line2 and (30,0) lies in the span, giving an overlap of 50. 50/100 = 0.5 is
            ' not above 0.5, so False; a ratio of 0.4 would give True.
            If ComponentMath.IsOnSect(line1pt0PTline1, linept0, linept1) Then
                If Not ComponentMath.IsSamePoint(line1pt0PTline1, linept0) AndAlso Not ComponentMath.IsSamePoint(line1pt0PTline1, linept1) Then
                    If ComponentMath.IsOnSect(linept0, line1pt0PTline1, line1pt1PTline1) Then
                        line1PTLenth = ComponentMath.CalcDistance(line1pt0PTline1, linept0)
                    Else
                        line1PTLenth = ComponentMath.CalcDistance(line1pt0PTline1, linept1)
                    End If
                    If line1PTLenth / linelen2 > projectRatio AndAlso line1PTLenth / linelen1 > projectRatio Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If


            If ComponentMath.IsOnSect(line1pt1PTline1, linept0, linept1) Then
                If Not ComponentMath.IsSamePoint(line1pt1PTline1, linept0) AndAlso Not ComponentMath.IsSamePoint(line1pt1PTline1, linept1) Then
                    If ComponentMath.IsOnSect(linept0, line1pt0PTline1, line1pt1PTline1) Then
                        line1PTLenth = ComponentMath.CalcDistance(line1pt1PTline1, linept0)
                    Else
                        line1PTLenth = ComponentMath.CalcDistance(line1pt1PTline1, linept1)
                    End If
                    If line1PTLenth / linelen2 > projectRatio AndAlso line1PTLenth / linelen1 > projectRatio Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If

        End If
        Return False
    End Function

    Public Shared Function PintProjectionline(pt As PointDouble, linept0 As PointDouble, linept1 As PointDouble, ByVal wuchaLen As Double) As Boolean
        ' True when the perpendicular foot of pt lies on the segment, or lies within wuchaLen per
        ' axis of either end; wuchaLen thus widens the reach past the ends beyond IsOnSect's
        ' one-unit margin.
        Dim ptINLine As PointDouble = ComponentMath.NormalLineInterSect(pt, linept0, linept1)  '得到点在另一个线的投影点
        If ComponentMath.IsOnSect(ptINLine, linept0, linept1) Then
            Return True
        ElseIf ComponentMath.IsSamePoint(ptINLine, linept0, wuchaLen) OrElse ComponentMath.IsSamePoint(ptINLine, linept1, wuchaLen) Then  '得到点在另一个线的投影点在端点上
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    '''  检测线是否全部在另也条线上
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function IsLineOverLine(pt0 As PointDouble, pt1 As PointDouble, linept0 As PointDouble, linept1 As PointDouble) As Boolean
        '并行Start
        If Not ComponentMath.IsParallel(pt0, pt1, linept0, linept1) Then
            Return False
        End If
        ' Only direction and projected positions matter: how far apart the two lines lie plays no
        ' part, and one endpoint of pt0-pt1 projecting onto the other segment is enough.
        Dim line1pt0PTline1 As CadLib.PointDouble = ComponentMath.NormalLineInterSect(pt0, linept0, linept1)
        '得到线1的起始和终止端点在线2上的投影点位置(line1pt0PTline1,line1pt1PTline1)
        Dim line1pt1PTline1 As CadLib.PointDouble = ComponentMath.NormalLineInterSect(pt1, linept0, linept1)
        '第一种情况
        '    ———————
        '           ﹨
        ' |--------------|
        If ComponentMath.IsOnSect(line1pt0PTline1, linept0, linept1) OrElse ComponentMath.IsOnSect(line1pt1PTline1, linept0, linept1) Then
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsOnTheSameLine(ByVal pt0 As PointDouble, ByVal pt1 As PointDouble, ByVal linept0 As PointDouble, ByVal linept1 As PointDouble, Optional ByVal wuchaAngle As Double = 1, Optional ByVal wuchalen As Integer = 3) As Boolean
        ' The lines must be parallel within wuchaAngle degrees, and linept0 must lie within
        ' wuchalen of the infinite line through pt0 and pt1. Only linept0 is measured, with the
        ' parallel test standing in for linept1, and the segments need not overlap.
        If IsParallel(pt0, pt1, linept0, linept1, wuchaAngle) Then
            Dim tmplen As Double = ComponentMath.GetPtToLine(pt0, pt1, linept0)
            If tmplen <= wuchalen Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' 判断是否在同一条线上
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function IsOnSameLineOrArc(line1 As GraphicsBlock, line2 As GraphicsBlock, Optional ByVal wcval As Double = 2) As Boolean
        ' For two polylines, wcval goes into the wuchaAngle position of IsOnTheSameLine, so here
        ' it is the angle tolerance in degrees, while the offset limit stays at its default of 3.
        If TypeOf line1 Is CadLib.PolyLineBlock AndAlso TypeOf line2 Is CadLib.PolyLineBlock Then
            Dim line1LineBeg As New PointDouble
            Dim line1LineEnd As New PointDouble
            line1.GetBegEndPoint(line1LineBeg, line1LineEnd)

            Dim line2LineBeg As New PointDouble
            Dim line2LineEnd As New PointDouble
            line2.GetBegEndPoint(line2LineBeg, line2LineEnd)

            Return IsOnTheSameLine(line1LineBeg, line1LineEnd, line2LineBeg, line2LineEnd, wcval)

        ElseIf TypeOf line1 Is ArcBlock AndAlso TypeOf line2 Is ArcBlock Then
            ' Two arcs match when their bounding-box centres agree within wcval per axis and their
            ' radii within wcval; their angle ranges are not compared. Mixed or other types give
            ' False.
            Dim line1Origin As PointDouble = GetOriginPtByMbr(line1.DblMbr)
            Dim line1Radius As Double = GetRadiusByMbr(line1.DblMbr)
            Dim line2Origin As PointDouble = GetOriginPtByMbr(line2.DblMbr)
            Dim line2Radius As Double = GetRadiusByMbr(line2.DblMbr)

            If IsSamePoint(line1Origin, line2Origin, wcval) AndAlso Math.Abs(line1Radius - line2Radius) <= wcval Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' 判断线2是否在线1上（线1不短于线2）
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function IsLineOnLine(line1pt1 As PointDouble, line1pt2 As PointDouble, line2pt1 As PointDouble, line2pt2 As PointDouble, Optional ByVal wclen As Double = 2) As Boolean
        ' Accepts only the case where line1 is at least as long as line2; the reverse order
        ' returns False, which is why IsOverLineGraphy calls it both ways round.
        If Not ComponentMath.IsParallel(line1pt1, line1pt2, line2pt1, line2pt2) Then
            Return False
        End If
        Dim dis1 As Double = ComponentMath.CalcDistance(line1pt1, line1pt2)
        Dim dis2 As Double = ComponentMath.CalcDistance(line2pt1, line2pt2)
        ' At least one end of line2 must lie within wclen of line1's infinite line. Both ends must
        ' then pass IsBreakLine against line1, meaning the distances from each end to line1's two
        ' ends add up to line1's length within wclen.
        If dis1 >= dis2 Then
            '线2在线1的 范围内
            If ComponentMath.GetPtToLine(line1pt1, line1pt2, line2pt1) < wclen OrElse ComponentMath.GetPtToLine(line1pt1, line1pt2, line2pt2) < wclen Then
                '判断断线
                '    |     |
                'x  |     |
                'x—————— |

                'x———|-·-——|
                '   xx   x·
                '   xx
                If IsBreakLine(line1pt1, line1pt2, line2pt1, wclen) AndAlso IsBreakLine(line1pt1, line1pt2, line2pt2, wclen) Then  ' 判断断直线
                    Return True
                End If
                Return False
            End If
            Return False
        Else
            Return False '为线2在线1的 不判断 线1在线2 范围
        End If

    End Function

    ''' <summary>
    ''' Unlike IsLineOnLine, this accepts either order. The longer segment is picked by length
    ''' (equal lengths take the second branch); one end of the shorter must be within 2 units of the
    ''' longer's line, and both ends of the shorter must pass IsOnSect on the longer.
    ''' </summary>
    Public Shared Function IsLineOnLineNonlength(line1pt1 As PointDouble, line1pt2 As PointDouble, line2pt1 As PointDouble, line2pt2 As PointDouble) As Boolean
        If Not ComponentMath.IsParallel(line1pt1, line1pt2, line2pt1, line2pt2) Then
            Return False
        End If
        Dim dis1 As Double = ComponentMath.CalcDistance(line1pt1, line1pt2)
        Dim dis2 As Double = ComponentMath.CalcDistance(line2pt1, line2pt2)
        If dis1 > dis2 Then
            '线2在线1的 范围内
            If ComponentMath.GetPtToLine(line1pt1, line1pt2, line2pt1) < 2 OrElse ComponentMath.GetPtToLine(line1pt1, line1pt2, line2pt2) < 2 Then
                If ComponentMath.IsOnSect(line2pt1, line1pt1, line1pt2) AndAlso ComponentMath.IsOnSect(line2pt2, line1pt1, line1pt2) Then
                    Return True
                End If
                Return False
            End If
            Return False
        Else
            '线1在线2的 范围内
            If ComponentMath.GetPtToLine(line2pt1, line2pt2, line1pt1) < 2 OrElse ComponentMath.GetPtToLine(line2pt1, line2pt2, line1pt2) < 2 Then
                If ComponentMath.IsOnSect(line1pt1, line2pt1, line2pt2) AndAlso ComponentMath.IsOnSect(line1pt2, line2pt1, line2pt2) Then
                    Return True
                End If
                Return False
            End If
            Return False
        End If
    End Function

#Region "判断两线部分重合"
    ''' <summary>
    ''' Works on collinear segments only: both ends of line2 must lie within 2 units of line1's
    ''' line, checked with this class's IsOnLine. Full containment in either direction returns True
    ''' at once.
    ''' </summary>
    Public Shared Function IsPartLineAtLine(line1pt1 As PointDouble, line1pt2 As PointDouble, line2pt1 As PointDouble, line2pt2 As PointDouble) As Boolean
        '线1的首尾端点 在线2的范围内
        If ComponentMath.IsOnLine(line2pt1, line1pt1, line1pt2) And ComponentMath.IsOnLine(line2pt2, line1pt1, line1pt2) Then    '点在线上
            '在范围之内
            If ComponentMath.IsOnSect(line2pt1, line1pt1, line1pt2) And ComponentMath.IsOnSect(line2pt2, line1pt1, line1pt2) Then   ' 点在线段上
                Return True
            ElseIf ComponentMath.IsOnSect(line1pt1, line2pt1, line2pt2) And ComponentMath.IsOnSect(line1pt2, line2pt1, line2pt2) Then
                Return True
            End If
            '在范围之外------------------------------------------------------------
            If ComponentMath.IsOnSect(line2pt1, line1pt1, line1pt2) Then         ' 点在线段上
                '优化考虑线段是一个点的情况 
                If ComponentMath.IsSamePoint(line1pt1, line2pt1) Or ComponentMath.IsSamePoint(line1pt2, line2pt1) Then
                    ' An end of line2 sitting on an end of line1 (within 1 unit per axis) is only
                    ' a touch; excluding it also keeps dis1 below above about 1.
                    Return False
                End If
                ' Partial overlap with line2pt1 inside line1: the overlap runs from line2pt1 to
                ' whichever end of line1 lies within line2. dis2/dis1 < 1.5 requires that overlap
                ' to exceed two thirds of line2's length. Example: a line2 of length 9 overlapping
                ' by 7 gives 1.29 and True; an overlap of 5 gives 1.8 and False.
                If ComponentMath.IsOnSect(line1pt1, line2pt1, line2pt2) Then '点在线的外面 的另一端
                    Dim dis1 As Double = ComponentMath.CalcDistance(line2pt1, line1pt1)
                    Dim dis2 As Double = ComponentMath.CalcDistance(line2pt1, line2pt2)
                    If dis2 / dis1 < 1.5 Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Dim dis1 As Double = ComponentMath.CalcDistance(line2pt1, line1pt2)
                    Dim dis2 As Double = ComponentMath.CalcDistance(line2pt1, line2pt2)
                    If dis2 / dis1 < 1.5 Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            ElseIf ComponentMath.IsOnSect(line2pt2, line1pt1, line1pt2) Then
                ' Mirror of the line2pt1 case for line2pt2, with the same touch exclusion and
                ' two-thirds rule.
                If ComponentMath.IsSamePoint(line2pt2, line1pt1) Or ComponentMath.IsSamePoint(line2pt2, line1pt2) Then
                    Return False
                End If
                If ComponentMath.IsOnSect(line1pt1, line2pt1, line2pt2) Then '点在线的外面 的另一端
                    Dim dis1 As Double = ComponentMath.CalcDistance(line2pt2, line1pt1)
                    Dim dis2 As Double = ComponentMath.CalcDistance(line2pt2, line2pt1)
                    If dis2 / dis1 < 1.5 Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Dim dis1 As Double = ComponentMath.CalcDistance(line2pt2, line1pt2)
                    Dim dis2 As Double = ComponentMath.CalcDistance(line2pt2, line2pt1)
                    If dis2 / dis1 < 1.5 Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        End If
        Return False
    End Function
#End Region

#Region "判断两线覆盖"
    ''' <summary>
    '''     检测一个对象是否覆盖到另一个对象 
    ''' </summary>
    ''' <param name="wcLen">误差值</param>
    ''' <returns></returns>
    Public Shared Function IsOverLineGraphy(obj1 As GraphicsBlock, obj2 As GraphicsBlock, Optional wcLen As Double = 2) As Boolean
        ' A missing block on either side gives False.
        If obj1 Is Nothing Or obj2 Is Nothing Then Return False

        If TypeOf obj1 Is PolyLineBlock Then
            If TypeOf obj2 Is PolyLineBlock Then
                Dim line1pt1 As New PointDouble
                Dim line1pt2 As New PointDouble

                Dim line2pt1 As New PointDouble
                Dim line2pt2 As New PointDouble

                obj1.GetBegEndPoint(line1pt1, line1pt2)
                ' A polyline whose ends lie within wcLen of each other is treated as a point and
                ' never covers or is covered.
                If IsSamePoint(line1pt1, line1pt2, wcLen) = True Then
                    Return False
                End If
                obj2.GetBegEndPoint(line2pt1, line2pt2)
                If IsSamePoint(line2pt1, line2pt2, wcLen) = True Then
                    Return False
                End If
                ' IsLineOnLine only succeeds when its first line is at least as long, so both
                ' orders are tried, letting either polyline be the container.
                If IsLineOnLine(line1pt1, line1pt2, line2pt1, line2pt2, wcLen) Then
                    Return True
                End If
                If IsLineOnLine(line2pt1, line2pt2, line1pt1, line1pt2, wcLen) Then
                    Return True
                End If
                Return False
            Else
                Return False
            End If
        ElseIf TypeOf obj1 Is ArcBlock Then
            If TypeOf obj2 Is ArcBlock Then
                Dim Origin1 As PointDouble = GetOriginPtByMbr(obj1.DblMbr)
                Dim Radius1 As Double = GetRadiusByMbr(obj1.DblMbr)
                ' Stored angles are mirrored to 360 minus the value, so the mirrored end angle
                ' becomes the start of the range and is passed first. Example: StartAng 30 and
                ' EndAng 90 become the range 270 to 330.
                Dim EndAngle1 As Double = 360 - CType(obj1, ArcBlock).EndAng
                Dim StartAngle1 As Double = 360 - CType(obj1, ArcBlock).StartAng

                Dim Origin2 As PointDouble = GetOriginPtByMbr(obj2.DblMbr)
                Dim Radius2 As Double = GetRadiusByMbr(obj2.DblMbr)
                Dim EndAngle2 As Double = 360 - CType(obj2, ArcBlock).EndAng
                Dim StartAngle2 As Double = 360 - CType(obj2, ArcBlock).StartAng
                If IsArcContainArc(Origin1, Radius1, EndAngle1, StartAngle1, Origin2, Radius2, EndAngle2, StartAngle2) Then
                    Return True
                End If
                Return False
            Else
                Return False
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' 判断两圆弧是否相连或重叠
    ''' </summary>
    ''' <param name="orig1">圆弧original的圆心坐标</param>
    ''' <param name="r1">圆弧original的半径</param>
    ''' <param name="starang1">圆弧original的起始角度</param>
    ''' <param name="endang1">圆弧original的终止角度</param>
    ''' <param name="orig2">圆弧compare的圆心坐标</param>
    ''' <param name="r2">圆弧compare的半径</param>
    ''' <param name="starang2">圆弧compare的起始角度</param>
    ''' <param name="endang2">圆弧compare的终止角度</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsArcContainArc(orig1 As PointDouble, r1 As Double, starang1 As Double, endang1 As Double, orig2 As PointDouble, r2 As Double, starang2 As Double, endang2 As Double) As Boolean
        ' IsArcParallel with zero tolerance must pass before any containment test; the second
        ' arc's angles are not passed to it.
        If Not ComponentMath.IsArcParallel(orig1, r1, starang1, endang1, orig2, r2, 0) Then
            Return False
        End If
        Dim ptCollect1() As PointDouble = Nothing
        ComponentMath.GetArcTowPs(orig1, r1, starang1, endang1, ptCollect1)
        Dim ptCollect2() As PointDouble = Nothing
        ComponentMath.GetArcTowPs(orig2, r2, starang2, endang2, ptCollect2)
        ' The middle of each arc is taken at the mean of its start and end angles, e.g. 30 and 90
        ' give 60, placed at its radius from its centre by GetExtendPt.
        Dim medianPt1 As PointDouble = ComponentMath.GetExtendPt(orig1, (starang1 + endang1) / 2, r1)
        Dim medianPt2 As PointDouble = ComponentMath.GetExtendPt(orig2, (starang2 + endang2) / 2, r2)
        ' An arc counts as contained when both its end points and its middle point lie on the
        ' other arc with zero tolerance; either arc may be the container.
        If ComponentMath.IsOnArc(ptCollect1(0), orig2, r2, starang2, endang2, 0) AndAlso _
            ComponentMath.IsOnArc(ptCollect1(1), orig2, r2, starang2, endang2, 0) AndAlso ComponentMath.IsOnArc(medianPt1, orig2, r2, starang2, endang2, 0) Then
            Return True
        ElseIf ComponentMath.IsOnArc(ptCollect2(0), orig1, r1, starang1, endang1, 0) AndAlso _
            ComponentMath.IsOnArc(ptCollect2(1), orig1, r1, starang1, endang1, 0) AndAlso ComponentMath.IsOnArc(medianPt2, orig1, r1, starang1, endang1, 0) Then
            Return True
        End If

        Return False
    End Function
#End Region
    ''' <summary>
    ''' 判断线段是否是被另一个线线段截断
    ''' </summary>
    ''' <param name="IsOnlyPt">只判断外部的一个端点大</param>
    ''' <returns></returns>
    Public Shared Function IsLineCantionLine(line1pt1 As PointDouble, line1pt2 As PointDouble, line2pt1 As PointDouble, line2pt2 As PointDouble, Optional ByVal IsOnlyPt As Boolean = False) As Boolean
        '1、两线在一条线上
        If Not IsOnTheSameLine(line1pt1, line1pt2, line2pt1, line2pt2, 1, 5) Then Return False
        '2、重新排序
        OrderClass.PtOrder(line1pt1, line1pt2)
        ' After the collinearity test (1 degree, 5 units), both pairs go through
        ' OrderClass.PtOrder. Line2's ends are then projected onto line1, and both projections
        ' must pass ComponentMath.IsBreakLine against line1.
        OrderClass.PtOrder(line2pt1, line2pt2)
        '3、点在线段上
        Dim t1 As PointDouble = ComponentMath.NormalLineInterSect(line2pt1, line1pt1, line1pt2)
        Dim t2 As PointDouble = ComponentMath.NormalLineInterSect(line2pt2, line1pt1, line1pt2)
        If ComponentMath.IsBreakLine(line1pt1, line1pt2, t1) AndAlso ComponentMath.IsBreakLine(line1pt1, line1pt2, t2) Then
            Return True
        Else
            Return False
        End If
    End Function
#Region "判断是否在曲线上"
    ''' <summary>
    ''' A polyline is tested only against the straight chord between its begin and end points, using
    ''' this class's IsOnSect; arcs go to this class's IsOnArc with wcValue; any other type gives
    ''' False.
    ''' </summary>
    Public Shared Function IsOnLineOrArc(pt As PointDouble, obj As GraphicsBlock, Optional wcValue As Double = 2) As Boolean
        Dim Beg As PointDouble
        Dim [End] As PointDouble
        If TypeOf obj Is PolyLineBlock Then
            obj.GetBegEndPoint(Beg, [End])
            Return IsOnSect(pt, Beg, [End])
        ElseIf TypeOf obj Is ArcBlock Then
            Return IsOnArc(pt, CType(obj, ArcBlock), wcValue)
        End If
        Return False
    End Function
    ''' <summary>
    '''  判断一个点是否在直线段上
    ''' </summary>
    ''' <param name="target">检测的点</param>
    ''' <returns>True:点在线上，False：点不存在</returns>
    Public Shared Function IsOnSect(ByVal target As PointDouble, ByVal pt1 As PointDouble, ByVal pt2 As PointDouble) As Boolean
        '先检测被包容点是否存在
        If IsOnLine(target, pt1, pt2) Then
            '在线上后判断点是否在线段内
            Dim rLen As Double
            '先取两点的长度
            rLen = ComponentMath.CalcDistance(pt1, pt2)
            ' IsOnLine has already accepted the point (within 2 units of the infinite line or of
            ' an end), so only the range is left. It is checked on the axis along which the
            ' segment is longer, allowing one unit past either end in either point order. Example:
            ' pt1 (0,0), pt2 (0,100): a target Y of 101 passes and 102 fails.
            If Math.Abs(pt1.X - pt2.X) < Math.Abs(pt1.Y - pt2.Y) Then
                If (target.Y >= pt1.Y - 1 And target.Y <= pt2.Y + 1) Or (target.Y + 1 >= pt2.Y And target.Y <= pt1.Y + 1) Then
                    Return True
                Else
                    Return False
                End If
            Else
                If (target.X + 1 >= pt1.X And target.X <= pt2.X + 1) Or (target.X + 1 >= pt2.X And target.X <= pt1.X + 1) Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If
        Return False
    End Function


    ''' <summary>
    '''  判断一个点是否在线上
    ''' </summary>
    ''' <param name="target">检测的点</param>
    ''' <returns>True:点在线上，False：点不存在</returns>
    Public Shared Function IsOnLine(target As PointDouble, pt1 As PointDouble, pt2 As PointDouble, Optional wcValue As Double = 2) As Boolean
        ' Per-axis closeness to either end is accepted first; otherwise the perpendicular distance
        ' to the infinite line through pt1 and pt2 must be below wcValue. The segment's extent is
        ' not checked here.
        If IsSamePoint(target, pt1, wcValue) Or IsSamePoint(target, pt2, wcValue) Then
            Return True
        Else
            Dim ptLen As Double = ComponentMath.GetPtToLine(pt1, pt2, target)
            If ptLen < wcValue Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    '''  判断一个点是否在曲线上，包括圆弧
    ''' </summary>
    ''' <param name="target"></param>
    ''' <returns></returns>
    Public Shared Function IsOnArc(target As PointDouble, arcObj As ArcBlock, Optional wcValue As Double = 2) As Boolean
        Dim Beg As PointDouble
        Dim [End] As PointDouble
        arcObj.GetBegEndPoint(Beg, [End])
        Dim ArcBlock As ArcBlock = arcObj
        Dim Origin As PointDouble = GetOriginPtByMbr(ArcBlock.DblMbr)
        Dim Radius As Double = GetRadiusByMbr(ArcBlock.DblMbr)
        ' Stored angles are mirrored as 360 minus the value, and the mirrored end angle is passed
        ' as the start of the sweep. CInt rounds wcValue to a whole number, with halves going to
        ' the even neighbour, before ComponentMath.IsOnArc uses it.
        Dim EndAngle As Double = 360 - ArcBlock.EndAng
        Dim StartAngle As Double = 360 - ArcBlock.StartAng

        If ComponentMath.IsOnArc(target, Origin, Radius, EndAngle, StartAngle, CInt(wcValue)) Then
            ' A second radial check follows: the distance from the centre must be within 1 +
            ' wcValue of the radius. Example: radius 50, distance 52.5 and wcValue 2 give a gap of
            ' 2.5 < 3, so True.
            Dim rlen As Double = ComponentMath.CalcDistance(target, Origin)
            If Math.Abs(rlen - Radius) < 1 + wcValue Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
#End Region

#Region "断直线"

    ''' <summary>
    ''' 判断是否断直线
    ''' </summary>
    ''' <param name="wcLen">误差值</param>
    ''' <returns></returns>
    Public Shared Function IsBreakLine(Linept1 As PointDouble, LinePt2 As PointDouble, CrossPt As PointDouble, Optional ByVal wcLen As Double = 2) As Boolean
        Dim Linelen1 As Double
        Dim Linelen2 As Double
        Dim Linelen3 As Double
        ' A point between the two ends makes its distances to each end add up to about the segment
        ' length. Example: line (0,0)-(10,0) with CrossPt (5,1): 5.099 + 5.099 = 10.198, off by
        ' 0.198, so True. CrossPt (12,0): 12 + 2 = 14, off by 4, so False.
        Linelen1 = ComponentMath.CalcDistance(Linept1, LinePt2)
        Linelen2 = ComponentMath.CalcDistance(Linept1, CrossPt)
        Linelen3 = ComponentMath.CalcDistance(LinePt2, CrossPt)
        If Math.Abs(Linelen1 - Linelen2 - Linelen3) <= wcLen Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

#Region "点在线头上，符合端点对齐"
    Public Shared Function IsOnLineEndPoint(pt As PointDouble, obj As GraphicsBlock, Optional wcValue As Double = 2) As Boolean
        Dim beg As PointDouble
        Dim [end] As PointDouble
        obj.GetBegEndPoint(beg, [end])
        ' Uses IsSamePoint per axis, so the point may sit up to wcValue away in both X and Y from
        ' the begin or end point.
        If IsSamePoint(pt, beg, wcValue) OrElse IsSamePoint(pt, [end], wcValue) Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

#Region "点是否在圆弧上"
    ''' <summary>
    '''  判断一个点是否在圆弧上，该点为圆弧的扩展点，当圆弧有偏差是也可以检测到。。
    ''' </summary>
    ''' <param name="OriginPt">圆弧的中心点</param>
    ''' <param name="Radius">圆弧的半径</param>
    ''' <param name="StartAngle">圆弧的起始角度</param>
    ''' <param name="EndAngle">圆弧的终止角度</param>
    ''' <param name="CrossPt">检测点</param>
    ''' <param name="wuchalen">偏差点</param>
    ''' <returns>True在弧上</returns>
    Public Shared Function PtIsOnThenArc(OriginPt As PointDouble, Radius As Double, StartAngle As Double, EndAngle As Double, CrossPt As PointDouble, wuchalen As Double) As Boolean
        ' Measures the angle at the centre from the start-angle point to CrossPt and accepts it
        ' when it does not exceed the sweep EndAngle − StartAngle, which presumes EndAngle is not
        ' below StartAngle.
        Dim ExtendPtStartAngle As PointDouble = ComponentMath.GetExtendPt(OriginPt, StartAngle, Radius)
        Dim ExtendPtEndAngle As PointDouble = ComponentMath.GetExtendPt(OriginPt, EndAngle, Radius)
        Dim AngleValue As Double = ComponentMath.GetTowLinesAngle(ExtendPtStartAngle, CrossPt, OriginPt)

        If AngleValue <= EndAngle - StartAngle Then
            Return True
        Else
            ' A point just short of the start (within 0.5° of a full turn) or just past the end
            ' (within 0.5° beyond the sweep) has its overshoot converted to arc length and is
            ' accepted when that length is at most wuchalen. Example: radius 100 and 0.3° over
            ' give 0.3/360 × 2π × 100 ≈ 0.52, accepted for a wuchalen of 1.
            If 360 - AngleValue < 0.5 Then '当圆弧有偏差到，起始角度等于圆弧的终止角度时
                Dim iAngleValue As Double = 360 - AngleValue
                Dim CalcArc As Double = iAngleValue / 360 * Math.PI * Radius * 2
                If CalcArc > wuchalen Then
                    Return False
                Else
                    Return True
                End If
            ElseIf AngleValue - 0.5 < EndAngle - StartAngle Then
                Dim iAngleValue As Double = AngleValue - (EndAngle - StartAngle)
                Dim CalcArc As Double = iAngleValue / 360 * Math.PI * Radius * 2
                '计算应在一个误差的范围之内
                If CalcArc > wuchalen Then
                    Return False
                Else
                    Return True
                End If
            End If
        End If
        Return False
    End Function
#End Region
#Region "点是否在线的上面、下面"
    Public Shared Function IsPtOnLineAbove(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal tpt As PointDouble) As Boolean
        ' A segment whose X values differ by less than 1 is treated as vertical, and "above" then
        ' means left of pt1's X.
        If Math.Abs(pt1.X - pt2.X) < 1 Then
            Return tpt.X < pt1.X
        End If
        '有角度的
        '得到和目标点同样角度X轴平行的，经过目标点的线
        'y = a x + b
        Dim line1pt3 As New PointDouble(0, 0)
        Dim line1pt4 As New PointDouble(0, 100)

        ' Otherwise a line at the same angle is drawn through tpt. It and the original line are
        ' both intersected with the Y axis (x = 0), and tpt is above when its line meets the axis
        ' higher. Example: line (0,0)-(10,10) and tpt (5,8): intercepts 3 and 0, so True.
        Dim LineAngle As Double = ComponentMath.GetLineAngle(pt1, pt2)
        Dim endPtAngle As PointDouble = ComponentMath.GetExtendPt(tpt, LineAngle, 1000)
        Dim line1intersecPtY As CadLib.PointDouble = ComponentMath.GetTowLineIntersecPt(tpt, endPtAngle, line1pt3, line1pt4)
        Dim line1Pt2PTline As CadLib.PointDouble = ComponentMath.GetTowLineIntersecPt(pt1, pt2, line1pt3, line1pt4)
        Return line1intersecPtY.Y > line1Pt2PTline.Y
    End Function
#End Region

    ''' <summary>
    ''' 判断两点是否为同一点
    ''' </summary>
    ''' <param name="wucha">浮差 默认为1个像素</param>
    ''' <returns></returns>
    Public Shared Function IsSamePoint(pt1 As PointDouble, pt2 As PointDouble, Optional wucha As Double = 1) As Boolean
        ' The tolerance applies to X and Y separately, so the accepted region is a square: (0,0)
        ' and (1,1) match with the default of 1 although they are about 1.41 apart.
        If Math.Abs(pt1.X - pt2.X) <= wucha And Math.Abs(pt1.Y - pt2.Y) <= wucha Then
            Return True
        End If
        Return False
    End Function

#Region "两条线段的最近端点长度"
    Public Shared Function GetTwoLineLength(line0 As PolyLineBlock, line1 As PolyLineBlock) As Double
        Dim lenDis As Double = 0
        Dim Pt1 As PointDouble
        Dim Pt2 As PointDouble
        line0.GetBegEndPoint(Pt1, Pt2)

        Dim Pt3 As PointDouble
        Dim Pt4 As PointDouble
        line1.GetBegEndPoint(Pt3, Pt4)

        Dim lenDis2 As Double
        ' Smallest of the four end-to-end distances. Example: (0,0)-(10,0) and (13,4)-(20,4): the
        ' nearest pair is (10,0) and (13,4), giving 5.
        lenDis = ComponentMath.CalcDistance(Pt1, Pt3)
        lenDis2 = ComponentMath.CalcDistance(Pt1, Pt4)
        If lenDis2 < lenDis Then
            lenDis = lenDis2
        End If
        lenDis2 = ComponentMath.CalcDistance(Pt2, Pt3)
        If lenDis2 < lenDis Then
            lenDis = lenDis2
        End If
        lenDis2 = ComponentMath.CalcDistance(Pt2, Pt4)
        If lenDis2 < lenDis Then
            lenDis = lenDis2
        End If

        Return lenDis
    End Function
#End Region

    Public Shared Function IsLineBreakEllipse(obj As EllipseBlock, pt1 As PointDouble, pt2 As PointDouble) As Boolean
        Dim pts() As PointDouble = Nothing
        ' The ellipse is treated as a full circle (0 to 360) whose centre and radius come from its
        ' bounding rectangle. The segment's line is intersected with it, and True needs at least
        ' one intersection to lie on the segment per ComponentMath.IsOnSect; no intersection gives
        ' False.
        Dim radius As Double = ComponentMath.GetRadiusByMbr(obj.DblMbr)
        Dim origin As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
        ComponentMath.GetArcLineIntersectPt(pt1, pt2, origin, radius, 0, 360, pts)
        If pts Is Nothing OrElse pts.Length = 0 Then
            Return False
        Else
            For i As Integer = 0 To pts.Length - 1
                If ComponentMath.IsOnSect(pts(i), pt1, pt2) Then
                    Return True
                End If
            Next
            Return False
        End If
    End Function

#Region "判断是否平行"
    Public Shared Function IsParallel(ByVal line1pt1 As PointDouble, ByVal line1pt2 As PointDouble, _
                                ByVal line2pt1 As PointDouble, ByVal line2pt2 As PointDouble, ByVal wuchaAngle As Double) As Boolean
        Dim Angle1 As Double
        Dim Angle2 As Double
        ' Two directions are parallel when the difference of their line angles is within
        ' wuchaAngle of 0, 180 or 360. Example: 359.5 and 0.2 differ by 359.3, which exceeds 360 −
        ' 1, so True for a tolerance of 1.
        Angle1 = ComponentMath.GetLineAngle(line1pt1, line1pt2)
        Angle2 = ComponentMath.GetLineAngle(line2pt1, line2pt2)
        Dim ValueY As Double = 360 - wuchaAngle
        If Math.Abs(Angle1 - Angle2) < wuchaAngle Or Math.Abs(Angle1 - Angle2) > ValueY Or Math.Abs(Math.Abs(Angle1 - Angle2) - 180) < wuchaAngle Or Math.Abs(Math.Abs(Angle1 - Angle2) - 180) > ValueY Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

    ''' <summary>
    ''' Same direction only: after one shift into 0–360, the angles match when their difference is
    ''' within wuCha of 0 or of 360. Example: −30 and 330.5 become 330 and 330.5, a difference of
    ''' 0.5, so True with the default.
    ''' </summary>
    Public Shared Function IsSameAngle1(ByVal Angle1 As Double, ByVal Angle2 As Double, Optional ByVal wuCha As Double = 1) As Boolean
        If Angle1 < 0 Then Angle1 = 360 + Angle1
        If Angle2 < 0 Then Angle2 = 360 + Angle2
        If Angle1 > 360 Then Angle1 = Angle1 - 360
        If Angle2 > 360 Then Angle2 = Angle2 - 360
        If Math.Abs(Angle1 - Angle2) < wuCha OrElse Math.Abs(Angle1 - Angle2) > Math.Abs(360 - wuCha) Then
            Return True
        Else
            Return False
        End If
    End Function

#Region "判断是否同角度"
    ''' <summary>
    ''' Unlike IsSameAngle1, this also accepts opposite directions: 10 and 190 differ by 180, which
    ''' is 0 from 180, so True, where IsSameAngle1 gives False.
    ''' </summary>
    Public Shared Function IsSameAngle(ByVal Angle1 As Double, ByVal Angle2 As Double, Optional ByVal wuCha As Double = 1) As Boolean
        If Angle1 < 0 Then Angle1 = 360 + Angle1
        If Angle2 < 0 Then Angle2 = 360 + Angle2
        If Angle1 > 360 Then Angle1 = Angle1 - 360
        If Angle2 > 360 Then Angle2 = Angle2 - 360
        If Math.Abs(Angle1 - Angle2) < wuCha Or Math.Abs(Angle1 - Angle2) > 360 - wuCha Or Math.Abs(Math.Abs(Angle1 - Angle2) - 180) < wuCha Or Math.Abs(Math.Abs(Angle1 - Angle2) - 180) > 360 - wuCha Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

    ''' <summary>
    ''' Joins two angular ranges into one. The start is whichever of startAng0 and startAng1 sweeps
    ''' farther to endAng0, with every gap taken modulo 360 into 0–360. The end is whichever of
    ''' endAng0 and endAng1 lies farther from that start, lifted by 360 if it falls below the start.
    ''' Example: 0–90 and 60–150 give 0–150; 300–30 and 350–60 give 300 to 420.
    ''' </summary>
    Public Shared Sub GetMaxARC(ByVal startAng0 As Double, ByVal endAng0 As Double, ByVal startAng1 As Double, ByVal endAng1 As Double, ByRef MaxStart As Double, ByRef MaxEnd As Double)
        Dim test0 As Double = endAng0 - startAng0
        Dim test1 As Double = endAng0 - startAng1
        test0 = test0 Mod 360
        test1 = test1 Mod 360
        If test0 < 0 Then test0 = test0 + 360
        If test1 < 0 Then test1 = test1 + 360
        If test0 < test1 Then MaxStart = startAng1 Else MaxStart = startAng0
        test0 = endAng0 - MaxStart
        test1 = endAng1 - MaxStart
        test0 = test0 Mod 360
        test1 = test1 Mod 360
        If test0 < 0 Then test0 = test0 + 360
        If test1 < 0 Then test1 = test1 + 360
        If test0 < test1 Then MaxEnd = endAng1 Else MaxEnd = endAng0
        If MaxEnd < MaxStart Then MaxEnd = MaxEnd + 360
    End Sub

#Region "判断点是否在范围内"
    Public Shared Function IsPtOnMbr(mbr As MBRDoubleVar, pt As PointDouble) As Boolean
        ' Bounding-box test with one unit of slack on every side, so a point on the edge or up to
        ' 1 outside counts as inside.
        If pt.X < mbr.XMin - 1 Or pt.X > mbr.XMax + 1 Then
            Return False
        End If
        If pt.Y < mbr.YMin - 1 Or pt.Y > mbr.YMax + 1 Then
            Return False
        End If
        Return True
    End Function
#End Region

    Public Shared Function GetPsByObj(obj As GraphicsBlock) As PointDouble()
        ' Corners come in the order (XMin,YMax), (XMax,YMax), (XMax,YMin), (XMin,YMin), going
        ' round the box; GetCenterLineByMbr relies on this order.
        Dim ps() As PointDouble = New PointDouble(3) {}
        Dim DblMbr As MBRDoubleVar = obj.DblMbr
        ps(0) = New PointDouble(DblMbr.XMin, DblMbr.YMax)
        ps(1) = New PointDouble(DblMbr.XMax, DblMbr.YMax)
        ps(2) = New PointDouble(DblMbr.XMax, DblMbr.YMin)
        ps(3) = New PointDouble(DblMbr.XMin, DblMbr.YMin)
        Return ps
    End Function
    ''' <summary>
    ''' Same corner order as the block overload, taken from a bare rectangle.
    ''' </summary>
    Public Shared Function GetPsByObj(mbr As MBRDoubleVar) As PointDouble()
        Dim ps() As PointDouble = New PointDouble(3) {}
        ps(0) = New PointDouble(mbr.XMin, mbr.YMax)
        ps(1) = New PointDouble(mbr.XMax, mbr.YMax)
        ps(2) = New PointDouble(mbr.XMax, mbr.YMin)
        ps(3) = New PointDouble(mbr.XMin, mbr.YMin)
        Return ps
    End Function

    ''' <summary>
    ''' Midpoint of the two points, used by GetCenterLineByMbr to find the midpoints of box sides.
    ''' </summary>
    Public Shared Function GetCenterPtByLine(pt1 As PointDouble, pt2 As PointDouble) As PointDouble
        Dim rPt As New PointDouble
        rPt.X = (pt1.X + pt2.X) * 0.5
        rPt.Y = (pt1.Y + pt2.Y) * 0.5
        Return rPt
    End Function

    ''' <summary>
    '''  传入H时，传入上下的长方形的中线，传入V时，传入左右的长方形的中线
    ''' </summary>
    ''' <param name="mbr"></param>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    Public Shared Sub GetCenterLineByMbr(mbr As MBRDoubleVar, ByRef pt1 As PointDouble, ByRef pt2 As PointDouble, Optional ByVal para As String = "h")
        Dim ps() As PointDouble = GetPsByObj(mbr)
        ' With "h", the midpoints of the XMin and XMax sides give a line across the middle of the
        ' box; with "v", the midpoints of the YMax and YMin sides do. The comparison is exact, so
        ' any other string, upper case included, leaves pt1 and pt2 as passed in.
        If para = "h" Then
            pt1 = GetCenterPtByLine(ps(0), ps(3))
            pt2 = GetCenterPtByLine(ps(1), ps(2))
        ElseIf para = "v" Then
            pt1 = GetCenterPtByLine(ps(0), ps(1))
            pt2 = GetCenterPtByLine(ps(2), ps(3))
        End If
    End Sub

    ''' <summary>
    ''' 组装区域
    ''' </summary>
    ''' <param name="arcs">传入闭合的一堆圆弧</param>
    ''' <returns></returns>
    Public Shared Function ConstructAreaGraphy(arcs As ArcBlock()) As List(Of ArcBlock)
        ' Copies the array into a list so that grouping can remove entries without changing the
        ' caller's array.
        Dim listArc As New List(Of ArcBlock)
        For Each arc As ArcBlock In arcs
            listArc.Add(arc)
        Next

        Dim rList As New List(Of ArcBlock)
        Dim i As Integer = 0
        ' Index i stays 0: each pass collects the first remaining arc and every later arc that
        ' IsSameArcBlock matches, removing them all, so the loop ends when the list is empty. A
        ' group is kept only when IsConstructEllipsBlock finds that it spans a full turn, and the
        ' merged arc is what goes into the result.
        While i < listArc.Count
            Dim tmpList As New List(Of ArcBlock)
            tmpList.Add(listArc(i))
            Dim j As Integer = i + 1
            While j < listArc.Count
                If IsSameArcBlock(listArc(i), listArc(j)) Then
                    tmpList.Add(listArc(j))
                    listArc.RemoveAt(j)
                Else
                    j += 1
                End If
            End While
            listArc.RemoveAt(i)

            Dim arcTmp As ArcBlock = Nothing
            If IsConstructEllipsBlock(tmpList, arcTmp) Then
                rList.Add(arcTmp)
            End If
        End While
        Return rList
    End Function

    ''' <summary>
    '''  判断组合成一个圆
    ''' </summary>
    ''' <param name="listArc"></param>
    ''' <param name="arc"></param>
    ''' <returns></returns>
    Public Shared Function IsConstructEllipsBlock(listArc As List(Of ArcBlock), Optional ByRef arc As ArcBlock = Nothing) As Boolean
        ' Grows the first arc's angle range with each other arc whose begin point passes
        ' arcTmp.IsBetweenAngle (coordinates rounded to Integer), taking the lower start and the
        ' higher end. The outer loop repeats the scan once per arc, so arcs that only reach the
        ' widened range are picked up on later passes.
        Dim arcTmp As ArcBlock = listArc(0)
        Dim startAng As Double = arcTmp.StartAng
        Dim endAng As Double = arcTmp.EndAng
        For i As Integer = 0 To listArc.Count - 1
            For j As Integer = 0 To listArc.Count - 1
                If i = j Then Continue For
                Dim block2 As ArcBlock = listArc(j)
                Dim pt1 As New PointDouble
                Dim pt2 As New PointDouble
                listArc(j).GetBegEndPoint(pt1, pt2)
                If Not arcTmp.IsBetweenAngle(CType(pt1.X, Integer), CType(pt1.Y, Integer)) Then Continue For
                If arcTmp.StartAng > block2.StartAng Then
                    arcTmp.StartAng = block2.StartAng
                End If
                If arcTmp.EndAng < block2.EndAng Then
                    arcTmp.EndAng = block2.EndAng
                End If
                Exit For
            Next
        Next
        ' A full circle means StartAng at or below 0 and EndAng at or above 360 after widening;
        ' otherwise arc is not assigned and False is returned.
        If arcTmp.StartAng <= 0 AndAlso arcTmp.EndAng >= 360 Then
            arc = arcTmp
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function IsSameArcBlock(arc1 As ArcBlock, arc2 As ArcBlock) As Boolean
        ' Passes centres and radii from the bounding rectangles, plus the raw stored start and end
        ' angles, to ComponentMath.IsSameArc, which makes the decision.
        Dim radius1 As Double = ComponentMath.GetRadiusByMbr(arc1.DblMbr)
        Dim radius2 As Double = ComponentMath.GetRadiusByMbr(arc2.DblMbr)
        Dim origin1 As PointDouble = ComponentMath.GetOriginPtByMbr(arc1.DblMbr)
        Dim origin2 As PointDouble = ComponentMath.GetOriginPtByMbr(arc2.DblMbr)
        Return ComponentMath.IsSameArc(origin1, radius1, arc1.StartAng, arc1.EndAng, origin2, radius2, arc2.StartAng, arc2.EndAng)
    End Function

    Public Shared Function IsSameTextBlock(text1 As TextObjectBlock, text2 As TextObjectBlock) As Boolean
        ' Texts match when their bounding boxes agree within 1 on every side, the strings are
        ' identical, ComponentMath.IsSameAngle1 accepts the angles, and the insertion X and Y each
        ' differ by less than 1.
        If Not IsSameMbr(text1.DblMbr, text2.DblMbr) Then Return False
        If text1.TextStr <> text2.TextStr Then Return False
        If Not ComponentMath.IsSameAngle1(text1.Angle, text2.Angle) Then Return False
        If Math.Abs(text1.X - text2.X) < 1 AndAlso Math.Abs(text1.Y - text2.Y) < 1 Then Return True
        Return False
    End Function

    Public Shared Function IsSameMbr(mbr1 As MBRDoubleVar, mbr2 As MBRDoubleVar) As Boolean
        ' Each of the four box edges may differ by up to 1 unit inclusive.
        If Math.Abs(mbr1.XMax - mbr2.XMax) > 1 OrElse Math.Abs(mbr1.XMin - mbr2.XMin) > 1 Then
            Return False
        End If
        If Math.Abs(mbr1.YMax - mbr2.YMax) > 1 OrElse Math.Abs(mbr1.YMin - mbr2.YMin) > 1 Then
            Return False
        End If
        Return True
    End Function
    Public Shared Function GetPsByUnion(les() As PolyLineBlock) As PointDouble()
        Dim rPts() As PointDouble = Nothing
        ' The start point is the leftmost end point of all segments; among points on exactly that
        ' X, the one with the highest Y is taken.
        Dim pt As PointDouble = les(0).ps(0)
        For Each line As PolyLineBlock In les
            If pt.X > line.ps(0).X Then
                pt = line.ps(0)
            End If
            If pt.X > line.ps(1).X Then
                pt = line.ps(1)
            End If
        Next
        For Each line As PolyLineBlock In les
            If pt.X = line.ps(0).X AndAlso pt.Y < line.ps(0).Y Then
                pt = line.ps(0)
            End If
            If pt.X = line.ps(1).X AndAlso pt.Y < line.ps(1).Y Then
                pt = line.ps(1)
            End If
        Next


        ' Walks the chain from the start. Each outer pass finds the first segment with an end
        ' matching the current point (within 1 per axis), appends its other end, moves there and
        ' sets that other end to Nothing, so the next pass cannot match the same segment at the
        ' point just reached. This writes into the caller's segments. Each pass adds at most one
        ' point, and the result is Nothing when no segment touches the start.
        For i As Integer = 0 To les.Length - 1
            If les(i) Is Nothing Then
                Continue For
            End If
            For j As Integer = 0 To les.Length - 1
                If les(j) Is Nothing Then
                    Continue For
                End If
                If ComponentMath.IsSamePoint(pt, les(j).ps(0)) Then
                    If rPts Is Nothing Then
                        ReDim rPts(0)
                        rPts(0) = les(j).ps(1)
                    Else
                        ReDim Preserve rPts(rPts.Length)
                        rPts(rPts.Length - 1) = les(j).ps(1)
                    End If
                    pt = les(j).ps(1)
                    les(j).ps(1) = Nothing
                    Exit For
                ElseIf ComponentMath.IsSamePoint(pt, les(j).ps(1)) Then
                    If rPts Is Nothing Then
                        ReDim rPts(0)
                        rPts(0) = les(j).ps(0)
                    Else
                        ReDim Preserve rPts(rPts.Length)
                        rPts(rPts.Length - 1) = les(j).ps(0)
                    End If
                    pt = les(j).ps(0)
                    les(j).ps(0) = Nothing
                    Exit For
                End If
            Next
        Next

        Return rPts
    End Function
    ''' <summary>
    '''  判断线条是不是横纵线，并且计算拼接后的长宽
    ''' </summary>
    ''' <param name="graphy"></param>
    ''' <param name="lenth"></param>
    ''' <param name="width"></param>
    ''' <returns></returns>
    Public Shared Function IsRectGraphy(graphy As GraphicsBlock, ByRef lenth As Double, ByRef width As Double) As Boolean
        ' Both sizes are reset first, so every False return leaves them at zero.
        lenth = 0
        width = 0
        If graphy Is Nothing Then
            Return False
        End If
        If TypeOf graphy Is PolyLineBlock Then
            Dim tmpPolyLine As PolyLineBlock = CType(graphy, PolyLineBlock)
            Dim ptLast As New PointDouble()
            Dim pt As New PointDouble()
            Dim ptNext As New PointDouble()

            Dim angleTmp As Double = 0
            Dim orcLinesNum As Integer = 0
            ' Each vertex's turn is the angle at that vertex between the previous and next point;
            ' for the last vertex the next point is ps(1), which closes the loop when the last
            ' point repeats the first. IsSameAngle accepts opposite directions, so 180 also
            ' matches 0 and 90 matches 270. A polyline of one point skips the loop and returns
            ' True with zeros.
            For i As Integer = 1 To tmpPolyLine.ps.Length - 1
                ptLast = tmpPolyLine.ps(i - 1)
                If i = tmpPolyLine.ps.Length - 1 Then
                    ptNext = tmpPolyLine.ps(1)
                Else
                    ptNext = tmpPolyLine.ps(i + 1)
                End If
                pt = tmpPolyLine.ps(i)
                angleTmp = ComponentMath.GetTowLinesAngle(ptLast, ptNext, pt)
                ' A straight continuation adds the incoming segment to the length before the first
                ' corner or after the fourth, and to the width after the first; segments after the
                ' second and third corners are skipped, as they repeat the opposite sides.
                If ComponentMath.IsSameAngle(angleTmp, 180) Then
                    If orcLinesNum = 0 Then
                        lenth = lenth + ComponentMath.CalcDistance(ptLast, pt)
                    ElseIf orcLinesNum = 1 Then
                        width = width + ComponentMath.CalcDistance(ptLast, pt)
                    ElseIf orcLinesNum = 4 Then
                        lenth = lenth + ComponentMath.CalcDistance(ptLast, pt)
                    Else
                        Continue For
                    End If
                ElseIf ComponentMath.IsSameAngle(angleTmp, 90) Then
                    ' Corners are counted up to four: the first adds its incoming side to the
                    ' length, the second adds to the width, later ones only count, and a fifth
                    ' rejects the shape, as does any angle that is neither straight nor right.
                    ' Example: a closed 0,0 → 100,0 → 100,50 → 0,50 → 0,0 gives four corners,
                    ' length 100 and width 50.
                    If orcLinesNum = 0 Then
                        orcLinesNum = orcLinesNum + 1
                        lenth = lenth + ComponentMath.CalcDistance(ptLast, pt)
                    ElseIf orcLinesNum = 1 Then
                        orcLinesNum = orcLinesNum + 1
                        width = width + ComponentMath.CalcDistance(ptLast, pt)
                    Else
                        orcLinesNum = orcLinesNum + 1
                        If orcLinesNum > 4 Then
                            lenth = 0
                            width = 0
                            Return False
                        End If
                    End If
                Else
                    lenth = 0
                    width = 0
                    Return False
                End If
            Next
        ElseIf TypeOf graphy Is UnionBlock Then
            Dim UnionLine As UnionBlock = CType(graphy, UnionBlock)
            Dim orcLinesNum As Integer = 0
            Dim angleTmp As Double = 0
            ' Union members are visited in order from 1 to Count, with the last paired back to the
            ' first. Every member must be a polyline sharing an end (within 1 per axis) with the
            ' next; the shared end becomes the vertex and the far ends its neighbours, then the
            ' same corner counting applies. An empty union returns True with both sizes zero.
            For i As Integer = 1 To UnionLine.data.Count
                Dim dataLast As GraphicsBlock = CType(UnionLine.data(i), GraphicsBlock)
                Dim dataNext As GraphicsBlock = Nothing
                If i = UnionLine.data.Count Then
                    dataNext = CType(UnionLine.data(1), GraphicsBlock)
                Else
                    dataNext = CType(UnionLine.data(i + 1), GraphicsBlock)
                End If
                Dim ptLast As New PointDouble
                Dim pt As New PointDouble
                Dim ptNext As New PointDouble
                If TypeOf dataLast Is PolyLineBlock AndAlso TypeOf dataNext Is PolyLineBlock Then
                    Dim ptLast1 As New PointDouble
                    Dim ptLast2 As New PointDouble
                    dataLast.GetBegEndPoint(ptLast1, ptLast2)

                    Dim ptNext1 As New PointDouble
                    Dim ptNext2 As New PointDouble
                    dataNext.GetBegEndPoint(ptNext1, ptNext2)

                    If ComponentMath.IsSamePoint(ptLast1, ptNext1) Then
                        ptLast = ptLast2
                        pt = ptLast1
                        ptNext = ptNext2
                    ElseIf ComponentMath.IsSamePoint(ptLast1, ptNext2) Then
                        ptLast = ptLast2
                        pt = ptLast1
                        ptNext = ptNext1
                    ElseIf ComponentMath.IsSamePoint(ptLast2, ptNext1) Then
                        ptLast = ptLast1
                        pt = ptLast2
                        ptNext = ptNext2
                    ElseIf ComponentMath.IsSamePoint(ptLast2, ptNext2) Then
                        ptLast = ptLast1
                        pt = ptLast2
                        ptNext = ptNext1
                    Else
                        width = 0
                        lenth = 0
                        Return False
                    End If

                    angleTmp = ComponentMath.GetTowLinesAngle(ptLast, ptNext, pt)
                    If ComponentMath.IsSameAngle(angleTmp, 180) Then
                        If orcLinesNum = 0 Then
                            lenth = lenth + ComponentMath.CalcDistance(ptLast, pt)
                        ElseIf orcLinesNum = 1 Then
                            width = width + ComponentMath.CalcDistance(ptLast, pt)
                        ElseIf orcLinesNum = 4 Then
                            lenth = lenth + ComponentMath.CalcDistance(ptLast, pt)
                        Else
                            Continue For
                        End If
                    ElseIf ComponentMath.IsSameAngle(angleTmp, 90) Then
                        If orcLinesNum = 0 Then
                            orcLinesNum = orcLinesNum + 1
                            lenth = lenth + ComponentMath.CalcDistance(ptLast, pt)
                        ElseIf orcLinesNum = 1 Then
                            orcLinesNum = orcLinesNum + 1
                            width = width + ComponentMath.CalcDistance(ptLast, pt)
                        Else
                            orcLinesNum = orcLinesNum + 1
                            If orcLinesNum > 4 Then
                                lenth = 0
                                width = 0
                                Return False
                            End If
                        End If
                    Else
                        lenth = 0
                        width = 0
                        Return False
                    End If

                Else
                    lenth = 0
                    width = 0
                    Return False
                End If

            Next
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' 线条ply范围的面
    ''' </summary>
    ''' <param name="LineObj"></param>
    ''' <param name="ply"></param>
    ''' <returns></returns>
    Public Shared Function GetAreaObj(LineObj As GraphicsBlock, ByVal ply As Integer) As GraphicsBlock
        ' Builds a closed outline of width 2 × ply around a line or an arc; Nothing or any other
        ' type gives Nothing.
        If LineObj Is Nothing Then
            Return Nothing
        End If
        If TypeOf (LineObj) Is PolyLineBlock Then
            Dim beg As New PointDouble
            Dim [end] As New PointDouble
            LineObj.GetBegEndPoint(beg, [end])
            Dim ps(1) As PointDouble
            ps(0) = beg
            ps(1) = [end]

            Dim ps2(1) As PointDouble
            ps2(0) = beg
            ps2(1) = [end]


            ' Two copies of the begin and end points are moved by MoveByCross with +ply and −ply.
            ' They are then joined ps(0) → ps2(0) → ps2(1) → ps(1) → back to ps(0), so the four
            ' edges go round the band without crossing.
            MoveByCross(ps(0), ps(1), ply)
            MoveByCross(ps2(0), ps2(1), -ply)

            Dim pst(4) As PointDouble
            pst(0) = ps(0)
            pst(1) = ps2(0)
            pst(2) = ps2(1)
            pst(3) = ps(1)
            pst(4) = pst(0)

            Dim tmpLines(pst.Length - 2) As GraphicsBlock
            For i As Integer = 0 To pst.Length - 2
                tmpLines(i) = ConstructGraphy(pst(i), pst(i + 1))
            Next

            Return ConstructGraphy(tmpLines)
        ElseIf TypeOf (LineObj) Is ArcBlock Then
            Dim tmpLines(1) As PolyLineBlock
            Dim tmpArcs(1) As ArcBlock

            Dim origin As PointDouble = GetOriginPtByMbr(LineObj.DblMbr)
            Dim radius As Double = GetRadiusByMbr(LineObj.DblMbr)
            ' Stored angles are mirrored as 360 minus the value, with the mirrored end angle used
            ' as the start, as in the other arc helpers.
            Dim startang As Double = 360 - CType(LineObj, ArcBlock).EndAng
            Dim endang As Double = 360 - CType(LineObj, ArcBlock).StartAng

            ' Radial caps run from radius + ply to radius − ply at each end angle, and two arcs at
            ' those radii close the band; e.g. radius 100 and ply 5 give arcs of 105 and 95.
            Dim pt1 As PointDouble = GetExtendPt(origin, startang, radius + ply)
            Dim pt2 As PointDouble = GetExtendPt(origin, startang, radius - ply)
            tmpLines(0) = ConstructGraphy(pt1, pt2)

            pt1 = GetExtendPt(origin, endang, radius + ply)
            pt2 = GetExtendPt(origin, endang, radius - ply)
            tmpLines(1) = ConstructGraphy(pt1, pt2)


            tmpArcs(0) = ConstructGraphy(origin, radius + ply, startang, endang)
            tmpArcs(1) = ConstructGraphy(origin, radius - ply, startang, endang)
            Return ConstructGraphy(tmpLines, tmpArcs)
        End If

        Return Nothing
    End Function

End Class
