' Merges chains of touching lines and arcs inside a union into fewer, longer pieces, and gives
' helpers that compare shapes and build bounding rectangles. UionObjToUnionWithPrecision walks a
' union's items in order and joins each item onto a running piece through
' UnionTowObjWithPrecision; at the end it tries once more with UnionTowObj to join the last piece
' onto the first, which closes a loop. Both join functions decide whether two lines are collinear
' with the IsSameAngle family, which treats two directions 180 degrees apart as the same line. The
' IsSame… functions test lines, arcs and unions for equality. The GetMbrValue overloads build
' bounding rectangles from points, arcs or objects.
Imports CadLib

Partial Public Class LayerObjectClass

    '將共線物件，共曲線的物件做合併
    Public Shared Sub UionObjToUnionWithPrecision(ByVal Obj As GraphicsBlock, Precision As Double, ByRef reObj As GraphicsBlock)
        ' A Nothing input leaves reObj exactly as the caller passed it.
        If Obj Is Nothing Then Exit Sub
        ' Anything that is not a union has nothing to merge, so it is handed back as is.
        If TypeOf Obj Is UnionBlock = False Then
            reObj = Obj
            Exit Sub
        End If
        ' data is indexed from 1. A union made of exactly two arcs is returned unchanged and never
        ' reaches the merge loop.
        If CType(Obj, UnionBlock).data.Count = 2 Then
            Dim Obj1 As GraphicsBlock = CType(Obj, UnionBlock).data(1)
            Dim Obj2 As GraphicsBlock = CType(Obj, UnionBlock).data(2)
            If TypeOf Obj1 Is ArcBlock AndAlso TypeOf Obj2 Is ArcBlock Then
                reObj = Obj
                Exit Sub
            End If
        End If
        ' UnionObj receives rebuilt copies of the merged pieces, so no item of the input is placed
        ' in the result.
        Dim UnionObj As New UnionBlock
        Dim BasePs As PointDouble() = Nothing
        Dim MergeObj_ALLDATA As GraphicsBlock = Nothing '要合併的物件
        Dim MergeTempObj As GraphicsBlock = Nothing '暫存要合併的物件
        Dim BeginMergeObj As GraphicsBlock = Nothing '起始取得要合併的物件
        Dim ContinueMergeObj As GraphicsBlock = Nothing '合併物件
        Dim ContinueMergeObj_next As GraphicsBlock = Nothing '合併物件的下一個物件
        Dim ContinueMergeObjPt As New PointDouble '合併物件可以相交的點

        ' MergeObj_ALLDATA is the running piece that grows while neighbouring items join it. It
        ' starts as item 1, so the union must hold at least one item.
        MergeObj_ALLDATA = CType(Obj, UnionBlock).data.Item(1)
        Dim i As Integer = 0
        For i = 2 To CType(Obj, UnionBlock).data.Count
            ContinueMergeObj_next = CType(Obj, UnionBlock).data.Item(i)
            ContinueMergeObj = Nothing
            ContinueMergeObjPt = Nothing
            Dim TempPt1 As New PointDouble, TempPt2 As New PointDouble
            MergeObj_ALLDATA.GetBegEndPoint(TempPt1, TempPt2)
            Dim TempPt3 As New PointDouble, TempPt4 As New PointDouble
            ContinueMergeObj_next.GetBegEndPoint(TempPt3, TempPt4)
            ' The join point must be an end of the running piece that also matches an end of the
            ' next item. The running piece's start is tried before its end, so when both ends
            ' match, the start wins.
            If IsSamePoint(TempPt1, TempPt3) Or IsSamePoint(TempPt1, TempPt4) Then
                ContinueMergeObjPt = TempPt1
            ElseIf IsSamePoint(TempPt2, TempPt3) Or IsSamePoint(TempPt2, TempPt4) Then
                ContinueMergeObjPt = TempPt2
            Else
                ContinueMergeObjPt = Nothing
            End If
            ' The next item is absorbed only when an end is shared and the precision-based join
            ' succeeds. Otherwise the running piece is closed off in the Else branch.
            If IsPtDblNothing(ContinueMergeObjPt) = False AndAlso UnionTowObjWithPrecision(MergeObj_ALLDATA, ContinueMergeObj_next, ContinueMergeObjPt, Precision, ContinueMergeObj) Then
                MergeObj_ALLDATA = ContinueMergeObj
            Else
                ' BeginMergeObj remembers the first piece that was closed off. Because it is also
                ' the first piece written to UnionObj, the loop-closing step after the loop can
                ' find it again at index 1.
                If BeginMergeObj Is Nothing Then
                    BeginMergeObj = MergeObj_ALLDATA
                End If
                ' A line is rebuilt from its two end points. Every other piece is treated as an
                ' ArcBlock, so items are expected to be lines or arcs only. The arc's angles are
                ' mirrored and swapped: StartAng 30 and EndAng 90 give 270 and 330, which are
                ' passed in that order.
                If TypeOf MergeObj_ALLDATA Is PolyLineBlock Then
                    Dim BegPt3 As PointDouble = Nothing, EndPt4 As PointDouble = Nothing
                    MergeObj_ALLDATA.GetBegEndPoint(BegPt3, EndPt4)
                    UnionObj.data.Add(ConstructGraphy(BegPt3, EndPt4))
                Else
                    Dim OriginPt As PointDouble = GetOriginPtByMbr(MergeObj_ALLDATA.DblMbr)
                    Dim Radius As Double = GetRadiusByMbr(MergeObj_ALLDATA.DblMbr)
                    Dim EndAng As Double = 360 - CType(MergeObj_ALLDATA, ArcBlock).EndAng
                    Dim StartAng As Double = 360 - CType(MergeObj_ALLDATA, ArcBlock).StartAng
                    UnionObj.data.Add(ConstructGraphy(OriginPt, Radius, EndAng, StartAng))
                End If
                ' The item that failed to join becomes the new running piece. It may still join
                ' the items after it.
                MergeObj_ALLDATA = ContinueMergeObj_next
            End If
        Next
        ' BeginMergeObj is still Nothing when every item joined into one piece, or when the union
        ' held a single item, so that one piece is written out alone.
        If BeginMergeObj Is Nothing Then
            If TypeOf MergeObj_ALLDATA Is PolyLineBlock Then
                Dim BegPt3 As PointDouble = Nothing, EndPt4 As PointDouble = Nothing
                MergeObj_ALLDATA.GetBegEndPoint(BegPt3, EndPt4)
                UnionObj.data.Add(ConstructGraphy(BegPt3, EndPt4))
            Else
                Dim OriginPt As PointDouble = GetOriginPtByMbr(MergeObj_ALLDATA.DblMbr)
                Dim Radius As Double = GetRadiusByMbr(MergeObj_ALLDATA.DblMbr)
                Dim EndAng As Double = 360 - CType(MergeObj_ALLDATA, ArcBlock).EndAng
                Dim StartAng As Double = 360 - CType(MergeObj_ALLDATA, ArcBlock).StartAng
                UnionObj.data.Add(ConstructGraphy(OriginPt, Radius, EndAng, StartAng))
            End If
        Else
            ' The last running piece and the first closed-off piece may meet where a chain loops
            ' back to its beginning, so the code tries to join them.
            Dim UnionToBeginObjPt As New PointDouble
            Dim BeginPt1 As New PointDouble
            Dim BeginPt2 As New PointDouble
            MergeObj_ALLDATA.GetBegEndPoint(BeginPt1, BeginPt2)
            Dim EndPt1 As New PointDouble
            Dim EndPt2 As New PointDouble
            BeginMergeObj.GetBegEndPoint(EndPt1, EndPt2)
            ' If the last piece's start touches either end of the first piece, the start is used
            ' as the join point. Otherwise its end point is used without checking that it touches.
            If IsSamePoint(BeginPt1, EndPt1) Or IsSamePoint(BeginPt1, EndPt2) Then
                UnionToBeginObjPt = BeginPt1
            Else
                UnionToBeginObjPt = BeginPt2
            End If

            Dim MergeObjz As GraphicsBlock = Nothing
            ' This closing join uses UnionTowObj, which has fixed angle tolerances instead of
            ' Precision and also checks for a shared end or overlap before joining lines.
            If UnionTowObj(MergeObj_ALLDATA, BeginMergeObj, UnionToBeginObjPt, MergeObjz) Then
                MergeObj_ALLDATA = MergeObjz
                If TypeOf MergeObj_ALLDATA Is PolyLineBlock Then
                    Dim BegPt3 As PointDouble = Nothing, EndPt4 As PointDouble = Nothing
                    MergeObj_ALLDATA.GetBegEndPoint(BegPt3, EndPt4)
                    UnionObj.data.Add(ConstructGraphy(BegPt3, EndPt4))
                Else
                    Dim OriginPt As PointDouble = GetOriginPtByMbr(MergeObj_ALLDATA.DblMbr)
                    Dim Radius As Double = GetRadiusByMbr(MergeObj_ALLDATA.DblMbr)
                    Dim EndAng As Double = 360 - CType(MergeObj_ALLDATA, ArcBlock).EndAng
                    Dim StartAng As Double = 360 - CType(MergeObj_ALLDATA, ArcBlock).StartAng
                    UnionObj.data.Add(ConstructGraphy(OriginPt, Radius, EndAng, StartAng))
                End If
                ' The joined piece has just been appended, so removing item 1 drops the separate
                ' copy of the first piece. The closed loop therefore ends up last in the list.
                UnionObj.data.Remove(1)
            Else
                If TypeOf MergeObj_ALLDATA Is PolyLineBlock Then
                    Dim BegPt3 As PointDouble = Nothing, EndPt4 As PointDouble = Nothing
                    MergeObj_ALLDATA.GetBegEndPoint(BegPt3, EndPt4)
                    UnionObj.data.Add(ConstructGraphy(BegPt3, EndPt4))
                Else
                    Dim OriginPt As PointDouble = GetOriginPtByMbr(MergeObj_ALLDATA.DblMbr)
                    Dim Radius As Double = GetRadiusByMbr(MergeObj_ALLDATA.DblMbr)
                    Dim EndAng As Double = 360 - CType(MergeObj_ALLDATA, ArcBlock).EndAng
                    Dim StartAng As Double = 360 - CType(MergeObj_ALLDATA, ArcBlock).StartAng
                    UnionObj.data.Add(ConstructGraphy(OriginPt, Radius, EndAng, StartAng))
                End If
            End If
        End If
        ' The result takes the input's bounding rectangle unchanged rather than recomputing it
        ' from the rebuilt pieces.
        UnionObj.DblMbr = Obj.DblMbr
        reObj = UnionObj
    End Sub
    '兩個物件是否可連接在一起
    Public Shared Function UnionTowObj(ByVal Obj1 As GraphicsBlock, ByVal Obj2 As GraphicsBlock, ByVal cpt As PointDouble, ByRef UnionObj As GraphicsBlock) As Boolean
        ' Only two arcs or two lines can be joined. Mixed kinds return False. cpt is used only for
        ' lines.
        If TypeOf Obj1 Is ArcBlock AndAlso TypeOf Obj2 Is ArcBlock Then
            Dim ac1 As PointDouble = GetOriginPtByMbr(Obj1.DblMbr)
            Dim r1 As Double = GetRadiusByMbr(Obj1.DblMbr)
            Dim sa1 As Double = 360 - CType(Obj1, ArcBlock).EndAng
            Dim ea1 As Double = 360 - CType(Obj1, ArcBlock).StartAng
            Dim ac2 As PointDouble = GetOriginPtByMbr(Obj2.DblMbr)
            Dim r2 As Double = GetRadiusByMbr(Obj2.DblMbr)
            Dim sa2 As Double = 360 - CType(Obj2, ArcBlock).EndAng
            Dim ea2 As Double = 360 - CType(Obj2, ArcBlock).StartAng
            '判斷圓弧是否有共用起始點=終點
            Dim ptSa1 As PointDouble = GetExtendPt(ac1, sa1, r1)
            Dim ptEa1 As PointDouble = GetExtendPt(ac1, ea1, r1)
            Dim ptSa2 As PointDouble = GetExtendPt(ac2, sa2, r2)
            Dim ptEa2 As PointDouble = GetExtendPt(ac2, ea2, r2)
            ' Both calls pass the same fixed angles 0 and 90, so the arcs' own angles take no part
            ' in this test; only the centres and radii do.
            If IsSameArc(ac1, r1, 0, 90, ac2, r2, 0, 90) Then
                '完全相同
                If IsSamePoint(ptSa1, ptEa2) AndAlso IsSamePoint(ptEa1, ptSa2) Then
                    UnionObj = ConstructGraphy(ac1, r1, 0, 360)
                    Return True
                ElseIf IsSamePoint(ptSa1, ptEa2) Then
                    UnionObj = ConstructGraphy(ac1, r1, sa2, ea1)
                    Return True
                ElseIf IsSamePoint(ptEa1, ptSa2) Then
                    UnionObj = ConstructGraphy(ac1, r1, sa1, ea2)
                    Return True
                Else
                    ' Arcs on the same circle that share no end point are not joined. Arcs on
                    ' different circles fall through to the final Return False.
                    Return False
                End If
            End If
        ElseIf TypeOf Obj1 Is PolyLineBlock AndAlso TypeOf Obj2 Is PolyLineBlock Then
            Dim Obj1Pt1 As New PointDouble
            Dim Obj1Pt2 As New PointDouble
            Obj1.GetBegEndPoint(Obj1Pt1, Obj1Pt2)
            ' A line whose start equals its end adds nothing to the join, so the other line is
            ' returned as the result.
            If IsSamePoint(Obj1Pt1, Obj1Pt2) Then
                UnionObj = Obj2
                Return True
            End If
            Dim Obj2Pt1 As New PointDouble
            Dim Obj2Pt2 As New PointDouble
            Obj2.GetBegEndPoint(Obj2Pt1, Obj2Pt2)
            If IsSamePoint(Obj2Pt1, Obj2Pt2) Then
                UnionObj = Obj1
                Return True
            End If
            ' The first two branches are empty on purpose: sharing any end point is enough to go
            ' on. Lines with no shared end go on only when OverlayClass.IsOverLineGraphy reports
            ' that they overlap.
            If IsSamePoint(Obj1Pt1, Obj2Pt1) OrElse IsSamePoint(Obj1Pt1, Obj2Pt2) Then
            ElseIf IsSamePoint(Obj1Pt2, Obj2Pt1) OrElse IsSamePoint(Obj1Pt2, Obj2Pt2) Then
            Else
                If OverlayClass.IsOverLineGraphy(Obj1, Obj2) = False Then
                    Return False
                End If
            End If

            Dim Angle1 As Double = 0
            Dim Point3 As New PointDouble
            Dim Point4 As New PointDouble
            ' For each line, the end that is not cpt becomes its far end (Point3 or Point4), and
            ' the angle is measured from that far end to cpt. If cpt matches neither end of a
            ' line, its start is taken as the far end.
            If IsSamePoint(Obj1Pt1, cpt) Then
                Angle1 = GetLineAngle(Obj1Pt2, cpt)
                Point3 = Obj1Pt2
            Else
                Angle1 = GetLineAngle(Obj1Pt1, cpt)
                Point3 = Obj1Pt1
            End If
            Dim Angle2 As Double = 0
            If IsSamePoint(Obj2Pt1, cpt) Then
                Angle2 = GetLineAngle(Obj2Pt2, cpt)
                Point4 = Obj2Pt2
            Else
                Angle2 = GetLineAngle(Obj2Pt1, cpt)
                Point4 = Obj2Pt1
            End If

            ' The join needs parallel directions but not the same direction, so the two far ends
            ' lie on opposite sides of cpt. For example, (0,0)-(5,0) and (5,0)-(10,0) at cpt (5,0)
            ' give directions 180 degrees apart, so (0,0)-(10,0) is built.
            If IsSameAngle(Angle1, Angle2) AndAlso IsSameAngle1(Angle1, Angle2) = False Then
                UnionObj = ConstructGraphy(Point3, Point4)
                Return True
            End If
        Else
            Return False
        End If
        ' Lines that are not collinear, or that both lie on the same side of cpt, reach this line
        ' and are not joined.
        Return False
    End Function
    '兩個物件是否可連接在一起
    Public Shared Function UnionTowObjWithPrecision(ByVal Obj1 As GraphicsBlock, ByVal Obj2 As GraphicsBlock, ByVal cpt As PointDouble, Precision As Double, ByRef UnionObj As GraphicsBlock) As Boolean
        ' This matches UnionTowObj except in two ways. Lines skip the shared-end-or-overlap check,
        ' and Precision is the tolerance for both angle tests.
        If TypeOf Obj1 Is ArcBlock AndAlso TypeOf Obj2 Is ArcBlock Then
            Dim ac1 As PointDouble = GetOriginPtByMbr(Obj1.DblMbr)
            Dim r1 As Double = GetRadiusByMbr(Obj1.DblMbr)
            Dim sa1 As Double = 360 - CType(Obj1, ArcBlock).EndAng
            Dim ea1 As Double = 360 - CType(Obj1, ArcBlock).StartAng
            Dim ac2 As PointDouble = GetOriginPtByMbr(Obj2.DblMbr)
            Dim r2 As Double = GetRadiusByMbr(Obj2.DblMbr)
            Dim sa2 As Double = 360 - CType(Obj2, ArcBlock).EndAng
            Dim ea2 As Double = 360 - CType(Obj2, ArcBlock).StartAng
            '判斷圓弧是否有共用起始點=終點
            Dim ptSa1 As PointDouble = GetExtendPt(ac1, sa1, r1)
            Dim ptEa1 As PointDouble = GetExtendPt(ac1, ea1, r1)
            Dim ptSa2 As PointDouble = GetExtendPt(ac2, sa2, r2)
            Dim ptEa2 As PointDouble = GetExtendPt(ac2, ea2, r2)
            If IsSameArc(ac1, r1, 0, 90, ac2, r2, 0, 90) Then
                '完全相同
                If IsSamePoint(ptSa1, ptEa2) AndAlso IsSamePoint(ptEa1, ptSa2) Then
                    UnionObj = ConstructGraphy(ac1, r1, 0, 360)
                    Return True
                ElseIf IsSamePoint(ptSa1, ptEa2) Then
                    UnionObj = ConstructGraphy(ac1, r1, sa2, ea1)
                    Return True
                ElseIf IsSamePoint(ptEa1, ptSa2) Then
                    UnionObj = ConstructGraphy(ac1, r1, sa1, ea2)
                    Return True
                Else
                    Return False
                End If
            End If
        ElseIf TypeOf Obj1 Is PolyLineBlock AndAlso TypeOf Obj2 Is PolyLineBlock Then
            Dim Obj1Pt1 As New PointDouble
            Dim Obj1Pt2 As New PointDouble
            Obj1.GetBegEndPoint(Obj1Pt1, Obj1Pt2)
            If IsSamePoint(Obj1Pt1, Obj1Pt2) Then
                UnionObj = Obj2
                Return True
            End If
            Dim Obj2Pt1 As New PointDouble
            Dim Obj2Pt2 As New PointDouble
            Obj2.GetBegEndPoint(Obj2Pt1, Obj2Pt2)
            If IsSamePoint(Obj2Pt1, Obj2Pt2) Then
                UnionObj = Obj1
                Return True
            End If

            Dim Angle1 As Double = 0
            Dim Point3 As New PointDouble
            Dim Point4 As New PointDouble
            If IsSamePoint(Obj1Pt1, cpt) Then
                Angle1 = GetLineAngle(Obj1Pt2, cpt)
                Point3 = Obj1Pt2
            Else
                Angle1 = GetLineAngle(Obj1Pt1, cpt)
                Point3 = Obj1Pt1
            End If
            Dim Angle2 As Double = 0
            If IsSamePoint(Obj2Pt1, cpt) Then
                Angle2 = GetLineAngle(Obj2Pt2, cpt)
                Point4 = Obj2Pt2
            Else
                Angle2 = GetLineAngle(Obj2Pt1, cpt)
                Point4 = Obj2Pt1
            End If

            ' Precision bounds both angle tests. Directions within Precision of each other count
            ' as the same side of cpt and block the join, while directions within Precision of 180
            ' degrees apart allow it.
            If IsSameAngleWithPrecision(Angle1, Angle2, Precision) AndAlso IsSameAngleWithPrecision1(Angle1, Angle2, Precision) = False Then
                UnionObj = ConstructGraphy(Point3, Point4)
                Return True
            End If
        Else
            Return False
        End If
        Return False
    End Function
    ''' <summary>
    ''' Each angle is moved into range with a single add or subtract of 360. Values outside -360 to
    ''' 720 are therefore not fully normalised.
    ''' </summary>
    Public Shared Function IsSameAngle(ByVal Angle1 As Double, ByVal Angle2 As Double) As Boolean
        If Angle1 < 0 Then Angle1 = 360 + Angle1
        If Angle2 < 0 Then Angle2 = 360 + Angle2
        If Angle1 > 360 Then Angle1 -= 360
        If Angle2 > 360 Then Angle2 -= 360
        ' Directions count as parallel when they differ by about 0, 180 or 360 degrees, within
        ' 0.05. For example, 10 and 190.02 differ by 180.02, and 359.98 and 0.01 differ by 359.97,
        ' which is 0.03 short of 360, so both pairs return True.
        If Math.Abs(Angle1 - Angle2) < 0.05 Or Math.Abs(Math.Abs(Angle1 - Angle2) - 360) < 0.05 Or Math.Abs(Math.Abs(Angle1 - Angle2) - 180) < 0.05 Or Math.Abs(Math.Abs(Math.Abs(Angle1 - Angle2) - 180) - 360) < 0.05 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same tests as IsSameAngle, with the fixed 0.05 tolerance replaced by Precision.
    ''' </summary>
    Public Shared Function IsSameAngleWithPrecision(ByVal Angle1 As Double, ByVal Angle2 As Double, Precision As Double) As Boolean
        If Angle1 < 0 Then Angle1 = 360 + Angle1
        If Angle2 < 0 Then Angle2 = 360 + Angle2
        If Angle1 > 360 Then Angle1 -= 360
        If Angle2 > 360 Then Angle2 -= 360
        If Math.Abs(Angle1 - Angle2) < Precision Or Math.Abs(Math.Abs(Angle1 - Angle2) - 360) < Precision Or Math.Abs(Math.Abs(Angle1 - Angle2) - 180) < Precision Or Math.Abs(Math.Abs(Math.Abs(Angle1 - Angle2) - 180) - 360) < Precision Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Unlike IsSameAngle, the 180 degree case is left out, so this is True only when both
    ''' directions point the same way, within 0.0001, counting 0 and 360 as equal.
    ''' </summary>
    Public Shared Function IsSameAngle1(ByVal Angle1 As Double, ByVal Angle2 As Double) As Boolean
        If Angle1 < 0 Then Angle1 = 360 + Angle1
        If Angle2 < 0 Then Angle2 = 360 + Angle2
        If Angle1 > 360 Then Angle1 -= 360
        If Angle2 > 360 Then Angle2 -= 360
        If Math.Abs(Angle1 - Angle2) < 0.0001 Or Math.Abs(Math.Abs(Angle1 - Angle2) - 360) < 0.0001 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same test as IsSameAngle1, with the fixed 0.0001 tolerance replaced by Precision.
    ''' </summary>
    Public Shared Function IsSameAngleWithPrecision1(ByVal Angle1 As Double, ByVal Angle2 As Double, Precision As Double) As Boolean
        If Angle1 < 0 Then Angle1 = 360 + Angle1
        If Angle2 < 0 Then Angle2 = 360 + Angle2
        If Angle1 > 360 Then Angle1 -= 360
        If Angle2 > 360 Then Angle2 -= 360
        If Math.Abs(Angle1 - Angle2) < Precision Or Math.Abs(Math.Abs(Angle1 - Angle2) - 360) < Precision Then
            Return True
        Else
            Return False
        End If
    End Function
    '平行線
    Public Shared Function IsParallelObj(ByVal obj1 As GraphicsBlock, ByVal obj2 As GraphicsBlock) As Boolean
        ' Two lines are compared end point to end point with IsParallel. A line paired with
        ' anything that is not a line is False.
        If TypeOf obj1 Is PolyLineBlock Then
            If TypeOf obj2 Is PolyLineBlock Then
                Dim Pt1 As New PointDouble, Pt2 As New PointDouble
                obj1.GetBegEndPoint(Pt1, Pt2)
                Dim Pt3 As New PointDouble, Pt4 As New PointDouble
                obj2.GetBegEndPoint(Pt3, Pt4)
                If IsParallel(Pt1, Pt2, Pt3, Pt4) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            ' When obj1 is not a line and obj2 is an arc, only the centres are compared, so
            ' concentric arcs of any radius count as parallel.
            If TypeOf obj2 Is ArcBlock Then
                Dim Pt1 As PointDouble = GetOriginPtByMbr(obj1.DblMbr)
                Dim Pt2 As PointDouble = GetOriginPtByMbr(obj2.DblMbr)
                If IsSamePoint(Pt1, Pt2) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
    End Function
    '垂直線
    Public Shared Function IsVirticalObj(ByVal obj1 As GraphicsBlock, ByVal obj2 As GraphicsBlock) As Boolean
        ' Only two lines can pass. The test itself is done by IsLineChLine on their end points.
        If TypeOf obj1 Is PolyLineBlock Then
            If TypeOf obj2 Is PolyLineBlock Then
                Dim Pt1 As New PointDouble, Pt2 As New PointDouble
                obj1.GetBegEndPoint(Pt1, Pt2)
                Dim Pt3 As New PointDouble, Pt4 As New PointDouble
                obj2.GetBegEndPoint(Pt3, Pt4)
                If IsLineChLine(Pt1, Pt2, Pt3, Pt4) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    '相同圓弧
    Public Shared Function IsSameArcObj(ByVal obj1 As ArcBlock, ByVal obj2 As ArcBlock) As Boolean
        ' The arcs' own StartAng and EndAng are compared as stored, without the 360 mirroring used
        ' by the join functions.
        Dim Arc1 As ArcBlock = obj1
        Dim Arc2 As ArcBlock = obj2
        Dim Ac1 As PointDouble = GetOriginPtByMbr(Arc1.DblMbr)
        Dim R1 As Double = GetRadiusByMbr(Arc1.DblMbr)
        Dim Sa1 As Double = Arc1.StartAng
        Dim Ea1 As Double = Arc1.EndAng
        Dim Ac2 As PointDouble = GetOriginPtByMbr(Arc2.DblMbr)
        Dim R2 As Double = GetRadiusByMbr(Arc2.DblMbr)
        Dim Sa2 As Double = Arc2.StartAng
        Dim Ea2 As Double = Arc2.EndAng
        If IsSameArc(Ac1, R1, Sa1, Ea1, Ac2, R2, Sa2, Ea2) Then
            Dim IsSame As Boolean = IsSameArc(Ac1, R1, Sa1, Ea1, Ac2, R2, Sa2, Ea2)
            Return True
        Else
            Return False
        End If
    End Function

    '同一心的圓弧
    Public Shared Function IsSameCircleArcObj(ByVal obj1 As GraphicsBlock, ByVal obj2 As GraphicsBlock) As Boolean
        ' The centres must match through IsSamePoint, while the radii must be exactly equal, with
        ' no tolerance.
        If TypeOf obj1 Is ArcBlock And TypeOf obj2 Is ArcBlock Then
            Dim Ac1 As PointDouble = GetOriginPtByMbr(obj1.DblMbr)
            Dim Ac2 As PointDouble = GetOriginPtByMbr(obj2.DblMbr)
            If IsSamePoint(Ac1, Ac2) Then
                Dim R1 As Double = GetRadiusByMbr(obj1.DblMbr)
                Dim R2 As Double = GetRadiusByMbr(obj2.DblMbr)
                If R1 = R2 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    '相同物件
    Public Shared Function IsSameGraphy(ByVal graphy1 As GraphicsBlock, ByVal graphy2 As GraphicsBlock) As Boolean
        ' A Nothing on either side returns False. Equality needs the same kind of object on both
        ' sides.
        If graphy1 Is Nothing Or graphy2 Is Nothing Then Return False
        If TypeOf graphy1 Is PolyLineBlock AndAlso TypeOf graphy2 Is PolyLineBlock Then
            Return IsSameLineObj(graphy1, graphy2)
        ElseIf TypeOf graphy1 Is ArcBlock AndAlso TypeOf graphy2 Is ArcBlock Then
            Return IsSameArcObj(graphy1, graphy2)
        ElseIf TypeOf graphy1 Is UnionBlock AndAlso TypeOf graphy2 Is UnionBlock Then
            Dim TempObj1 As GraphicsBlock = Nothing
            Dim TempObj2 As GraphicsBlock = Nothing
            ' This checks one direction only. Every item of graphy1 must match some item of
            ' graphy2, but graphy2 may hold extra items, and several items may match the same one.
            ' An empty graphy1 gives True.
            For i = 1 To CType(graphy1, UnionBlock).data.Count
                TempObj1 = CType(graphy1, UnionBlock).data(i)
                Dim j As Integer = 0
                For j = 1 To CType(graphy2, UnionBlock).data.Count
                    TempObj2 = CType(graphy2, UnionBlock).data(j)
                    ' Items that are neither lines nor arcs, or pairs of different kinds, never
                    ' match. Such an item in graphy1 makes the result False.
                    If TypeOf TempObj1 Is PolyLineBlock AndAlso TypeOf TempObj2 Is PolyLineBlock Then
                        If IsSameLineObj(TempObj1, TempObj2) Then
                            Exit For
                        End If
                    ElseIf TypeOf TempObj1 Is ArcBlock AndAlso TypeOf TempObj2 Is ArcBlock Then
                        If IsSameArcObj(TempObj1, TempObj2) Then
                            Exit For
                        End If
                    Else

                    End If
                Next
                ' When the inner loop ends without Exit For, j is left at Count + 1, which marks
                ' that no match was found.
                If j > CType(graphy2, UnionBlock).data.Count Then
                    Return False
                End If
            Next
            Return True
        Else
            Return False
        End If
    End Function

    '相同物件
    Public Shared Function IsSamegjGraphy(ByVal graphy1 As GraphicsBlock, ByVal graphy2 As GraphicsBlock) As Boolean
        ' Works like IsSameGraphy, except for the length skip below. When the kinds differ, no
        ' Return runs, so the function returns False, the default for Boolean.
        If graphy1 Is Nothing Or graphy2 Is Nothing Then
            Return False
        ElseIf TypeOf graphy1 Is PolyLineBlock AndAlso TypeOf graphy2 Is PolyLineBlock Then
            Return IsSameLineObj(graphy1, graphy2)
        ElseIf TypeOf graphy1 Is ArcBlock AndAlso TypeOf graphy2 Is ArcBlock Then
            Return IsSameArcObj(graphy1, graphy2)
        ElseIf TypeOf graphy1 Is UnionBlock AndAlso TypeOf graphy2 Is UnionBlock Then
            Dim TempObj1 As GraphicsBlock = Nothing
            Dim TempObj2 As GraphicsBlock = Nothing
            For i = 1 To CType(graphy1, UnionBlock).data.Count
                TempObj1 = CType(graphy1, UnionBlock).data(i)
                ' Any graphy1 item whose CalcLen is within 0.01 of 30 is skipped, so it does not
                ' need a match in graphy2.
                If Math.Abs(TempObj1.CalcLen - 30) < 0.01 Then
                    Continue For
                End If
                Dim j As Integer = 0
                For j = 1 To CType(graphy2, UnionBlock).data.Count
                    TempObj2 = CType(graphy2, UnionBlock).data(j)
                    If TypeOf TempObj1 Is PolyLineBlock AndAlso TypeOf TempObj2 Is PolyLineBlock Then
                        If IsSameLineObj(TempObj1, TempObj2) Then
                            Exit For
                        End If
                    ElseIf TypeOf TempObj1 Is ArcBlock AndAlso TypeOf TempObj2 Is ArcBlock Then
                        If IsSameArcObj(TempObj1, TempObj2) Then
                            Exit For
                        End If
                    Else

                    End If
                Next
                If j > CType(graphy2, UnionBlock).data.Count Then
                    Return False
                End If
            Next
            Return True
        End If
    End Function

    ''' <summary>
    ''' With HoldValue True, the existing rectangle is widened to take in the points. With False,
    ''' InitValue resets it first. An empty array leaves mbr as it was after that step.
    ''' </summary>
    Public Shared Sub GetMbrValue(ByVal ps As PointDouble(), ByRef mbr As MBRVar, ByVal HoldValue As Boolean)
        If Not HoldValue Then
            mbr.InitValue()
        End If
        For i As Integer = 0 To ps.Length - 1
            mbr.XMin = Math.Min(mbr.XMin, ps(i).X)
            mbr.XMax = Math.Max(mbr.XMax, ps(i).X)
            mbr.YMin = Math.Min(mbr.YMin, ps(i).Y)
            mbr.YMax = Math.Max(mbr.YMax, ps(i).Y)
        Next
    End Sub

    ''' <summary>
    ''' Builds a 10 by 10 box centred on the point. For example, (100,50) gives X 95 to 105 and Y 45
    ''' to 55.
    ''' </summary>
    Public Shared Sub GetMbrValue(ByVal pt As PointDouble, ByRef mbr As MBRVar)
        mbr = New MBRVar
        mbr.XMin = pt.X - 5
        mbr.XMax = pt.X + 5
        mbr.YMin = pt.Y - 5
        mbr.YMax = pt.Y + 5
    End Sub

    ''' <summary>
    ''' Same 10 by 10 box as the MBRVar overload, written into an MBRDoubleVar.
    ''' </summary>
    Public Shared Sub GetMbrValue(ByVal pt As PointDouble, ByRef mbr As MBRDoubleVar)
        mbr = New MBRDoubleVar
        mbr.XMin = pt.X - 5
        mbr.XMax = pt.X + 5
        mbr.YMin = pt.Y - 5
        mbr.YMax = pt.Y + 5
    End Sub

    Public Shared Function GetMbrValue(ByVal pts As PointDouble()) As MBRDoubleVar
        ' The rectangle starts from inverted bounds, so the first point's Min and Max replace
        ' them. CInt rounds half to even, so 2.5 becomes 2 and 3.5 becomes 4, and it throws
        ' OverflowException outside Integer range.
        Dim Mbr As New MBRDoubleVar
        Mbr.XMin = Double.MaxValue : Mbr.YMin = Double.MaxValue
        Mbr.XMax = Double.MinValue : Mbr.YMax = Double.MinValue
        ' With an empty array the loop never runs, so the bounds stay inverted, with XMin at
        ' Double.MaxValue and XMax at Double.MinValue.
        For Each pt As PointDouble In pts
            Mbr.XMin = CInt(Math.Min(Mbr.XMin, pt.X))
            Mbr.XMax = CInt(Math.Max(Mbr.XMax, pt.X))
            Mbr.YMin = CInt(Math.Min(Mbr.YMin, pt.Y))
            Mbr.YMax = CInt(Math.Max(Mbr.YMax, pt.Y))
        Next
        Return Mbr
    End Function

    ''' <summary>
    ''' The arc's rectangle is worked out by OverlayClass.GetMbrByArc in doubles and then copied
    ''' into an MBRVar through SetMbrByDblmbr.
    ''' </summary>
    Public Shared Sub GetMbrValue(ByVal OriginPt As PointDouble, ByVal Radius As Double, ByVal StartAng As Double, ByVal EndAng As Double, ByRef Mbr As MBRVar)
        Dim DblMbr As MBRDoubleVar = OverlayClass.GetMbrByArc(OriginPt, Radius, StartAng, EndAng)
        SetMbrByDblmbr(DblMbr, Mbr)
    End Sub

    ''' <summary>
    ''' The object's rectangle comes from OverlayClass.GetMbrByAreaObj and is copied into an MBRVar
    ''' the same way.
    ''' </summary>
    Public Shared Sub GetMbrValue(ByVal Obj As GraphicsBlock, ByRef mbr As MBRVar)
        Dim DblMbr As MBRDoubleVar = OverlayClass.GetMbrByAreaObj(Obj)
        SetMbrByDblmbr(DblMbr, mbr)
    End Sub

    ''' <summary>
    ''' Only indexes 0 and 1 of each array are read, so each array must hold at least two points.
    ''' The four points are then handed on together to the two-argument GetMbrValue.
    ''' </summary>
    Public Shared Sub GetMbrValue(ByVal IntLinePs As PointDouble(), ByVal OutLinePt() As PointDouble, ByRef mbr As MBRVar)
        Dim PS(3) As PointDouble
        PS(0) = IntLinePs(0)
        PS(1) = IntLinePs(1)
        PS(2) = OutLinePt(0)
        PS(3) = OutLinePt(1)
        GetMbrValue(PS, mbr)
    End Sub
End Class
