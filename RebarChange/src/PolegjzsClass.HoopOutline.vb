' Offsets a point list by the distance cjR and turns it into one combined outline block, and also
' classifies and compares drawing objects held in CadObj layers. ApendPolyGJ1 shifts each edge
' sideways by cjR, joins neighbouring shifted edges with arcs from GetArcobj centred on the
' original vertices, and adds the pieces returned by GetLineStarGJXX and GetLineEndGJXX at the
' first and last edges. DrawNewGJ builds a point list from the bounding-box centres of chosen
' objects on layer fno and passes it to ApendPolyGJ. IsOverGJ looks for an object on layer fno+2
' with the same unioned shape and caption. GetJJ gives each object on layer fno a numeric code by
' where it lies relative to the pen-code-1 objects on layer fno+1.
Partial Public Class PolegjzsClass


    ''' <summary>
    ''' Returns Nothing for a null or empty list. Otherwise all parts go into llGJC in edge order,
    ''' and that array becomes one block. For each edge the order is its shifted segment, then any
    ''' start or end pieces, then the arc joining it to the previous edge.
    ''' </summary>
    Public Function ApendPolyGJ1(ByVal ps() As CadLib.PointDouble, ByVal IsClose As Boolean) As CadLib.GraphicsBlock
        '从外向内(或从内向外偏移)创建加密线对象,增加平移加密点
        If ps Is Nothing OrElse ps.Length = 0 Then Return Nothing
        ' The offset is read once, so every edge moves by the same distance.
        Dim c_Jgjzs As Double = cjR
        Dim LinesCol As New Collection  '注意对象是引用类型
        Dim llGJC() As CadLib.GraphicsBlock = Nothing
        Dim Graphy_Out As CadLib.GraphicsBlock = Nothing
        ' Search state for the leftmost point. The start value is larger than any real coordinate,
        ' so the first point always replaces it. ps_Max_pt2 stays -1 until a point is chosen, so a
        ' closed list needs at least two points before ps(ps_Max_pt2) is read.
        Dim ps_Max_pt1 As CadLib.PointDouble = New CadLib.PointDouble(Integer.MaxValue, Integer.MaxValue)
        Dim ps_Max_pt2 As Integer = -1
        If IsClose = True Then
            Dim ptTemp As CadLib.PointDouble
            ' The last point of a closed list is the closing copy of the first, so it is left out
            ' of the search.
            For i = 0 To ps.Length - 2
                Dim graphyrectemp1 As New CadLib.GraphyRec

                ' A point wins only if its X is more than 1 unit smaller. X values within 1 unit
                ' are a tie, and the tie goes to the Y lower by more than 1. Example: the current
                ' point is (10,5) and the candidate is (10.5,3); X ties and 5 > 4, so the
                ' candidate becomes current.
                If ps_Max_pt1.X > ps(i).X + 1 Then
                    ps_Max_pt1 = ps(i)
                    ps_Max_pt2 = i
                ElseIf Math.Abs(ps_Max_pt1.X - ps(i).X) < 1 Then
                    If ps_Max_pt1.Y > ps(i).Y + 1 Then
                        ps_Max_pt1 = ps(i)
                        ps_Max_pt2 = i
                    End If
                End If
                LinesCol.Add(graphyrectemp1.type)
            Next

            ptTemp = ps(ps_Max_pt2)
            '将ps_Max_pt2这个点移到首位
            Dim pstemp1() As CadLib.PointDouble

            ' Rotates the ring so the chosen point is first. Example: [A,B,C,D,A] with C chosen at
            ' index 2 gives [C,D,A,A,B].
            ReDim pstemp1(ps.Length - 1)
            For i = ps_Max_pt2 To ps.Length - 1
                pstemp1(i - ps_Max_pt2) = ps(i)
            Next
            For i = 0 To ps_Max_pt2 - 1
                pstemp1(ps.Length - ps_Max_pt2 + i) = ps(i)
            Next
            ' Distinct drops points that compare equal. The chosen point is then appended again so
            ' the ring closes on it. With value equality, [C,D,A,A,B] becomes [C,D,A,B,C].
            pstemp1 = pstemp1.Distinct.ToArray
            ReDim Preserve pstemp1(pstemp1.Length)
            pstemp1(pstemp1.Length - 1) = ptTemp
            ps = pstemp1
            ' The chosen point now sits at index 0, and the edge tests in the closed offset loop
            ' rely on this value.
            ps_Max_pt2 = 0
        Else


            ' An open list is scanned over every point with the same tolerance rule. The offset
            ' code below marks only the first and last edges, so this index is not used there.
            For i = 0 To ps.Length - 1
                Dim graphyrectemp2 As New CadLib.GraphyRec

                If ps_Max_pt1.X > ps(i).X + 1 Then
                    ps_Max_pt1 = ps(i)
                    ps_Max_pt2 = i
                ElseIf Math.Abs(ps_Max_pt1.X - ps(i).X) < 1 Then
                    If ps_Max_pt1.Y > ps(i).Y + 1 Then
                        ps_Max_pt1 = ps(i)
                        ps_Max_pt2 = i
                    End If
                End If
                LinesCol.Add(graphyrectemp2.type)
            Next

        End If
        ' svDb and startDb hold the shifted endpoints of the previous edge, and endDb holds the
        ' unshifted start vertex of the current edge. Before the first edge they still have these
        ' initial values, which the IsPtDblNothing checks test to decide whether a previous edge
        ' exists.
        Dim svDb As CadLib.PointDouble = New CadLib.PointDouble
        Dim startDb As CadLib.PointDouble = New CadLib.PointDouble
        Dim endDb As CadLib.PointDouble = New CadLib.PointDouble

        '偏移加密点
        If IsClose = True Then '多边形
            '自动将立点设置为第一个点,
            Dim Psgj As CadLib.GraphicsBlock = GraphicsMathLib.LayerObjectClass.ConstructGraphy(ps)
            ' A single reference point comes from the bounding rectangle of the closed ring. Every
            ' edge's shift direction is measured against it.
            Dim po As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(Psgj.DblMbr)
            Dim p1_1 As CadLib.PointDouble
            p1_1 = New CadLib.PointDouble()
            Dim p2_2 As CadLib.PointDouble
            p2_2 = New CadLib.PointDouble()
            For i = 0 To ps.Length - 2
                p1_1 = ps(i)
                p2_2 = ps(i + 1)
                ' The unshifted vertex is kept because GetArcobj uses it as the arc centre.
                endDb = p1_1
                ' NormalLineInterSect gives a point on the edge's line. Both endpoints then move
                ' cjR along the angle GetLineAngle returns for that point and po, so the shifted
                ' edge stays parallel to the original.
                Dim cint1 As CadLib.PointDouble = GraphicsMathLib.ComponentMath.NormalLineInterSect(po, p1_1, p2_2)
                Dim ang1 As Double = GraphicsMathLib.ComponentMath.GetLineAngle(cint1, po)
                p1_1 = GraphicsMathLib.ComponentMath.GetExtendPt(p1_1, ang1, c_Jgjzs)
                p2_2 = GraphicsMathLib.ComponentMath.GetExtendPt(p2_2, ang1, c_Jgjzs)
                If llGJC Is Nothing Then
                    ReDim llGJC(0)
                Else
                    ReDim Preserve llGJC(llGJC.Length)
                End If
                llGJC(llGJC.Length - 1) = GraphicsMathLib.LayerObjectClass.ConstructGraphy(p1_1, p2_2)
                '添加交点处的加密线
                If i = ps_Max_pt2 Then
                    Dim ps1 As CadLib.PointDouble = ps(i)
                    Dim ps2 As CadLib.PointDouble = ps(i + 1)
                    Dim bzb As CadLib.GraphicsBlock = Nothing
                    Dim bzp As CadLib.GraphicsBlock = Nothing
                    Call GetLineStarGJXX(p1_1, p2_2, ps1, ps2, bzb, bzp)
                    ReDim Preserve llGJC(llGJC.Length + 1)
                    llGJC(llGJC.Length - 2) = bzb
                    llGJC(llGJC.Length - 1) = bzp
                ElseIf i + 1 = ps_Max_pt2 Or (ps_Max_pt2 = 0 AndAlso i + 1 = ps.Length - 1) Then
                    Dim ps1 As CadLib.PointDouble = ps(i)
                    Dim ps2 As CadLib.PointDouble = ps(i + 1)
                    Dim bzb As CadLib.GraphicsBlock = Nothing
                    Dim bzp As CadLib.GraphicsBlock = Nothing

                    Call GetLineEndGJXX(p1_1, p2_2, ps1, ps2, bzb, bzp)
                    ReDim Preserve llGJC(llGJC.Length + 1)
                    llGJC(llGJC.Length - 2) = bzb
                    llGJC(llGJC.Length - 1) = bzp
                End If
                '添加弧对象
                If GraphicsMathLib.ComponentMath.IsPtDblNothing(svDb) = False Then
                    Dim tps1 As CadLib.PointDouble = endDb
                    Dim arcobj As CadLib.GraphicsBlock = GetArcobj(svDb, startDb, p1_1, p2_2, tps1)

                    If llGJC Is Nothing Then
                        ReDim llGJC(0)
                    Else
                        ReDim Preserve llGJC(llGJC.Length)
                    End If
                    llGJC(llGJC.Length - 1) = arcobj
                End If

                svDb = p1_1
                startDb = p2_2
            Next
            '添加最后一条边的加密线
            If GraphicsMathLib.ComponentMath.IsPtDblNothing(svDb) = False Then
                p1_1 = ps(ps.Length - 1)
                p2_2 = ps(1)
                endDb = p1_1
                Dim cint2 As CadLib.PointDouble = GraphicsMathLib.ComponentMath.NormalLineInterSect(po, p1_1, p2_2)
                Dim ang2 As Double = GraphicsMathLib.ComponentMath.GetLineAngle(cint2, po)
                p1_1 = GraphicsMathLib.ComponentMath.GetExtendPt(p1_1, ang2, c_Jgjzs)
                p2_2 = GraphicsMathLib.ComponentMath.GetExtendPt(p2_2, ang2, c_Jgjzs)

                Dim tps1 As CadLib.PointDouble = endDb
                Dim arcobj As CadLib.GraphicsBlock = GetArcobj(svDb, startDb, p1_1, p2_2, tps1)
                If llGJC Is Nothing Then
                    ReDim llGJC(0)
                Else
                    ReDim Preserve llGJC(llGJC.Length)
                End If
                llGJC(llGJC.Length - 1) = arcobj
            End If
            Graphy_Out = GraphicsMathLib.LayerObjectClass.ConstructGraphy(llGJC)
        Else '开放式的图形
            ' ReDim Preserve gives ps1 a new array, so ps keeps its length. The temporary closing
            ' point only serves to compute po.
            Dim ps1() As CadLib.PointDouble = ps
            ReDim Preserve ps1(ps1.Length)
            ps1(ps1.Length - 1) = ps1(0)
            Dim Psgj As CadLib.GraphicsBlock = GraphicsMathLib.LayerObjectClass.ConstructGraphy(ps1)

            Dim po As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(Psgj.DblMbr)
            Dim p1 As CadLib.PointDouble
            p1 = New CadLib.PointDouble()
            Dim p2 As CadLib.PointDouble
            p2 = New CadLib.PointDouble()
            For i = 0 To ps.Length - 2
                p1 = ps(i)
                p2 = ps(i + 1)
                endDb = p1
                Dim cint2 As CadLib.PointDouble = GraphicsMathLib.ComponentMath.NormalLineInterSect(po, p1, p2)
                Dim ang2 As Double = GraphicsMathLib.ComponentMath.GetLineAngle(cint2, po)
                ' If po lies on the edge's line, the normal foot coincides with po and gives no
                ' direction. The edge angle plus 90 is used instead.
                If GraphicsMathLib.ComponentMath.IsSamePoint(cint2, po) Then
                    ang2 = GraphicsMathLib.ComponentMath.GetLineAngle(p1, p2) + 90
                End If

                p1 = GraphicsMathLib.ComponentMath.GetExtendPt(p1, ang2, c_Jgjzs)
                p2 = GraphicsMathLib.ComponentMath.GetExtendPt(p2, ang2, c_Jgjzs)

                If llGJC Is Nothing Then
                    ReDim llGJC(0)
                Else
                    ReDim Preserve llGJC(llGJC.Length)
                End If
                llGJC(llGJC.Length - 1) = GraphicsMathLib.LayerObjectClass.ConstructGraphy(p1, p2)
                ' With a single edge (two points), the first and last edge are the same, so both
                ' start and end pieces are computed.
                If i = 0 AndAlso i + 1 = ps.Length - 1 Then
                    Dim ps1a As CadLib.PointDouble = ps(i)
                    Dim ps2a As CadLib.PointDouble = ps(i + 1)
                    Dim bzb As CadLib.GraphicsBlock = Nothing
                    Dim bzp As CadLib.GraphicsBlock = Nothing
                    Call GetLineStarGJXX(p1, p2, ps1a, ps2a, bzb, bzp)

                    Dim bzb1 As CadLib.GraphicsBlock = Nothing
                    Dim bzp1 As CadLib.GraphicsBlock = Nothing
                    Call GetLineEndGJXX(p1, p2, ps1a, ps2a, bzb1, bzp1)

                    ' The four pieces are stored in the order start-first, end-first,
                    ' start-second, end-second.
                    ReDim Preserve llGJC(llGJC.Length + 3) '起始和末尾加密点
                    llGJC(llGJC.Length - 4) = bzb
                    llGJC(llGJC.Length - 3) = bzb1
                    llGJC(llGJC.Length - 2) = bzp
                    llGJC(llGJC.Length - 1) = bzp1
                ElseIf i = 0 Then
                    '多段线加密点,如果是开始段进行加密点计算
                    Dim ps1a As CadLib.PointDouble = ps(i)
                    Dim ps2a As CadLib.PointDouble = ps(i + 1)
                    Dim bzb As CadLib.GraphicsBlock = Nothing
                    Dim bzp As CadLib.GraphicsBlock = Nothing
                    Call GetLineStarGJXX(p1, p2, ps1a, ps2a, bzb, bzp)
                    ReDim Preserve llGJC(llGJC.Length + 1) '起始极加密点，两个极点
                    llGJC(llGJC.Length - 2) = bzb
                    llGJC(llGJC.Length - 1) = bzp
                ElseIf i + 1 = ps.Length - 1 Then
                    Dim ps1a As CadLib.PointDouble = ps(i)
                    Dim ps2a As CadLib.PointDouble = ps(i + 1)

                    Dim bzb As CadLib.GraphicsBlock = Nothing
                    Dim bzp As CadLib.GraphicsBlock = Nothing
                    Call GetLineEndGJXX(p1, p2, ps1a, ps2a, bzb, bzp)
                    ReDim Preserve llGJC(llGJC.Length + 1)
                    llGJC(llGJC.Length - 2) = bzb
                    llGJC(llGJC.Length - 1) = bzp

                End If
                '添加弧对象
                If GraphicsMathLib.ComponentMath.IsPtDblNothing(svDb) = False Then
                    Dim tps1 As CadLib.PointDouble = endDb
                    Dim arcobj As CadLib.GraphicsBlock = GetArcobj(svDb, startDb, p1, p2, tps1)
                    If llGJC Is Nothing Then
                        ReDim llGJC(0)
                    Else
                        ReDim Preserve llGJC(llGJC.Length)
                    End If
                    llGJC(llGJC.Length - 1) = arcobj
                End If

                svDb = p1
                startDb = p2
            Next
            Graphy_Out = GraphicsMathLib.LayerObjectClass.ConstructGraphy(llGJC)
        End If
        ApendPolyGJ1 = Graphy_Out
    End Function

    ''' <summary>
    ''' Needs at least two ids. Each id is read from layer fno, and its bounding-box centre becomes
    ''' one point, in the order the ids are given.
    ''' </summary>
    Public Sub DrawNewGJ(ByVal info As String, ByVal fids() As Integer, ByVal IsClose As Boolean)
        If fids Is Nothing Then Exit Sub
        If fids.Length < 2 Then Exit Sub
        Dim ps() As CadLib.PointDouble
        ReDim ps(fids.Length - 1)
        Dim Linescol As New List(Of CadLib.GraphicsBlock)
        For i = 0 To fids.Length - 1
            Dim graphrec1 As New CadLib.GraphyRec, Lineobj = CadObj.GetObjValue(fno, fids(i), graphrec1)
            '将线转化为数组
            Linescol.Add(Lineobj)
            ' The point is the midpoint of the object's bounding rectangle. Example: XMin 0, XMax
            ' 10, YMin 4, YMax 8 gives (5,6).
            ps(i) = New CadLib.PointDouble((Lineobj.DblMbr.XMax + Lineobj.DblMbr.XMin) / 2,
                (Lineobj.DblMbr.YMax + Lineobj.DblMbr.YMin) / 2)
        Next
        '创建面域,先进行拼配
        Dim kk As String = ""
        ' Joins the ids with a trailing comma. Example: {5,8,12} gives "5,8,12,".
        For Each jjj In fids
            kk = kk & (jjj) & ","
        Next
        ' The centres, the id string, info and IsClose go to the four-argument ApendPolyGJ.
        ApendPolyGJ(ps, kk, info, IsClose)
    End Sub
    ''' <summary>
    ''' Counts non-overlapping matches from the length lost by removing them. Example: "5,8,12,"
    ''' with "," gives (7 − 4) / 1 = 3. The substring must be non-empty, because String.Replace
    ''' rejects an empty search string.
    ''' </summary>
    Private Function SubStringCount(ByVal str As String, ByVal substring As String) As Integer
        If str.Contains(substring) Then
            Dim strReplaced As String = str.Replace(substring, "")
            Return (str.Length - strReplaced.Length) / substring.Length
        End If
        Return 0
    End Function


    ''' <summary>
    ''' Returns True only when an object on layer fno+2 matches obj1 in shape and also has info as
    ''' its caption. An empty layer gives False.
    ''' </summary>
    Public Function IsOverGJ(ByVal obj1 As CadLib.GraphicsBlock, ByVal info As String) As Boolean
        '判断某个对象是否已经进行复合,可以优化,如果复合则弹出
        Dim ubj As CadLib.GraphicsBlock = Nothing, ufids() As Integer = Nothing
        ' Both obj1 and each candidate pass through UionObjToUnion first, so IsSamegjGraphy
        ' compares the same kind of object.
        GraphicsMathLib.LayerObjectClass.UionObjToUnion(CadObj, obj1, ubj)
        CadObj.GetAllObjs(fno + 2, ufids)
        If ufids Is Nothing Then Return False
        Dim fid As Integer = 0
        For Each fid In ufids
            Dim ugraphyrec As New CadLib.GraphyRec, uubj = CadObj.GetObjValue(fno + 2, fid, ugraphyrec)
            Dim ubjtemp As CadLib.GraphicsBlock = Nothing
            GraphicsMathLib.LayerObjectClass.UionObjToUnion(CadObj, uubj, ubjtemp)
            If GraphicsMathLib.LayerObjectClass.IsSamegjGraphy(ubjtemp, ubj) Then
                ' A shape match alone is not enough; the stored caption must equal info exactly.
                If info = ugraphyrec.caption Then
                    Return True
                End If
            End If
        Next
        IsOverGJ = False
    End Function

    ''' <summary>
    ''' Builds the corner arc between two shifted edges pt1-pt2 and pt3-pt4, centred on OriPt. It
    ''' returns Nothing when the edges' lines have no intersection, or when they already meet at
    ''' pt2.
    ''' </summary>
    Private Function GetArcobj(ByVal pt1 As CadLib.PointDouble, ByVal pt2 As CadLib.PointDouble, ByVal pt3 As CadLib.PointDouble, ByVal pt4 As CadLib.PointDouble, ByVal OriPt As CadLib.PointDouble) As CadLib.GraphicsBlock
        '求pt1和pt2的延长线和pt3 pt4的延长线的交点
        Dim intPt As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetTowLineIntersecPt(pt1, pt2, pt3, pt4)
        If GraphicsMathLib.ComponentMath.IsPtDblNothing(intPt) Then Return Nothing
        If GraphicsMathLib.ComponentMath.IsSamePoint(pt2, intPt) Then Return Nothing '此处不绘制圆弧
        ' The radius is the distance from the original vertex to the end of the previous shifted
        ' edge, which is the offset cjR when pt2 was shifted from OriPt.
        Dim arcR As Double = OrderClass.CalcDistance(OriPt, pt2)
        Dim arcSAng, arcEAng, angOa, angOb As Double
        ' The arc runs between the directions of pt2 and pt3 as seen from the vertex, with angles
        ' in degrees.
        angOa = GraphicsMathLib.ComponentMath.GetLineAngle(pt2, OriPt)
        angOb = GraphicsMathLib.ComponentMath.GetLineAngle(pt3, OriPt)
        Dim dbL1, db1, angT1, angT2 As Double
        dbL1 = OrderClass.CalcDistance(intPt, pt1)
        db1 = OrderClass.CalcDistance(pt1, pt2)
        angT1 = GraphicsMathLib.ComponentMath.GetLineAngle(pt1, intPt)
        angT2 = GraphicsMathLib.ComponentMath.GetLineAngle(pt2, intPt)
        ' Equal angles from pt1 and pt2 to the intersection mean it lies beyond pt2, so the edges
        ' leave a gap. The short arc is chosen. Example: angOa 350 and angOb 10 differ by 340, so
        ' angOb becomes 370 and the sweep is 350→370, 20 degrees.
        If GraphicsMathLib.ComponentMath.IsSameAngle1(angT1, angT2) Then
            If Math.Abs(angOa - angOb) < 180 Then
                If angOb < angOa Then
                    Dim tmepA As Double
                    tmepA = angOb
                    angOb = angOa
                    angOa = tmepA
                End If
            Else
                If angOb < angOa Then
                    angOb = angOb + 360
                Else
                    angOa = angOa + 360
                End If
                If angOb < angOa Then
                    Dim tmepA As Double
                    tmepA = angOb
                    angOb = angOa
                    angOa = tmepA
                End If
            End If
        Else
            ' Otherwise the long way round is chosen. Example: angOa 30 and angOb 60 differ by 30,
            ' so angOa becomes 390; after the swap the sweep is 60→390, 330 degrees.
            If Math.Abs(angOa - angOb) > 180 Then
                If angOb < angOa Then
                    Dim tmepA As Double
                    tmepA = angOb
                    angOb = angOa
                    angOa = tmepA
                End If
            Else
                If angOb < angOa Then
                    angOb = angOb + 360
                Else
                    angOa = angOa + 360
                End If
                If angOb < angOa Then
                    Dim tmepA As Double
                    tmepA = angOb
                    angOb = angOa
                    angOa = tmepA
                End If
            End If
        End If
        ' The smaller angle always comes first, so the sweep is angOb − angOa.
        GetArcobj = GraphicsMathLib.LayerObjectClass.ConstructGraphy(OriPt, arcR, angOa, angOb)
    End Function
    ''' <summary>
    ''' Fills jjcol with one code per object on layer fno, keyed by the object id as text. It
    ''' returns False when layer fno+1 is empty, and in the first branch also when it has no
    ''' pen-code-1 objects.
    ''' </summary>
    Public Function GetJJ(ByRef jjcol As Collection) As Boolean
        Dim ufids() As Integer = Nothing
        CadObj.GetAllObjs(fno + 1, ufids)
        Dim ufs() As CadLib.PointDouble = Nothing
        Dim LJ As New ArrayList '判定是否已经链接
        If ufids Is Nothing Then Return False
        If GraphicsMathLib.SameGraphyClass.IsYX(GraphyObj) = False Then

            Dim ubj() As CadLib.GraphicsBlock = Nothing
            For Each ufid In ufids
                Dim ubjtemp As CadLib.GraphicsBlock = CadObj.GetObjValue(fno + 1, ufid)

                ' Only pen-code-1 objects on layer fno+1 make up the outline.
                If ubjtemp.PenCode <> 1 Then Continue For
                Dim p1 As CadLib.PointDouble = New CadLib.PointDouble
                Dim p2 As CadLib.PointDouble = New CadLib.PointDouble
                ubjtemp.GetBegEndPoint(p1, p2)
                If ubj Is Nothing Then
                    ReDim ubj(0)
                Else
                    ReDim Preserve ubj(ubj.Length)
                End If
                ubj(ubj.Length - 1) = ubjtemp
                '添加,首先判定是否曾出现，如果没有出现则加入
                Dim inde As Integer
                ' Each begin or end point is kept once. LJ is used for lookups, and ufs supplies
                ' the bounding rectangle.
                inde = GraphicsMathLib.LayerObjectClass.AllPsIndexOf(LJ, p1)
                If inde = -1 Then
                    LJ.Add(p1)
                    If ufs Is Nothing Then
                        ReDim ufs(0)
                    Else
                        ReDim Preserve ufs(ufs.Length)
                    End If
                    ufs(ufs.Length - 1) = p1
                End If
                inde = GraphicsMathLib.LayerObjectClass.AllPsIndexOf(LJ, p2)
                If inde = -1 Then
                    LJ.Add(p2)
                    If ufs Is Nothing Then
                        ReDim ufs(0)
                    Else
                        ReDim Preserve ufs(ufs.Length)
                    End If
                    ufs(ufs.Length - 1) = p2
                End If

            Next
            If (LJ.Count = 0) Then Return False
            Dim brect As New CadLib.MBRVar

            GraphicsMathLib.LayerObjectClass.GetMbrValue(ufs, brect)
            Dim UionGraph As CadLib.GraphicsBlock = Nothing

            UionGraph = GraphicsMathLib.LayerObjectClass.ConstructGraphy(ubj)

            If (brect Is Nothing) Then Return False
            ufids = Nothing
            CadObj.GetAllObjs(fno, ufids)
            If (ufids Is Nothing) Then Return False
            ' jjcol is replaced only here. Every earlier False return leaves the caller's
            ' collection as it was.
            jjcol = New Collection
            For Each ufid In ufids


                Dim ubjtemp As CadLib.GraphicsBlock = CadObj.GetObjValue(fno, ufid)

                ' Pen-code-2 objects get code 4 wherever they lie.
                If ubjtemp.PenCode = 2 Then
                    jjcol.Add(4, ufid.ToString)
                Else
                    ' Codes come from the object's bounding-box centre. A centre matching an
                    ' outline endpoint gets 1. A centre within 2 units of brect's top or bottom
                    ' gets 2, then within 2 of its left or right gets 3, and anything else gets 0.
                    ' Example: brect X 0..100, Y 0..50, and a centre at (40,49) gives 2.
                    Dim Curpot As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(ubjtemp.DblMbr)
                    Dim CurRadiu As Double = GraphicsMathLib.ComponentMath.GetRadiusByMbr(ubjtemp.DblMbr)

                    '判定是否在结算书内部
                    If GraphicsMathLib.LayerObjectClass.AllPsIndexOf(LJ, Curpot) <> -1 Then
                        '加密圆
                        jjcol.Add(1, ufid.ToString)
                    Else
                        '锚点设置
                        If Math.Abs(Curpot.Y - brect.YMax) < 2 OrElse Math.Abs(Curpot.Y - brect.YMin) < 2 Then
                            jjcol.Add(2, ufid.ToString)
                            '加密线
                        ElseIf Math.Abs(Curpot.X - brect.XMax) < 2 OrElse Math.Abs(Curpot.X - brect.XMin) < 2 Then
                            '基本图元
                            jjcol.Add(3, ufid.ToString)
                        Else
                            jjcol.Add(0, ufid.ToString)
                        End If
                    End If
                End If

            Next
        Else
            ' IDFS ends as the id of the last pen-code-1 object on layer fno+1, or 0 if there is
            ' none.
            Dim IDFS = 0
            For Each ufid In ufids
                Dim ubjtemp As CadLib.GraphicsBlock = CadObj.GetObjValue(fno + 1, ufid)
                If ubjtemp.PenCode <> 1 Then Continue For
                IDFS = ufid
            Next
            ' brect comes from that single object and is only tested for Nothing.
            Dim ubj As CadLib.GraphicsBlock = CadObj.GetObjValue(fno + 1, IDFS)
            Dim brect As New CadLib.MBRVar
            GraphicsMathLib.LayerObjectClass.GetMbrValue(ubj, brect)
            If (brect Is Nothing) Then Return False
            ufids = Nothing
            CadObj.GetAllObjs(fno, ufids)
            ' An empty layer fno returns True here, whereas the other branch returns False.
            If (ufids Is Nothing) Then Return True
            jjcol = New Collection
            For Each ufid In ufids


                Dim ubjtemp As CadLib.GraphicsBlock = CadObj.GetObjValue(fno, ufid)


                If ubjtemp.PenCode = 2 Then
                    ' 直接绘制加密点
                    jjcol.Add(4, ufid.ToString)
                Else
                    Dim Curpot As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(ubjtemp.DblMbr)
                    ' In this branch every object except pen-code 2 gets code 0, so the centre
                    ' does not affect the result.
                    jjcol.Add(0, ufid.ToString)

                End If
            Next

        End If
        Return True
    End Function
End Class
