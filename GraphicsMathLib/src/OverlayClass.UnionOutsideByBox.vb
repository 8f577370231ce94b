' Splits each line and arc of a group figure (UnioObj) at the points where it meets a second
' figure (obj), and returns the pieces that survive the overlay as new line and arc objects. If
' the two overall MBRs do not overlap, every line and arc element is returned whole. Otherwise
' each element goes through the same steps: its own end points seed a break list, crossings with
' obj are added, the list is sorted along the element, and each piece between neighbouring breaks
' is kept or dropped by testing its midpoint with IsOnObjPath, IsVisible and IsLineOver. The kept
' pieces are merged by UnionLine or UnionArc and appended to the shared LineObjs and ArcObjs
' outputs. mbrcol1 is indexed in step with UnioObj.data. mbrcol2 is indexed by obj's polyline
' segments or by its group members, depending on obj's type.
Imports System.Drawing.Drawing2D
Imports CadLib

Partial Public Class OverlayClass


    ''' <summary>
    ''' 求元类不重叠图形
    ''' </summary>
    ''' <param name="UnioObj">遍历矢量化后的图元集合[UnioObj]</param>
    ''' <param name="mbr1">[UnioObj]外围矩形</param>
    ''' <param name="mbrcol1">[UnioObj]单个图元外围矩形</param>
    ''' <param name="obj">转置相交后新图元[obj]</param>
    ''' <param name="mbr2">[obj]外围矩形</param>
    ''' <param name="mbrcol2">[obj]单个图元外围矩形集合</param>
    ''' <param name="Path">新图元 [obj]的图形路径</param>
    ''' <param name="IsLineOver">不重叠部分是否选取[UnioObj]中的重叠部分</param>
    ''' <param name="LineObjs">结果返回线对象数组</param>
    ''' <param name="ArcObjs">结果返回圆弧对象数组</param>
    ''' <remarks>
    ''' 考虑到可以不采用不相交模式设计，故采用该办法求不不重叠部分
    ''' 首先求边界相交的情况
    ''' 求重叠部分采用了MBR的思路：已知一个图元，并且已知跟该图元重叠的边界活线，这种情况求它的交点很容易
    ''' </remarks>
    Public Shared Sub UnionNotOverLayGraphy(ByVal UnioObj As UnionBlock, ByVal mbr1 As MBRDoubleVar, ByVal mbrcol1 As Collection, _
                        ByVal obj As GraphicsBlock, ByVal mbr2 As MBRDoubleVar, ByVal mbrcol2 As Collection, _
                        ByVal Path As GraphicsPath, ByVal IsLineOver As Boolean, ByRef LineObjs() As PolyLineBlock, ByRef ArcObjs() As ArcBlock)

        ' A missing obj ends the routine before the outputs are reset, so LineObjs and ArcObjs
        ' come back exactly as the caller passed them. Every later exit leaves the outputs as they
        ' have been built up to that point.
        If obj Is Nothing Then Exit Sub
        ' Both outputs start empty and are grown one slot at a time below. When no piece of a kind
        ' survives, the caller gets Nothing rather than a zero-length array.
        LineObjs = Nothing
        ArcObjs = Nothing

        '如果两个MBR根本没有重叠
        If IsMbrOver(mbr1, mbr2) = False Then
            ' With disjoint overall boxes nothing can cross, so every line and arc element is
            ' copied across by reference, and elements of any other type are dropped. data is
            ' walked from index 1, the base of the collection used here.
            For i As Integer = 1 To UnioObj.data.Count
                Dim UnioObjSelSubObj As GraphicsBlock = UnioObj.data(i)
                If TypeOf (UnioObjSelSubObj) Is PolyLineBlock Then
                    If LineObjs Is Nothing Then
                        ReDim LineObjs(0)
                    Else
                        ' ReDim Preserve with the old length as the new upper bound adds exactly
                        ' one slot. For example, a length of 3 becomes upper bound 3, giving
                        ' length 4, and the new element is stored at Length - 1.
                        ReDim Preserve LineObjs(LineObjs.Length)
                    End If
                    LineObjs(LineObjs.Length - 1) = CType(UnioObjSelSubObj, PolyLineBlock)
                ElseIf TypeOf (UnioObjSelSubObj) Is ArcBlock Then
                    If ArcObjs Is Nothing Then
                        ReDim ArcObjs(0)
                    Else
                        ReDim Preserve ArcObjs(ArcObjs.Length)
                    End If
                    ArcObjs(ArcObjs.Length - 1) = CType(UnioObjSelSubObj, ArcBlock)
                End If
            Next
        Else
            '如果两个MBR 有重叠
            If TypeOf (obj) Is PolyLineBlock Then
                '如果OBJ是线，
                Dim tempPolyLine() As PointDouble = CType(obj, PolyLineBlock).ps
                ' An obj polyline without points stops the whole routine with both outputs still
                ' Nothing, because nothing has been appended yet in this branch.
                If tempPolyLine Is Nothing Then Exit Sub
                Dim UnionObj As GraphicsBlock = Nothing
                ' Each element of UnioObj is handled on its own. Its break points are gathered,
                ' sorted, filtered by midpoint and merged, and the surviving pieces are appended
                ' to the outputs shared across all elements.
                For i As Integer = 1 To UnioObj.data.Count
                    UnionObj = UnioObj.data(i)
                    '如果selObj 包含线
                    If TypeOf (UnionObj) Is PolyLineBlock Then
                        ' The element's two end points seed the break list, so the list always
                        ' holds at least one pair, and an element that crosses nothing is still
                        ' tested as a single piece. Only ps(0) and ps(1) are read, so a union line
                        ' is handled as one two-point segment.
                        Dim IntersPts() As PointDouble = New PointDouble(1) {}
                        IntersPts(0) = CType(UnionObj, PolyLineBlock).ps(0)
                        IntersPts(1) = CType(UnionObj, PolyLineBlock).ps(1)
                        ' mbrcol1.Item(i) is this element's own box. If it misses obj's overall
                        ' box, no crossings are sought and only the seeded end points remain.
                        If IsMbrOver(mbrcol1.Item(i), mbr2) Then
                            ' Walks every segment of the obj polyline, where segment j runs from
                            ' point j to point j + 1. Its box is read from mbrcol2 at the 1-based
                            ' index j + 1, so mbrcol2 must list one box per segment in point
                            ' order.
                            For j As Integer = 0 To tempPolyLine.Length - 2
                                '两种情况，1:只要求对应的图元集合和[obj]存在重叠
                                If IsLineOverMbr(UnionObj, mbrcol2.Item(j + 1)) Then
                                    ' The crossing is computed only after the box test passes. A
                                    ' result that IsPtDblNothing flags means there is no usable
                                    ' crossing, and the next segment is tried.
                                    Dim IntersPt As PointDouble = ComponentMath.GetTowLineIntersecPt(CType(UnionObj, PolyLineBlock).ps(0), CType(UnionObj, PolyLineBlock).ps(1), tempPolyLine(j), tempPolyLine(j + 1))
                                    If ComponentMath.IsPtDblNothing(IntersPt) Then Continue For
                                    ' A crossing that coincides with one of the element's own end
                                    ' points is not added again, because it would otherwise
                                    ' produce a zero-length piece between two equal points.
                                    If ComponentMath.IsSamePoint(IntersPt, IntersPts(0)) = True Or ComponentMath.IsSamePoint(IntersPt, IntersPts(1)) = True Then Continue For
                                    '一个个增加的方式提高了效率
                                    ReDim Preserve IntersPts(IntersPts.Length)
                                    IntersPts(IntersPts.Length - 1) = IntersPt
                                End If
                            Next
                        End If
                        '　把交点集合按照输出线的起点为起点排序
                        OrderLine(IntersPts, CType(UnionObj, PolyLineBlock).ps(0), CType(UnionObj, PolyLineBlock).ps(1))

                        '再在这个集合里面分析，如果Mid点在新的线上，排除掉
                        If IntersPts Is Nothing Then Continue For
                        ' After sorting, each neighbour pair j, j + 1 marks one piece between
                        ' successive breaks. MidPt is one object reused for every pair, and it is
                        ' overwritten at the start of each pass.
                        Dim MidPt As New PointDouble
                        Dim PtCol() As PointDouble = Nothing
                        For j As Integer = 0 To IntersPts.Length - 2
                            ' For a straight piece, the coordinate average is its midpoint: (0,0)
                            ' and (4,2) give (2,1). This single point decides the fate of the
                            ' whole piece.
                            MidPt.X = (IntersPts(j).X + IntersPts(j + 1).X) / 2
                            MidPt.Y = (IntersPts(j).Y + IntersPts(j + 1).Y) / 2

                            Dim TempPt As PointDouble = Nothing
                            ' A piece whose midpoint is off obj's path is dropped when IsVisible
                            ' reports true for the point IsOnObjPath handed back in TempPt. A
                            ' piece lying on obj's path is kept only when IsLineOver is True.
                            ' Every other piece falls through and is recorded.
                            If Not IsOnObjPath(obj, IntersPts(j), IntersPts(j + 1), MidPt, TempPt) Then
                                If LayerObjectClass.IsVisible(obj, TempPt) = True Then
                                    Continue For
                                End If
                            ElseIf IsLineOver = False Then
                                Continue For
                            End If

                            If PtCol Is Nothing Then
                                ' PtCol stores pieces as start/end pairs. The first piece sizes it
                                ' to two slots, and each later one raises the upper bound to
                                ' Length + 1, which adds two slots (2 become 4); the pair then
                                ' fills the last two.
                                ReDim PtCol(1)
                            Else
                                ReDim Preserve PtCol(PtCol.Length + 1)
                            End If
                            '配对返回数组
                            PtCol(PtCol.Length - 2) = IntersPts(j)
                            PtCol(PtCol.Length - 1) = IntersPts(j + 1)
                        Next
                        ' If every piece was filtered out, this element contributes nothing and
                        ' the loop moves to the next element.
                        If PtCol Is Nothing Then Continue For
                        'PtCol数组构造后，返回线数组
                        Dim LinePts() As PointDouble = Nothing
                        ' UnionLine joins the recorded pairs into LinePts. The loop below reads
                        ' LinePts two points at a time as the start and end of each output line,
                        ' so it relies on an even count.
                        Call UnionLine(PtCol, LinePts)
                        For j As Integer = 0 To LinePts.Length - 1 Step 2
                            If LineObjs Is Nothing Then
                                ReDim LineObjs(0)
                            Else
                                ReDim Preserve LineObjs(LineObjs.Length)
                            End If
                            ' Each merged pair becomes a freshly built line from ConstructGraphy,
                            ' not the original element object.
                            LineObjs(LineObjs.Length - 1) = LayerObjectClass.ConstructGraphy(LinePts(j), LinePts(j + 1))
                        Next
                    Else
                        '如果selObj.pt.Length为2时是圆
                        Dim tempPtCenter As PointDouble = ComponentMath.GetOriginPtByMbr(UnionObj.DblMbr)
                        ' The element is handled as an arc, with its centre and radius derived by
                        ' ComponentMath from the element's MBR.
                        Dim tempPtR As Double = ComponentMath.GetRadiusByMbr(UnionObj.DblMbr)
                        ' The stored angles are mirrored and swapped before any arc maths.
                        ' StartAng 30 and EndAng 90 become the range 270 to 330. The same
                        ' conversion feeds the intersection call and every IsBreakArc check below.
                        Dim startAngle As Double = 360 - CType(UnionObj, ArcBlock).EndAng
                        Dim endAngle As Double = 360 - CType(UnionObj, ArcBlock).StartAng
                        Dim tempPt1 As New PointDouble
                        Dim tempPt2 As New PointDouble
                        ' These repeat the mirrored values above and are used only to place the
                        ' arc's two end points.
                        Dim tempMathAng1 As Double = 360 - CType(UnionObj, ArcBlock).EndAng
                        Dim tempMathAng2 As Double = 360 - CType(UnionObj, ArcBlock).StartAng

                        ' The end points are taken from the centre at the two mirrored angles and
                        ' the radius. They seed the break list just as a line's ps(0) and ps(1)
                        ' do.
                        tempPt1 = ComponentMath.GetExtendPt(tempPtCenter, tempMathAng1, tempPtR)
                        tempPt2 = ComponentMath.GetExtendPt(tempPtCenter, tempMathAng2, tempPtR)

                        Dim IntersPts() As PointDouble = New PointDouble(1) {}
                        IntersPts(0) = tempPt1
                        IntersPts(1) = tempPt2

                        If IntersPts Is Nothing Then Continue For
                        ' The box test runs the other way round here. Each obj segment is checked
                        ' against the arc's own box in mbrcol1, not against the segment's box in
                        ' mbrcol2.
                        For j As Integer = 0 To tempPolyLine.Length - 2

                            '!!!OBJ必须是直线
                            If IsLineOverMbr(tempPolyLine(j), tempPolyLine(j + 1), mbrcol1.Item(i)) Then
                                Dim Pts() As PointDouble = Nothing
                                ' GetArcLineIntersectPt fills Pts with candidate crossings of the
                                ' segment and the arc over the mirrored range. A result with fewer
                                ' than two points skips this segment entirely.
                                ComponentMath.GetArcLineIntersectPt(tempPolyLine(j), tempPolyLine(j + 1), tempPtCenter, tempPtR, startAngle, endAngle, Pts)
                                If Pts Is Nothing OrElse Pts.Length < 2 Then Continue For
                                For R = 0 To Pts.Length - 1
                                    ' A candidate becomes a break point only when it passes
                                    ' IsBreakArc for this arc and IsBreakLine for the current
                                    ' segment, and does not match a seeded end point. The Continue
                                    ' For on a match moves to the next candidate, not the next
                                    ' segment.
                                    If ComponentMath.IsBreakArc(tempPtCenter, tempPtR, 360 - CType(UnionObj, ArcBlock).EndAng, 360 - CType(UnionObj, ArcBlock).StartAng, Pts(R)) = True Then
                                        If ComponentMath.IsBreakLine(tempPolyLine(j), tempPolyLine(j + 1), Pts(R)) = True Then
                                            If ComponentMath.IsSamePoint(Pts(R), IntersPts(0)) = True Or ComponentMath.IsSamePoint(Pts(R), IntersPts(1)) = True Then Continue For
                                            '一个个增加的方式提高了效率
                                            ReDim Preserve IntersPts(IntersPts.Length)
                                            IntersPts(IntersPts.Length - 1) = Pts(R)
                                        End If
                                    End If
                                Next

                            End If
                        Next

                        '把交点集合按照输出线的起点为起点排序
                        OrderArc(IntersPts, CType(UnionObj, ArcBlock))

                        '再在这个集合里面分析，如果Mid点在新的线上，排除掉
                        If IntersPts Is Nothing Then Continue For
                        Dim MidPt As New PointDouble
                        Dim PtCol() As PointDouble = Nothing
                        For j As Integer = 0 To IntersPts.Length - 2
                            ' For an arc, the midpoint is found along the arc by GetMidPt instead
                            ' of by averaging coordinates. The chord midpoint of two arc points
                            ' lies off the arc and would test the wrong spot.
                            MidPt = GetMidPt(CType(UnionObj, ArcBlock), IntersPts(j), IntersPts(j + 1))
                            Dim TempPt As PointDouble = Nothing
                            ' The keep/drop decision is the same as in the line case; only the way
                            ' MidPt is found differs.
                            If Not IsOnObjPath(obj, IntersPts(j), IntersPts(j + 1), MidPt, TempPt) Then
                                If LayerObjectClass.IsVisible(obj, TempPt) = True Then
                                    Continue For
                                End If
                            ElseIf IsLineOver = False Then
                                Continue For
                            End If

                            If PtCol Is Nothing Then
                                ReDim PtCol(1)
                            Else
                                ReDim Preserve PtCol(PtCol.Length + 1)
                            End If
                            '配对返回数组
                            PtCol(PtCol.Length - 2) = IntersPts(j)
                            PtCol(PtCol.Length - 1) = IntersPts(j + 1)
                        Next
                        If PtCol Is Nothing Then Continue For
                        ' PtCol=共线点集合，返回数组Points
                        Dim Points As Double() = Nothing
                        ' UnionArc merges the pairs around tempPtCenter and returns plain numbers
                        ' in Points. These are read two at a time and passed with the same centre
                        ' and radius to ConstructGraphy to build each new arc.
                        Call UnionArc(PtCol, tempPtCenter, Points)
                        For j As Integer = 0 To Points.Length - 1 Step 2
                            If ArcObjs Is Nothing Then
                                ReDim ArcObjs(0)
                            Else
                                ReDim Preserve ArcObjs(ArcObjs.Length)
                            End If
                            ArcObjs(ArcObjs.Length - 1) = LayerObjectClass.ConstructGraphy(tempPtCenter, tempPtR, Points(j), Points(j + 1))
                        Next
                    End If
                Next
            ElseIf TypeOf (obj) Is UnionBlock Then
                ' obj is a group here, so every element of UnioObj is compared with every member
                ' of obj. mbrcol2 is indexed by member, 1-based, instead of by segment.
                For i As Integer = 1 To UnioObj.data.Count
                    Dim UnioObjSelSubObj As GraphicsBlock = UnioObj.data(i)
                    ' Empty slots in the element collection are skipped. No other branch checks
                    ' for them.
                    If UnioObjSelSubObj Is Nothing Then Continue For
                    '如果selObj 包含线
                    If TypeOf (UnioObjSelSubObj) Is PolyLineBlock Then
                        Dim IntersPts() As PointDouble = New PointDouble(1) {}
                        IntersPts(0) = CType(UnioObjSelSubObj, PolyLineBlock).ps(0)
                        IntersPts(1) = CType(UnioObjSelSubObj, PolyLineBlock).ps(1)

                        Dim SubObj As GraphicsBlock = Nothing
                        ' A line element is first tested against obj's overall box. Only then is
                        ' each member checked, using the member's own box from mbrcol2.
                        If IsMbrOver(mbrcol1.Item(i), mbr2) Then
                            For j As Integer = 1 To CType(obj, UnionBlock).data.Count
                                SubObj = CType(obj, UnionBlock).data(j)
                                If IsLineOverMbr(UnioObjSelSubObj, mbrcol2(j)) Then
                                    'SubObj为线
                                    If TypeOf (SubObj) Is PolyLineBlock Then
                                        ' A line member is intersected only through its first two
                                        ' points, the same way the element itself is.
                                        Dim IntersPt As PointDouble = ComponentMath.GetTowLineIntersecPt(CType(UnioObjSelSubObj, PolyLineBlock).ps(0), CType(UnioObjSelSubObj, PolyLineBlock).ps(1), CType(SubObj, PolyLineBlock).ps(0), CType(SubObj, PolyLineBlock).ps(1))
                                        If ComponentMath.IsPtDblNothing(IntersPt) Then Continue For
                                        If ComponentMath.IsSamePoint(IntersPt, IntersPts(0)) = True Or ComponentMath.IsSamePoint(IntersPt, IntersPts(1)) = True Then Continue For
                                        '一个个增加的方式提高了效率
                                        ReDim Preserve IntersPts(IntersPts.Length)
                                        IntersPts(IntersPts.Length - 1) = IntersPt
                                    Else
                                        '如果SubObj为圆
                                        Dim tempPtCenter As PointDouble = ComponentMath.GetOriginPtByMbr(SubObj.DblMbr)
                                        ' Any member that is not a PolyLineBlock is cast to
                                        ' ArcBlock. Its centre and radius come from its MBR, and
                                        ' its angles are mirrored as elsewhere.
                                        Dim tempPtR As Double = ComponentMath.GetRadiusByMbr(SubObj.DblMbr)
                                        Dim startAngle As Double = 360 - CType(SubObj, ArcBlock).EndAng
                                        Dim endAngle As Double = 360 - CType(SubObj, ArcBlock).StartAng

                                        Dim Pts() As PointDouble = Nothing
                                        ComponentMath.GetArcLineIntersectPt(CType(UnioObjSelSubObj, PolyLineBlock).ps(0), CType(UnioObjSelSubObj, PolyLineBlock).ps(1), tempPtCenter, tempPtR, startAngle, endAngle, Pts)
                                        If Pts Is Nothing OrElse Pts.Length < 2 Then Continue For
                                        For R = 0 To Pts.Length - 1
                                            If ComponentMath.IsBreakArc(tempPtCenter, tempPtR, 360 - CType(SubObj, ArcBlock).EndAng, 360 - CType(SubObj, ArcBlock).StartAng, Pts(R)) = True Then
                                                ' IntersPts(0) and IntersPts(1) still hold the
                                                ' element's ps(0) and ps(1) at this point, because
                                                ' new break points are only ever appended after
                                                ' them.
                                                If ComponentMath.IsBreakLine(IntersPts(0), IntersPts(1), Pts(R)) = True Then
                                                    If ComponentMath.IsSamePoint(Pts(R), IntersPts(0)) = True Or ComponentMath.IsSamePoint(Pts(R), IntersPts(1)) = True Then Continue For
                                                    '一个个增加的方式提高了效率
                                                    ReDim Preserve IntersPts(IntersPts.Length)
                                                    IntersPts(IntersPts.Length - 1) = Pts(R)
                                                End If
                                            End If
                                        Next

                                    End If

                                End If

                            Next

                        End If

                        '　把交点集合按照输出线的起点为起点排序
                        OrderLine(IntersPts, CType(UnioObjSelSubObj, PolyLineBlock).ps(0), CType(UnioObjSelSubObj, PolyLineBlock).ps(1))

                        '再在这个集合里面分析，如果Mid点在新的线上，排除掉
                        If IntersPts Is Nothing Then Continue For
                        Dim MidPt As New PointDouble
                        Dim PtCol() As PointDouble = Nothing
                        ' From here on, the line element is filtered and merged exactly as in the
                        ' polyline branch. The whole group obj is the reference path for
                        ' IsOnObjPath and IsVisible.
                        For j As Integer = 0 To IntersPts.Length - 2
                            MidPt.X = (IntersPts(j).X + IntersPts(j + 1).X) / 2
                            MidPt.Y = (IntersPts(j).Y + IntersPts(j + 1).Y) / 2

                            Dim TempPt As PointDouble = Nothing
                            If Not IsOnObjPath(obj, IntersPts(j), IntersPts(j + 1), MidPt, TempPt) Then
                                If LayerObjectClass.IsVisible(obj, TempPt) = True Then
                                    Continue For
                                End If
                            ElseIf IsLineOver = False Then
                                Continue For
                            End If

                            If PtCol Is Nothing Then
                                ReDim PtCol(1)
                            Else
                                ReDim Preserve PtCol(PtCol.Length + 1)
                            End If
                            '配对返回数组
                            PtCol(PtCol.Length - 2) = IntersPts(j)
                            PtCol(PtCol.Length - 1) = IntersPts(j + 1)
                        Next
                        If PtCol Is Nothing Then Continue For
                        'PtCol数组构造后，返回线数组
                        Dim LinePts() As PointDouble = Nothing
                        Call UnionLine(PtCol, LinePts)
                        For j As Integer = 0 To LinePts.Length - 1 Step 2
                            If LineObjs Is Nothing Then
                                ReDim LineObjs(0)
                            Else
                                ReDim Preserve LineObjs(LineObjs.Length)
                            End If
                            LineObjs(LineObjs.Length - 1) = LayerObjectClass.ConstructGraphy(LinePts(j), LinePts(j + 1))
                        Next
                    Else
                        '如果selObj为圆时(非线)
                        Dim SubObj As GraphicsBlock = Nothing
                        ' The element is an arc. Its centre is the MBR centre and its radius is
                        ' half the MBR width: a box from (0,0) to (10,10) gives centre (5,5) and
                        ' radius 5. The box is therefore taken to enclose the full circle.
                        Dim IntersPts() As PointDouble = New PointDouble(1) {}
                        '先求几何中心
                        Dim Pt As New PointDouble
                        Pt.X = (CType(UnioObjSelSubObj, ArcBlock).DblMbr.XMax + CType(UnioObjSelSubObj, ArcBlock).DblMbr.XMin) / 2
                        Pt.Y = (CType(UnioObjSelSubObj, ArcBlock).DblMbr.YMax + CType(UnioObjSelSubObj, ArcBlock).DblMbr.YMin) / 2
                        Dim tempRadious As Double = Math.Abs((CType(UnioObjSelSubObj, ArcBlock).DblMbr.XMax - CType(UnioObjSelSubObj, ArcBlock).DblMbr.XMin) / 2)
                        Dim tempPt1 As New PointDouble
                        Dim tempPt2 As New PointDouble
                        ' These mirrored angles seed the arc's end points. They are also reused
                        ' below as the element's angle range in every intersection and IsBreakArc
                        ' test.
                        Dim tempMathAng1 As Double = 360 - CType(UnioObjSelSubObj, ArcBlock).EndAng
                        Dim tempMathAng2 As Double = 360 - CType(UnioObjSelSubObj, ArcBlock).StartAng

                        tempPt1 = ComponentMath.GetExtendPt(Pt, tempMathAng1, tempRadious)
                        tempPt2 = ComponentMath.GetExtendPt(Pt, tempMathAng2, tempRadious)
                        IntersPts(0) = tempPt1
                        IntersPts(1) = tempPt2


                        ''遍及这个组合集合中的每个元件（线或者圆）
                        If IntersPts Is Nothing Then Continue For
                        ' Each member of obj is tested against this arc. Unlike the line case,
                        ' there is no check against obj's overall box, only the element box
                        ' against each member's box.
                        For j As Integer = 1 To CType(obj, UnionBlock).data.Count
                            SubObj = CType(obj, UnionBlock).data(j)
                            '取重叠后的重叠部分
                            If IsMbrOver(mbrcol1.Item(i), mbrcol2(j)) Then
                                If TypeOf (SubObj) Is PolyLineBlock Then
                                    'SubObj为线时
                                    Dim tempPolyLine() As PointDouble = CType(SubObj, PolyLineBlock).ps
                                    ' An empty member polyline leaves the whole routine. Elements
                                    ' after this one are not processed, and the outputs return
                                    ' holding only what was gathered so far.
                                    If tempPolyLine Is Nothing Then Exit Sub
                                    ' Every segment of a member polyline is checked here, not just
                                    ' its first two points.
                                    For R = 0 To tempPolyLine.Length - 2
                                        Dim Pts() As PointDouble = Nothing
                                        ComponentMath.GetArcLineIntersectPt(tempPolyLine(R), tempPolyLine(R + 1), Pt, tempRadious, tempMathAng1, tempMathAng2, Pts)
                                        If Pts Is Nothing OrElse Pts.Length < 2 Then Continue For
                                        For j2 = 0 To Pts.Length - 1
                                            If ComponentMath.IsBreakArc(Pt, tempRadious, 360 - CType(UnioObjSelSubObj, ArcBlock).EndAng, 360 - CType(UnioObjSelSubObj, ArcBlock).StartAng, Pts(j2)) = True Then
                                                If ComponentMath.IsBreakLine(tempPolyLine(R), tempPolyLine(R + 1), Pts(j2)) = True Then
                                                    If ComponentMath.IsSamePoint(Pts(j2), IntersPts(0)) = True Or ComponentMath.IsSamePoint(Pts(j2), IntersPts(1)) = True Then Continue For
                                                    '一个个增加的方式提高了效率
                                                    ReDim Preserve IntersPts(IntersPts.Length)
                                                    IntersPts(IntersPts.Length - 1) = Pts(j2)
                                                End If
                                            End If
                                        Next
                                    Next
                                Else
                                    'SubObj也为圆
                                    '先求几何中心
                                    Dim tempPt As New PointDouble
                                    ' The member arc gets its centre, radius and mirrored range
                                    ' the same way the element does. tempSA and tempEA hold that
                                    ' range for the member-side IsBreakArc checks.
                                    Dim tempR As Double
                                    Dim tempSA As Double
                                    Dim tempEA As Double
                                    tempPt.X = (CType(SubObj, ArcBlock).DblMbr.XMax + CType(SubObj, ArcBlock).DblMbr.XMin) / 2
                                    tempPt.Y = (CType(SubObj, ArcBlock).DblMbr.YMax + CType(SubObj, ArcBlock).DblMbr.YMin) / 2
                                    tempR = Math.Abs((CType(SubObj, ArcBlock).DblMbr.XMax - CType(SubObj, ArcBlock).DblMbr.XMin) / 2)
                                    tempSA = 360 - CType(SubObj, ArcBlock).EndAng
                                    tempEA = 360 - CType(SubObj, ArcBlock).StartAng

                                    ' When IsArcParallel reports true for the two arcs (the
                                    ' trailing 2 is passed as is), no crossing is computed. The
                                    ' member's begin and end points become the candidates, and
                                    ' each is kept only if it passes IsBreakArc for both arcs.
                                    If ComponentMath.IsArcParallel(Pt, tempRadious, tempMathAng1, tempMathAng2, tempPt, tempR, 2) = True Then
                                        Dim Pts() As PointDouble = New PointDouble(1) {}
                                        SubObj.GetBegEndPoint(Pts(0), Pts(1))
                                        For R = 0 To Pts.Length - 1
                                            If ComponentMath.IsBreakArc(Pt, tempRadious, tempMathAng1, tempMathAng2, Pts(R)) Then
                                                If ComponentMath.IsBreakArc(tempPt, tempR, tempSA, tempEA, Pts(R)) Then
                                                    If ComponentMath.IsSamePoint(Pts(R), IntersPts(0)) = True Or ComponentMath.IsSamePoint(Pts(R), IntersPts(1)) = True Then Continue For
                                                    '一个个增加的方式提高了效率
                                                    ReDim Preserve IntersPts(IntersPts.Length)
                                                    IntersPts(IntersPts.Length - 1) = Pts(R)
                                                End If
                                            End If
                                        Next
                                    Else
                                        '如果两个圆的状态为不平行，如两个是同心圆，或者交叉，则：
                                        Dim Pts() As PointDouble = Nothing
                                        ' Otherwise GetTowArcIntersectPt works from the two
                                        ' centres and radii alone, without angles. The two
                                        ' IsBreakArc checks then restrict the candidates to both
                                        ' arcs' ranges. Fewer than two candidates skips this
                                        ' member.
                                        ComponentMath.GetTowArcIntersectPt(Pt, tempRadious, tempPt, tempR, Pts)
                                        If Pts Is Nothing OrElse Pts.Length < 2 Then Continue For
                                        For R = 0 To Pts.Length - 1
                                            If ComponentMath.IsBreakArc(Pt, tempRadious, tempMathAng1, tempMathAng2, Pts(R)) = True Then
                                                If ComponentMath.IsBreakArc(tempPt, tempR, tempSA, tempEA, Pts(R)) = True Then
                                                    If ComponentMath.IsSamePoint(Pts(R), IntersPts(0)) = True Or ComponentMath.IsSamePoint(Pts(R), IntersPts(1)) = True Then Continue For
                                                    '一个个增加的方式提高了效率
                                                    ReDim Preserve IntersPts(IntersPts.Length)
                                                    IntersPts(IntersPts.Length - 1) = Pts(R)
                                                End If
                                            End If
                                        Next

                                    End If

                                End If
                            End If
                        Next
                        '　把交点集合按照输出线的起点为起点排序
                        OrderArc(IntersPts, CType(UnioObjSelSubObj, ArcBlock))

                        '再在这个集合里面分析，如果Mid点在新的线上，排除掉
                        If IntersPts Is Nothing Then Continue For
                        Dim MidPt As New PointDouble
                        Dim PtCol() As PointDouble = Nothing
                        For j As Integer = 0 To IntersPts.Length - 2
                            ' The midpoint is taken along the element arc, since the break points
                            ' all lie on that arc.
                            MidPt = GetMidPt(CType(UnioObjSelSubObj, ArcBlock), IntersPts(j), IntersPts(j + 1))
                            Dim TempPt As PointDouble = Nothing
                            If Not IsOnObjPath(obj, IntersPts(j), IntersPts(j + 1), MidPt, TempPt) Then
                                If LayerObjectClass.IsVisible(obj, TempPt) = True Then
                                    Continue For
                                End If
                            ElseIf IsLineOver = False Then
                                Continue For
                            End If
                            If PtCol Is Nothing Then
                                ReDim PtCol(1)
                            Else
                                ReDim Preserve PtCol(PtCol.Length + 1)
                            End If
                            '配对返回数组
                            PtCol(PtCol.Length - 2) = IntersPts(j)
                            PtCol(PtCol.Length - 1) = IntersPts(j + 1)
                        Next
                        If PtCol Is Nothing Then Continue For
                        'PtCol数组构造后，返回圆弧数组
                        Dim Points As Double() = Nothing
                        ' Merged pieces are rebuilt on the element's own circle, centre Pt and
                        ' radius tempRadious, whichever member caused the breaks.
                        Call UnionArc(PtCol, Pt, Points)
                        For j As Integer = 0 To Points.Length - 1 Step 2
                            If ArcObjs Is Nothing Then
                                ReDim ArcObjs(0)
                            Else
                                ReDim Preserve ArcObjs(ArcObjs.Length)
                            End If
                            ArcObjs(ArcObjs.Length - 1) = LayerObjectClass.ConstructGraphy(Pt, tempRadious, Points(j), Points(j + 1))
                        Next
                    End If
                Next

            ElseIf TypeOf (obj) Is ArcBlock Then
                '如果OBJ是圆，
                Dim SelObj As GraphicsBlock = Nothing
                ' obj is a single arc here. Each element is intersected with obj directly, with no
                ' box pre-check against mbrcol1 or mbrcol2.
                For i As Integer = 1 To UnioObj.data.Count
                    SelObj = UnioObj.data(i)
                    If TypeOf (SelObj) Is PolyLineBlock Then
                        '如果selObj为线时
                        Dim IntersPts() As PointDouble = New PointDouble(1) {}
                        IntersPts(0) = CType(SelObj, PolyLineBlock).ps(0)
                        IntersPts(1) = CType(SelObj, PolyLineBlock).ps(1)
                        'OBJ的圆心
                        Dim tempPtCenter As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
                        Dim tempPtR As Double = ComponentMath.GetRadiusByMbr(obj.DblMbr)
                        Dim startAngle As Double = 360 - CType(obj, ArcBlock).EndAng
                        Dim endAngle As Double = 360 - CType(obj, ArcBlock).StartAng

                        Dim Pts() As PointDouble = Nothing
                        ComponentMath.GetArcLineIntersectPt(IntersPts(0), IntersPts(1), tempPtCenter, tempPtR, startAngle, endAngle, Pts)
                        ' With fewer than two candidate crossings, the loop moves on before any
                        ' pieces are built. Such a line element therefore yields no output in this
                        ' branch.
                        If Pts Is Nothing OrElse Pts.Length < 2 Then Continue For
                        For R = 0 To Pts.Length - 1
                            If ComponentMath.IsBreakArc(tempPtCenter, tempPtR, startAngle, endAngle, Pts(R)) = True Then
                                ' A candidate must lie within obj's mirrored range and within the
                                ' element segment, and must differ from both seeded end points.
                                If ComponentMath.IsBreakLine(IntersPts(0), IntersPts(1), Pts(R)) = True Then
                                    '是否重合
                                    If ComponentMath.IsSamePoint(Pts(R), IntersPts(0)) = True Or ComponentMath.IsSamePoint(Pts(R), IntersPts(1)) = True Then Continue For
                                    '一个个增加的方式提高了效率
                                    ReDim Preserve IntersPts(IntersPts.Length)
                                    IntersPts(IntersPts.Length - 1) = Pts(R)
                                End If
                            End If
                        Next
                        '　把交点集合按照输出线的起点为起点排序
                        OrderLine(IntersPts, CType(SelObj, PolyLineBlock).ps(0), CType(SelObj, PolyLineBlock).ps(1))

                        '再在这个集合里面分析，如果Mid点在新的线上，排除掉
                        If IntersPts Is Nothing Then Continue For
                        Dim MidPt As New PointDouble
                        Dim PtCol() As PointDouble = Nothing
                        ' Pieces are straight here, so the midpoint is the coordinate average.
                        ' obj's arc is the path tested by IsOnObjPath.
                        For j As Integer = 0 To IntersPts.Length - 2
                            MidPt.X = (IntersPts(j).X + IntersPts(j + 1).X) / 2
                            MidPt.Y = (IntersPts(j).Y + IntersPts(j + 1).Y) / 2
                            Dim TempPt As PointDouble = Nothing
                            If Not IsOnObjPath(obj, IntersPts(j), IntersPts(j + 1), MidPt, TempPt) Then
                                If LayerObjectClass.IsVisible(obj, TempPt) = True Then
                                    Continue For
                                End If
                            ElseIf IsLineOver = False Then
                                Continue For
                            End If

                            If PtCol Is Nothing Then
                                ReDim PtCol(1)
                            Else
                                ReDim Preserve PtCol(PtCol.Length + 1)
                            End If
                            '配对返回数组
                            PtCol(PtCol.Length - 2) = IntersPts(j)
                            PtCol(PtCol.Length - 1) = IntersPts(j + 1)
                        Next
                        If PtCol Is Nothing Then Continue For
                        'PtCol数组构造后，返回线数组
                        Dim LinePts() As PointDouble = Nothing
                        Call UnionLine(PtCol, LinePts)
                        For j As Integer = 0 To LinePts.Length - 1 Step 2
                            If LineObjs Is Nothing Then
                                ReDim LineObjs(0)
                            Else
                                ReDim Preserve LineObjs(LineObjs.Length)
                            End If
                            LineObjs(LineObjs.Length - 1) = LayerObjectClass.ConstructGraphy(LinePts(j), LinePts(j + 1))
                        Next
                    Else
                        '如果selObj为圆时
                        Dim IntersPts() As PointDouble = New PointDouble(1) {}
                        ' Both arcs take their centre and radius from their MBRs. tempSA and
                        ' tempEA hold the element's mirrored range for the element-side IsBreakArc
                        ' checks.
                        Dim CenterObj As New PointDouble
                        CenterObj.X = (CType(obj, ArcBlock).DblMbr.XMax + CType(obj, ArcBlock).DblMbr.XMin) / 2
                        CenterObj.Y = (CType(obj, ArcBlock).DblMbr.YMax + CType(obj, ArcBlock).DblMbr.YMin) / 2
                        Dim tempRadiousObj As Double = Math.Abs((CType(obj, ArcBlock).DblMbr.XMax - CType(obj, ArcBlock).DblMbr.XMin) / 2)
                        Dim CenterSelObj As New PointDouble
                        CenterSelObj.X = (CType(SelObj, ArcBlock).DblMbr.XMax + CType(SelObj, ArcBlock).DblMbr.XMin) / 2
                        CenterSelObj.Y = (CType(SelObj, ArcBlock).DblMbr.YMax + CType(SelObj, ArcBlock).DblMbr.YMin) / 2
                        Dim tempRadiousSelObj As Double = Math.Abs((CType(SelObj, ArcBlock).DblMbr.XMax - CType(SelObj, ArcBlock).DblMbr.XMin) / 2)
                        Dim tempSA As Double = 360 - CType(SelObj, ArcBlock).EndAng
                        Dim tempEA As Double = 360 - CType(SelObj, ArcBlock).StartAng

                        Dim tempPt1 As New PointDouble
                        Dim tempPt2 As New PointDouble
                        ' These equal tempSA and tempEA and are used only to place the element's
                        ' two end points.
                        Dim tempMathAngleObj1 As Double = 360 - CType(SelObj, ArcBlock).EndAng
                        Dim tempMathAngleObj2 As Double = 360 - CType(SelObj, ArcBlock).StartAng

                        tempPt1 = ComponentMath.GetExtendPt(CenterSelObj, tempMathAngleObj1, tempRadiousSelObj)
                        tempPt2 = ComponentMath.GetExtendPt(CenterSelObj, tempMathAngleObj2, tempRadiousSelObj)
                        IntersPts(0) = tempPt1
                        IntersPts(1) = tempPt2


                        If IntersPts Is Nothing Then Continue For
                        ' As in the group branch, when IsArcParallel holds the break points are
                        ' obj's own end points rather than computed crossings.
                        If ComponentMath.IsArcParallel(CenterObj, tempRadiousObj, 360 - CType(obj, ArcBlock).EndAng, 360 - CType(obj, ArcBlock).StartAng, CenterSelObj, tempRadiousSelObj, 2) = True Then
                            Dim Pts() As PointDouble = New PointDouble(1) {}
                            obj.GetBegEndPoint(Pts(0), Pts(1))
                            For R = 0 To Pts.Length - 1
                                ' obj's end points are kept only when they pass IsBreakArc for
                                ' obj's own mirrored range and for the element's range.
                                If ComponentMath.IsBreakArc(CenterObj, tempRadiousObj, 360 - CType(obj, ArcBlock).EndAng, 360 - CType(obj, ArcBlock).StartAng, Pts(R)) = True Then
                                    If ComponentMath.IsBreakArc(CenterSelObj, tempRadiousSelObj, tempSA, tempEA, Pts(R)) Then
                                        '是否重合
                                        If ComponentMath.IsSamePoint(Pts(R), IntersPts(0)) = True Or ComponentMath.IsSamePoint(Pts(R), IntersPts(1)) = True Then Continue For
                                        '一个个增加的方式提高了效率
                                        ReDim Preserve IntersPts(IntersPts.Length)
                                        IntersPts(IntersPts.Length - 1) = Pts(R)
                                    End If
                                End If
                            Next
                        Else
                            '如果两个圆的状态为不平行，如两个是同心圆，或者交叉
                            Dim Pts() As PointDouble = Nothing
                            ' The candidates come from the two centres and radii alone. Fewer than
                            ' two skips the element before any pieces are built, so that arc
                            ' element yields no output.
                            ComponentMath.GetTowArcIntersectPt(CenterObj, tempRadiousObj, CenterSelObj, tempRadiousSelObj, Pts)
                            If Pts Is Nothing OrElse Pts.Length < 2 Then Continue For
                            For R = 0 To Pts.Length - 1
                                If ComponentMath.IsBreakArc(CenterSelObj, tempRadiousSelObj, 360 - CType(SelObj, ArcBlock).EndAng, 360 - CType(SelObj, ArcBlock).StartAng, Pts(R)) = True Then
                                    If ComponentMath.IsBreakArc(CenterObj, tempRadiousObj, 360 - CType(obj, ArcBlock).EndAng, 360 - CType(obj, ArcBlock).StartAng, Pts(R)) Then
                                        '是否重合
                                        If ComponentMath.IsSamePoint(Pts(R), IntersPts(0)) = True Or ComponentMath.IsSamePoint(Pts(R), IntersPts(1)) = True Then Continue For
                                        '一个个增加的方式提高了效率
                                        ReDim Preserve IntersPts(IntersPts.Length)
                                        IntersPts(IntersPts.Length - 1) = Pts(R)
                                    End If
                                End If
                            Next

                        End If
                        '　把交点集合按照输出线的起点为起点排序
                        OrderArc(IntersPts, CType(SelObj, ArcBlock))

                        '再在这个集合里面分析，如果Mid点在新的线上，排除掉
                        If IntersPts Is Nothing Then Continue For
                        Dim MidPt As New PointDouble
                        Dim PtCol() As PointDouble = Nothing
                        For j As Integer = 0 To IntersPts.Length - 2
                            ' The midpoint is taken along the element arc, and the whole arc obj
                            ' serves as the path test.
                            MidPt = GetMidPt(CType(SelObj, ArcBlock), IntersPts(j), IntersPts(j + 1))
                            Dim TempPt As PointDouble = Nothing
                            If Not IsOnObjPath(obj, IntersPts(j), IntersPts(j + 1), MidPt, TempPt) Then
                                If LayerObjectClass.IsVisible(obj, TempPt) = True Then
                                    Continue For
                                End If
                            ElseIf IsLineOver = False Then
                                Continue For
                            End If
                            If PtCol Is Nothing Then
                                ReDim PtCol(1)
                            Else
                                ReDim Preserve PtCol(PtCol.Length + 1)
                            End If
                            '配对返回数组
                            PtCol(PtCol.Length - 2) = IntersPts(j)
                            PtCol(PtCol.Length - 1) = IntersPts(j + 1)
                        Next
                        If PtCol Is Nothing Then Continue For
                        'PtCol数组构造后，返回圆弧数组
                        Dim Points As Double() = Nothing
                        ' Surviving pieces are rebuilt on the element's circle (CenterSelObj,
                        ' tempRadiousSelObj), not on obj's circle.
                        Call UnionArc(PtCol, CenterSelObj, Points)
                        For j As Integer = 0 To Points.Length - 1 Step 2
                            If ArcObjs Is Nothing Then
                                ReDim ArcObjs(0)
                            Else
                                ReDim Preserve ArcObjs(ArcObjs.Length)
                            End If
                            ArcObjs(ArcObjs.Length - 1) = LayerObjectClass.ConstructGraphy(CenterSelObj, tempRadiousSelObj, Points(j), Points(j + 1))
                        Next
                    End If
                Next
            Else
                ' Any other type of obj ends the routine with both outputs still Nothing, as they
                ' were cleared at the start.
                Exit Sub
            End If
        End If
    End Sub
End Class
