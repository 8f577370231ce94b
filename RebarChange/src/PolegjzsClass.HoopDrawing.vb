' Builds an outline from a polyline, closed or open, offset by cjR. Each segment is shifted by
' that width in a direction found from the centre of the shape's bounding rectangle, and
' consecutive shifted segments are joined by arcs about the original shared vertex.
' GetLineStarGJXX and GetLineEndGJXX add extra pieces where the outline starts and ends. For
' closed input, the vertex array and the comma-separated id list are first rotated so the chosen
' start vertex comes first. The combined block goes to IsOverGJ, and only if that returns false is
' it appended to layer fno + 2 and its new layer id recorded in cjfids. ChangeGjShape feeds MxDraw
' points to ApendPolyGJ1 and turns the resulting UnionBlock's polyline and arc parts into MxDraw
' entities.
Imports MxDrawXLib
Imports GraphicsMathLib
Imports CadLib
Imports RaldaZa.MxBase

Partial Public Class PolegjzsClass
    '功能块
    '角落流水线运行寻找
    Private Function ApendPolyGJ(ps() As PointDouble, strfids As String, info As String, IsClose As Boolean) As Boolean
        ' Offset distance used for every shifted segment, taken from the class field cjR.
        Dim width As Double = cjR
        Dim typeobjs As New Collection
        '返回所有图形blk
        Dim arrblks() As GraphicsBlock = Nothing
        Dim dkblk As GraphicsBlock = Nothing
        ' The large sentinel lets the first point examined replace it. After that, a point wins
        ' when its X is more than 1 unit smaller, or when its X lies within the tolerance and its
        ' Y is more than 1 unit smaller.
        Dim maxpt As New PointDouble(&H7FFFFFFF, &H7FFFFFFF) '开始点，结束点
        Dim maxptindex As Integer = -1
        ' Closed input repeats its first point at the end, so the search skips the last element.
        ' Tolerance example with 10: (0,5), then (0.5,2) replaces it (X within 10, Y lower by 3),
        ' then (8,0) replaces that (X within 10, Y lower by 2).
        If IsClose Then
            For i As Integer = 0 To ps.Length - 2
                Dim dtl As New GraphyRec
                If maxpt.X > ps(i).X + 1 Then
                    maxpt = ps(i)
                    maxptindex = i
                ElseIf Math.Abs(maxpt.X - ps(i).X) < 10 Then
                    If maxpt.Y > ps(i).Y + 1 Then
                        maxpt = ps(i)
                        maxptindex = i
                    End If
                End If
                typeobjs.Add(dtl.type)
            Next
            ' strfids must split into at least ps.Length entries, because both rotation loops
            ' index strfidarr by vertex position.
            Dim strfidarr As String() = strfids.Split(",")

            Dim startfid As String = strfidarr(maxptindex)
            Dim startpt As PointDouble = ps(maxptindex)
            strfids = ""
            ' Rotation example: for A,B,C,D,A with the start at index 2, the loops fill C,D,A,A,B.
            ' Distinct then leaves C,D,A,B, and the ReDim below re-closes it as C,D,A,B,C.
            Dim strpds(ps.Length - 1) As PointDouble
            For i As Integer = maxptindex To ps.Length - 1
                strpds(i - maxptindex) = ps(i)
                strfids &= strfidarr(i).ToString & gjjjgch
            Next
            For i As Integer = 0 To maxptindex - 1
                strpds(ps.Length - maxptindex + i) = ps(i)
                strfids &= strfidarr(i).ToString & gjjjgch
            Next
            ' Splits on commas, drops repeated ids and rejoins them. The start vertex's id is then
            ' appended, so the key ends with it the way the point list ends with the start point.
            strfids = Join(strfids.Split(",").Distinct.ToArray, gjjjgch)

            strfids &= startfid.ToString
            strpds = strpds.Distinct.ToArray '解决最后闭合为原来的第一个点问题
            ReDim Preserve strpds(0 To strpds.Length)
            strpds(strpds.Length - 1) = startpt

            ' After rotation the start vertex is index 0. The corner test in the segment loop
            ' relies on this.
            ps = strpds
            maxptindex = 0
        Else
            ' The open branch uses a 1-unit X tolerance instead of 10. maxptindex found here is
            ' not read again in the open path below.
            For i As Integer = 0 To ps.Length - 1
                Dim dtl As New GraphyRec
                If maxpt.X > ps(i).X + 1 Then
                    maxpt = ps(i)
                    maxptindex = i
                ElseIf Math.Abs(maxpt.X - ps(i).X) < 1 Then
                    If maxpt.Y > ps(i).Y + 1 Then
                        maxpt = ps(i)
                        maxptindex = i
                    End If
                End If
                typeobjs.Add(dtl.type)
            Next
        End If

        Dim lstpt As New PointDouble
        Dim lstzxpt As New PointDouble
        Dim normalpt As New PointDouble
        If IsClose Then
            ' The outline built from the rotated points supplies the bounding rectangle whose
            ' origin point sets each segment's offset direction.
            Dim ygraphy As GraphicsBlock = GraphicsMathLib.LayerObjectClass.ConstructGraphy(ps)
            Dim originpt As PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(ygraphy.DblMbr)
            Dim pt1 As New PointDouble
            Dim pt2 As New PointDouble
            For i As Integer = 0 To ps.Length - 2
                pt1 = ps(i)
                pt2 = ps(i + 1)
                normalpt = pt1
                ' The offset angle comes from the intersection point returned for this segment and
                ' the origin point. Both endpoints are moved width units along it, so the shifted
                ' segment stays parallel.
                Dim ptInterSect As PointDouble = GraphicsMathLib.ComponentMath.NormalLineInterSect(originpt, pt1, pt2)
                Dim ang As Double = GraphicsMathLib.ComponentMath.GetLineAngle(ptInterSect, originpt)
                pt1 = GraphicsMathLib.ComponentMath.GetExtendPt(pt1, ang, width)
                pt2 = GraphicsMathLib.ComponentMath.GetExtendPt(pt2, ang, width)
                If arrblks Is Nothing Then
                    ReDim arrblks(0)
                Else
                    ReDim Preserve arrblks(arrblks.Length)
                End If
                arrblks(arrblks.Length - 1) = GraphicsMathLib.LayerObjectClass.ConstructGraphy(pt1, pt2)
                ' With maxptindex forced to 0, this fires only on the first segment (i = 0) and on
                ' the last one (i + 1 = ps.Length - 1). i + 1 = 0 can never hold.
                If (i = maxptindex Or i + 1 = maxptindex) Or (maxptindex = 0 And (i + 1 = ps.Length - 1)) Then ' 不会跟Q3-1-1 不会跟Q3-1-2循环重叠，因为Q3-1-2是Q3-1-1的倒数第二条线
                    '从断点数组开始到结束点切一条线
                    Dim ptstart As PointDouble = ps(i)
                    Dim ptend As PointDouble = ps(i + 1)
                    Dim linegj1 As GraphicsBlock = Nothing
                    Dim linegj2 As GraphicsBlock = Nothing
                    Dim linegj3 As GraphicsBlock = Nothing
                    Dim linegj4 As GraphicsBlock = Nothing
                    If i = maxptindex Then
                        GetLineStarGJXX(pt1, pt2, ptstart, ptend, linegj1, linegj2)
                    End If
                    If ((i + 1) = maxptindex Or (maxptindex = 0 And (i + 1 = ps.Length - 1))) Then
                        GetLineEndGJXX(pt1, pt2, ptstart, ptend, linegj3, linegj4)
                    End If
                    ' Both pairs are appended even when only one helper ran, so the two slots the
                    ' other helper would fill are left Nothing.
                    ReDim Preserve arrblks(0 To arrblks.Length + 1)
                    arrblks(arrblks.Length - 2) = linegj1
                    arrblks(arrblks.Length - 1) = linegj2
                    ReDim Preserve arrblks(0 To arrblks.Length + 1)
                    arrblks(arrblks.Length - 2) = linegj3
                    arrblks(arrblks.Length - 1) = linegj4
                End If
                ' lstpt and lstzxpt hold the previous shifted segment. On the first pass lstpt is
                ' still a fresh PointDouble, and this check stops a corner arc from being built
                ' with no predecessor.
                If Not GraphicsMathLib.ComponentMath.IsPtDblNothing(lstpt) Then
                    Dim ptcenter As PointDouble = normalpt
                    Dim arcblk As GraphicsBlock = GetArcobj(lstpt, lstzxpt, pt1, pt2, ptcenter)
                    If arrblks Is Nothing Then
                        ReDim arrblks(0)
                    Else
                        ReDim Preserve arrblks(arrblks.Length)
                    End If
                    arrblks(arrblks.Length - 1) = arcblk
                End If
                lstpt = pt1
                lstzxpt = pt2
            Next

            ' Closes the loop with one more arc between the last shifted segment and the first
            ' segment (last point to ps(1)), centred on the start vertex. Shapes for which IsYX is
            ' true get no closing arc.
            If (Not GraphicsMathLib.SameGraphyClass.IsYX(GraphyObj)) AndAlso (Not GraphicsMathLib.ComponentMath.IsPtDblNothing(lstpt)) Then
                pt1 = ps(ps.Length - 1)
                pt2 = ps(1)
                normalpt = pt1
                Dim ptInterSect As PointDouble = GraphicsMathLib.ComponentMath.NormalLineInterSect(originpt, pt1, pt2)
                Dim ang As Double = GraphicsMathLib.ComponentMath.GetLineAngle(ptInterSect, originpt)
                pt1 = GraphicsMathLib.ComponentMath.GetExtendPt(pt1, ang, width)
                pt2 = GraphicsMathLib.ComponentMath.GetExtendPt(pt2, ang, width)
                Dim ptcenter As PointDouble = normalpt
                Dim arcblk As GraphicsBlock = GetArcobj(lstpt, lstzxpt, pt1, pt2, ptcenter)
                If arrblks Is Nothing Then
                    ReDim arrblks(0)
                Else
                    ReDim Preserve arrblks(arrblks.Length)
                End If
                arrblks(arrblks.Length - 1) = arcblk
            End If
            ' For IsYX shapes, if layer fno holds exactly one fewer object than the id list has
            ' comma entries, the key is cut down to its first id.
            If GraphicsMathLib.SameGraphyClass.IsYX(GraphyObj) Then
                Dim fnos() As Integer = Nothing
                CadObj.GetAllObjs(fno, fnos)
                If fnos.Length = strfids.Split(",").Length - 1 Then
                    strfids = strfids.Split(",").ToList(0)
                End If
            End If
            ' All collected segments, end pieces and arcs are merged into one block, the only
            ' thing IsOverGJ and the CAD append receive.
            dkblk = GraphicsMathLib.LayerObjectClass.ConstructGraphy(arrblks)
            ' When IsOverGJ returns true nothing is drawn or recorded. The function returns True
            ' on every path.
            If Me.IsOverGJ(dkblk, info) Then
                Return True
            Else
                '角落流水线
                Dim rec As New GraphyRec
                ' A fresh layer id tags the new object. cjfids maps the id string to that id so
                ' the outline can be found again from its source ids.
                rec.fid = GetNextLayerId()
                rec.caption = info
                cjfids.Add(strfids, rec.fid)
                dkblk.PenCode = 3
                CadObj.AppendObject(fno + 2, dkblk, rec)
            End If
        Else
            ' ReDim Preserve makes a new, longer array, so appending the first point to closeps
            ' leaves ps open. The closed copy is used only to get the bounding-rectangle origin.
            Dim closeps() As PointDouble = ps
            ReDim Preserve closeps(0 To closeps.Length)
            closeps(closeps.Length - 1) = closeps(0)
            Dim ygraphy As GraphicsBlock = GraphicsMathLib.LayerObjectClass.ConstructGraphy(closeps)
            Dim originpt As PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(ygraphy.DblMbr)
            Dim pt1 As New PointDouble
            Dim pt2 As New PointDouble
            For i As Integer = 0 To ps.Length - 2
                pt1 = ps(i)
                pt2 = ps(i + 1)
                normalpt = pt1
                Dim ptInterSect As PointDouble = GraphicsMathLib.ComponentMath.NormalLineInterSect(originpt, pt1, pt2)
                Dim ang As Double = GraphicsMathLib.ComponentMath.GetLineAngle(ptInterSect, originpt)
                ' If the origin lies on the segment's line, the intersection gives no usable
                ' direction. The offset then falls back to perpendicular: the segment angle + 90.
                If GraphicsMathLib.ComponentMath.IsSamePoint(ptInterSect, originpt) Then
                    ang = GraphicsMathLib.ComponentMath.GetLineAngle(pt1, pt2) + 90
                End If
                pt1 = GraphicsMathLib.ComponentMath.GetExtendPt(pt1, ang, width)
                pt2 = GraphicsMathLib.ComponentMath.GetExtendPt(pt2, ang, width)
                If arrblks Is Nothing Then
                    ReDim arrblks(0)
                Else
                    ReDim Preserve arrblks(arrblks.Length)
                End If
                arrblks(arrblks.Length - 1) = GraphicsMathLib.LayerObjectClass.ConstructGraphy(pt1, pt2)
                ' A single-segment open input gets both start and end pieces. They are stored in
                ' the order start, end, start, end.
                If i = 0 And i + 1 = ps.Length - 1 Then
                    '从断点数组开始到结束点切一条线
                    Dim ptstart As PointDouble = ps(i)
                    Dim ptend As PointDouble = ps(i + 1)
                    Dim linegj1 As GraphicsBlock = Nothing
                    Dim linegj2 As GraphicsBlock = Nothing
                    GetLineStarGJXX(pt1, pt2, ptstart, ptend, linegj1, linegj2)
                    '100颠倒过来2个端点
                    Dim linegj3 As GraphicsBlock = Nothing
                    Dim linegj4 As GraphicsBlock = Nothing
                    GetLineEndGJXX(pt1, pt2, ptstart, ptend, linegj3, linegj4)
                    ' Example: an array holding 1 line grows to 5 slots, indices 1 to 4 taking
                    ' linegj1, linegj3, linegj2, linegj4.
                    ReDim Preserve arrblks(0 To arrblks.Length + 3)
                    arrblks(arrblks.Length - 4) = linegj1
                    arrblks(arrblks.Length - 3) = linegj3
                    arrblks(arrblks.Length - 2) = linegj2
                    arrblks(arrblks.Length - 1) = linegj4
                ElseIf i = 0 Then
                    '从断点数组开始到结束点切一条线
                    Dim ptstart As PointDouble = ps(i)
                    Dim ptend As PointDouble = ps(i + 1)
                    Dim linegj1 As GraphicsBlock = Nothing
                    Dim linegj2 As GraphicsBlock = Nothing
                    GetLineStarGJXX(pt1, pt2, ptstart, ptend, linegj1, linegj2)
                    ReDim Preserve arrblks(0 To arrblks.Length + 1)
                    arrblks(arrblks.Length - 2) = linegj1
                    arrblks(arrblks.Length - 1) = linegj2
                ElseIf i + 1 = ps.Length - 1 Then
                    '100颠倒过来2个端点
                    Dim ptstart As PointDouble = ps(i)
                    Dim ptend As PointDouble = ps(i + 1)
                    Dim linegj3 As GraphicsBlock = Nothing
                    Dim linegj4 As GraphicsBlock = Nothing
                    GetLineEndGJXX(pt1, pt2, ptstart, ptend, linegj3, linegj4)
                    ReDim Preserve arrblks(0 To arrblks.Length + 1)
                    arrblks(arrblks.Length - 2) = linegj3
                    arrblks(arrblks.Length - 1) = linegj4
                End If
                ' Open shapes get arcs only between consecutive segments. No closing arc is added
                ' after the loop.
                If Not GraphicsMathLib.ComponentMath.IsPtDblNothing(lstpt) Then
                    Dim ptcenter As PointDouble = normalpt
                    Dim arcblk As GraphicsBlock = GetArcobj(lstpt, lstzxpt, pt1, pt2, ptcenter)
                    If arrblks Is Nothing Then
                        ReDim arrblks(0)
                    Else
                        ReDim Preserve arrblks(arrblks.Length)
                    End If
                    arrblks(arrblks.Length - 1) = arcblk
                End If
                lstpt = pt1
                lstzxpt = pt2
            Next

            ' Same flow as the closed branch: merge, test with IsOverGJ, and otherwise append pen
            ' 3 to layer fno + 2 and record the key.
            dkblk = GraphicsMathLib.LayerObjectClass.ConstructGraphy(arrblks)
            If Me.IsOverGJ(dkblk, info) Then
                Return True
            Else
                '角落流水线
                Dim rec As New GraphyRec
                rec.fid = GetNextLayerId()
                rec.caption = info
                cjfids.Add(strfids, rec.fid)
                dkblk.PenCode = 3
                CadObj.AppendObject(fno + 2, dkblk, rec)
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns an empty list unless ApendPolyGJ1 yields a UnionBlock. Parts other than
    ''' PolyLineBlock and ArcBlock are skipped.
    ''' </summary>
    Public Function ChangeGjShape(listPoint As List(Of MxDrawPoint)) As List(Of MxDrawEntity)
        Dim isClose As Boolean = False
        ' First and last points within 0.1 of each other count as a closed shape, and the
        ' duplicate end point stays in the array passed on.
        If listPoint(0).IsEqualTo(listPoint(listPoint.Count - 1), 0.1) Then
            isClose = True
        End If
        Dim namea(listPoint.Count - 1) As PointDouble
        For i As Integer = 0 To listPoint.Count - 1
            namea(i) = New PointDouble(listPoint(i).x, listPoint(i).y)
        Next
        Dim resultBlk As GraphicsBlock = ApendPolyGJ1(namea, isClose)
        Dim listEntity As New List(Of MxDrawEntity)
        If TypeOf (resultBlk) Is UnionBlock Then
            Dim unionBlk As UnionBlock = CType(resultBlk, UnionBlock)
            ' unionBlk.data is indexed from 1 to Count, the Collection convention.
            For i As Integer = 1 To unionBlk.data.Count
                If TypeOf (unionBlk.data(i)) Is PolyLineBlock Then
                    Dim line As PolyLineBlock = CType(unionBlk.data(i), PolyLineBlock)
                    Dim mxLine As MxDrawLine = New MxDrawLineClass
                    Dim point1 As MxDrawPoint = New MxDrawPointClass
                    Dim point2 As MxDrawPoint = New MxDrawPointClass
                    ' Only the first two points of each polyline part become the MxDraw line. Any
                    ' further vertices are not carried over.
                    point1.x = line.ps(0).X
                    point1.y = line.ps(0).Y
                    point2.x = line.ps(1).X
                    point2.y = line.ps(1).Y
                    mxLine.StartPoint = point1
                    mxLine.EndPoint = point2
                    listEntity.Add(mxLine)
                ElseIf TypeOf (unionBlk.data(i)) Is ArcBlock Then
                    Dim arcBlk As ArcBlock = CType(unionBlk.data(i), ArcBlock)
                    Dim centerPoint As MxDrawPoint = New MxDrawPointClass
                    ' The centre is the midpoint of the arc block's bounding rectangle, and the
                    ' radius is half its width.
                    centerPoint.x = (arcBlk.DblMbr.XMax + arcBlk.DblMbr.XMin) / 2
                    centerPoint.y = (arcBlk.DblMbr.YMax + arcBlk.DblMbr.YMin) / 2
                    Dim rad As Double = (arcBlk.DblMbr.XMax - arcBlk.DblMbr.XMin) / 2
                    ' Angles are mirrored (360 minus the value) and converted to radians, and end
                    ' and start are passed in swapped order. Example: StartAng 30 and EndAng 90
                    ' give startAng 330° ≈ 5.760 and endAng 270° ≈ 4.712, and ConstructArc
                    ' receives (4.712, 5.760).
                    Dim endAng As Double = (360 - arcBlk.EndAng) / 180 * Math.PI
                    Dim startAng As Double = (360 - arcBlk.StartAng) / 180 * Math.PI
                    Dim mxArc As MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(endAng, startAng, centerPoint, rad)
                    listEntity.Add(mxArc)
                End If
            Next
        End If
        ' The list holds new MxDraw entities only and has not been added to any drawing here.
        Return listEntity
    End Function
End Class
