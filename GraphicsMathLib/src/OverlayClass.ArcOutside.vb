' Splits an arc at the places where a boundary object crosses it, and rebuilds as new arcs the
' pieces that pass a per-piece test. ArcNotOverLayGraphy builds a list of break points. The list
' starts with the arc's two endpoints and adds the arc's crossings with the boundary's polyline
' segments or arcs. OrderArc then arranges the list, and each neighbouring pair is tested through
' its midpoint with IsOnObjPath and LayerObjectClass.IsVisible. Kept pairs go to UnionArc, whose
' output is read two values at a time and handed to LayerObjectClass.ConstructGraphy.
' GetAreaBitValue is a separate helper that encodes where a point lies against a bounding
' rectangle.
Option Strict On
Option Explicit On
Imports CadLib
Imports System.Drawing.Drawing2D

Partial Public Class OverlayClass

    '20221026支护区覆盖取反拼接圆--至少有一个图元不在支持区内
    Public Shared Sub ArcNotOverLayGraphy(ByVal ArcObj As ArcBlock, ByVal obj As GraphicsBlock, ByVal Path As GraphicsPath, _
                                       ByVal IsLineOver As Boolean, ByRef ArcObjs() As ArcBlock)
        ' With no boundary object the arc is not split, and the output is a one-element array
        ' holding ArcObj itself.
        If obj Is Nothing Then
            '新建一个一样的图元
            ReDim ArcObjs(0)
            ArcObjs(0) = ArcObj
            Exit Sub
        End If
        ' From here on, every early Exit Sub hands the caller Nothing, meaning no piece of the arc
        ' is returned.
        ArcObjs = Nothing
        Dim OriginPt As PointDouble = ComponentMath.GetOriginPtByMbr(ArcObj.DblMbr)
        Dim dblRadiu As Double = ComponentMath.GetRadiusByMbr(ArcObj.DblMbr)
        ' Start and end are mirrored and swapped: StartAng 30 and EndAng 90 give dblStartAng 270
        ' and dblEndAng 330. Every IsBreakArc and intersection call below uses this mirrored
        ' range, and boundary arcs get the same conversion.
        Dim dblStartAng As Double = 360 - ArcObj.EndAng
        Dim dblEndAng As Double = 360 - ArcObj.StartAng

#Region "获取图元的头和尾在弧线上的点"

        Dim bpt As PointDouble = Nothing
        Dim ept As PointDouble = Nothing
        ' bpt and ept seed each break-point list below, and crossings that coincide with them are
        ' filtered out, so no zero-length piece starts at an endpoint.
        bpt = ComponentMath.GetExtendPt(OriginPt, dblStartAng, dblRadiu)
        ept = ComponentMath.GetExtendPt(OriginPt, dblEndAng, dblRadiu)
        Dim PtArray(1) As PointDouble
        PtArray(0) = bpt
        PtArray(1) = ept


#End Region

        '获取图元顶点和弧线交点
        If PtArray Is Nothing = True Then Exit Sub
        If TypeOf obj Is PolyLineBlock Then
            '多短线
            Dim BreakPointArraySt(1) As PointDouble
            BreakPointArraySt(0) = PtArray(0)
            BreakPointArraySt(1) = PtArray(1)
            Dim pspolyline As PointDouble() = CType(obj, PolyLineBlock).ps
            ' Walks each segment between consecutive vertices; a polyline with fewer than two
            ' points has no segments, leaving only the two seeded endpoints.
            For i As Integer = 0 To pspolyline.Length - 1 - 1
                Dim tmpArray() As PointDouble = Nothing
                Call ComponentMath.GetArcLineIntersectPt(pspolyline(i), pspolyline(i + 1), OriginPt, dblRadiu, dblStartAng, dblEndAng, tmpArray)
                If tmpArray Is Nothing Then Continue For
                ' A segment that yields fewer than two intersection points contributes nothing, so
                ' a single crossing or touch on a segment is never used as a break point.
                If tmpArray.Length < 2 Then Continue For
                For j As Integer = 0 To tmpArray.Length - 1
                    ' A candidate is kept only if it lies within the arc's mirrored angular range
                    ' and on the segment itself.
                    If ComponentMath.IsBreakArc(OriginPt, dblRadiu, dblStartAng, dblEndAng, tmpArray(j)) = True Then
                        If ComponentMath.IsBreakLine(pspolyline(i), pspolyline(i + 1), tmpArray(j)) = True Then
                            ' Or evaluates both comparisons; a match with either endpoint discards
                            ' the point.
                            If ComponentMath.IsSamePoint(tmpArray(j), PtArray(0)) = True Or ComponentMath.IsSamePoint(tmpArray(j), PtArray(1)) = True Then
                                Continue For
                            End If
                            If BreakPointArraySt Is Nothing = True Then
                                ReDim BreakPointArraySt(0)
                            Else
                                ' ReDim Preserve to upper bound Length grows the array by one:
                                ' with 2 elements it becomes 3, and the crossing goes into index
                                ' 2.
                                ReDim Preserve BreakPointArraySt(BreakPointArraySt.Length)
                            End If
                            BreakPointArraySt(BreakPointArraySt.Length - 1) = tmpArray(j)
                        End If
                    End If
                Next
            Next
            If BreakPointArraySt Is Nothing Then
                '20211018 判断是否可见
                If LayerObjectClass.IsVisible(obj, bpt) = True Then
                    Exit Sub
                End If
                ReDim ArcObjs(0)
                ArcObjs(0) = ArcObj
            Else
                ' The loop below treats neighbours k and k+1 as the two ends of one sub-arc, so it
                ' depends on OrderArc leaving the points in sequence along ArcObj.
                Call OrderArc(BreakPointArraySt, ArcObj)
                '求单个跟线相交的头和尾是在内部还是外部
                Dim tempMidPt As PointDouble = Nothing
                Dim midarray() As PointDouble = Nothing
                For k As Integer = 0 To BreakPointArraySt.Length - 2
                    tempMidPt = GetMidPt(ArcObj, BreakPointArraySt(k), BreakPointArraySt(k + 1))
                    Dim RetPoint As PointDouble = Nothing
                    ' Each sub-arc is judged at its GetMidPt midpoint. If IsOnObjPath reports it
                    ' is not on the boundary, a visible RetPoint drops it. If it is on the
                    ' boundary, it is kept only when IsLineOver is True.
                    If IsOnObjPath(obj, BreakPointArraySt(k), BreakPointArraySt(k + 1), tempMidPt, RetPoint) = False Then
                        If LayerObjectClass.IsVisible(obj, RetPoint) = True Then
                            '不在区域,不在图元上,为外部
                            Continue For
                        End If
                    Else
                        If IsLineOver = False Then
                            Continue For
                        End If
                    End If
                    ' midarray holds kept pieces as flat start/end pairs: the first ReDim gives 2
                    ' slots, and each later one adds 2 (length 2 becomes 4, written at indices 2
                    ' and 3).
                    If midarray Is Nothing Then
                        ReDim midarray(1)
                    Else
                        ReDim Preserve midarray(midarray.Length + 1)
                    End If
                    midarray(midarray.Length - 2) = BreakPointArraySt(k)
                    midarray(midarray.Length - 1) = BreakPointArraySt(k + 1)
                Next
                ' No piece survived the tests, so ArcObjs stays Nothing.
                If midarray Is Nothing = True Then Exit Sub
                Dim ArcPtArray() As Double = Nothing
                ' UnionArc merges the kept pairs around OriginPt; its numeric output is consumed
                ' two values at a time, and each pair, with the centre and radius, yields one new
                ' ArcBlock.
                Call UnionArc(midarray, OriginPt, ArcPtArray)
                For k As Integer = 0 To ArcPtArray.Length - 1 Step 2
                    If ArcObjs Is Nothing Then
                        ReDim ArcObjs(0)
                    Else
                        ' Upper bound Length - 1 + 1 equals Length, so each new arc extends
                        ' ArcObjs by exactly one slot.
                        ReDim Preserve ArcObjs(ArcObjs.Length - 1 + 1)
                    End If
                    ArcObjs(ArcObjs.Length - 1) = CType(LayerObjectClass.ConstructGraphy(OriginPt, dblRadiu, ArcPtArray(k), ArcPtArray(k + 1)), ArcBlock)
                Next
            End If
        ElseIf TypeOf obj Is UnionBlock Then
            '合并图元
            Dim tempobj As GraphicsBlock = Nothing
            ' The union's data collection is indexed from 1. Members are handled one at a time,
            ' and their resulting arcs are appended to ArcObjs without being merged with one
            ' another.
            For i As Integer = 1 To CType(obj, UnionBlock).data.Count
                tempobj = CType(CType(obj, UnionBlock).data(i), GraphicsBlock)
                If TypeOf tempobj Is PolyLineBlock Then
                    ' Each member starts its own break-point list from the two endpoints, so
                    ' crossings with one member never split the pieces tested for another.
                    Dim BreakPointArraySt(1) As PointDouble
                    BreakPointArraySt(0) = PtArray(0)
                    BreakPointArraySt(1) = PtArray(1)
                    Dim pspolyline As PointDouble() = CType(tempobj, PolyLineBlock).ps
                    For j As Integer = 0 To pspolyline.Length - 1 - 1
                        Dim tmpArray() As PointDouble = Nothing
                        Call ComponentMath.GetArcLineIntersectPt(pspolyline(j), pspolyline(j + 1), OriginPt, dblRadiu, dblStartAng, dblEndAng, tmpArray)
                        If tmpArray Is Nothing Then Continue For
                        If tmpArray.Length < 2 Then Continue For
                        For k As Integer = 0 To tmpArray.Length - 1
                            If ComponentMath.IsBreakArc(OriginPt, dblRadiu, dblStartAng, dblEndAng, tmpArray(k)) = True Then
                                If ComponentMath.IsBreakLine(pspolyline(j), pspolyline(j + 1), tmpArray(k)) Then
                                    If ComponentMath.IsSamePoint(tmpArray(k), PtArray(0)) = True Or ComponentMath.IsSamePoint(tmpArray(k), PtArray(1)) = True Then
                                        Continue For
                                    End If
                                    If BreakPointArraySt Is Nothing = True Then
                                        ReDim BreakPointArraySt(0)
                                    Else
                                        ReDim Preserve BreakPointArraySt(BreakPointArraySt.Length)
                                    End If
                                    BreakPointArraySt(BreakPointArraySt.Length - 1) = tmpArray(k)
                                End If
                            End If
                        Next
                    Next
                    ' Unlike the top-level polyline branch, a member with no crossings gets no
                    ' special check: its two seeded endpoints still form one piece that is tested.
                    Call OrderArc(BreakPointArraySt, ArcObj)
                    '求单个跟线相交的头和尾是在内部还是外部
                    Dim tempMidPt As PointDouble = Nothing
                    Dim midarray() As PointDouble = Nothing
                    For k As Integer = 0 To BreakPointArraySt.Length - 2
                        tempMidPt = GetMidPt(ArcObj, BreakPointArraySt(k), BreakPointArraySt(k + 1))
                        Dim RetPoint As PointDouble = Nothing
                        ' The piece is classified against the whole union obj, not just the
                        ' current member tempobj.
                        If IsOnObjPath(obj, BreakPointArraySt(k), BreakPointArraySt(k + 1), tempMidPt, RetPoint) = False Then
                            If LayerObjectClass.IsVisible(obj, RetPoint) = True Then
                                '不在区域,不在图元上,为外部
                                Continue For
                            End If
                        Else
                            If IsLineOver = False Then
                                Continue For
                            End If
                        End If
                        If midarray Is Nothing Then
                            ReDim midarray(1)
                        Else
                            ReDim Preserve midarray(midarray.Length + 1)
                        End If
                        midarray(midarray.Length - 2) = BreakPointArraySt(k)
                        midarray(midarray.Length - 1) = BreakPointArraySt(k + 1)
                    Next
                    ' A member with no kept pieces is skipped; the fallback after the loop handles
                    ' the case where no member yields anything.
                    If midarray Is Nothing Then Continue For
                    Dim ArcPtArray() As Double = Nothing
                    Call UnionArc(midarray, OriginPt, ArcPtArray)
                    For k As Integer = 0 To ArcPtArray.Length - 1 Step 2
                        If ArcObjs Is Nothing Then
                            ReDim ArcObjs(0)
                        Else
                            ReDim Preserve ArcObjs(ArcObjs.Length - 1 + 1)
                        End If
                        ArcObjs(ArcObjs.Length - 1) = CType(LayerObjectClass.ConstructGraphy(OriginPt, dblRadiu, ArcPtArray(k), ArcPtArray(k + 1)), ArcBlock)
                    Next
                Else
                    '获取圆弧的中心和半径
                    Dim RoundOriginPt As PointDouble = Nothing
                    ' The centre is the middle of the member arc's bounding rectangle and the
                    ' radius is half its width: XMin 0, XMax 10, YMin 0, YMax 10 give centre (5,5)
                    ' and radius 5.
                    RoundOriginPt.X = (CType(tempobj, ArcBlock).DblMbr.XMax + CType(tempobj, ArcBlock).DblMbr.XMin) / 2
                    RoundOriginPt.Y = (CType(tempobj, ArcBlock).DblMbr.YMax + CType(tempobj, ArcBlock).DblMbr.YMin) / 2
                    Dim RoundRadiu As Double = Math.Abs((CType(tempobj, ArcBlock).DblMbr.XMax - CType(tempobj, ArcBlock).DblMbr.XMin) / 2)
                    Dim RoundStart As Double = 360 - CType(tempobj, ArcBlock).EndAng
                    Dim RoundEnd As Double = 360 - CType(tempobj, ArcBlock).StartAng
                    Dim BreakPointArraySt(1) As PointDouble
                    BreakPointArraySt(0) = PtArray(0)
                    BreakPointArraySt(1) = PtArray(1)
                    If BreakPointArraySt Is Nothing Then Continue For
                    ' IsArcParallel is called with 2 as its last argument, as in the single-arc
                    ' branch. When it returns False the two circles are intersected. Otherwise the
                    ' member's own begin and end points become the candidates.
                    If Not ComponentMath.IsArcParallel(OriginPt, dblRadiu, dblStartAng, dblEndAng, RoundOriginPt, RoundRadiu, 2) Then
                        Dim tmpArray() As PointDouble = Nothing
                        Call ComponentMath.GetTowArcIntersectPt(OriginPt, dblRadiu, RoundOriginPt, RoundRadiu, tmpArray)
                        ' Fewer than two circle intersections make this member contribute nothing;
                        ' there is no per-member visibility fallback here, unlike the standalone
                        ' arc branch.
                        If tmpArray Is Nothing Then Continue For
                        If tmpArray.Length < 2 Then Continue For
                        For k As Integer = 0 To tmpArray.Length - 1
                            If ComponentMath.IsBreakArc(OriginPt, dblRadiu, dblStartAng, dblEndAng, tmpArray(k)) Then
                                Dim dblstart As Double = 360 - CType(tempobj, ArcBlock).EndAng
                                Dim dblEnd As Double = 360 - CType(tempobj, ArcBlock).StartAng
                                ' A crossing counts only if it lies within both arcs' mirrored
                                ' angular ranges and differs from ArcObj's endpoints.
                                If ComponentMath.IsBreakArc(RoundOriginPt, RoundRadiu, dblstart, dblEnd, tmpArray(k)) = True Then
                                    If ComponentMath.IsSamePoint(tmpArray(k), PtArray(0)) = True Or ComponentMath.IsSamePoint(tmpArray(k), PtArray(1)) = True Then
                                        Continue For
                                    End If
                                    If BreakPointArraySt Is Nothing Then
                                        ReDim BreakPointArraySt(0)
                                    Else
                                        ReDim Preserve BreakPointArraySt(BreakPointArraySt.Length)
                                    End If
                                    BreakPointArraySt(BreakPointArraySt.Length - 1) = tmpArray(k)
                                End If
                            End If
                        Next
                    Else
                        Dim FArray(1) As PointDouble
                        ' In the parallel case, each member endpoint that lies on both arcs and
                        ' differs from the seeded endpoints is appended.
                        tempobj.GetBegEndPoint(FArray(0), FArray(1))
                        For k As Integer = 0 To FArray.Length - 1
                            If ComponentMath.IsBreakArc(OriginPt, dblRadiu, dblStartAng, dblEndAng, FArray(k)) Then
                                If ComponentMath.IsBreakArc(RoundOriginPt, RoundRadiu, RoundStart, RoundEnd, FArray(k)) = True Then
                                    If ComponentMath.IsSamePoint(FArray(k), BreakPointArraySt(0)) = True Or ComponentMath.IsSamePoint(FArray(k), BreakPointArraySt(1)) = True Then
                                        Continue For
                                    End If
                                    ' The list already holds the two seeded endpoints here, so it
                                    ' is grown by one without a Nothing check.
                                    ReDim Preserve BreakPointArraySt(BreakPointArraySt.Length)
                                    BreakPointArraySt(BreakPointArraySt.Length - 1) = FArray(k)
                                End If
                            End If
                        Next
                    End If
                    If BreakPointArraySt Is Nothing Then Continue For
                    ' From here on, the per-piece test and arc construction repeat the polyline
                    ' steps for this member.
                    Call OrderArc(BreakPointArraySt, ArcObj)
                    '求单个跟线相交的头和尾是在内部还是外部
                    Dim tempMidPt As PointDouble = Nothing
                    Dim midarray() As PointDouble = Nothing
                    For k As Integer = 0 To BreakPointArraySt.Length - 2
                        tempMidPt = GetMidPt(ArcObj, BreakPointArraySt(k), BreakPointArraySt(k + 1))
                        Dim RetPoint As PointDouble = Nothing
                        If IsOnObjPath(obj, BreakPointArraySt(k), BreakPointArraySt(k + 1), tempMidPt, RetPoint) = False Then
                            If LayerObjectClass.IsVisible(obj, RetPoint) = True Then
                                '不在区域,不在图元上,为外部
                                Continue For
                            End If
                        Else
                            If IsLineOver = False Then
                                Continue For
                            End If
                        End If
                        If midarray Is Nothing Then
                            ReDim midarray(1)
                        Else
                            ReDim Preserve midarray(midarray.Length + 1)
                        End If
                        midarray(midarray.Length - 2) = BreakPointArraySt(k)
                        midarray(midarray.Length - 1) = BreakPointArraySt(k + 1)
                    Next
                    If midarray Is Nothing Then Continue For
                    Dim ArcPtArray() As Double = Nothing
                    Call UnionArc(midarray, OriginPt, ArcPtArray)
                    For k As Integer = 0 To ArcPtArray.Length - 1 Step 2
                        If ArcObjs Is Nothing Then
                            ReDim ArcObjs(0)
                        Else
                            ReDim Preserve ArcObjs(ArcObjs.Length - 1 + 1)
                        End If
                        ArcObjs(ArcObjs.Length - 1) = CType(LayerObjectClass.ConstructGraphy(OriginPt, dblRadiu, ArcPtArray(k), ArcPtArray(k + 1)), ArcBlock)
                    Next
                End If
            Next
            ' No member produced any arc. If the boundary reports bpt as visible the result stays
            ' Nothing; otherwise the whole input arc is returned.
            If ArcObjs Is Nothing = True Then
                '20211018 判断是否可见
                If LayerObjectClass.IsVisible(obj, bpt) = True Then
                    Exit Sub
                End If
                ReDim ArcObjs(0)
                ArcObjs(0) = ArcObj
            Else

            End If
        ElseIf TypeOf obj Is ArcBlock Then
            '弧线
            '获取圆弧的中心和半径
            Dim RoundOriginPt As PointDouble = Nothing
            ' The boundary arc's centre and radius are derived from its rectangle in the same way
            ' as for union members.
            RoundOriginPt.X = (CType(obj, ArcBlock).DblMbr.XMax + CType(obj, ArcBlock).DblMbr.XMin) / 2
            RoundOriginPt.Y = (CType(obj, ArcBlock).DblMbr.YMax + CType(obj, ArcBlock).DblMbr.YMin) / 2
            Dim RoundRadiu As Double = Math.Abs((CType(obj, ArcBlock).DblMbr.XMax - CType(obj, ArcBlock).DblMbr.XMin) / 2)
            Dim RoundStart As Double = 360 - CType(obj, ArcBlock).EndAng
            Dim RoundEnd As Double = 360 - CType(obj, ArcBlock).StartAng
            Dim BreakPointArraySt(1) As PointDouble
            BreakPointArraySt(0) = PtArray(0)
            BreakPointArraySt(1) = PtArray(1)
            ' For non-parallel circles, each intersection that lies on both arcs and is not one of
            ' ArcObj's endpoints becomes a break point.
            If Not ComponentMath.IsArcParallel(OriginPt, dblRadiu, dblStartAng, dblEndAng, RoundOriginPt, RoundRadiu, 2) Then
                '非平行两个圆的交点
                Dim tmpArray() As PointDouble = Nothing
                Call ComponentMath.GetTowArcIntersectPt(OriginPt, dblRadiu, RoundOriginPt, RoundRadiu, tmpArray)
                ' With fewer than two circle intersections nothing splits the arc, so, as in the
                ' union case, bpt decides between Nothing and the input arc itself.
                If tmpArray Is Nothing OrElse tmpArray.Length < 2 Then
                    If LayerObjectClass.IsVisible(obj, bpt) = False Then
                        ReDim ArcObjs(0)
                        ArcObjs(0) = ArcObj
                    End If
                    Exit Sub
                End If
                For i As Integer = 0 To tmpArray.Length - 1
                    If ComponentMath.IsBreakArc(OriginPt, dblRadiu, dblStartAng, dblEndAng, tmpArray(i)) Then
                        Dim dblstart As Double = 360 - CType(obj, ArcBlock).EndAng
                        Dim dblEnd As Double = 360 - CType(obj, ArcBlock).StartAng
                        If ComponentMath.IsBreakArc(RoundOriginPt, RoundRadiu, dblstart, dblEnd, tmpArray(i)) = True Then
                            If ComponentMath.IsSamePoint(tmpArray(i), PtArray(0)) = True Or ComponentMath.IsSamePoint(tmpArray(i), PtArray(1)) = True Then
                                Continue For
                            End If
                            If BreakPointArraySt Is Nothing Then
                                ReDim BreakPointArraySt(0)
                            Else
                                ReDim Preserve BreakPointArraySt(BreakPointArraySt.Length)
                            End If
                            BreakPointArraySt(BreakPointArraySt.Length - 1) = tmpArray(i)
                        End If
                    End If
                Next
            Else
                '平行的两个圆交点
                Dim FArray(1) As PointDouble
                ' For parallel arcs, the boundary arc's begin and end points are the candidates,
                ' appended when they lie on both angular ranges and differ from the seeded
                ' endpoints.
                obj.GetBegEndPoint(FArray(0), FArray(1))
                For i As Integer = 0 To FArray.Length - 1
                    If ComponentMath.IsBreakArc(OriginPt, dblRadiu, dblStartAng, dblEndAng, FArray(i)) Then
                        If ComponentMath.IsBreakArc(RoundOriginPt, RoundRadiu, RoundStart, RoundEnd, FArray(i)) = True Then
                            If ComponentMath.IsSamePoint(FArray(i), BreakPointArraySt(0)) = True Or ComponentMath.IsSamePoint(FArray(i), BreakPointArraySt(1)) = True Then
                                Continue For
                            End If
                            ReDim Preserve BreakPointArraySt(BreakPointArraySt.Length)
                            BreakPointArraySt(BreakPointArraySt.Length - 1) = FArray(i)
                        End If
                    End If
                Next
            End If
            If BreakPointArraySt Is Nothing Then
                '20211018 判断是否可见
                If LayerObjectClass.IsVisible(obj, bpt) = True Then
                    Exit Sub
                End If
                ReDim ArcObjs(0)
                ArcObjs(0) = ArcObj
            Else
                ' The per-piece test and arc construction from here match the polyline branch,
                ' with obj itself as the boundary.
                Call OrderArc(BreakPointArraySt, ArcObj)
                '求单个跟线相交的头和尾是在内部还是外部
                Dim tempMidPt As PointDouble = Nothing
                Dim midarray() As PointDouble = Nothing
                For i As Integer = 0 To BreakPointArraySt.Length - 2
                    tempMidPt = GetMidPt(ArcObj, BreakPointArraySt(i), BreakPointArraySt(i + 1))
                    Dim RetPoint As PointDouble = Nothing
                    If IsOnObjPath(obj, BreakPointArraySt(i), BreakPointArraySt(i + 1), tempMidPt, RetPoint) = False Then
                        If LayerObjectClass.IsVisible(obj, RetPoint) = True Then
                            '不在区域,不在图元上,为外部
                            Continue For
                        End If
                    Else
                        If IsLineOver = False Then
                            Continue For
                        End If
                    End If
                    If midarray Is Nothing Then
                        ReDim midarray(1)
                    Else
                        ReDim Preserve midarray(midarray.Length + 1)
                    End If
                    midarray(midarray.Length - 2) = BreakPointArraySt(i)
                    midarray(midarray.Length - 1) = BreakPointArraySt(i + 1)
                Next
                ' No kept pieces, so ArcObjs remains Nothing.
                If midarray Is Nothing Then Exit Sub
                Dim ArcPtArray() As Double = Nothing
                Call UnionArc(midarray, OriginPt, ArcPtArray)
                For i As Integer = 0 To ArcPtArray.Length - 1 Step 2
                    If ArcObjs Is Nothing Then
                        ReDim ArcObjs(0)
                    Else
                        ReDim Preserve ArcObjs(ArcObjs.Length - 1 + 1)
                    End If
                    ArcObjs(ArcObjs.Length - 1) = CType(LayerObjectClass.ConstructGraphy(OriginPt, dblRadiu, ArcPtArray(i), ArcPtArray(i + 1)), ArcBlock)
                Next
            End If
        Else
            ' Boundary types other than polyline, union or arc leave ArcObjs as Nothing.
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Returns a code for pt against mbr widened by 1 on every side, as a sum of 1 for left, 2 for
    ''' right, 4 for below YMin and 8 for above YMax. With mbr X 0..10 and Y 0..100, pt (-5, 50)
    ''' gives 1 and pt (20, 200) gives 2+8 = 10. Any point inside the widened box gives 0. The X
    ''' tests exclude each other, as do the Y tests, so 1 and 2 never appear together, nor do 4 and
    ''' 8.
    ''' </summary>
    Public Shared Function GetAreaBitValue(ByVal pt As PointDouble, ByVal mbr As MBRDoubleVar) As Integer
        Dim intBit As Integer = 0
        ' The comparisons are strict, so a point exactly at XMin - 1 still counts as inside on
        ' that side.
        If pt.X < mbr.XMin - 1 Then
            intBit = intBit + 1
        Else
            If pt.X > mbr.XMax + 1 Then
                intBit = intBit + 2
            Else
                intBit = intBit + 0
            End If
        End If
        If pt.Y < mbr.YMin - 1 Then
            intBit = intBit + 4
        Else
            If pt.Y > mbr.YMax + 1 Then
                intBit = intBit + 8
            Else
                intBit = intBit + 0
            End If
        End If
        GetAreaBitValue = intBit
    End Function

End Class
