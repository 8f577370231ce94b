' Geometry helpers for a partial LayerObjectClass that work on line (PolyLineBlock) and arc
' (ArcBlock) pieces. They offset points from the joint of two touching pieces, test whether two
' segments overlap, fetch layer objects inside a bounding box, and rebuild a UnionBlock so that
' touching members are merged. Joints are found with IsSamePoint on GetBegEndPoint results. Arcs
' are described by the centre and radius read from their DblMbr plus the angles 360 - EndAng and
' 360 - StartAng. The three UionObjToUnion variants walk the union's data in order and fold each
' member into a running piece through UnionTowObj. When a fold fails they emit a rebuilt copy made
' with ConstructGraphy, and they keep no state between calls.
Imports System.Runtime.CompilerServices
Imports CadLib
Imports CadLib.CadCore


Partial Public Class LayerObjectClass
#Region "计算与小块相交的线对象"

    ''' <summary>
    ''' 获取两个轮廓线的中排关系，用于第12节图集
    ''' </summary>
    ''' <param name="obj1"></param>
    ''' <param name="len1"></param>
    ''' <param name="obj2"></param>
    ''' <param name="len2"></param>
    ''' <param name="ps"></param>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub GetPs(obj1 As GraphicsBlock, ByVal len1 As Double, obj2 As GraphicsBlock, ByVal len2 As Double, ByRef ps() As PointDouble)
        ' The result comes back only through ps. It is Nothing when either block is missing.
        ' Otherwise it is a two-element array: ps(0) is offset by len1 for obj1 and ps(1) by len2
        ' for obj2, both placed relative to the joint of the two pieces.
        ps = Nothing
        If obj1 Is Nothing Or obj2 Is Nothing Then Return
        Dim p1, p2, pt, px1, px2, p As PointDouble
        obj1.GetBegEndPoint(p1, p2)
        obj2.GetBegEndPoint(px1, px2)
        ' The joint pt is obj1's start if that start touches either end of obj2. Otherwise obj1's
        ' end is taken as the joint without checking. p is obj1's other end and gives the line
        ' direction in the line branches.
        If IsSamePoint(p1, px1) Or IsSamePoint(p1, px2) Then
            pt = p1
            p = p2
        Else
            pt = p2
            p = p1
        End If

        ' Branch on the pair of piece types; the final Else handles every pairing not matched by
        ' the first three tests as two arcs.
        If TypeOf obj1 Is PolyLineBlock AndAlso TypeOf obj2 Is PolyLineBlock Then
            '两根线
            Dim angle As Double
            ' Both offsets run along the normal to obj1 at the joint (line angle plus 90 degrees).
            ' With len1 = 3 and len2 = 5, the two points lie 3 and 5 units from pt on the same
            ' normal. obj2's own direction is not used.
            angle = GetLineAngle(p, pt) + 90
            ReDim ps(1)
            ps(0) = GetExtendPt(pt, angle, len1)
            ps(1) = GetExtendPt(pt, angle, len2)
        ElseIf TypeOf obj1 Is PolyLineBlock AndAlso TypeOf obj2 Is ArcBlock Then
            ReDim ps(1)
            Dim angle As Double
            angle = GetLineAngle(p, pt) + 90
            ps(0) = GetExtendPt(pt, angle, len1)
            Dim ptarc As PointDouble
            ' The arc's centre and radius come from its bounding rectangle, and its ends are taken
            ' at 360 minus the stored angles, the same convention used wherever arcs are rebuilt
            ' in this file.
            ptarc = GetOriginPtByMbr(obj2.DblMbr)
            Dim r1, r2, rr, ag As Double
            rr = GetRadiusByMbr(obj2.DblMbr)
            ' Flipping swaps the roles of the stored angles: r1 comes from EndAng and r2 from
            ' StartAng. For example, StartAng 30 and EndAng 120 give r1 = 240 and r2 = 330.
            r1 = 360 - (CType(obj2, ArcBlock).EndAng)
            r2 = 360 - (CType(obj2, ArcBlock).StartAng)
            ag = GetLineAngle(pt, ptarc)
            ' Choose the arc end by comparing the angle between pt and the centre with r1, within
            ' 1 degree. Near r1, the point goes to radius rr + len2 on the r1 ray; otherwise it
            ' goes to rr - len2 on the r2 ray. With rr = 10 and len2 = 2, that gives radius 12 or
            ' 8.
            If Math.Abs(ag - r1) < 1 Then
                ps(1) = GetExtendPt(ptarc, r1, rr + len2)
            Else
                ps(1) = GetExtendPt(ptarc, r2, rr - len2)
            End If

        ElseIf TypeOf obj1 Is ArcBlock AndAlso TypeOf obj2 Is PolyLineBlock Then
            ReDim ps(1)
            Dim ptarc As PointDouble
            ptarc = GetOriginPtByMbr(obj1.DblMbr)
            Dim r1, r2, rr, ag As Double
            rr = GetRadiusByMbr(obj1.DblMbr)
            r1 = 360 - (CType(obj1, ArcBlock).EndAng)
            r2 = 360 - (CType(obj1, ArcBlock).StartAng)
            ag = GetLineAngle(pt, ptarc)
            ' Same end test as the line-then-arc case, but the signs are reversed: the r1 end
            ' gives radius rr - len1 and the r2 end gives rr + len1.
            If Math.Abs(ag - r1) < 1 Then
                ps(0) = GetExtendPt(ptarc, r1, rr - len1)
            Else
                ps(0) = GetExtendPt(ptarc, r2, rr + len1)

            End If
            Dim angle As Double
            ' Here the line's offset runs along the direction between pt and the arc centre, not
            ' along the normal used when the line comes first.
            angle = GetLineAngle(pt, ptarc)
            ps(1) = GetExtendPt(pt, angle, len2)

        Else
            '两根弧
            Dim ptarc As PointDouble
            ptarc = GetOriginPtByMbr(obj1.DblMbr)
            Dim r1, r2 As Double
            ' CType throws InvalidCastException if either block is not an ArcBlock, since this
            ' branch takes every pairing not matched above.
            r1 = 360 - (CType(obj1, ArcBlock).EndAng)
            r2 = 360 - (CType(obj1, ArcBlock).StartAng)
            Dim rr As Double
            rr = GetRadiusByMbr(obj1.DblMbr)


            Dim ptarc1 As PointDouble
            ptarc1 = GetOriginPtByMbr(obj2.DblMbr)
            Dim rr1 As Double
            Dim r3, r4 As Double
            r3 = 360 - (CType(obj2, ArcBlock).EndAng)
            r4 = 360 - (CType(obj2, ArcBlock).StartAng)
            rr1 = GetRadiusByMbr(obj2.DblMbr)

            ' Arc endpoints are recomputed from centre, radius and flipped angles, overwriting p1
            ' and p2. This must come after pt was fixed from GetBegEndPoint, because pt is chosen
            ' from the old values.
            p1 = GetExtendPt(ptarc, r1, rr)
            p2 = GetExtendPt(ptarc, r2, rr)
            px1 = GetExtendPt(ptarc1, r3, rr1)
            px2 = GetExtendPt(ptarc1, r4, rr1)
            ReDim ps(1)
            ' Two independent choices are made here. If obj1's r1 end is nearest pt, ps(0) goes to
            ' rr - len1 along the pt-centre direction; otherwise it goes to rr + len1. If obj2's
            ' r3 end is nearest, ps(1) goes to rr1 + len2; otherwise it goes to rr1 - len2. The
            ' four inner branches only spell out these sign combinations.
            If IsSamePoint(p1, GetNearPt(pt, p1, p2)) Then
                If IsSamePoint(px1, GetNearPt(pt, px1, px2)) Then
                    Dim angle As Double
                    angle = GetLineAngle(pt, ptarc)
                    ps(0) = GetExtendPt(ptarc, angle, rr - len1)
                    angle = GetLineAngle(pt, ptarc1)
                    ps(1) = GetExtendPt(ptarc1, angle, rr1 + len2)
                Else
                    Dim angle As Double
                    angle = GetLineAngle(pt, ptarc)
                    ps(0) = GetExtendPt(ptarc, angle, rr - len1)
                    angle = GetLineAngle(pt, ptarc1)
                    ps(1) = GetExtendPt(ptarc1, angle, rr1 - len2)
                End If
            Else
                If IsSamePoint(px1, GetNearPt(pt, px1, px2)) Then
                    Dim angle As Double
                    angle = GetLineAngle(pt, ptarc)
                    ps(0) = GetExtendPt(ptarc, angle, rr + len1)

                    angle = GetLineAngle(pt, ptarc1)
                    ps(1) = GetExtendPt(ptarc1, angle, rr1 + len2)
                Else
                    Dim angle As Double
                    angle = GetLineAngle(pt, ptarc)
                    ps(0) = GetExtendPt(ptarc, angle, rr + len1)

                    angle = GetLineAngle(pt, ptarc1)
                    ps(1) = GetExtendPt(ptarc1, angle, rr1 - len2)
                End If

            End If


        End If




    End Sub
    ''' <summary>
    ''' 相同线的判断
    ''' </summary>
    ''' <param name="line1pt1"></param>
    ''' <param name="line1pt2"></param>
    ''' <param name="line2pt1"></param>
    ''' <param name="line2pt2"></param>
    ''' <returns>   '1 线2为线1的一部分
    '''              2 线1为线2的一部分
    '''              0 不平行
    '''    </returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function Parallel(ByVal line1pt1 As PointDouble, ByVal line1pt2 As PointDouble, ByVal line2pt1 As PointDouble, ByVal line2pt2 As PointDouble) As Integer
        ' Returns 0 unless three things hold: IsParallel is true, the segments share an endpoint,
        ' and both leave that point in the same direction within 0.1 degree. When they do, it
        ' returns 1 if segment 1 is strictly longer, else 2, so equal lengths give 2.
        Parallel = 0
        If Not IsParallel(line1pt1, line1pt2, line2pt1, line2pt2) Then Exit Function
        ' Each angle pair is taken with the shared endpoint in the same argument position, so the
        ' angles match only when the segments overlap from the joint. For example, (0,0)-(10,0)
        ' and (0,0)-(4,0) return 1. By contrast, (0,0)-(10,0) and (-4,0)-(0,0) point opposite ways
        ' from (0,0) and give 0.
        If IsSamePoint(line1pt1, line2pt1) Then
            If Math.Abs(GetLineAngle(line1pt2, line1pt1) - GetLineAngle(line2pt2, line2pt1)) < 0.1 Then
                If CalcDistance(line1pt1, line1pt2) > CalcDistance(line2pt1, line2pt2) Then
                    Return 1
                Else
                    Return 2
                End If
            End If
        ElseIf IsSamePoint(line1pt1, line2pt2) Then
            If Math.Abs(GetLineAngle(line1pt2, line1pt1) - GetLineAngle(line2pt1, line2pt2)) < 0.1 Then
                If CalcDistance(line1pt1, line1pt2) > CalcDistance(line2pt1, line2pt2) Then
                    Return 1
                Else
                    Return 2
                End If
            End If
        ElseIf IsSamePoint(line1pt2, line2pt1) Then
            If Math.Abs(GetLineAngle(line1pt1, line1pt2) - GetLineAngle(line2pt2, line2pt1)) < 0.1 Then
                If CalcDistance(line1pt1, line1pt2) > CalcDistance(line2pt1, line2pt2) Then
                    Return 1
                Else
                    Return 2
                End If
            End If
        ElseIf IsSamePoint(line1pt2, line2pt2) Then
            If Math.Abs(GetLineAngle(line1pt1, line1pt2) - GetLineAngle(line2pt1, line2pt2)) < 0.1 Then
                If CalcDistance(line1pt1, line1pt2) > CalcDistance(line2pt1, line2pt2) Then
                    Return 1
                Else
                    Return 2
                End If
            End If
        End If
        ' Reached when no endpoints coincide, or when the first coinciding pair fails its angle
        ' test; once one ElseIf matches, later endpoint pairs are not tried.
        Return 0
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub GetGraphyByMBR(cadobj As CadCore, mbr As MBRVar, fno As Integer, ByRef Graphys() As GraphicsBlock)
        ' Graphys stays Nothing when the box yields no ids or every lookup fails, so callers must
        ' test for Nothing rather than an empty array.
        Graphys = Nothing
        Dim objs() As Integer = Nothing
        ' Query layer fno for ids of objects within mbr's box; the final True flag is interpreted
        ' by CadCore.
        cadobj.GetLayerObj(fno, mbr.XMin, mbr.YMin, mbr.XMax, mbr.YMax, objs, True)
        If objs Is Nothing OrElse objs.Length = 0 Then Exit Sub
        Dim obj As GraphicsBlock
        For i As Integer = 0 To objs.Length - 1
            obj = cadobj.GetObjValue(fno, objs(i))
            ' Ids whose lookup returns Nothing are skipped, so Graphys can be shorter than objs.
            If obj Is Nothing Then Continue For
            If Graphys Is Nothing Then
                ReDim Graphys(0)
            Else
                ' Grow by one slot per kept object, so the array is always exactly full; each
                ' ReDim Preserve copies the array, so total copying grows with the square of the
                ' hit count.
                ReDim Preserve Graphys(Graphys.Length)
            End If
            Graphys(Graphys.Length - 1) = obj
        Next
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub GetObjfidsBymbr(cadobj As CadCore, mbr As MBRVar, fno As Integer, ByRef fids() As Integer)
        ' Same box query as GetGraphyByMBR, but it returns the raw ids without loading any
        ' objects. fids is cleared first so a previous value is not passed into the query.
        fids = Nothing
        cadobj.GetLayerObj(fno, mbr.XMin, mbr.YMin, mbr.XMax, mbr.YMax, fids, True)
        Return

    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function IsSameLineObj(ByVal obj1 As PolyLineBlock, ByVal obj2 As PolyLineBlock) As Boolean
        ' Only the first two vertices of each polyline are compared through IsSameLine, so further
        ' vertices are ignored. A ps array with fewer than two points raises
        ' IndexOutOfRangeException.
        Dim line1ps() As PointDouble = obj1.ps
        Dim line2ps() As PointDouble = obj2.ps
        If IsSameLine(line1ps(0), line1ps(1), line2ps(0), line2ps(1)) Then
            Return True
        End If
        Return False
    End Function


    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub UionObjToUnion(ByVal CadObj As CadCore, ByVal Obj As GraphicsBlock, ByRef reObj As GraphicsBlock)
        ' reObj is left as the caller passed it when Obj is Nothing. A block that is not a
        ' UnionBlock is handed back as the same reference, not a copy.
        If Obj Is Nothing Then Exit Sub
        If Not TypeOf Obj Is UnionBlock Then reObj = Obj : Exit Sub

        Dim re As New UnionBlock
        Dim ps() As PointDouble = Nothing
        Dim Ptobj As GraphicsBlock = Nothing
        Dim NextObj As GraphicsBlock = Nothing
        Dim firstObj As GraphicsBlock = Nothing
        Dim LastObj As GraphicsBlock = Nothing

        Dim BasePT As GraphicsBlock = Nothing

        ' data is indexed from 1, running to Count, and Remove(1) below relies on the same base. A
        ' union with no members therefore fails here. BasePT is the running piece that following
        ' members are folded into.
        BasePT = CType(CType(Obj, UnionBlock).data(1), GraphicsBlock)
        '计算第一个点
        Dim Next1 As Integer
        Dim Last1 As Integer = 0

        Last1 = CType(Obj, UnionBlock).data.Count
        For Next1 = 2 To Last1
            NextObj = CType(CType(Obj, UnionBlock).data(Next1), GraphicsBlock)
            Dim resObj As GraphicsBlock = Nothing
            '图形对象
            Dim bpts1, bpte1 As PointDouble
            Dim bpts2, bpte2 As PointDouble
            Dim ptReally As New PointDouble
            BasePT.GetBegEndPoint(bpts1, bpte1)
            NextObj.GetBegEndPoint(bpts2, bpte2)
            ' Find the joint: BasePT's start if it touches either end of NextObj, else its end if
            ' that touches. If neither touches, an empty PointDouble is used, which IsPtDblNothing
            ' reports so the merge is skipped.
            If IsSamePoint(bpts1, bpts2) Or IsSamePoint(bpts1, bpte2) Then
                ptReally = bpts1
            ElseIf IsSamePoint(bpte1, bpts2) Or IsSamePoint(bpte1, bpte2) Then
                ptReally = bpte1
            Else
                ptReally = New PointDouble
            End If
            If Not IsPtDblNothing(ptReally) Then
                ' When UnionTowObj joins the pieces, the result becomes the running piece and
                ' nothing is emitted yet. A chain of touching members therefore collapses into one
                ' piece.
                If UnionTowObj(BasePT, NextObj, ptReally, resObj) Then
                    BasePT = resObj
                    Continue For
                End If
            End If
            ' A failed merge closes the running piece, which is emitted as a rebuilt copy. The
            ' first piece emitted is remembered in firstObj for the wrap-around test after the
            ' loop.
            If firstObj Is Nothing Then firstObj = BasePT
            If TypeOf BasePT Is PolyLineBlock Then
                Dim ptbs, pted As New PointDouble
                BasePT.GetBegEndPoint(ptbs, pted)
                ' Lines are rebuilt from their two end points only, so intermediate vertices of a
                ' PolyLineBlock are not carried into the copy.
                re.data.Add(ConstructGraphy(ptbs, pted))
            Else
                Dim pto As PointDouble = GetOriginPtByMbr(BasePT.DblMbr)
                Dim br As Double = GetRadiusByMbr(BasePT.DblMbr)
                Dim r1, r2 As Double
                r1 = 360 - (CType(BasePT, ArcBlock).EndAng)
                r2 = 360 - (CType(BasePT, ArcBlock).StartAng)
                ' Arcs are rebuilt from the MBR centre and radius with the flipped angles, so the
                ' copy uses the same convention as GetPs.
                re.data.Add(ConstructGraphy(pto, br, r1, r2))
            End If
            ' NextObj starts the next running piece, and the piece just emitted is not visited
            ' again.
            BasePT = NextObj

        Next
        ' firstObj is still Nothing when all members merged into one piece or the union had a
        ' single member; that piece is emitted alone.
        If firstObj Is Nothing Then
            If TypeOf BasePT Is PolyLineBlock Then
                Dim ptbs, pted As New PointDouble
                BasePT.GetBegEndPoint(ptbs, pted)
                re.data.Add(ConstructGraphy(ptbs, pted))
            Else
                Dim pto As PointDouble = GetOriginPtByMbr(BasePT.DblMbr)
                Dim br As Double = GetRadiusByMbr(BasePT.DblMbr)
                Dim r1, r2 As Double
                r1 = 360 - (CType(BasePT, ArcBlock).EndAng)
                r2 = 360 - (CType(BasePT, ArcBlock).StartAng)
                re.data.Add(ConstructGraphy(pto, br, r1, r2))
            End If
        Else


            Dim ptReally As New PointDouble
            Dim bpts1, bpte1 As PointDouble
            Dim bpts2, bpte2 As PointDouble
            BasePT.GetBegEndPoint(bpts1, bpte1)
            firstObj.GetBegEndPoint(bpts2, bpte2)
            ' Try to close the loop by merging the last piece with the first emitted one. Unlike
            ' in the loop, the joint falls back to BasePT's end without checking that it touches.
            If IsSamePoint(bpts1, bpts2) Or IsSamePoint(bpts1, bpte2) Then
                ptReally = bpts1
            Else
                ptReally = bpte1
            End If
            Dim resObj2 As GraphicsBlock = Nothing
            If UnionTowObj(BasePT, firstObj, ptReally, resObj2) Then
                BasePT = resObj2
                If TypeOf BasePT Is PolyLineBlock Then
                    Dim ptbs, pted As New PointDouble
                    BasePT.GetBegEndPoint(ptbs, pted)
                    re.data.Add(ConstructGraphy(ptbs, pted))
                Else
                    Dim pto As PointDouble = GetOriginPtByMbr(BasePT.DblMbr)
                    Dim br As Double = GetRadiusByMbr(BasePT.DblMbr)
                    Dim r1, r2 As Double
                    r1 = 360 - (CType(BasePT, ArcBlock).EndAng)
                    r2 = 360 - (CType(BasePT, ArcBlock).StartAng)
                    re.data.Add(ConstructGraphy(pto, br, r1, r2))
                End If
                ' The first emitted copy sits at data(1), and the merged piece now covers it, so
                ' it is removed after the merged piece is appended. The merged piece ends up last.
                ' For example, members L1, A1, L2, where only L2 meets L1, yield A1 followed by
                ' the merged L2 and L1.
                re.data.Remove(1)
            Else
                If TypeOf BasePT Is PolyLineBlock Then
                    Dim ptbs, pted As New PointDouble
                    BasePT.GetBegEndPoint(ptbs, pted)
                    re.data.Add(ConstructGraphy(ptbs, pted))
                Else
                    Dim pto As PointDouble = GetOriginPtByMbr(BasePT.DblMbr)
                    Dim br As Double = GetRadiusByMbr(BasePT.DblMbr)
                    Dim r1, r2 As Double
                    r1 = 360 - (CType(BasePT, ArcBlock).EndAng)
                    r2 = 360 - (CType(BasePT, ArcBlock).StartAng)
                    re.data.Add(ConstructGraphy(pto, br, r1, r2))
                End If

            End If


        End If
        ' The result keeps the input's bounding rectangle; it is not recomputed from the rebuilt
        ' members.
        re.DblMbr = Obj.DblMbr
        reObj = re
    End Sub


    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub UionObjToUnion(ByVal Obj As GraphicsBlock, ByRef reObj As GraphicsBlock)
        If Obj Is Nothing Then Exit Sub
        If Not TypeOf Obj Is UnionBlock Then reObj = Obj : Exit Sub

        ' A union of exactly two arcs is handed back as the same reference, skipping the merge
        ' pass. Every other union goes through the same fold-and-emit steps as the overload that
        ' takes a CadCore.
        If CType(Obj, UnionBlock).data.Count = 2 Then
            Dim Obj1 As GraphicsBlock = CType(CType(Obj, UnionBlock).data(1), GraphicsBlock)

            Dim Obj2 As GraphicsBlock = CType(CType(Obj, UnionBlock).data(2), GraphicsBlock)
            If TypeOf Obj1 Is ArcBlock AndAlso TypeOf Obj2 Is ArcBlock Then
                reObj = Obj
                Exit Sub
            End If
        End If

        Dim re As New UnionBlock
        Dim ps() As PointDouble = Nothing
        Dim Ptobj As GraphicsBlock = Nothing
        Dim NextObj As GraphicsBlock = Nothing
        Dim firstObj As GraphicsBlock = Nothing
        Dim LastObj As GraphicsBlock = Nothing

        Dim BasePT As GraphicsBlock = Nothing

        BasePT = CType(CType(Obj, UnionBlock).data(1), GraphicsBlock)
        '计算第一个点
        Dim Next1 As Integer
        Dim Last1 As Integer = 0

        Last1 = CType(Obj, UnionBlock).data.Count
        For Next1 = 2 To Last1
            NextObj = CType(CType(Obj, UnionBlock).data(Next1), GraphicsBlock)
            Dim resObj As GraphicsBlock = Nothing
            '图形对象
            Dim bpts1, bpte1 As PointDouble
            Dim bpts2, bpte2 As PointDouble
            Dim ptReally As New PointDouble
            BasePT.GetBegEndPoint(bpts1, bpte1)
            NextObj.GetBegEndPoint(bpts2, bpte2)
            If IsSamePoint(bpts1, bpts2) Or IsSamePoint(bpts1, bpte2) Then
                ptReally = bpts1
            ElseIf IsSamePoint(bpte1, bpts2) Or IsSamePoint(bpte1, bpte2) Then
                ptReally = bpte1
            Else
                ptReally = New PointDouble
            End If
            If Not IsPtDblNothing(ptReally) Then
                If UnionTowObj(BasePT, NextObj, ptReally, resObj) Then
                    BasePT = resObj
                    Continue For
                End If
            End If
            If firstObj Is Nothing Then firstObj = BasePT
            If TypeOf BasePT Is PolyLineBlock Then
                Dim ptbs, pted As New PointDouble
                BasePT.GetBegEndPoint(ptbs, pted)
                re.data.Add(ConstructGraphy(ptbs, pted))
            Else
                Dim pto As PointDouble = GetOriginPtByMbr(BasePT.DblMbr)
                Dim br As Double = GetRadiusByMbr(BasePT.DblMbr)
                Dim r1, r2 As Double
                r1 = 360 - (CType(BasePT, ArcBlock).EndAng)
                r2 = 360 - (CType(BasePT, ArcBlock).StartAng)
                re.data.Add(ConstructGraphy(pto, br, r1, r2))
            End If
            BasePT = NextObj

        Next
        If firstObj Is Nothing Then
            If TypeOf BasePT Is PolyLineBlock Then
                Dim ptbs, pted As New PointDouble
                BasePT.GetBegEndPoint(ptbs, pted)
                re.data.Add(ConstructGraphy(ptbs, pted))
            Else
                Dim pto As PointDouble = GetOriginPtByMbr(BasePT.DblMbr)
                Dim br As Double = GetRadiusByMbr(BasePT.DblMbr)
                Dim r1, r2 As Double
                r1 = 360 - (CType(BasePT, ArcBlock).EndAng)
                r2 = 360 - (CType(BasePT, ArcBlock).StartAng)
                re.data.Add(ConstructGraphy(pto, br, r1, r2))
            End If
        Else


            Dim ptReally As New PointDouble
            Dim bpts1, bpte1 As PointDouble
            Dim bpts2, bpte2 As PointDouble
            BasePT.GetBegEndPoint(bpts1, bpte1)
            firstObj.GetBegEndPoint(bpts2, bpte2)
            If IsSamePoint(bpts1, bpts2) Or IsSamePoint(bpts1, bpte2) Then
                ptReally = bpts1
            Else
                ptReally = bpte1
            End If
            Dim resObj2 As GraphicsBlock = Nothing
            If UnionTowObj(BasePT, firstObj, ptReally, resObj2) Then
                BasePT = resObj2
                If TypeOf BasePT Is PolyLineBlock Then
                    Dim ptbs, pted As New PointDouble
                    BasePT.GetBegEndPoint(ptbs, pted)
                    re.data.Add(ConstructGraphy(ptbs, pted))
                Else
                    Dim pto As PointDouble = GetOriginPtByMbr(BasePT.DblMbr)
                    Dim br As Double = GetRadiusByMbr(BasePT.DblMbr)
                    Dim r1, r2 As Double
                    r1 = 360 - (CType(BasePT, ArcBlock).EndAng)
                    r2 = 360 - (CType(BasePT, ArcBlock).StartAng)
                    re.data.Add(ConstructGraphy(pto, br, r1, r2))
                End If
                re.data.Remove(1)
            Else
                If TypeOf BasePT Is PolyLineBlock Then
                    Dim ptbs, pted As New PointDouble
                    BasePT.GetBegEndPoint(ptbs, pted)
                    re.data.Add(ConstructGraphy(ptbs, pted))
                Else
                    Dim pto As PointDouble = GetOriginPtByMbr(BasePT.DblMbr)
                    Dim br As Double = GetRadiusByMbr(BasePT.DblMbr)
                    Dim r1, r2 As Double
                    r1 = 360 - (CType(BasePT, ArcBlock).EndAng)
                    r2 = 360 - (CType(BasePT, ArcBlock).StartAng)
                    re.data.Add(ConstructGraphy(pto, br, r1, r2))
                End If

            End If


        End If
        re.DblMbr = Obj.DblMbr
        reObj = re
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub UionObjToUnion1(ByVal CadObj As CadCore, ByVal Obj As GraphicsBlock, ByRef reObj As GraphicsBlock)
        If Obj Is Nothing Then Exit Sub
        If Not TypeOf Obj Is UnionBlock Then reObj = Obj : Exit Sub

        Dim re As New UnionBlock
        Dim ps() As PointDouble = Nothing
        Dim Ptobj As GraphicsBlock = Nothing
        Dim NextObj As GraphicsBlock = Nothing
        Dim firstObj As GraphicsBlock = Nothing
        Dim LastObj As GraphicsBlock = Nothing

        Dim BasePT As GraphicsBlock = Nothing

        ' Same fold-and-emit walk as UionObjToUnion, with two differences. A merge is kept only
        ' when the merged block has the same ObjCode as the running piece. Every emitted copy also
        ' carries ObjCode, PatternCode and PenCode over from its source.
        BasePT = CType(CType(Obj, UnionBlock).data(1), GraphicsBlock)
        '计算第一个点
        Dim Next1 As Integer
        Dim Last1 As Integer = 0

        Last1 = CType(Obj, UnionBlock).data.Count
        For Next1 = 2 To Last1
            NextObj = CType(CType(Obj, UnionBlock).data(Next1), GraphicsBlock)
            Dim resObj As GraphicsBlock = Nothing
            '图形对象
            Dim bpts1, bpte1 As PointDouble
            Dim bpts2, bpte2 As PointDouble
            Dim ptReally As New PointDouble
            BasePT.GetBegEndPoint(bpts1, bpte1)
            NextObj.GetBegEndPoint(bpts2, bpte2)
            ' There is no empty-point fallback here. If BasePT's start does not touch NextObj, its
            ' end is passed as the joint even when neither end touches, so the outcome rests on
            ' UnionTowObj alone.
            If IsSamePoint(bpts1, bpts2) Or IsSamePoint(bpts1, bpte2) Then
                ptReally = bpts1
            Else
                ptReally = bpte1
            End If
            If UnionTowObj(BasePT, NextObj, ptReally, resObj) Then
                ' A merge whose result has a different ObjCode is discarded and handled like a
                ' failed merge: BasePT is emitted and NextObj starts a new piece.
                If BasePT.ObjCode = resObj.ObjCode Then
                    BasePT = resObj
                    Continue For
                End If
            End If
            If firstObj Is Nothing Then firstObj = BasePT
            If TypeOf BasePT Is PolyLineBlock Then
                Dim ptbs, pted As New PointDouble
                BasePT.GetBegEndPoint(ptbs, pted)
                Dim Gp As GraphicsBlock = ConstructGraphy(ptbs, pted)
                ' Copy the codes so the rebuilt piece keeps the source's ObjCode, PatternCode and
                ' PenCode; ConstructGraphy alone builds only the geometry.
                Gp.ObjCode = BasePT.ObjCode
                Gp.PatternCode = BasePT.PatternCode
                Gp.PenCode = BasePT.PenCode
                re.data.Add(Gp)
            Else
                Dim pto As PointDouble = GetOriginPtByMbr(BasePT.DblMbr)
                Dim br As Double = GetRadiusByMbr(BasePT.DblMbr)
                Dim r1, r2 As Double
                r1 = 360 - (CType(BasePT, ArcBlock).EndAng)
                r2 = 360 - (CType(BasePT, ArcBlock).StartAng)
                Dim Gp As GraphicsBlock = ConstructGraphy(pto, br, r1, r2)
                Gp.ObjCode = BasePT.ObjCode
                Gp.PatternCode = BasePT.PatternCode
                Gp.PenCode = BasePT.PenCode
                re.data.Add(Gp)
            End If
            BasePT = NextObj

        Next
        If firstObj Is Nothing Then
            If TypeOf BasePT Is PolyLineBlock Then
                Dim ptbs, pted As New PointDouble
                BasePT.GetBegEndPoint(ptbs, pted)
                Dim Gp As GraphicsBlock = ConstructGraphy(ptbs, pted)
                Gp.ObjCode = BasePT.ObjCode
                Gp.PatternCode = BasePT.PatternCode
                Gp.PenCode = BasePT.PenCode
                re.data.Add(Gp)
            Else
                Dim pto As PointDouble = GetOriginPtByMbr(BasePT.DblMbr)
                Dim br As Double = GetRadiusByMbr(BasePT.DblMbr)
                Dim r1, r2 As Double
                r1 = 360 - (CType(BasePT, ArcBlock).EndAng)
                r2 = 360 - (CType(BasePT, ArcBlock).StartAng)
                Dim Gp As GraphicsBlock = ConstructGraphy(pto, br, r1, r2)
                Gp.ObjCode = BasePT.ObjCode
                Gp.PatternCode = BasePT.PatternCode
                Gp.PenCode = BasePT.PenCode
                re.data.Add(Gp)
            End If
        Else


            Dim ptReally As New PointDouble
            Dim bpts1, bpte1 As PointDouble
            Dim bpts2, bpte2 As PointDouble
            BasePT.GetBegEndPoint(bpts1, bpte1)
            firstObj.GetBegEndPoint(bpts2, bpte2)
            If IsSamePoint(bpts1, bpts2) Or IsSamePoint(bpts1, bpte2) Then
                ptReally = bpts1
            Else
                ptReally = bpte1
            End If
            Dim resObj2 As GraphicsBlock = Nothing
            ' AndAlso keeps resObj2 from being read when UnionTowObj fails. The closing merge also
            ' requires a matching ObjCode before it replaces the first emitted copy.
            If UnionTowObj(BasePT, firstObj, ptReally, resObj2) AndAlso BasePT.ObjCode = resObj2.ObjCode Then
                BasePT = resObj2
                If TypeOf BasePT Is PolyLineBlock Then
                    Dim ptbs, pted As New PointDouble
                    BasePT.GetBegEndPoint(ptbs, pted)
                    Dim Gp As GraphicsBlock = ConstructGraphy(ptbs, pted)
                    Gp.ObjCode = BasePT.ObjCode
                    Gp.PatternCode = BasePT.PatternCode
                    Gp.PenCode = BasePT.PenCode
                    re.data.Add(Gp)
                Else
                    Dim pto As PointDouble = GetOriginPtByMbr(BasePT.DblMbr)
                    Dim br As Double = GetRadiusByMbr(BasePT.DblMbr)
                    Dim r1, r2 As Double
                    r1 = 360 - (CType(BasePT, ArcBlock).EndAng)
                    r2 = 360 - (CType(BasePT, ArcBlock).StartAng)
                    Dim Gp As GraphicsBlock = ConstructGraphy(pto, br, r1, r2)
                    Gp.ObjCode = BasePT.ObjCode
                    Gp.PatternCode = BasePT.PatternCode
                    Gp.PenCode = BasePT.PenCode
                    re.data.Add(Gp)
                End If
                re.data.Remove(1)
            Else
                If TypeOf BasePT Is PolyLineBlock Then
                    Dim ptbs, pted As New PointDouble
                    BasePT.GetBegEndPoint(ptbs, pted)
                    Dim Gp As GraphicsBlock = ConstructGraphy(ptbs, pted)
                    Gp.ObjCode = BasePT.ObjCode
                    Gp.PatternCode = BasePT.PatternCode
                    Gp.PenCode = BasePT.PenCode
                    re.data.Add(Gp)
                Else
                    Dim pto As PointDouble = GetOriginPtByMbr(BasePT.DblMbr)
                    Dim br As Double = GetRadiusByMbr(BasePT.DblMbr)
                    Dim r1, r2 As Double
                    r1 = 360 - (CType(BasePT, ArcBlock).EndAng)
                    r2 = 360 - (CType(BasePT, ArcBlock).StartAng)
                    Dim Gp As GraphicsBlock = ConstructGraphy(pto, br, r1, r2)
                    Gp.ObjCode = BasePT.ObjCode
                    Gp.PatternCode = BasePT.PatternCode
                    Gp.PenCode = BasePT.PenCode
                    re.data.Add(Gp)
                End If

            End If


        End If
        re.DblMbr = Obj.DblMbr
        reObj = re
    End Sub


#End Region

End Class
