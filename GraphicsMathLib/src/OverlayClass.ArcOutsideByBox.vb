' Splits an arc against one overlaying graphic and returns, through ArcObjs, the sub-arcs that the
' graphic leaves uncovered. For a polyline, a union of polylines and arcs, or a single arc, it
' first gathers the points where the overlay cuts the arc. It then adds the arc's two endpoints
' and sorts all points along the arc with OrderArc. The midpoint of each consecutive pair is
' tested against the overlay with IsOnObjPath and LayerObjectClass.IsVisible. Kept pairs are
' merged by UnionArc into start/end angle pairs, and ConstructGraphy builds one new arc per pair;
' when nothing survives, one visibility test at the endpoint IntersectP1 chooses between returning
' nothing and returning the original arc.
Imports CadLib.ArcBlock
Imports CadLib.BaseBasicFunc
Imports CadLib.CircleBlock
Imports CadLib.ClsMatrix
Imports CadLib.DimStyleBlock
Imports CadLib.GraphicsBlock
Imports CadLib.HatchBlock
Imports CadLib.LayerBlock
Imports CadLib.LinetypeBlock
Imports CadLib.LineTypeParameterBlock
Imports CadLib.MBRDoubleVar
Imports CadLib.OleBlock
Imports CadLib.PointDouble
Imports CadLib.PolyLineBlock
Imports CadLib.SimpleHatchElement
Imports CadLib.TextBlock
Imports CadLib.UnionBlock
Imports CadLib.RectangleBlock
Imports CadLib.SolidHatchBlock
Imports CadLib.DimensionBlock

Imports GraphicsMathLib.PolyLine2PolyLine
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Drawing
Imports GraphicsMathLib.ComponentMath


Partial Public Class OverlayClass


#Region "圆弧求交 10.16"

    ''' <summary>
    ''' ArcObjs is the only output; it stays Nothing when the arc is judged fully hidden or obj is
    ''' of an unhandled type. mbrcol2 holds bounding boxes of obj's parts with one-based keys.
    ''' IsLineOver decides whether a sub-arc running along obj's outline counts as uncovered.
    ''' </summary>
    Public Shared Sub ArcNotOverLayGraphy(ByVal ArcObj As ArcBlock, _
                                          ByVal mbr1 As MBRDoubleVar, _
                                          ByVal mbrcol1 As Collection, _
                                          ByVal obj As GraphicsBlock, _
                                          ByVal mbr2 As MBRDoubleVar, _
                                          ByVal mbrcol2 As Collection, _
                                          ByVal Path As GraphicsPath, _
                                          ByVal IsLineOver As Boolean, _
                                          ByRef ArcObjs() As ArcBlock)
        ' Cleared first so that every exit which does not assign it reports no visible piece.
        ArcObjs = Nothing
        ' Disjoint bounding boxes mean obj cannot cover any part of the arc, so the arc is
        ' returned unchanged as the sole piece.
        If IsMbrOver(mbr1, mbr2) = False Then
            ReDim ArcObjs(0)
            ArcObjs(0) = ArcObj
            Exit Sub
        End If
        ' Centre and radius are derived from the arc's bounding box DblMbr by the two helpers.
        Dim OriginPt As PointDouble = GetOriginPtByMbr(ArcObj.DblMbr)
        Dim r As Double = GetRadiusByMbr(ArcObj.DblMbr)
        ' The stored angles are mirrored (a becomes 360 - a) and swapped so the range stays in
        ' order: StartAng 30 and EndAng 90 give ArcStartAng 270 and ArcEndAng 330. Every
        ' intersection and range test below takes angles in this mirrored form.
        Dim ArcStartAng As Double = 360 - ArcObj.EndAng
        Dim ArcEndAng As Double = 360 - ArcObj.StartAng

        Dim IntersectP1 As New PointDouble
        Dim IntersectP2 As New PointDouble
        ' The arc's endpoints are found from the centre, radius and mirrored angles. IntersectPts1
        ' keeps them together so that cut points equal to an endpoint can be rejected, and so the
        ' endpoints can be appended later as the outer bounds.
        IntersectP1 = ComponentMath.GetExtendPt(OriginPt, ArcStartAng, r)
        IntersectP2 = ComponentMath.GetExtendPt(OriginPt, ArcEndAng, r)
        Dim IntersectPts1() As PointDouble = {IntersectP1, IntersectP2}

        ' Polyline case: every segment is cut against the arc, and the crossings are collected in
        ' IntersectPts.
        If TypeOf obj Is PolyLineBlock Then
            '1.点是否在ARC内
            Dim IntersectPts() As PointDouble = Nothing
            Dim Pts() As PointDouble = CType(obj, PolyLineBlock).ps
            For i = 0 To Pts.Length - 2
                ' mbrcol2 is one-based, so segment i (Pts(i) to Pts(i+1)) uses item i+1. A segment
                ' whose box misses the arc's box is skipped before any intersection is computed.
                If IsMbrOver(mbr1, _
                            mbrcol2(i + 1)) = False Then
                    Continue For
                End If

                Dim TempPts() As PointDouble = Nothing
                ComponentMath.GetArcLineIntersectPt(Pts(i), Pts(i + 1), OriginPt, r, ArcStartAng, ArcEndAng, TempPts)
                ' Segments for which the helper returns fewer than two points contribute no cuts.
                If TempPts Is Nothing OrElse TempPts.Length < 2 Then
                    Continue For
                End If
                For j = 0 To TempPts.Length - 1
                    ' A candidate is kept only if it lies both within the arc's angular range
                    ' (IsBreakArc) and on the segment itself (IsBreakLine).
                    If IsBreakArc(OriginPt, r, ArcStartAng, ArcEndAng, TempPts(j)) Then
                        If ComponentMath.IsBreakLine(Pts(i), Pts(i + 1), TempPts(j)) Then
                            ' A cut at an existing endpoint would produce a zero-length piece once
                            ' the endpoints are appended, so it is dropped; this Continue For
                            ' moves to the next candidate j.
                            If ComponentMath.IsSamePoint(TempPts(j), IntersectPts1(0)) Or _
                                ComponentMath.IsSamePoint(TempPts(j), IntersectPts1(1)) Then
                                Continue For

                            End If
                            If IntersectPts Is Nothing Then
                                ReDim IntersectPts(0)
                            Else
                                ' ReDim Preserve to Length grows the array by exactly one element
                                ' and keeps the earlier points; the new last slot receives the
                                ' point.
                                ReDim Preserve IntersectPts(IntersectPts.Length)
                            End If
                            IntersectPts(IntersectPts.Length - 1) = TempPts(j)
                        End If
                    End If
                Next
            Next
            ' With no cut, the arc lies wholly on one side of obj's boundary, so one test at
            ' IntersectP1 decides. IsVisible True leaves ArcObjs Nothing; otherwise the original
            ' arc is returned.
            If IntersectPts Is Nothing Then
                If LayerObjectClass.IsVisible(obj, IntersectP1) = True Then
                    Exit Sub
                End If
                ReDim ArcObjs(0)
                ArcObjs(0) = ArcObj
                Exit Sub
            End If
            ' Grows the array by two and puts the arc endpoints in the last two slots, so three
            ' cuts give five points. OrderArc then reorders the whole set along ArcObj, so that
            ' consecutive entries bound adjacent sub-arcs.
            ReDim Preserve IntersectPts(IntersectPts.Length + 1)
            IntersectPts(IntersectPts.Length - 1) = IntersectPts1(0)
            IntersectPts(IntersectPts.Length - 2) = IntersectPts1(1)
            OrderArc(IntersectPts, ArcObj)
            '2.已经排序.

            Dim IntersectPt As New PointDouble
            Dim resultpts() As PointDouble = Nothing
            ' Each consecutive pair jj, jj+1 bounds one sub-arc, so n sorted points give n-1
            ' sub-arcs; each is judged at the midpoint returned by GetMidPt.
            For jj = 0 To IntersectPts.Length - 2
                IntersectPt = GetMidPt(ArcObj, IntersectPts(jj), IntersectPts(jj + 1))
                Dim TempPt As New PointDouble
                ' When the sub-arc does not run along obj's outline, IsOnObjPath supplies TempPt,
                ' and the piece is dropped if IsVisible is True there. When it does run along the
                ' outline, it is kept only if IsLineOver is True.
                If IsOnObjPath(obj, IntersectPts(jj), IntersectPts(jj + 1), IntersectPt, TempPt) = False Then
                    If LayerObjectClass.IsVisible(obj, TempPt) = True Then
                        Continue For
                    End If
                Else
                    If IsLineOver = False Then
                        Continue For
                    End If
                End If
                ' Kept pieces are stored as flat pairs, two entries per piece. For example,
                ' keeping the first and third of three sub-arcs over sorted points p0..p3 gives
                ' resultpts = p0, p1, p2, p3.
                If resultpts Is Nothing Then
                    ReDim resultpts(1)
                Else
                    ReDim Preserve resultpts(resultpts.Length + 1)
                End If
                resultpts(resultpts.Length - 2) = IntersectPts(jj)
                resultpts(resultpts.Length - 1) = IntersectPts(jj + 1)
            Next
            ' If every sub-arc was dropped, the same endpoint test decides between no result and
            ' the whole arc.
            If resultpts Is Nothing Then
                If LayerObjectClass.IsVisible(obj, IntersectP1) = True Then
                    Exit Sub
                End If
                ReDim ArcObjs(0)
                ArcObjs(0) = ArcObj
                Exit Sub
            End If
            '3. 合并相邻的.
            Dim EndAngs() As Double = Nothing
            ' UnionArc turns the point pairs into EndAngs, a flat list of start and end angles
            ' measured about OriginPt, with even indices holding starts and odd indices holding
            ' ends.
            UnionArc(resultpts, OriginPt, EndAngs)

            ' Steps by two through EndAngs and builds one arc per start/end pair, using the
            ' original centre and radius, appending each to ArcObjs.
            For j = 0 To EndAngs.Length - 1 Step 2
                If ArcObjs Is Nothing Then
                    ReDim ArcObjs(0)
                Else
                    ReDim Preserve ArcObjs(ArcObjs.Length)
                End If
                ArcObjs(ArcObjs.Length - 1) = LayerObjectClass.ConstructGraphy(OriginPt, r, EndAngs(j), EndAngs(j + 1))
            Next
        ElseIf TypeOf obj Is UnionBlock Then
            ' Union case: cut points from all members are pooled in resultpts, but each sub-arc is
            ' later classified against the union as a whole.
            Dim TempObj As GraphicsBlock = Nothing
            Dim resultpts() As PointDouble = Nothing
            ' The union's data collection is one-based, and mbrcol2 uses the same index jj for
            ' member jj's bounding box.
            For jj = 1 To CType(obj, UnionBlock).data.Count
                TempObj = CType(obj, UnionBlock).data(jj)
                If IsMbrOver(mbr1, _
                             mbrcol2(jj)) = False Then
                    Continue For
                End If
                ' Polyline members are cut segment by segment as in the polyline case, without a
                ' per-segment box test. Any other member is cast to ArcBlock, so a member of
                ' another type raises an InvalidCastException.
                If TypeOf TempObj Is PolyLineBlock Then
                    Dim Pts() As PointDouble = CType(TempObj, PolyLineBlock).ps
                    For i = 0 To Pts.Length - 2

                        Dim TempPts() As PointDouble = Nothing
                        ComponentMath.GetArcLineIntersectPt(Pts(i), Pts(i + 1), OriginPt, r, ArcStartAng, ArcEndAng, TempPts)
                        If TempPts Is Nothing OrElse TempPts.Length < 2 Then
                            Continue For
                        End If
                        For j = 0 To TempPts.Length - 1
                            If IsBreakArc(OriginPt, r, ArcStartAng, ArcEndAng, TempPts(j)) Then
                                If ComponentMath.IsBreakLine(Pts(i), Pts(i + 1), TempPts(j)) Then
                                    If ComponentMath.IsSamePoint(TempPts(j), IntersectPts1(0)) Or _
                                        ComponentMath.IsSamePoint(TempPts(j), IntersectPts1(1)) Then
                                        Continue For

                                    End If
                                    If resultpts Is Nothing Then
                                        ReDim resultpts(0)
                                    Else
                                        ReDim Preserve resultpts(resultpts.Length)
                                    End If
                                    resultpts(resultpts.Length - 1) = TempPts(j)
                                End If
                            End If
                        Next
                    Next
                Else
                    ' The member arc's centre is the middle of its bounding box and its radius is
                    ' half the box width; its angles are mirrored and swapped the same way as
                    ' ArcObj's.
                    Dim ArcCenter As New PointDouble
                    ArcCenter.X = (CType(TempObj, ArcBlock).DblMbr.XMax + CType(TempObj, ArcBlock).DblMbr.XMin) / 2
                    ArcCenter.Y = (CType(TempObj, ArcBlock).DblMbr.YMax + CType(TempObj, ArcBlock).DblMbr.YMin) / 2
                    Dim rr As Double = Math.Abs((CType(TempObj, ArcBlock).DblMbr.XMax - CType(TempObj, ArcBlock).DblMbr.XMin) / 2)
                    Dim ArcStartAng1 As Double = 360 - CType(TempObj, ArcBlock).EndAng
                    Dim ArcEndAng1 As Double = 360 - CType(TempObj, ArcBlock).StartAng

                    ' When IsArcParallel, called with 2 as its last argument, reports True, no
                    ' circle intersection is computed. Instead the member's own endpoints serve as
                    ' cut points when they lie within both arcs' ranges and differ from ArcObj's
                    ' endpoints.
                    If IsArcParallel(OriginPt, r, ArcStartAng, ArcEndAng, ArcCenter, rr, 2) = True Then
                        Dim ConstructObj(1) As PointDouble
                        TempObj.GetBegEndPoint(ConstructObj(0), ConstructObj(1))
                        For ii = 0 To ConstructObj.Length - 1
                            If IsBreakArc(OriginPt, r, ArcStartAng, ArcEndAng, ConstructObj(ii)) Then
                                If IsBreakArc(ArcCenter, rr, ArcStartAng1, ArcEndAng1, ConstructObj(ii)) Then
                                    If ComponentMath.IsSamePoint(ConstructObj(ii), IntersectPts1(0)) Or _
                                        ComponentMath.IsSamePoint(ConstructObj(ii), IntersectPts1(1)) Then
                                        Continue For

                                    End If
                                    If resultpts Is Nothing Then
                                        ReDim resultpts(0)
                                    Else
                                        ReDim Preserve resultpts(resultpts.Length)
                                    End If
                                    resultpts(resultpts.Length - 1) = ConstructObj(ii)
                                End If
                            End If
                        Next
                    Else
                        Dim TempPts() As PointDouble = Nothing
                        ' Otherwise the two circles are intersected. Each crossing is kept when it
                        ' lies within both angular ranges and differs from ArcObj's endpoints; a
                        ' result with fewer than two points moves on to the next member.
                        ComponentMath.GetTowArcIntersectPt(OriginPt, r, ArcCenter, rr, TempPts)
                        If TempPts Is Nothing OrElse TempPts.Length < 2 Then Continue For
                        For j = 0 To TempPts.Length - 1
                            If IsBreakArc(OriginPt, r, ArcStartAng, ArcEndAng, TempPts(j)) Then
                                If IsBreakArc(ArcCenter, rr, 360 - CType(TempObj, ArcBlock).EndAng, 360 - CType(TempObj, ArcBlock).StartAng, TempPts(j)) Then
                                    If ComponentMath.IsSamePoint(TempPts(j), IntersectPts1(0)) Or _
                                        ComponentMath.IsSamePoint(TempPts(j), IntersectPts1(1)) Then
                                        Continue For

                                    End If
                                    If resultpts Is Nothing Then
                                        ReDim resultpts(0)
                                    Else
                                        ReDim Preserve resultpts(resultpts.Length)
                                    End If
                                    resultpts(resultpts.Length - 1) = TempPts(j)
                                End If
                            End If
                        Next
                    End If
                End If

            Next
            ' The endpoints are appended whether or not any cut was found. With no cuts, resultpts
            ' holds only the two endpoints, and the loop below judges the whole arc as one piece.
            If resultpts Is Nothing Then
                ReDim resultpts(1)
                resultpts(resultpts.Length - 1) = IntersectPts1(0)
                resultpts(resultpts.Length - 2) = IntersectPts1(1)
                OrderArc(resultpts, ArcObj)
            Else
                ReDim Preserve resultpts(resultpts.Length + 1)
                resultpts(resultpts.Length - 1) = IntersectPts1(0)
                resultpts(resultpts.Length - 2) = IntersectPts1(1)
                OrderArc(resultpts, ArcObj)
            End If

            Dim IntersectPt As New PointDouble
            Dim resultpts1() As PointDouble = Nothing
            ' Same midpoint classification as in the polyline case, with IsOnObjPath and IsVisible
            ' receiving the whole union rather than a single member.
            For jj = 0 To resultpts.Length - 2
                IntersectPt = GetMidPt(ArcObj, resultpts(jj), resultpts(jj + 1))
                Dim TempPt As New PointDouble
                If IsOnObjPath(obj, resultpts(jj), resultpts(jj + 1), IntersectPt, TempPt) = False Then
                    If LayerObjectClass.IsVisible(obj, TempPt) = True Then
                        Continue For
                    End If
                Else
                    If IsLineOver = False Then
                        Continue For
                    End If
                End If
                If resultpts1 Is Nothing Then
                    ReDim resultpts1(1)
                Else
                    ReDim Preserve resultpts1(resultpts1.Length + 1)
                End If
                resultpts1(resultpts1.Length - 2) = resultpts(jj)
                resultpts1(resultpts1.Length - 1) = resultpts(jj + 1)
            Next
            ' UnionArc and ConstructGraphy run only when at least one piece was kept.
            If resultpts1 IsNot Nothing Then
                Dim EndAngs() As Double = Nothing
                UnionArc(resultpts1, OriginPt, EndAngs)
                For j = 0 To EndAngs.Length - 1 Step 2
                    If ArcObjs Is Nothing Then
                        ReDim ArcObjs(0)
                    Else
                        ReDim Preserve ArcObjs(ArcObjs.Length)
                    End If
                    ArcObjs(ArcObjs.Length - 1) = LayerObjectClass.ConstructGraphy(OriginPt, r, EndAngs(j), EndAngs(j + 1))
                Next
            End If
            ' If no piece was kept, the endpoint test at IntersectP1 decides between no result and
            ' the original arc.
            If ArcObjs Is Nothing Then
                If LayerObjectClass.IsVisible(obj, IntersectP1) = True Then
                    Exit Sub
                End If
                ReDim ArcObjs(0)
                ArcObjs(0) = ArcObj
                Exit Sub
            Else

            End If

        ElseIf TypeOf obj Is ArcBlock Then
            ' Single-arc case: the overlay arc's centre, radius and mirrored angles are derived as
            ' for union members.
            Dim ArcCenter As New PointDouble
            ArcCenter.X = (CType(obj, ArcBlock).DblMbr.XMax + CType(obj, ArcBlock).DblMbr.XMin) / 2
            ArcCenter.Y = (CType(obj, ArcBlock).DblMbr.YMax + CType(obj, ArcBlock).DblMbr.YMin) / 2
            Dim rr As Double = Math.Abs((CType(obj, ArcBlock).DblMbr.XMax - CType(obj, ArcBlock).DblMbr.XMin) / 2)
            Dim ArcStartAng1 As Double = 360 - CType(obj, ArcBlock).EndAng
            Dim ArcEndAng1 As Double = 360 - CType(obj, ArcBlock).StartAng
            Dim resultpts() As PointDouble = Nothing
            ' With IsArcParallel True, obj's own endpoints become the cut points when they lie on
            ' both arcs; otherwise the circle crossings inside both angle ranges are used. Points
            ' equal to ArcObj's endpoints are excluded on both paths.
            If IsArcParallel(OriginPt, r, ArcStartAng, ArcEndAng, ArcCenter, rr, 2) = True Then
                Dim ConstructObj(1) As PointDouble
                obj.GetBegEndPoint(ConstructObj(0), ConstructObj(1))
                For ii = 0 To ConstructObj.Length - 1
                    If IsBreakArc(OriginPt, r, ArcStartAng, ArcEndAng, ConstructObj(ii)) Then
                        If IsBreakArc(ArcCenter, rr, ArcStartAng1, ArcEndAng1, ConstructObj(ii)) Then
                            If ComponentMath.IsSamePoint(ConstructObj(ii), IntersectPts1(0)) Or _
                                ComponentMath.IsSamePoint(ConstructObj(ii), IntersectPts1(1)) Then
                                Continue For

                            End If
                            If resultpts Is Nothing Then
                                ReDim resultpts(0)
                            Else
                                ReDim Preserve resultpts(resultpts.Length)
                            End If
                            resultpts(resultpts.Length - 1) = ConstructObj(ii)
                        End If
                    End If
                Next
            Else
                Dim TempPts() As PointDouble = Nothing
                ComponentMath.GetTowArcIntersectPt(OriginPt, r, ArcCenter, rr, TempPts)
                ' With fewer than two circle crossings, nothing splits the arc, and the visibility
                ' test below decides between dropping it and returning it whole.
                If TempPts Is Nothing OrElse TempPts.Length < 2 Then TempPts = New PointDouble() {}
                For j = 0 To TempPts.Length - 1
                    If IsBreakArc(OriginPt, r, ArcStartAng, ArcEndAng, TempPts(j)) Then
                        If IsBreakArc(ArcCenter, rr, 360 - CType(obj, ArcBlock).EndAng, 360 - CType(obj, ArcBlock).StartAng, TempPts(j)) Then
                            If ComponentMath.IsSamePoint(TempPts(j), IntersectPts1(0)) Or _
                                ComponentMath.IsSamePoint(TempPts(j), IntersectPts1(1)) Then
                                Continue For

                            End If
                            If resultpts Is Nothing Then
                                ReDim resultpts(0)
                            Else
                                ReDim Preserve resultpts(resultpts.Length)
                            End If
                            resultpts(resultpts.Length - 1) = TempPts(j)
                        End If
                    End If
                Next
            End If
            ' Unlike the union case, finding no cut here skips the sub-arc tests entirely and goes
            ' straight to the endpoint test.
            If resultpts Is Nothing Then
                If LayerObjectClass.IsVisible(obj, IntersectP1) = True Then
                    Exit Sub
                End If
                ReDim ArcObjs(0)
                ArcObjs(0) = ArcObj
                Exit Sub
            Else
                ' The endpoints are appended and all points sorted along ArcObj; each consecutive
                ' pair is then classified by its midpoint, as in the other cases.
                ReDim Preserve resultpts(resultpts.Length + 1)
                resultpts(resultpts.Length - 1) = IntersectPts1(0)
                resultpts(resultpts.Length - 2) = IntersectPts1(1)
                OrderArc(resultpts, ArcObj)
                Dim IntersectPt As New PointDouble
                Dim resultpts1() As PointDouble = Nothing
                For jj = 0 To resultpts.Length - 2
                    IntersectPt = GetMidPt(ArcObj, resultpts(jj), resultpts(jj + 1))
                    Dim TempPt As New PointDouble
                    If IsOnObjPath(obj, resultpts(jj), resultpts(jj + 1), IntersectPt, TempPt) = False Then
                        If LayerObjectClass.IsVisible(obj, TempPt) = True Then
                            Continue For
                        End If
                    Else
                        If IsLineOver = False Then
                            Continue For
                        End If
                    End If
                    If resultpts1 Is Nothing Then
                        ReDim resultpts1(1)
                    Else
                        ReDim Preserve resultpts1(resultpts1.Length + 1)
                    End If
                    resultpts1(resultpts1.Length - 2) = resultpts(jj)
                    resultpts1(resultpts1.Length - 1) = resultpts(jj + 1)
                Next
                ' If no piece survives, the endpoint test at IntersectP1 decides as before.
                If resultpts1 Is Nothing Then
                    If LayerObjectClass.IsVisible(obj, IntersectP1) = True Then
                        Exit Sub
                    End If
                    ReDim ArcObjs(0)
                    ArcObjs(0) = ArcObj
                    Exit Sub
                End If

                '3. 合并相邻的.
                Dim EndAngs() As Double = Nothing
                ' Surviving pairs become start/end angle pairs, and each pair is rebuilt as one
                ' new arc on the original circle.
                UnionArc(resultpts1, OriginPt, EndAngs)
                For j = 0 To EndAngs.Length - 1 Step 2
                    If ArcObjs Is Nothing Then
                        ReDim ArcObjs(0)
                    Else
                        ReDim Preserve ArcObjs(ArcObjs.Length)
                    End If
                    ArcObjs(ArcObjs.Length - 1) = LayerObjectClass.ConstructGraphy(OriginPt, r, EndAngs(j), EndAngs(j + 1))
                Next

            End If

        Else
            '不支持的时候.
        End If
    End Sub

#End Region

End Class
