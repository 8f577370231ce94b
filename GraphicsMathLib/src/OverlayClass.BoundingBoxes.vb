' Computes bounding rectangles (MBRDoubleVar) for CAD graphics blocks, most of them widened by one
' unit on each side, and splits a line or arc into the pieces that other blocks do not overlap.
' GetMbrByLine and GetMbrByArc do the geometry, and GetMbrByLineObj picks one of them by block
' type. The GetMbrByAreaObj overloads merge member boxes for unions, and one of them also returns
' a collection of per-piece boxes. Stored ArcBlock angles are always mirrored as 360 minus the
' value, with start and end swapped, before any arc box or coverage test. GetNotOverPart collects
' crossing parts through LayerObjectClass, orders them with the source's end points along the
' source, and rebuilds each uncovered piece as a new block appended to the ByRef result array.
Imports CadLib
Partial Public Class OverlayClass
    ''' <summary>
    ''' 生成最小包络矩形（线obj）
    ''' </summary>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetMbrByLine(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble) As MBRDoubleVar
        ' The two coordinates on each axis are sorted independently and the box is widened by one
        ' unit on every side, so a horizontal or vertical segment still gets a non-zero height or
        ' width. Example: (5,2) and (1,8) give XMin 0, XMax 6, YMin 1, YMax 9. Equal coordinates
        ' take the Else branch and give the same result.
        Dim reVar As New MBRDoubleVar
        If pt1.X < pt2.X Then
            reVar.XMin = pt1.X - 1.0#
            reVar.XMax = pt2.X + 1.0#
        Else
            reVar.XMin = pt2.X - 1.0#
            reVar.XMax = pt1.X + 1.0#
        End If
        If pt1.Y < pt2.Y Then
            reVar.YMin = pt1.Y - 1.0#
            reVar.YMax = pt2.Y + 1.0#
        Else
            reVar.YMin = pt2.Y - 1.0#
            reVar.YMax = pt1.Y + 1.0#
        End If
        Return reVar
    End Function
    ''' <summary>
    ''' 生成矩形弧线的最小包络矩形
    ''' </summary>
    ''' <param name="ori"></param>
    ''' <param name="r"></param>
    ''' <param name="sAng"></param>
    ''' <param name="eAng"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetMbrByArc(ByVal ori As PointDouble, ByVal r As Double, _
                                       ByVal sAng As Double, ByVal eAng As Double) As MBRDoubleVar
        ' Starts from the full circle box ori±r, with no margin. The code returns it unchanged for
        ' sweeps of 270 or more. Otherwise the result is built in tmpVar. Each side comes from the
        ' circle box when the sweep passes the mark where the circle reaches that side: 90 for
        ' YMax, 180 for XMin, 270 for YMin, and 360 or 0 for XMax. When the sweep does not pass
        ' that mark, the side comes from the farther end point plus or minus one unit.
        Dim reVar As New MBRDoubleVar
        reVar.XMin = ori.X - r
        reVar.XMax = ori.X + r
        reVar.YMin = ori.Y - r
        reVar.YMax = ori.Y + r
        Dim sPt As PointDouble
        Dim ePt As PointDouble
        ' The arc's end points at the two angles and radius r are taken before the angles are
        ' shifted below; only their coordinates are compared later.
        sPt = ComponentMath.GetExtendPt(ori, sAng, r)
        ePt = ComponentMath.GetExtendPt(ori, eAng, r)
        ' Negative angles move both values up a full turn, so the sweep eAng - sAng is kept and
        ' the tests below see positive values. For example, -30 and 60 become 330 and 420, a
        ' 90-degree sweep. eAng may pass 360 so that the 360, 450 and 540 marks (0, 90 and 180 one
        ' turn on) can be tested.
        If sAng < 0.0# OrElse eAng < 0.0# Then
            sAng = sAng + 360.0#
            eAng = eAng + 360.0#
        End If

        Dim tmpVar As New MBRDoubleVar
        ' A sweep of 270 or more is treated as the whole circle box.
        If eAng - sAng >= 270.0# Then
            Return reVar
        ElseIf eAng - sAng >= 180.0# Then
            If sAng <= 90.0# Then
                If eAng >= 270.0# Then
                    tmpVar.XMin = reVar.XMin
                    tmpVar.YMax = reVar.YMax
                    tmpVar.YMin = reVar.YMin
                    If sPt.X > ePt.X Then
                        tmpVar.XMax = sPt.X + 1.0#
                    Else
                        tmpVar.XMax = ePt.X + 1.0#
                    End If
                Else
                    tmpVar.XMin = reVar.XMin
                    tmpVar.YMax = reVar.YMax
                    If sPt.X > ePt.X Then
                        tmpVar.XMax = sPt.X + 1.0#
                    Else
                        tmpVar.XMax = ePt.X + 1.0#
                    End If
                    If sPt.Y < ePt.Y Then
                        tmpVar.YMin = sPt.Y - 1.0#
                    Else
                        tmpVar.YMin = ePt.Y - 1.0#
                    End If
                End If
            ElseIf sAng <= 180.0# Then
                ' Starting in 90 to 180, the sweep passes 180 and 270. If it also reaches 360,
                ' only YMax is left open, and it is taken from the higher end point.
                If eAng >= 360.0# Then
                    tmpVar.XMin = reVar.XMin
                    tmpVar.XMax = reVar.XMax
                    tmpVar.YMin = reVar.YMin
                    If sPt.Y > ePt.Y Then
                        tmpVar.YMax = sPt.Y + 1.0#
                    Else
                        tmpVar.YMax = ePt.Y + 1.0#
                    End If
                Else
                    tmpVar.XMin = reVar.XMin
                    tmpVar.YMin = reVar.YMin
                    If sPt.X > ePt.X Then
                        tmpVar.XMax = sPt.X + 1.0#
                    Else
                        tmpVar.XMax = ePt.X + 1.0#
                    End If
                    If sPt.Y > ePt.Y Then
                        tmpVar.YMax = sPt.Y + 1.0#
                    Else
                        tmpVar.YMax = ePt.Y + 1.0#
                    End If
                End If
            ElseIf sAng <= 270.0# Then
                ' 450 is the 90 mark one turn on. With eAng at or above 450 the arc reaches XMax,
                ' YMax and YMin, and only XMin comes from the end points.
                If eAng >= 450.0# Then
                    tmpVar.XMax = reVar.XMax
                    tmpVar.YMax = reVar.YMax
                    tmpVar.YMin = reVar.YMin
                    If sPt.X < ePt.X Then
                        tmpVar.XMin = sPt.X - 1.0#
                    Else
                        tmpVar.XMin = ePt.X - 1.0#
                    End If
                Else
                    tmpVar.XMax = reVar.XMax
                    tmpVar.YMin = reVar.YMin
                    If sPt.X < ePt.X Then
                        tmpVar.XMin = sPt.X - 1.0#
                    Else
                        tmpVar.XMin = ePt.X - 1.0#
                    End If
                    If sPt.Y > ePt.Y Then
                        tmpVar.YMax = sPt.Y + 1.0#
                    Else
                        tmpVar.YMax = ePt.Y + 1.0#
                    End If
                End If
            ElseIf sAng <= 360.0# Then
                ' 540 is the 180 mark one turn on, so reaching it fixes XMin from the circle box
                ' as well.
                If eAng >= 540.0# Then
                    tmpVar.XMax = reVar.XMax
                    tmpVar.XMin = reVar.XMin
                    tmpVar.YMax = reVar.YMax
                    If sPt.Y < ePt.Y Then
                        tmpVar.YMin = sPt.Y - 1.0#
                    Else
                        tmpVar.YMin = ePt.Y - 1.0#
                    End If
                Else
                    tmpVar.XMax = reVar.XMax
                    tmpVar.YMax = reVar.YMax
                    If sPt.X < ePt.X Then
                        tmpVar.XMin = sPt.X - 1.0#
                    Else
                        tmpVar.XMin = ePt.X - 1.0#
                    End If
                    If sPt.Y < ePt.Y Then
                        tmpVar.YMin = sPt.Y - 1.0#
                    Else
                        tmpVar.YMin = ePt.Y - 1.0#
                    End If
                End If
            End If
        ElseIf eAng - sAng >= 90.0# Then
            If sAng <= 90.0# Then
                If eAng >= 180.0# Then
                    tmpVar.XMin = reVar.XMin
                    tmpVar.YMax = reVar.YMax
                    If sPt.X > ePt.X Then
                        tmpVar.XMax = sPt.X + 1.0#
                    Else
                        tmpVar.XMax = ePt.X + 1.0#
                    End If
                    If sPt.Y < ePt.Y Then
                        tmpVar.YMin = sPt.Y - 1.0#
                    Else
                        tmpVar.YMin = ePt.Y - 1.0#
                    End If
                Else
                    ' Stopping before 180 means only the top mark is reached, so both X sides and
                    ' YMin come from the end points.
                    tmpVar.YMax = reVar.YMax
                    If sPt.X > ePt.X Then
                        tmpVar.XMax = sPt.X + 1.0#
                        tmpVar.XMin = ePt.X - 1.0#
                    Else
                        tmpVar.XMax = ePt.X + 1.0#
                        tmpVar.XMin = sPt.X - 1.0#
                    End If
                    If sPt.Y < ePt.Y Then
                        tmpVar.YMin = sPt.Y - 1.0#
                    Else
                        tmpVar.YMin = ePt.Y - 1.0#
                    End If
                End If
            ElseIf sAng <= 180.0# Then
                ' Starting in 90 to 180, reaching 270 adds YMin to the XMin already taken from the
                ' circle box. Otherwise Y comes from both end points.
                If eAng >= 270.0# Then
                    tmpVar.XMin = reVar.XMin
                    tmpVar.YMin = reVar.YMin
                    If sPt.X > ePt.X Then
                        tmpVar.XMax = sPt.X + 1.0#
                    Else
                        tmpVar.XMax = ePt.X + 1.0#
                    End If
                    If sPt.Y > ePt.Y Then
                        tmpVar.YMax = sPt.Y + 1.0#
                    Else
                        tmpVar.YMax = ePt.Y + 1.0#
                    End If
                Else
                    tmpVar.XMin = reVar.XMin
                    If sPt.X > ePt.X Then
                        tmpVar.XMax = sPt.X + 1.0#
                    Else
                        tmpVar.XMax = ePt.X + 1.0#
                    End If
                    If sPt.Y > ePt.Y Then
                        tmpVar.YMax = sPt.Y + 1.0#
                        tmpVar.YMin = ePt.Y - 1.0#
                    Else
                        tmpVar.YMax = ePt.Y + 1.0#
                        tmpVar.YMin = sPt.Y - 1.0#
                    End If
                End If
            ElseIf sAng <= 270.0# Then
                If eAng >= 360.0# Then
                    tmpVar.XMax = reVar.XMax
                    tmpVar.YMin = reVar.YMin
                    If sPt.X < ePt.X Then
                        tmpVar.XMin = sPt.X - 1.0#
                    Else
                        tmpVar.XMin = ePt.X - 1.0#
                    End If
                    If sPt.Y > ePt.Y Then
                        tmpVar.YMax = sPt.Y + 1.0#
                    Else
                        tmpVar.YMax = ePt.Y + 1.0#
                    End If
                Else
                    ' Ending before 360 from a start in 180 to 270 reaches only the bottom mark,
                    ' so both X sides and YMax come from the end points.
                    tmpVar.YMin = reVar.YMin
                    If sPt.X < ePt.X Then
                        tmpVar.XMin = sPt.X - 1.0#
                        tmpVar.XMax = ePt.X + 1.0#
                    Else
                        tmpVar.XMin = ePt.X - 1.0#
                        tmpVar.XMax = sPt.X + 1.0#
                    End If
                    If sPt.Y > ePt.Y Then
                        tmpVar.YMax = sPt.Y + 1.0#
                    Else
                        tmpVar.YMax = ePt.Y + 1.0#
                    End If
                End If
            ElseIf sAng <= 360.0# Then
                If eAng >= 450.0# Then
                    tmpVar.XMax = reVar.XMax
                    tmpVar.YMax = reVar.YMax
                    If sPt.Y < ePt.Y Then
                        tmpVar.YMin = sPt.Y - 1.0#
                    Else
                        tmpVar.YMin = ePt.Y - 1.0#
                    End If
                    If sPt.X < ePt.X Then
                        tmpVar.XMin = sPt.X - 1.0#
                    Else
                        tmpVar.XMin = ePt.X - 1.0#
                    End If
                Else
                    ' Ending before 450 from a start in 270 to 360 crosses only the 360 mark, so
                    ' only XMax comes from the circle box.
                    tmpVar.XMax = reVar.XMax
                    If sPt.Y < ePt.Y Then
                        tmpVar.YMin = sPt.Y - 1.0#
                        tmpVar.YMax = ePt.Y + 1.0#
                    Else
                        tmpVar.YMin = ePt.Y - 1.0#
                        tmpVar.YMax = sPt.Y + 1.0#
                    End If
                    If sPt.X < ePt.X Then
                        tmpVar.XMin = sPt.X - 1.0#
                    Else
                        tmpVar.XMin = ePt.X - 1.0#
                    End If
                End If
            End If
        Else
            ' Sweeps under 90 cross at most one mark. The box is first built from both end points
            ' with a one-unit margin, and then the side at a mark inside the range is replaced.
            ' For example, sAng 80 and eAng 100 switch YMax to the circle top.
            If eAng - sAng < 90.0# Then
                If sAng <= 90.0# Then
                    If sPt.X < ePt.X Then
                        tmpVar.XMin = sPt.X - 1.0#
                        tmpVar.XMax = ePt.X + 1.0#
                    Else
                        tmpVar.XMin = ePt.X - 1.0#
                        tmpVar.XMax = sPt.X + 1.0#
                    End If
                    If sPt.Y < ePt.Y Then
                        tmpVar.YMin = sPt.Y - 1.0#
                        tmpVar.YMax = ePt.Y + 1.0#
                    Else
                        tmpVar.YMin = ePt.Y - 1.0#
                        tmpVar.YMax = sPt.Y + 1.0#
                    End If
                    ' An eAng at or past 90 means the short arc straddles the top mark.
                    If eAng >= 90.0# Then
                        tmpVar.YMax = reVar.YMax
                    End If
                ElseIf sAng <= 180.0# Then
                    If sPt.X < ePt.X Then
                        tmpVar.XMin = sPt.X - 1.0#
                        tmpVar.XMax = ePt.X + 1.0#
                    Else
                        tmpVar.XMin = ePt.X - 1.0#
                        tmpVar.XMax = sPt.X + 1.0#
                    End If
                    If sPt.Y < ePt.Y Then
                        tmpVar.YMin = sPt.Y - 1.0#
                        tmpVar.YMax = ePt.Y + 1.0#
                    Else
                        tmpVar.YMin = ePt.Y - 1.0#
                        tmpVar.YMax = sPt.Y + 1.0#
                    End If

                    If eAng >= 180.0# Then
                        tmpVar.XMin = reVar.XMin
                    End If
                ElseIf sAng <= 270.0# Then
                    If sPt.X < ePt.X Then
                        tmpVar.XMin = sPt.X - 1.0#
                        tmpVar.XMax = ePt.X + 1.0#
                    Else
                        tmpVar.XMin = ePt.X - 1.0#
                        tmpVar.XMax = sPt.X + 1.0#
                    End If
                    If sPt.Y < ePt.Y Then
                        tmpVar.YMin = sPt.Y - 1.0#
                        tmpVar.YMax = ePt.Y + 1.0#
                    Else
                        tmpVar.YMin = ePt.Y - 1.0#
                        tmpVar.YMax = sPt.Y + 1.0#
                    End If
                    If eAng >= 270.0# Then
                        tmpVar.YMin = reVar.YMin
                    End If
                ElseIf sAng <= 360.0# Then
                    If sPt.X < ePt.X Then
                        tmpVar.XMin = sPt.X - 1.0#
                        tmpVar.XMax = ePt.X + 1.0#
                    Else
                        tmpVar.XMin = ePt.X - 1.0#
                        tmpVar.XMax = sPt.X + 1.0#
                    End If
                    If sPt.Y < ePt.Y Then
                        tmpVar.YMin = sPt.Y - 1.0#
                        tmpVar.YMax = ePt.Y + 1.0#
                    Else
                        tmpVar.YMin = ePt.Y - 1.0#
                        tmpVar.YMax = sPt.Y + 1.0#
                    End If
                    ' 360 stands for the 0 mark, where the circle reaches its XMax.
                    If eAng >= 360.0# Then
                        tmpVar.XMax = reVar.XMax
                    End If
                End If
            End If
        End If
        ' tmpVar is the result for every sweep under 270.
        Return tmpVar
    End Function
    ''' <summary>
    ''' 取线的mbr
    ''' </summary>
    ''' <param name="Lineobj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetMbrByLineObj(ByVal Lineobj As GraphicsBlock) As MBRDoubleVar
        ' Returns Nothing for a null block and for any block type not listed below. For a
        ' PolyLineBlock, only the two points reported by GetBegEndPoint are used, and they are
        ' boxed as a single segment.
        If Lineobj Is Nothing Then Return Nothing
        Dim reMbr As New MBRDoubleVar
        Dim pt1 As PointDouble
        Dim pt2 As PointDouble
        pt1 = Nothing
        pt2 = Nothing
        Lineobj.GetBegEndPoint(pt1, pt2)
        If TypeOf Lineobj Is PolyLineBlock Then
            Return GetMbrByLine(pt1, pt2)
        ElseIf TypeOf Lineobj Is ArcBlock Then
            Dim oPt As PointDouble
            ' The centre and radius are recovered from the block's stored DblMbr, not read from
            ' ArcBlock fields.
            oPt = ComponentMath.GetOriginPtByMbr(Lineobj.DblMbr)
            Dim r As Double
            r = ComponentMath.GetRadiusByMbr(Lineobj.DblMbr)
            Dim sAng As Double
            Dim eAng As Double
            ' Angles are mirrored as 360 minus the stored value, which reverses the turning
            ' direction. The stored end therefore becomes the start passed to GetMbrByArc, and
            ' start stays below end. For example, StartAng 30 and EndAng 120 are passed as 240 and
            ' 330.
            eAng = 360.0# - (CType(Lineobj, ArcBlock)).EndAng
            sAng = 360.0# - (CType(Lineobj, ArcBlock)).StartAng
            Return GetMbrByArc(oPt, r, eAng, sAng)
        ElseIf TypeOf Lineobj Is EllipseBlock Then
            Return Lineobj.DblMbr '椭圆mbr由用户指定
        ElseIf TypeOf Lineobj Is TextObjectBlock Then
            Return Lineobj.DblMbr '单行文本的mbr需要特殊处理
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' 取弧段或者多边形的mbr
    ''' </summary>
    ''' <param name="AreaObj"></param>
    ''' <returns></returns>
    ''' <remarks>区域多边形使用此方法</remarks>
    Public Shared Function GetMbrByAreaObj(ByVal AreaObj As GraphicsBlock, ByRef mbrcol As Collection) As MBRDoubleVar
        ' mbrcol is cleared first, so callers see Nothing for null input and unhandled types.
        ' Handled types fill it with one box per piece.
        mbrcol = Nothing
        If AreaObj Is Nothing Then Return Nothing
        If TypeOf AreaObj Is PolyLineBlock Then
            mbrcol = New Collection

            ' Adds one padded box per consecutive pair of vertices in ps: n vertices give n-1
            ' boxes, and fewer than two give an empty collection. The returned overall box is the
            ' stored DblMbr, not the union of these boxes.
            For i As Integer = 0 To CType(AreaObj, PolyLineBlock).ps.Length - 2
                Dim mbr As New MBRDoubleVar
                mbr = GetMbrByLine(CType(AreaObj, PolyLineBlock).ps(i), CType(AreaObj, PolyLineBlock).ps(i + 1))
                mbrcol.Add(mbr)
            Next
            Return AreaObj.DblMbr
        ElseIf TypeOf AreaObj Is UnionBlock Then
            Dim reMbr As New MBRDoubleVar
            ' The seeds are the Integer extremes, so the first member's box replaces every side.
            ' An empty data collection leaves the seeds as the result.
            reMbr.XMax = Integer.MinValue
            reMbr.YMax = Integer.MinValue
            reMbr.XMin = Integer.MaxValue
            reMbr.YMin = Integer.MaxValue
            mbrcol = New Collection
            ' data is a 1-based Collection, hence 1 To Count. Each member is boxed by
            ' GetMbrByLineObj, so arcs get an arc box and polylines a begin/end box. Member boxes
            ' are stored in mbrcol in the same order.
            For i As Integer = 1 To CType(AreaObj, UnionBlock).data.Count
                Dim gBlock As GraphicsBlock
                gBlock = CType(CType(AreaObj, UnionBlock).data.Item(i), GraphicsBlock)
                Dim lineMbr As MBRDoubleVar
                lineMbr = GetMbrByLineObj(gBlock)
                mbrcol.Add(lineMbr)
                If lineMbr.XMax > reMbr.XMax Then
                    reMbr.XMax = lineMbr.XMax
                End If
                If lineMbr.YMax > reMbr.YMax Then
                    reMbr.YMax = lineMbr.YMax
                End If
                If lineMbr.XMin < reMbr.XMin Then
                    reMbr.XMin = lineMbr.XMin
                End If
                If lineMbr.YMin < reMbr.YMin Then
                    reMbr.YMin = lineMbr.YMin
                End If
            Next
            Return reMbr
        ElseIf TypeOf AreaObj Is EllipseBlock Then
            ' The collection holds the ellipse's own box as its only entry.
            mbrcol = New Collection
            mbrcol.Add(AreaObj.DblMbr)
            '椭圆面状体的最小包络矩形=其本身的mbr
            Return AreaObj.DblMbr
        ElseIf TypeOf AreaObj Is ArcBlock Then
            Dim oPt As PointDouble
            oPt = ComponentMath.GetOriginPtByMbr(AreaObj.DblMbr)
            Dim r As Double
            r = ComponentMath.GetRadiusByMbr(AreaObj.DblMbr)
            Dim sAng As Double
            Dim eAng As Double
            ' Uses the same angle mirroring as GetMbrByLineObj. The single arc box is both the
            ' collection's only entry and the result.
            eAng = 360.0# - (CType(AreaObj, ArcBlock)).EndAng
            sAng = 360.0# - (CType(AreaObj, ArcBlock)).StartAng
            Dim arcMbr As MBRDoubleVar
            arcMbr = GetMbrByArc(oPt, r, eAng, sAng)
            mbrcol = New Collection
            mbrcol.Add(arcMbr)
            Return arcMbr
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' 取弧段或者多边形的mbr
    ''' </summary>
    ''' <param name="AreaObj"></param>
    ''' <returns></returns>
    ''' <remarks>区域多边形使用此方法</remarks>
    Public Shared Function GetMbrByAreaObj(ByVal AreaObj As GraphicsBlock) As MBRDoubleVar
        ' Follows the same dispatch as the overload above, without the per-piece collection. A
        ' PolyLineBlock returns its stored DblMbr directly, a TextObjectBlock gets a point-based
        ' box, and every other type, arcs included, falls through to GetMbrByLineObj.
        If AreaObj Is Nothing Then Return Nothing
        If TypeOf AreaObj Is PolyLineBlock Then
            Return AreaObj.DblMbr
        ElseIf TypeOf AreaObj Is UnionBlock Then
            Dim reMbr As New MBRDoubleVar
            ' Same seeding as above: an empty union returns the Integer extremes.
            reMbr.XMax = Integer.MinValue
            reMbr.YMax = Integer.MinValue
            reMbr.XMin = Integer.MaxValue
            reMbr.YMin = Integer.MaxValue

            For i As Integer = 1 To CType(AreaObj, UnionBlock).data.Count
                Dim gBlock As GraphicsBlock
                gBlock = CType(CType(AreaObj, UnionBlock).data.Item(i), GraphicsBlock)
                Dim lineMbr As MBRDoubleVar
                lineMbr = GetMbrByLineObj(gBlock)
                If lineMbr.XMax > reMbr.XMax Then
                    reMbr.XMax = lineMbr.XMax
                End If
                If lineMbr.YMax > reMbr.YMax Then
                    reMbr.YMax = lineMbr.YMax
                End If
                If lineMbr.XMin < reMbr.XMin Then
                    reMbr.XMin = lineMbr.XMin
                End If
                If lineMbr.YMin < reMbr.YMin Then
                    reMbr.YMin = lineMbr.YMin
                End If
            Next
            Return reMbr
        ElseIf TypeOf AreaObj Is EllipseBlock Then
            '椭圆面状体的最小包络矩形=其本身的mbr
            Return AreaObj.DblMbr
        ElseIf TypeOf AreaObj Is TextObjectBlock Then
            ' The text box comes from the anchor X and Y only. LayerObjectClass.GetMbrValue turns
            ' the point into an MBRVar, and each side is then moved out by one unit.
            Dim pt As New PointDouble(CType(AreaObj, TextObjectBlock).X, CType(AreaObj, TextObjectBlock).Y)
            Dim pmbr As New MBRVar
            LayerObjectClass.GetMbrValue(pt, pmbr)
            Dim m As New MBRDoubleVar
            m.XMax = pmbr.XMax + 1
            m.XMin = pmbr.XMin - 1
            m.YMax = pmbr.YMax + 1
            m.YMin = pmbr.YMin - 1
            Return m
        Else
            Return GetMbrByLineObj(AreaObj)
        End If
    End Function
    ''' <summary>
    '''判断点是否在OBJ的可视表面上或者OBJ的边线上（捕捉用）
    ''' </summary>
    ''' <param name="graphy"></param>
    ''' <param name="pt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsPointInGraphy(ByVal graphy As GraphicsBlock, ByVal pt As PointDouble) As Boolean
        '判断点是否在区域中
        If LayerObjectClass.IsVisible(graphy, pt) OrElse IsOnObjPath(graphy, pt) Then Return True
        ' This line is reached when IsVisible and IsOnObjPath both fail; OrElse skips the path
        ' test once the visibility test succeeds.
        Return False
    End Function
    ''' <summary>
    ''' 计算srcobj和objs中的没有被objs覆盖的部分
    ''' </summary>
    ''' <param name="srcObj"></param>
    ''' <param name="objs"></param>
    ''' <param name="reObjs"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetNotOverPart(ByVal srcObj As GraphicsBlock, ByVal objs() As GraphicsBlock, _
                                     ByRef reObjs() As GraphicsBlock)
        ' With no covering blocks, the result is replaced by a one-element array holding srcObj,
        ' which discards anything the caller passed in reObjs.
        If objs Is Nothing Then
            ReDim reObjs(0)
            reObjs(0) = srcObj
        Else
            Dim pts() As PointDouble = Nothing
            Dim sPt As PointDouble
            Dim ePt As PointDouble
            Dim interSectionPartObj As GraphicsBlock = Nothing
            'step1:得到obj与每个objs的交点
            For i As Integer = 0 To objs.Length - 1
                ' Each covering block that crosses srcObj adds two slots to pts, for the begin and
                ' end points of its crossing part. Blocks with no crossing part add nothing, so
                ' two crossing blocks give pts a length of 4.
                interSectionPartObj = LayerObjectClass.GetCrossPartObj(srcObj, objs(i))
                If interSectionPartObj Is Nothing Then Continue For
                If pts Is Nothing Then
                    ReDim pts(1)
                Else
                    ReDim Preserve pts(pts.Length + 1)
                End If
                interSectionPartObj.GetBegEndPoint(pts(pts.Length - 2), pts(pts.Length - 1))
            Next
            ' With no crossing at all, srcObj is returned whole, again replacing reObjs.
            If pts Is Nothing Then
                ReDim reObjs(0)
                reObjs(0) = srcObj
                Exit Sub
            End If
            ' The source's own begin and end points fill the last two slots, so the first and last
            ' pieces after ordering are bounded by the source's ends.
            ReDim Preserve pts(pts.Length + 1)
            sPt = Nothing
            ePt = Nothing
            srcObj.GetBegEndPoint(sPt, ePt)
            pts(pts.Length - 2) = sPt
            pts(pts.Length - 1) = ePt
            If TypeOf srcObj Is PolyLineBlock Then
                'step2:将交点从小到大排列
                OrderLine(pts, pts(pts.Length - 2), pts(pts.Length - 1))
                ' Each neighbouring pair of ordered points is a candidate piece. For example, a
                ' source (0,0)-(10,0) with a crossing part (3,0)-(6,0) gives the candidates
                ' (0,0)-(3,0), (3,0)-(6,0) and (6,0)-(10,0). Zero-length pairs from repeated or
                ' touching points are skipped.
                For i As Integer = 0 To pts.Length - 2
                    If ComponentMath.IsSamePoint(pts(i), pts(i + 1)) Then Continue For
                    Dim j As Integer
                    ' A piece counts as covered when IsLineOnLine finds it collinear with a block
                    ' and it is no longer than that block plus one unit. For example, a 3.8-unit
                    ' piece against a 3-unit block is covered, while a 4.2-unit piece is not.
                    For j = 0 To objs.Length - 1
                        Dim osPt As PointDouble
                        osPt = Nothing
                        Dim oePt As PointDouble
                        oePt = Nothing
                        objs(j).GetBegEndPoint(osPt, oePt)

                        '判断当前线与obj共线的话，查看是否obj包括当前线
                        If ComponentMath.IsLineOnLine(pts(i), pts(i + 1), osPt, oePt) Then
                            Dim objDis As Double
                            objDis = ComponentMath.CalcDistance(osPt, oePt)
                            Dim curDis As Double
                            curDis = ComponentMath.CalcDistance(pts(i), pts(i + 1))
                            If curDis <= objDis + 1.0# Then Exit For
                        End If
                    Next
                    ' When the inner For finishes without Exit For, VB leaves j equal to
                    ' objs.Length, so this test means no block covered the piece.
                    If j >= objs.Length Then
                        ' Uncovered pieces are appended one slot at a time to the existing reObjs,
                        ' so entries from earlier calls are kept. ConstructGraphy builds a new
                        ' block from the two piece points.
                        If reObjs Is Nothing Then
                            ReDim reObjs(0)
                        Else
                            ReDim Preserve reObjs(reObjs.Length)
                        End If
                        reObjs(reObjs.Length - 1) = LayerObjectClass.ConstructGraphy(pts(i), pts(i + 1))
                    End If
                Next
            Else
                ' Any source that is not a PolyLineBlock is handled as an ArcBlock. pts are
                ' ordered along it, and every piece shares the centre and radius recovered from
                ' srcObj.DblMbr.
                OrderArc(pts, CType(srcObj, ArcBlock))
                Dim curSAng As Double
                curSAng = 0.0#
                Dim curEAng As Double
                curEAng = 0.0#
                Dim curCenter As PointDouble
                curCenter = ComponentMath.GetOriginPtByMbr(srcObj.DblMbr)
                Dim curR As Double
                curR = ComponentMath.GetRadiusByMbr(srcObj.DblMbr)
                For i As Integer = 0 To pts.Length - 2
                    If ComponentMath.IsSamePoint(pts(i), pts(i + 1)) Then
                        Continue For
                    End If
                    ' GetBegEndPtAngle receives the piece's end points and the source arc and
                    ' supplies the piece's angles in curSAng and curEAng. Those angles feed both
                    ' the coverage test and ConstructGraphy1.
                    LayerObjectClass.GetBegEndPtAngle(pts(i), pts(i + 1), CType(srcObj, ArcBlock), curSAng, curEAng)
                    Dim j As Integer
                    Dim isCovert As Boolean
                    isCovert = False
                    For j = 0 To objs.Length - 1
                        Dim oSAng As Double
                        ' Each covering block is cast to ArcBlock and its angles are mirrored as
                        ' 360 minus the stored value, with the start taken from EndAng.
                        oSAng = 360.0# - (CType(objs(j), ArcBlock)).EndAng
                        Dim oEAng As Double
                        oEAng = 360.0# - (CType(objs(j), ArcBlock)).StartAng
                        ' Each arc is passed with its own center and radius taken from its DblMbr.
                        ' The first covering obj ends the search.
                        If ComponentMath.IsArcOnArc(curCenter, curR, curSAng, curEAng, _
                                                    ComponentMath.GetOriginPtByMbr(objs(j).DblMbr), ComponentMath.GetRadiusByMbr(objs(j).DblMbr), oSAng, oEAng) Then
                            isCovert = True
                            Exit For
                        End If
                    Next
                    ' Uncovered arc pieces are rebuilt from the centre, radius and piece angles,
                    ' then appended like the line pieces.
                    If isCovert = False Then
                        If reObjs Is Nothing Then
                            ReDim reObjs(0)
                        Else
                            ReDim Preserve reObjs(reObjs.Length)
                        End If
                        reObjs(reObjs.Length - 1) = LayerObjectClass.ConstructGraphy1(curCenter, curR, curSAng, curEAng)
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' 计算srcobj和obj中的没有被obj覆盖的部分
    ''' </summary>
    ''' <param name="srcObj"></param>
    ''' <param name="obj"></param>
    ''' <param name="reObjs"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetNotOverPart(ByVal srcObj As GraphicsBlock, ByVal obj As GraphicsBlock, _
                                     ByRef reObjs() As GraphicsBlock)
        ' A null obj replaces reObjs with srcObj alone. Unlike the array overload, when obj does
        ' not cross srcObj, srcObj is appended to reObjs rather than replacing it.
        If obj Is Nothing Then
            ReDim reObjs(0)
            reObjs(0) = srcObj
        Else
            ' Two slots hold the begin and end of the single crossing part and two more are added
            ' for the source's end points. pts therefore has four entries once ordered, giving at
            ' most three candidate pieces.
            Dim pts(1) As PointDouble
            Dim sPt As PointDouble
            Dim ePt As PointDouble
            Dim interSectionPartObj As GraphicsBlock = Nothing
            interSectionPartObj = LayerObjectClass.GetCrossPartObj(srcObj, obj)
            If interSectionPartObj Is Nothing Then
                If reObjs Is Nothing Then
                    ReDim reObjs(0)
                Else
                    ReDim Preserve reObjs(reObjs.Length)
                End If
                reObjs(reObjs.Length - 1) = srcObj
                Exit Sub
            Else
                interSectionPartObj.GetBegEndPoint(pts(0), pts(1))
            End If

            If pts Is Nothing Then
                ReDim reObjs(0)
                reObjs(0) = srcObj
                Exit Sub
            End If
            ReDim Preserve pts(pts.Length + 1)
            sPt = Nothing
            ePt = Nothing
            srcObj.GetBegEndPoint(sPt, ePt)
            pts(pts.Length - 2) = sPt
            pts(pts.Length - 1) = ePt
            If TypeOf srcObj Is PolyLineBlock Then
                'step2:将交点从小到大排列
                OrderLine(pts, pts(pts.Length - 2), pts(pts.Length - 1))
                ' This is the same piece walk as the array overload, with one covering block. A
                ' covered piece moves straight to the next pair through Continue For, so no j test
                ' is needed before appending.
                For i As Integer = 0 To pts.Length - 2
                    If ComponentMath.IsSamePoint(pts(i), pts(i + 1)) Then Continue For
                    Dim j As Integer = 0
                    Dim osPt As PointDouble
                    osPt = Nothing
                    Dim oePt As PointDouble
                    oePt = Nothing
                    obj.GetBegEndPoint(osPt, oePt)

                    '判断当前线与obj共线的话，查看是否obj包括当前线
                    If ComponentMath.IsLineOnLine(pts(i), pts(i + 1), osPt, oePt) Then
                        Dim objDis As Double
                        objDis = ComponentMath.CalcDistance(osPt, oePt)
                        Dim curDis As Double
                        curDis = ComponentMath.CalcDistance(pts(i), pts(i + 1))
                        If curDis <= objDis + 1.0# Then Continue For
                    End If
                    If reObjs Is Nothing Then
                        ReDim reObjs(0)
                    Else
                        ReDim Preserve reObjs(reObjs.Length)
                    End If
                    reObjs(reObjs.Length - 1) = LayerObjectClass.ConstructGraphy(pts(i), pts(i + 1))
                Next
            Else
                ' The arc branch matches the array overload: obj is cast to ArcBlock and its
                ' stored angles are mirrored the same way.
                OrderArc(pts, CType(srcObj, ArcBlock))
                Dim curSAng As Double
                curSAng = 0.0#
                Dim curEAng As Double
                curEAng = 0.0#
                Dim curCenter As PointDouble
                curCenter = ComponentMath.GetOriginPtByMbr(srcObj.DblMbr)
                Dim curR As Double
                curR = ComponentMath.GetRadiusByMbr(srcObj.DblMbr)
                For i As Integer = 0 To pts.Length - 2

                    If ComponentMath.IsSamePoint(pts(i), pts(i + 1)) Then
                        Continue For
                    End If

                    ' curSAng and curEAng are refreshed for each piece before the coverage test
                    ' and construction use them.
                    LayerObjectClass.GetBegEndPtAngle(pts(i), pts(i + 1), CType(srcObj, ArcBlock), curSAng, curEAng)
                    Dim isCovert As Boolean
                    isCovert = False
                    Dim j As Integer = 0
                    Dim oSAng As Double
                    oSAng = 360.0# - (CType(obj, ArcBlock)).EndAng
                    Dim oEAng As Double
                    oEAng = 360.0# - (CType(obj, ArcBlock)).StartAng
                    If ComponentMath.IsArcOnArc(curCenter, curR, curSAng, curEAng, _
                                                curCenter, curR, oSAng, oEAng) Then isCovert = True

                    ' Uncovered pieces are appended to the caller's reObjs, keeping entries
                    ' already there.
                    If isCovert = False Then
                        If reObjs Is Nothing Then
                            ReDim reObjs(0)
                        Else
                            ReDim Preserve reObjs(reObjs.Length)
                        End If
                        reObjs(reObjs.Length - 1) = LayerObjectClass.ConstructGraphy1(curCenter, curR, curSAng, curEAng)
                    End If
                Next
            End If
        End If
    End Sub
End Class
