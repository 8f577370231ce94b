' Cuts each member of a union of straight segments and arcs where it meets a given figure, keeps
' or drops each resulting piece by testing a point in its middle against that figure, and rebuilds
' the kept pieces as new line and arc blocks. The figure can be a polyline, an arc, or another
' union of segments and arcs, and each case has its own branch. Every branch runs the same
' pipeline per member: gather break points on the member, order them with OrderLine or OrderArc,
' test the piece between each neighbouring pair with IsOnObjPath and LayerObjectClass.IsVisible,
' pass the kept pieces to UnionLine or UnionArc, and build the results with
' LayerObjectClass.ConstructGraphy. Ordering has to come before pairing, because pieces are formed
' only from consecutive points. Results from all members accumulate in the two ByRef output
' arrays.
Imports CadLib
Imports System.Drawing.Drawing2D

Partial Public Class OverlayClass
    ''' <summary>
    ''' Fills LineObjs with segment pieces and ArcObjs with arc pieces cut from UnioObj's members by
    ''' obj. IsLineOver decides whether pieces for which IsOnObjPath returns True are kept. The
    ''' attribute stops the JIT from inlining this method into its callers.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Shared Sub UnionNotOverLayGraphy(UnioObj As UnionBlock, obj As GraphicsBlock,
                                               Path As GraphicsPath, IsLineOver As Boolean, ByRef LineObjs() As PolyLineBlock, ByRef ArcObjs() As ArcBlock)
        ' A missing cutting figure returns before the outputs are reset, so whatever the caller
        ' passed in LineObjs and ArcObjs stays as it was.
        If obj Is Nothing Then
            Exit Sub
        End If
        ' From here on both outputs start as Nothing and are only appended to. If no piece is kept
        ' for any member they stay Nothing, so callers must test for Nothing rather than for zero
        ' length.
        LineObjs = Nothing
        ArcObjs = Nothing

        '开始处理线框
        If TypeOf obj Is PolyLineBlock Then
            ' In the polyline-cutter branch, the cutter's vertex list supplies the consecutive
            ' segments Ps(i) to Ps(i + 1) that every member of UnioObj is cut against.
            Dim Ps() As PointDouble
            Ps = DirectCast(obj, PolyLineBlock).ps
            ' A polyline with no vertex array ends the call with both outputs still Nothing.
            If Ps Is Nothing Then
                Exit Sub
            End If

            Dim InsertPt As PointDouble
            Dim NewNearPt As PointDouble


            Dim i As Integer, j As Integer
            Dim obj1 As GraphicsBlock = Nothing

            ' UnioObj.data is read with indices 1 to Count, so its first item is at 1. Each member
            ' is cut on its own and its pieces are appended.
            For j = 1 To UnioObj.data.Count
                obj1 = UnioObj.data.Item(j)
                '处理绘制对象是普通图元
                If TypeOf obj1 Is PolyLineBlock Then

                    ' Only the first two vertices of a member polyline are read, so each line
                    ' member is handled as one straight segment. The list starts with its two ends
                    ' and gains one entry per accepted crossing.
                    Dim obj1Ps(1) As PointDouble
                    obj1Ps(0) = DirectCast(obj1, PolyLineBlock).ps(0)
                    obj1Ps(1) = DirectCast(obj1, PolyLineBlock).ps(1)

                    ' Each cutter segment is intersected with the member segment. A cutter with
                    ' fewer than two vertices gives no iterations and leaves the member unsplit.
                    For i = 0 To Ps.Length - 2
                        ' When the two segments do not meet, GetTowLineIntersecPt returns a point
                        ' that IsPtDblNothing recognises. NewNearPt is simply the same result
                        ' under a second name.
                        InsertPt = ComponentMath.GetTowLineIntersecPt(DirectCast(obj1, PolyLineBlock).ps(0), DirectCast(obj1, PolyLineBlock).ps(1), Ps(i), Ps(i + 1))
                        NewNearPt = InsertPt
                        If ComponentMath.IsPtDblNothing(NewNearPt) Then
                            Continue For
                        End If

                        ' A crossing at either end of the member is already in the list, and
                        ' adding it again would create a zero-length piece.
                        If ComponentMath.IsSamePoint(NewNearPt, obj1Ps(0)) = True Or ComponentMath.IsSamePoint(NewNearPt, obj1Ps(1)) = True Then
                            Continue For
                        End If

                        '找到支撑点(插入break点集合中)
                        ReDim Preserve obj1Ps(obj1Ps.Length)
                        ' ReDim Preserve with the current Length as the new upper bound adds
                        ' exactly one slot. For example, length 2 (bound 1) becomes length 3
                        ' (bound 2), and the crossing is written to the new last slot.
                        obj1Ps(obj1Ps.Length - 1) = NewNearPt
                    Next i

                    '对于obj1,分离成为多条直线
                    OrderLine(obj1Ps, DirectCast(obj1, PolyLineBlock).ps(0), DirectCast(obj1, PolyLineBlock).ps(1))  '先排序一下
                    '分离开obj1,得到新的集合线(也即其中的一部分)
                    If obj1Ps Is Nothing Then
                        ' OrderLine, called just above, orders the points between the member's two
                        ' ends. If the array is Nothing afterwards, the member yields no pieces.
                        Continue For
                    End If


                    Dim pp As PointDouble
                    pp = New PointDouble
                    Dim subPs(), newSubPs() As PointDouble
                    ' subPs holds kept pieces as flat end-point pairs, where entries 2k and 2k+1
                    ' are the start and end of the k-th kept piece.
                    subPs = Nothing
                    ' Each pair of neighbouring points in the ordered list bounds one piece, so n
                    ' points give n - 1 pieces. For example, ends (0,0) and (10,0) with a crossing
                    ' at (4,0) give the pieces (0,0)-(4,0) and (4,0)-(10,0).
                    For i = 0 To obj1Ps.Length - 2
                        ' The probe for a straight piece is the plain average of its ends, which
                        ' lies on the piece itself; (0,0) and (4,2) give (2,1).
                        pp.X = (obj1Ps(i).X + obj1Ps(i + 1).X) / 2
                        pp.Y = (obj1Ps(i).Y + obj1Ps(i + 1).Y) / 2
                        '过滤是否在两两交点构成的集合中
                        Dim p As New PointDouble
                        ' IsOnObjPath receives the cutter, the piece's ends, the probe and a new
                        ' point p. Its Boolean result picks which of the two keep rules below
                        ' applies.
                        If IsOnObjPath(obj, obj1Ps(i), obj1Ps(i + 1), pp, p) = False Then ' false is on
                            ' On a False result, the piece is dropped when IsVisible reports True
                            ' for the cutter at p, and kept otherwise.
                            If LayerObjectClass.IsVisible(obj, p) = True Then
                                Continue For
                            End If
                        Else
                            ' On a True result, the piece survives only when the caller asked for
                            ' it through IsLineOver.
                            If IsLineOver = False Then
                                Continue For
                            End If
                        End If
                        '从新分组
                        If subPs Is Nothing Then
                            ' The first kept piece allocates two slots (upper bound 1).
                            ReDim subPs(1)
                        Else
                            ' Each later piece adds two slots: an upper bound of Length + 1 turns
                            ' length 2 into length 4, so the last two indices receive the new
                            ' pair.
                            ReDim Preserve subPs(subPs.Length + 1)
                        End If
                        subPs(subPs.Length - 2) = obj1Ps(i)
                        subPs(subPs.Length - 1) = obj1Ps(i + 1)
                    Next i
                    ' If no piece was kept, this member has nothing to merge or build.
                    If subPs Is Nothing Then
                        Continue For
                    End If
                    newSubPs = Nothing
                    ' UnionLine takes the kept pairs and fills newSubPs. The loop below reads
                    ' newSubPs two points at a time with Step 2, and each pair becomes one new
                    ' segment.
                    UnionLine(subPs, newSubPs)
                    '根据newszubPs构造新的线
                    For i = 0 To newSubPs.Length - 1 Step 2
                        If LineObjs Is Nothing Then
                            ReDim LineObjs(0)
                        Else
                            ' The output grows by one slot per new segment, so segments from
                            ' earlier members are kept.
                            ReDim Preserve LineObjs(LineObjs.Length)
                        End If
                        ' ConstructGraphy with two points builds the segment object, which is cast
                        ' to PolyLineBlock for the line output.
                        LineObjs(LineObjs.Length - 1) = DirectCast(LayerObjectClass.ConstructGraphy(newSubPs(i), newSubPs(i + 1)), PolyLineBlock)
                    Next
                Else
                    ' Any member that is not a PolyLineBlock is cast to ArcBlock. Its centre and
                    ' radius are taken from its bounding rectangle through ComponentMath.
                    Dim arcPoint As PointDouble
                    Dim arcR As Double
                    Dim arcSAng As Double
                    Dim arcEAng As Double
                    arcPoint = ComponentMath.GetOriginPtByMbr(obj1.DblMbr)
                    arcR = ComponentMath.GetRadiusByMbr(obj1.DblMbr)


                    ' The sweep is mirrored and its ends swapped before any ComponentMath arc
                    ' call. For example, StartAng 30 and EndAng 90 give arcSAng 270 and arcEAng
                    ' 330, and every arc test below uses this mirrored form.
                    arcSAng = 360 - DirectCast(obj1, ArcBlock).EndAng
                    arcEAng = 360 - DirectCast(obj1, ArcBlock).StartAng

                    Dim obj1SPt, obj1EPt As PointDouble
                    obj1SPt = New PointDouble
                    obj1EPt = New PointDouble
                    Dim obj1SAng, obj1EAng As Double
                    obj1SAng = 360 - DirectCast(obj1, ArcBlock).EndAng
                    obj1EAng = 360 - DirectCast(obj1, ArcBlock).StartAng

                    ' The member's end points come from stepping the radius out from the centre at
                    ' each mirrored angle. These two points seed the break list, as the segment
                    ' ends do for line members.
                    obj1SPt = ComponentMath.GetExtendPt(arcPoint, obj1SAng, arcR)
                    obj1EPt = ComponentMath.GetExtendPt(arcPoint, obj1EAng, arcR)
                    ' The arc member's list starts with its two end points and gains one slot per
                    ' accepted crossing.
                    Dim obj1Ps(1) As PointDouble
                    obj1Ps(0) = obj1SPt
                    obj1Ps(1) = obj1EPt
                    If obj1Ps Is Nothing Then
                        Continue For
                    End If


                    ' Each cutter segment is intersected with the member's circle, limited to its
                    ' mirrored sweep. A result with fewer than two entries counts as no crossing
                    ' and skips the segment.
                    For i = 0 To Ps.Length - 2
                        Dim sLine, eLine As PointDouble
                        sLine = Ps(i)
                        eLine = Ps(i + 1)

                        Dim OutPs() As PointDouble = Nothing
                        ComponentMath.GetArcLineIntersectPt(sLine, eLine, arcPoint, arcR, arcSAng, arcEAng, OutPs)
                        If OutPs Is Nothing OrElse OutPs.Length < 2 Then
                            Continue For
                        End If

                        Dim j0 As Integer
                        ' A candidate becomes a break point only if IsBreakArc places it on the
                        ' member arc and IsBreakLine places it on the cutter segment. Continue For
                        ' inside this loop moves on to the next candidate, not the next segment.
                        For j0 = 0 To OutPs.Length - 1
                            '判断OutPs是否是弧的端点
                            If ComponentMath.IsBreakArc(arcPoint, arcR, 360 - DirectCast(obj1, ArcBlock).EndAng, 360 - DirectCast(obj1, ArcBlock).StartAng, OutPs(j0)) = True Then
                                '分离线costPs 与 线eLine
                                If ComponentMath.IsBreakLine(sLine, eLine, OutPs(j0)) = True Then
                                    If ComponentMath.IsSamePoint(OutPs(j0), obj1Ps(0)) = True Or ComponentMath.IsSamePoint(OutPs(j0), obj1Ps(1)) = True Then
                                        Continue For
                                    End If
                                    '找到支撑点(插入break点集合中)
                                    ReDim Preserve obj1Ps(obj1Ps.Length)
                                    ' Points are appended in the order found and are sorted by
                                    ' OrderArc below.
                                    obj1Ps(obj1Ps.Length - 1) = OutPs(j0)
                                End If
                            End If
                        Next j0
                    Next i

                    '对于obj1,分离成为多条直线
                    OrderArc(obj1Ps, DirectCast(obj1, ArcBlock))  '先排序一下
                    '分离开obj1,得到新的集合线(也即其中的一部分)
                    If obj1Ps Is Nothing Then
                        ' If the array is Nothing after ordering, the member yields no arc pieces.
                        Continue For
                    End If

                    Dim pp As PointDouble
                    pp = New PointDouble
                    Dim subPs() As PointDouble
                    ' For arcs the merged result is a Double array rather than points, and it is
                    ' consumed in pairs together with the centre and radius.
                    Dim newSubPs() As Double
                    subPs = Nothing
                    For i = 0 To obj1Ps.Length - 2
                        ' The probe comes from GetMidPt, which receives the arc member itself,
                        ' unlike the plain chord average used for straight pieces.
                        pp = GetMidPt(obj1, obj1Ps(i), obj1Ps(i + 1))
                        '过滤是否在两两交点构成的集合中
                        Dim p As New PointDouble
                        ' The keep rule is the same as for straight pieces: a False result drops
                        ' the piece when IsVisible is True at p, and a True result keeps it only
                        ' if IsLineOver is True.
                        If IsOnObjPath(obj, obj1Ps(i), obj1Ps(i + 1), pp, p) = False Then ' false is on
                            If LayerObjectClass.IsVisible(obj, p) = True Then
                                Continue For
                            End If
                        Else
                            If IsLineOver = False Then
                                Continue For
                            End If
                        End If
                        '从新分组
                        If subPs Is Nothing Then
                            ReDim subPs(1)
                        Else
                            ReDim Preserve subPs(subPs.Length + 1)
                        End If
                        subPs(subPs.Length - 2) = obj1Ps(i)
                        subPs(subPs.Length - 1) = obj1Ps(i + 1)
                    Next i
                    If subPs Is Nothing Then
                        Continue For
                    End If
                    newSubPs = Nothing
                    ' UnionArc receives the kept end-point pairs and the arc centre, and fills
                    ' newSubPs. Each two consecutive values there become one arc built with this
                    ' member's centre and radius.
                    UnionArc(subPs, arcPoint, newSubPs)
                    '根据newszubPs构造新的线
                    For i = 0 To newSubPs.Length - 1 Step 2
                        If ArcObjs Is Nothing Then
                            ReDim ArcObjs(0)
                        Else
                            ReDim Preserve ArcObjs(ArcObjs.Length)
                        End If
                        ' The four-argument form of ConstructGraphy returns the arc object, which
                        ' is cast to ArcBlock for the arc output.
                        ArcObjs(ArcObjs.Length - 1) = DirectCast(LayerObjectClass.ConstructGraphy(arcPoint, arcR, newSubPs(i), newSubPs(i + 1)), ArcBlock)
                    Next
                End If
            Next

        ElseIf TypeOf obj Is UnionBlock Then
            ' In the union-cutter branch, each member of UnioObj is cut by every item of obj's own
            ' data, lines and arcs alike, before its pieces are classified.
            Dim i As Integer, j As Integer
            Dim obj1 As GraphicsBlock = Nothing
            For j = 1 To UnioObj.data.Count
                obj1 = UnioObj.data.Item(j)
                ' Only this branch skips empty slots in UnioObj.
                If obj1 Is Nothing Then
                    Continue For
                End If

                '开始处理线框
                If TypeOf obj1 Is PolyLineBlock Then
                    '处理obj中的Ps(i,i+1)与obj1中普通图元的交点
                    Dim Ps() As PointDouble
                    ' The break list for a line member starts as its two ends, taken from its
                    ' first two vertices only.
                    ReDim Ps(1)
                    Ps(0) = DirectCast(obj1, PolyLineBlock).ps(0)
                    Ps(1) = DirectCast(obj1, PolyLineBlock).ps(1)

                    Dim InsertPt As PointDouble
                    Dim NewNearPt As PointDouble

                    Dim obj2 As GraphicsBlock = Nothing
                    ' obj's data is also read with indices 1 to Count. Crossings from all of its
                    ' items go into the same list for this member.
                    For i = 1 To DirectCast(obj, UnionBlock).data.Count
                        obj2 = DirectCast(obj, UnionBlock).data.Item(i)
                        '处理绘制对象是普通图元
                        If TypeOf obj2 Is PolyLineBlock Then

                            ' Both items are treated as single segments built from their first two
                            ' vertices. A pair that does not meet is recognised by IsPtDblNothing.
                            InsertPt = ComponentMath.GetTowLineIntersecPt(DirectCast(obj1, PolyLineBlock).ps(0), DirectCast(obj1, PolyLineBlock).ps(1),
                                                                          DirectCast(obj2, PolyLineBlock).ps(0), DirectCast(obj2, PolyLineBlock).ps(1))
                            NewNearPt = InsertPt
                            If ComponentMath.IsPtDblNothing(NewNearPt) Then
                                Continue For
                            End If

                            ' Crossings at the member's own ends are already present, so they are
                            ' skipped.
                            If ComponentMath.IsSamePoint(NewNearPt, Ps(0)) = True Or ComponentMath.IsSamePoint(NewNearPt, Ps(1)) = True Then
                                Continue For
                            End If

                            '找到支撑点(插入break点集合中)
                            ReDim Preserve Ps(Ps.Length)
                            ' The list grows by one slot, because the new upper bound equals the
                            ' old length.
                            Ps(Ps.Length - 1) = NewNearPt
                        Else
                            Dim arcPoint As PointDouble
                            Dim arcR As Double
                            Dim arcSAng As Double
                            Dim arcEAng As Double
                            ' Any item of obj that is not a polyline is cast to ArcBlock. Its
                            ' centre and radius come from its bounding rectangle, and its sweep is
                            ' mirrored as 360 minus EndAng to 360 minus StartAng.
                            arcPoint = ComponentMath.GetOriginPtByMbr(obj2.DblMbr)
                            arcR = ComponentMath.GetRadiusByMbr(obj2.DblMbr)
                            arcSAng = 360 - DirectCast(obj2, ArcBlock).EndAng
                            arcEAng = 360 - DirectCast(obj2, ArcBlock).StartAng

                            Dim sLine, eLine As PointDouble
                            sLine = New PointDouble
                            eLine = New PointDouble
                            '线框第i段
                            sLine = DirectCast(obj1, PolyLineBlock).ps(0)
                            ' The member segment itself is the line intersected with the item's
                            ' circle.
                            eLine = DirectCast(obj1, PolyLineBlock).ps(1)

                            Dim OutPs() As PointDouble = Nothing
                            ' Fewer than two returned points counts as no crossing with this item.
                            ComponentMath.GetArcLineIntersectPt(sLine, eLine, arcPoint, arcR, arcSAng, arcEAng, OutPs)
                            If OutPs Is Nothing OrElse OutPs.Length < 2 Then
                                Continue For
                            End If

                            Dim j0 As Integer
                            ' A candidate is added only if it lies on the item's mirrored sweep
                            ' and on the member segment, and is not one of the segment's ends.
                            ' Continue For here skips only that candidate.
                            For j0 = 0 To OutPs.Length - 1
                                '判断OutPs是否是弧的端点
                                If ComponentMath.IsBreakArc(arcPoint, arcR, 360 - DirectCast(obj2, ArcBlock).EndAng, 360 - DirectCast(obj2, ArcBlock).StartAng, OutPs(j0)) = True Then
                                    '分离线costPs 与 线eLine
                                    If ComponentMath.IsBreakLine(Ps(0), Ps(1), OutPs(j0)) = True Then
                                        If ComponentMath.IsSamePoint(OutPs(j0), Ps(0)) = True Or ComponentMath.IsSamePoint(OutPs(j0), Ps(1)) = True Then
                                            Continue For
                                        End If
                                        '找到支撑点(插入break点集合中)
                                        ReDim Preserve Ps(Ps.Length)
                                        Ps(Ps.Length - 1) = OutPs(j0)
                                    End If
                                End If
                            Next j0
                        End If
                    Next i

                    '对于obj1,分离成为多条直线
                    OrderLine(Ps, DirectCast(obj1, PolyLineBlock).ps(0), DirectCast(obj1, PolyLineBlock).ps(1))  '先排序一下
                    '分离开obj1,得到新的集合线(也即其中的一部分)
                    If Ps Is Nothing Then
                        ' Ordering along the member segment happens just above. If the array is
                        ' Nothing afterwards, the member is skipped.
                        Continue For
                    End If


                    Dim pp As PointDouble
                    pp = New PointDouble
                    Dim subPs(), newSubPs() As PointDouble
                    subPs = Nothing
                    ' From here, building the pieces, the keep rule, the UnionLine merge and
                    ' segment construction repeat the polyline branch, with Ps in place of obj1Ps.
                    For i = 0 To Ps.Length - 2
                        pp.X = (Ps(i).X + Ps(i + 1).X) / 2
                        pp.Y = (Ps(i).Y + Ps(i + 1).Y) / 2
                        '过滤是否在两两交点构成的集合中
                        Dim p As New PointDouble
                        ' The whole union is passed to IsOnObjPath and IsVisible as the figure to
                        ' test against.
                        If IsOnObjPath(obj, Ps(i), Ps(i + 1), pp, p) = False Then ' false is on
                            If LayerObjectClass.IsVisible(obj, p) = True Then
                                Continue For
                            End If
                        Else
                            If IsLineOver = False Then
                                Continue For
                            End If
                        End If
                        '从新分组
                        If subPs Is Nothing Then
                            ReDim subPs(1)
                        Else
                            ReDim Preserve subPs(subPs.Length + 1)
                        End If
                        subPs(subPs.Length - 2) = Ps(i)
                        subPs(subPs.Length - 1) = Ps(i + 1)
                    Next i
                    If subPs Is Nothing Then
                        Continue For
                    End If
                    newSubPs = Nothing
                    UnionLine(subPs, newSubPs)
                    '根据newszubPs构造新的线
                    For i = 0 To newSubPs.Length - 1 Step 2
                        If LineObjs Is Nothing Then
                            ReDim LineObjs(0)
                        Else
                            ReDim Preserve LineObjs(LineObjs.Length)
                        End If
                        ' Segments from every member accumulate in LineObjs.
                        LineObjs(LineObjs.Length - 1) = DirectCast(LayerObjectClass.ConstructGraphy(newSubPs(i), newSubPs(i + 1)), PolyLineBlock)
                    Next
                Else ' 输入是弧
                    '处理obj中对弧与obj1中各图元的交点
                    Dim Ps() As PointDouble
                    Dim obj2 As GraphicsBlock
                    obj2 = Nothing

                    ' The arc member's break list starts with two slots for its end points.
                    ReDim Ps(1)


                    Dim arcPoint As PointDouble
                    Dim arcR As Double
                    Dim arcSAng As Double
                    Dim arcEAng As Double
                    arcPoint = New PointDouble
                    ' Centre and radius are computed directly from the bounding rectangle, and
                    ' only its horizontal extent sets the radius. For example, XMin 0, XMax 10,
                    ' YMin 2 and YMax 12 give centre (5,7) and radius 5.
                    arcPoint.X = (obj1.DblMbr.XMax + obj1.DblMbr.XMin) / 2
                    arcPoint.Y = (obj1.DblMbr.YMax + obj1.DblMbr.YMin) / 2
                    arcR = Math.Abs((obj1.DblMbr.XMax - obj1.DblMbr.XMin) / 2)
                    ' The sweep is mirrored; for example, StartAng 0 and EndAng 180 give 180 and
                    ' 360.
                    arcSAng = 360 - DirectCast(obj1, ArcBlock).EndAng
                    arcEAng = 360 - DirectCast(obj1, ArcBlock).StartAng
                    Dim obj1SPt, obj1EPt As PointDouble
                    obj1SPt = New PointDouble
                    obj1EPt = New PointDouble
                    Dim obj1SAng, obj1EAng As Double
                    obj1SAng = 360 - DirectCast(obj1, ArcBlock).EndAng
                    obj1EAng = 360 - DirectCast(obj1, ArcBlock).StartAng
                    ' The end points at the mirrored angles become the first two entries, and any
                    ' later crossing equal to them is rejected.
                    obj1SPt = ComponentMath.GetExtendPt(arcPoint, obj1SAng, arcR)
                    obj1EPt = ComponentMath.GetExtendPt(arcPoint, obj1EAng, arcR)
                    Ps(0) = obj1SPt
                    Ps(1) = obj1EPt
                    If Ps Is Nothing Then
                        Continue For
                    End If

                    Dim k As Integer
                    ' Every item of the union cutter is tested against this arc member.
                    For k = 1 To DirectCast(obj, UnionBlock).data.Count
                        obj2 = DirectCast(obj, UnionBlock).data.Item(k)
                        If TypeOf obj2 Is PolyLineBlock Then
                            Dim costPs() As PointDouble
                            ' A polyline item is used with all of its vertices, whereas line
                            ' members above use only their first two.
                            costPs = DirectCast(obj2, PolyLineBlock).ps
                            If costPs Is Nothing Then
                                ' A polyline item with no vertex array ends the whole call, not
                                ' just this item. Pieces already appended from earlier members
                                ' stay in the outputs.
                                Exit Sub
                            End If

                            '处理每个折线段,
                            '计算弧对与每个折线段的交点
                            '在分隔弧段(原来的弧上节点(不包括起点,终点))
                            For i = 0 To costPs.Length - 2
                                Dim sLine, eLine As PointDouble
                                sLine = New PointDouble
                                eLine = New PointDouble
                                '折x线框第i段
                                sLine = costPs(i)
                                eLine = costPs(i + 1)

                                Dim OutPs() As PointDouble = Nothing
                                ' Crossings are computed against the member's circle restricted to
                                ' its mirrored sweep. Fewer than two results skip the segment.
                                ComponentMath.GetArcLineIntersectPt(sLine, eLine, arcPoint, arcR, arcSAng, arcEAng, OutPs)
                                If OutPs Is Nothing OrElse OutPs.Length < 2 Then
                                    Continue For
                                End If

                                Dim j0 As Integer
                                ' A candidate is added only if it lies on the member arc
                                ' (IsBreakArc) and on the item segment (IsBreakLine), and differs
                                ' from the arc's two end points.
                                For j0 = 0 To OutPs.Length - 1
                                    '判断OutPs是否是弧的端点
                                    If ComponentMath.IsBreakArc(arcPoint, arcR, 360 - DirectCast(obj1, ArcBlock).EndAng, 360 - DirectCast(obj1, ArcBlock).StartAng, OutPs(j0)) = True Then
                                        '分离线costPs 与 线eLine
                                        If ComponentMath.IsBreakLine(sLine, eLine, OutPs(j0)) = True Then
                                            If ComponentMath.IsSamePoint(OutPs(j0), Ps(0)) = True Or ComponentMath.IsSamePoint(OutPs(j0), Ps(1)) = True Then
                                                Continue For
                                            End If
                                            '找到支撑点(插入break点集合中)
                                            ReDim Preserve Ps(Ps.Length)
                                            Ps(Ps.Length - 1) = OutPs(j0)
                                        End If
                                    End If
                                Next j0
                            Next i
                        Else
                            Dim arcPoint2 As PointDouble
                            Dim arcR2 As Double
                            Dim arcSAng2 As Double
                            Dim arcEAng2 As Double
                            arcPoint2 = New PointDouble
                            arcPoint2.X = (obj2.DblMbr.XMax + obj2.DblMbr.XMin) / 2
                            arcPoint2.Y = (obj2.DblMbr.YMax + obj2.DblMbr.YMin) / 2
                            ' The arc item's centre, radius and mirrored sweep are found the same
                            ' way as the member's.
                            arcR2 = Math.Abs((obj2.DblMbr.XMax - obj2.DblMbr.XMin) / 2)
                            arcSAng2 = 360 - DirectCast(obj2, ArcBlock).EndAng
                            arcEAng2 = 360 - DirectCast(obj2, ArcBlock).StartAng

                            ' When IsArcParallel returns True for both centres and radii (with 2
                            ' as its last argument), circle crossings are not computed; the item's
                            ' own end points become the candidates instead.
                            If ComponentMath.IsArcParallel(arcPoint, arcR, arcSAng, arcEAng, arcPoint2, arcR2, 2) = True Then
                                Dim arcPts(1) As PointDouble
                                ' GetBegEndPoint fills both slots with the item's begin and end
                                ' points.
                                obj2.GetBegEndPoint(arcPts(0), arcPts(1))

                                Dim j0 As Integer
                                ' An end point of the item becomes a break only if it lies on both
                                ' sweeps and is not one of the member's own ends.
                                For j0 = 0 To arcPts.Length - 1
                                    '判断OutPs是否是弧的端点
                                    If ComponentMath.IsBreakArc(arcPoint, arcR, arcSAng, arcEAng, arcPts(j0)) = True Then
                                        '分离线costPs 与 线eLine
                                        If ComponentMath.IsBreakArc(arcPoint2, arcR2, arcSAng2, arcEAng2, arcPts(j0)) = True Then
                                            If ComponentMath.IsSamePoint(arcPts(j0), Ps(0)) = True Or ComponentMath.IsSamePoint(arcPts(j0), Ps(1)) = True Then
                                                Continue For
                                            End If
                                            '找到支撑点(插入break点集合中)
                                            ReDim Preserve Ps(Ps.Length)
                                            Ps(Ps.Length - 1) = arcPts(j0)
                                        End If
                                    End If
                                Next j0

                            Else
                                Dim OutPs() As PointDouble = Nothing
                                ' Otherwise the two full circles are intersected, and fewer than
                                ' two points means no crossing. Each resulting point must lie on
                                ' both sweeps to split the member.
                                ComponentMath.GetTowArcIntersectPt(arcPoint, arcR, arcPoint2, arcR2, OutPs)
                                If OutPs Is Nothing OrElse OutPs.Length < 2 Then
                                    Continue For
                                End If
                                Dim j0 As Integer
                                For j0 = 0 To OutPs.Length - 1
                                    '判断OutPs是否是弧的端点
                                    If ComponentMath.IsBreakArc(arcPoint, arcR, arcSAng, arcEAng, OutPs(j0)) = True Then
                                        '分离线costPs 与 线eLine
                                        If ComponentMath.IsBreakArc(arcPoint2, arcR2, arcSAng2, arcEAng2, OutPs(j0)) = True Then
                                            If ComponentMath.IsSamePoint(OutPs(j0), Ps(0)) = True Or ComponentMath.IsSamePoint(OutPs(j0), Ps(1)) = True Then
                                                Continue For
                                            End If
                                            '找到支撑点(插入break点集合中)
                                            ReDim Preserve Ps(Ps.Length)
                                            Ps(Ps.Length - 1) = OutPs(j0)
                                        End If
                                    End If
                                Next j0
                            End If
                        End If

                    Next k

                    '对于obj1,分离成为多条直线
                    OrderArc(Ps, DirectCast(obj1, ArcBlock))  '先排序一下
                    '分离开obj1,得到新的集合线(也即其中的一部分)
                    If Ps Is Nothing Then
                        ' OrderArc has ordered the break points along the member arc. If the array
                        ' is Nothing afterwards, the member is skipped.
                        Continue For
                    End If

                    Dim pp As PointDouble
                    pp = New PointDouble
                    Dim subPs() As PointDouble
                    Dim newSubPs() As Double
                    subPs = Nothing
                    For i = 0 To Ps.Length - 2
                        ' Building the pieces, the keep rule and the UnionArc merge follow the arc
                        ' case of the polyline branch, with the union as the test figure.
                        pp = GetMidPt(obj1, Ps(i), Ps(i + 1))
                        '过滤是否在两两交点构成的集合中
                        Dim p As New PointDouble
                        If IsOnObjPath(obj, Ps(i), Ps(i + 1), pp, p) = False Then ' false is on
                            If LayerObjectClass.IsVisible(obj, p) = True Then
                                Continue For
                            End If
                        Else
                            If IsLineOver = False Then
                                Continue For
                            End If
                        End If
                        '从新分组
                        If subPs Is Nothing Then
                            ReDim subPs(1)
                        Else
                            ReDim Preserve subPs(subPs.Length + 1)
                        End If
                        subPs(subPs.Length - 2) = Ps(i)
                        subPs(subPs.Length - 1) = Ps(i + 1)
                    Next i
                    If subPs Is Nothing Then
                        Continue For
                    End If
                    newSubPs = Nothing
                    UnionArc(subPs, arcPoint, newSubPs)
                    '根据newszubPs构造新的线
                    For i = 0 To newSubPs.Length - 1 Step 2
                        If ArcObjs Is Nothing Then
                            ReDim ArcObjs(0)
                        Else
                            ReDim Preserve ArcObjs(ArcObjs.Length)
                        End If
                        ' Arcs are rebuilt with this member's centre and radius, as computed from
                        ' its bounding rectangle.
                        ArcObjs(ArcObjs.Length - 1) = DirectCast(LayerObjectClass.ConstructGraphy(arcPoint, arcR, newSubPs(i), newSubPs(i + 1)), ArcBlock)
                    Next
                End If
            Next

        ElseIf TypeOf obj Is ArcBlock Then  ' 输入是弧
            ' In the arc-cutter branch, every member of UnioObj, line or arc, is cut where it
            ' meets obj's arc.
            Dim obj1 As GraphicsBlock = Nothing
            Dim i As Integer, j As Integer
            For j = 1 To UnioObj.data.Count
                obj1 = UnioObj.data.Item(j)
                '处理绘制对象是普通图元
                If TypeOf obj1 Is PolyLineBlock Then
                    '处理obj中的折线段与obj1中图元的交点
                    Dim Ps() As PointDouble
                    ' The line member's break list is seeded with its first two vertices.
                    ReDim Ps(1)
                    Ps(0) = DirectCast(obj1, PolyLineBlock).ps(0)
                    Ps(1) = DirectCast(obj1, PolyLineBlock).ps(1)

                    Dim arcPoint As PointDouble
                    Dim arcR As Double
                    Dim arcSAng As Double
                    Dim arcEAng As Double
                    ' The cutter arc's centre, radius and mirrored sweep are recomputed for each
                    ' line member.
                    arcPoint = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
                    arcR = ComponentMath.GetRadiusByMbr(obj.DblMbr)
                    arcSAng = 360 - DirectCast(obj, ArcBlock).EndAng
                    arcEAng = 360 - DirectCast(obj, ArcBlock).StartAng

                    Dim sLine, eLine As PointDouble
                    '线框第i段
                    sLine = DirectCast(obj1, PolyLineBlock).ps(0)
                    eLine = DirectCast(obj1, PolyLineBlock).ps(1)

                    Dim OutPs() As PointDouble = Nothing
                    ' The member segment is intersected with the cutter's circle, limited to the
                    ' cutter's mirrored sweep.
                    ComponentMath.GetArcLineIntersectPt(sLine, eLine, arcPoint, arcR, arcSAng, arcEAng, OutPs)
                    ' A line that meets the circle nowhere is not split; its midpoint still decides
                    ' below whether it is kept.
                    If OutPs Is Nothing OrElse OutPs.Length < 2 Then
                        OutPs = New PointDouble() {}
                    End If

                    Dim j0 As Integer
                    ' Each candidate must lie on the cutter's sweep and on the member segment, and
                    ' must not be one of its ends. With the empty array this loop does nothing,
                    ' and Ps keeps only the two ends.
                    For j0 = 0 To OutPs.Length - 1
                        '判断OutPs是否是弧的端点
                        If ComponentMath.IsBreakArc(arcPoint, arcR, arcSAng, arcEAng, OutPs(j0)) = True Then
                            '分离线costPs 与 线eLine
                            If ComponentMath.IsBreakLine(Ps(0), Ps(1), OutPs(j0)) = True Then
                                If ComponentMath.IsSamePoint(OutPs(j0), Ps(0)) = True Or ComponentMath.IsSamePoint(OutPs(j0), Ps(1)) = True Then
                                    Continue For
                                End If
                                '找到支撑点(插入break点集合中)
                                ReDim Preserve Ps(Ps.Length)
                                Ps(Ps.Length - 1) = OutPs(j0)
                            End If
                        End If
                    Next j0

                    '对于obj1,分离成为多条直线
                    OrderLine(Ps, DirectCast(obj1, PolyLineBlock).ps(0), DirectCast(obj1, PolyLineBlock).ps(1))  '先排序一下
                    '分离开obj1,得到新的集合线(也即其中的一部分)
                    If Ps Is Nothing Then
                        ' If the array is Nothing after ordering, the member is skipped.
                        Continue For
                    End If

                    Dim pp As PointDouble
                    pp = New PointDouble
                    Dim subPs(), newSubPs() As PointDouble
                    subPs = Nothing
                    For i = 0 To Ps.Length - 2
                        ' The probe for a straight piece is the plain midpoint, as in the polyline
                        ' branch.
                        pp.X = (Ps(i).X + Ps(i + 1).X) / 2
                        pp.Y = (Ps(i).Y + Ps(i + 1).Y) / 2
                        '过滤是否在两两交点构成的集合中
                        Dim p As New PointDouble
                        ' The keep rule is the same as in the other branches, with the arc cutter
                        ' as the figure to test against.
                        If IsOnObjPath(obj, Ps(i), Ps(i + 1), pp, p) = False Then ' false is on
                            If LayerObjectClass.IsVisible(obj, p) = True Then
                                Continue For
                            End If
                        Else
                            If IsLineOver = False Then
                                Continue For
                            End If
                        End If
                        '从新分组
                        If subPs Is Nothing Then
                            ReDim subPs(1)
                        Else
                            ReDim Preserve subPs(subPs.Length + 1)
                        End If
                        subPs(subPs.Length - 2) = Ps(i)
                        subPs(subPs.Length - 1) = Ps(i + 1)
                    Next i
                    If subPs Is Nothing Then
                        Continue For
                    End If
                    newSubPs = Nothing
                    ' The merged pairs from UnionLine become new segments, two points each.
                    UnionLine(subPs, newSubPs)
                    '根据newszubPs构造新的线
                    For i = 0 To newSubPs.Length - 1 Step 2
                        If LineObjs Is Nothing Then
                            ReDim LineObjs(0)
                        Else
                            ReDim Preserve LineObjs(LineObjs.Length)
                        End If
                        LineObjs(LineObjs.Length - 1) = DirectCast(LayerObjectClass.ConstructGraphy(newSubPs(i), newSubPs(i + 1)), PolyLineBlock)
                    Next
                Else ' 输入是弧
                    '处理obj中对弧与obj1中弧的交点
                    Dim Ps() As PointDouble

                    Dim obj_MidPt As New PointDouble
                    ' The cutter's centre and radius come straight from obj's bounding rectangle,
                    ' and the member's are computed the same way just below.
                    obj_MidPt.X = (obj.DblMbr.XMax + obj.DblMbr.XMin) / 2
                    obj_MidPt.Y = (obj.DblMbr.YMax + obj.DblMbr.YMin) / 2
                    Dim obj_R As Double
                    obj_R = Math.Abs((obj.DblMbr.XMax - obj.DblMbr.XMin) / 2)

                    Dim obj1_MidPt As New PointDouble
                    obj1_MidPt.X = (obj1.DblMbr.XMax + obj1.DblMbr.XMin) / 2
                    obj1_MidPt.Y = (obj1.DblMbr.YMax + obj1.DblMbr.YMin) / 2
                    Dim obj1_R As Double
                    obj1_R = Math.Abs((obj1.DblMbr.XMax - obj1.DblMbr.XMin) / 2)
                    Dim obj1_SAng As Double
                    ' The member's sweep is mirrored: 360 minus EndAng starts it and 360 minus
                    ' StartAng ends it.
                    obj1_SAng = 360 - DirectCast(obj1, ArcBlock).EndAng
                    Dim obj1_EAng As Double
                    obj1_EAng = 360 - DirectCast(obj1, ArcBlock).StartAng


                    Dim obj1_SPt, obj1_EPt As New PointDouble

                    Dim obj_SAng, obj_EAng As Double
                    obj_SAng = 360 - DirectCast(obj, ArcBlock).EndAng
                    obj_EAng = 360 - DirectCast(obj, ArcBlock).StartAng
                    ' The member's own end points seed Ps, and crossings equal to them are
                    ' rejected later.
                    obj1_SPt = ComponentMath.GetExtendPt(obj1_MidPt, obj1_SAng, obj1_R)
                    obj1_EPt = ComponentMath.GetExtendPt(obj1_MidPt, obj1_EAng, obj1_R)
                    ReDim Ps(1)
                    Ps(0) = obj1_SPt
                    Ps(1) = obj1_EPt

                    If Ps Is Nothing Then
                        Continue For
                    End If

                    ' Same-centre arcs give no circle crossings, so obj's end points are tested
                    ' against both sweeps instead.
                    If ComponentMath.IsArcParallel(obj_MidPt, obj_R, obj_SAng, obj_EAng, obj1_MidPt, obj1_R, 2) = True Then
                        '处理的是同心弧
                        Dim arcPts(1) As PointDouble
                        obj.GetBegEndPoint(arcPts(0), arcPts(1))

                        Dim j0 As Integer
                        ' Each end point of the cutter is added as a break only if it lies on both
                        ' sweeps and is not one of the member's own ends.
                        For j0 = 0 To arcPts.Length - 1
                            '判断是否是弧的端点
                            If ComponentMath.IsBreakArc(obj_MidPt, obj_R, obj_SAng, obj_EAng, arcPts(j0)) = True Then
                                If ComponentMath.IsBreakArc(obj1_MidPt, obj1_R, obj1_SAng, obj1_EAng, arcPts(j0)) = True Then
                                    If ComponentMath.IsSamePoint(arcPts(j0), Ps(0)) = True Or ComponentMath.IsSamePoint(arcPts(j0), Ps(1)) = True Then
                                        Continue For
                                    End If
                                    '找到支撑点(插入break点集合中)
                                    ReDim Preserve Ps(Ps.Length)
                                    Ps(Ps.Length - 1) = arcPts(j0)
                                End If
                            End If
                        Next j0
                    Else
                        '处理的是非同心弧
                        Dim OutPs() As PointDouble = Nothing

                        ' For arcs that are not parallel, the two full circles are intersected
                        ' first, and the points are then clipped to both sweeps.
                        ComponentMath.GetTowArcIntersectPt(obj_MidPt, obj_R, obj1_MidPt, obj1_R, OutPs)
                        ' Circles that meet in fewer than two points leave obj1 unsplit; its midpoint
                        ' still decides below whether it is kept.
                        If OutPs Is Nothing OrElse OutPs.Length < 2 Then
                            OutPs = New PointDouble() {}
                        End If
                        Dim j0 As Integer
                        ' Candidates are tested against the member sweep first and the cutter
                        ' sweep second, both rebuilt in mirrored form, and must differ from the
                        ' member's end points.
                        For j0 = 0 To OutPs.Length - 1
                            '判断OutPs()是否是弧的端点
                            If ComponentMath.IsBreakArc(obj1_MidPt, obj1_R, 360 - DirectCast(obj1, ArcBlock).EndAng, 360 - DirectCast(obj1, ArcBlock).StartAng, OutPs(j0)) = True Then
                                If ComponentMath.IsBreakArc(obj_MidPt, obj_R, 360 - DirectCast(obj, ArcBlock).EndAng, 360 - DirectCast(obj, ArcBlock).StartAng, OutPs(j0)) = True Then
                                    If ComponentMath.IsSamePoint(OutPs(j0), Ps(0)) = True Or ComponentMath.IsSamePoint(OutPs(j0), Ps(1)) = True Then
                                        Continue For
                                    End If
                                    '找到支撑点(插入break点集合中)
                                    ReDim Preserve Ps(Ps.Length)
                                    Ps(Ps.Length - 1) = OutPs(j0)
                                End If
                            End If
                        Next j0
                    End If


                    '对于obj1,分离成为多条直线
                    OrderArc(Ps, DirectCast(obj1, ArcBlock))  '先排序一下
                    '分离开obj1,得到新的集合线(也即其中的一部分)
                    If Ps Is Nothing Then
                        ' Ordering along the member arc comes before this check, and an array that
                        ' is Nothing skips the member.
                        Continue For
                    End If

                    Dim pp As PointDouble
                    pp = New PointDouble
                    Dim subPs() As PointDouble
                    Dim newSubPs() As Double
                    subPs = Nothing
                    For i = 0 To Ps.Length - 2
                        ' The probe along the arc comes from GetMidPt, and the piece is then kept
                        ' or dropped by the usual IsOnObjPath, IsVisible and IsLineOver rule.
                        pp = GetMidPt(obj1, Ps(i), Ps(i + 1))
                        '过滤是否在两两交点构成的集合中
                        Dim p As New PointDouble
                        If IsOnObjPath(obj, Ps(i), Ps(i + 1), pp, p) = False Then ' false is on
                            If LayerObjectClass.IsVisible(obj, p) = True Then
                                Continue For
                            End If
                        Else
                            If IsLineOver = False Then
                                Continue For
                            End If
                        End If
                        '从新分组
                        If subPs Is Nothing Then
                            ReDim subPs(1)
                        Else
                            ReDim Preserve subPs(subPs.Length + 1)
                        End If
                        subPs(subPs.Length - 2) = Ps(i)
                        subPs(subPs.Length - 1) = Ps(i + 1)
                    Next i
                    If subPs Is Nothing Then
                        Continue For
                    End If
                    newSubPs = Nothing
                    ' UnionArc merges using the member's centre. Each resulting value pair becomes
                    ' an arc on the member's circle and is appended to ArcObjs.
                    UnionArc(subPs, obj1_MidPt, newSubPs)
                    '根据newszubPs构造新的线
                    For i = 0 To newSubPs.Length - 1 Step 2
                        If ArcObjs Is Nothing Then
                            ReDim ArcObjs(0)
                        Else
                            ReDim Preserve ArcObjs(ArcObjs.Length)
                        End If
                        ArcObjs(ArcObjs.Length - 1) = DirectCast(LayerObjectClass.ConstructGraphy(obj1_MidPt, obj1_R, newSubPs(i), newSubPs(i + 1)), ArcBlock)
                    Next
                End If
            Next
        Else

        End If
    End Sub

End Class
