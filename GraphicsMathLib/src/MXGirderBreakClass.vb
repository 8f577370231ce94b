' Draws new straight and curved girder segments into an MxDraw drawing and breaks them against
' what is already drawn, so that every crossing becomes a shared end point. A public DrawLine or
' DrawArc call stores the new geometry in rPS or rArcs. It trims or deletes existing entities that
' lie on top of that geometry. It then gathers the entities crossing its bounding box into
' parallel piece arrays and splits those pieces and the new geometry at each intersection. Finally
' it redraws all pieces and deletes the originals. The piece arrays, CrossPS and rPS/rArcs are
' shared state that SetInitState clears after each call, so calls on one instance must not
' overlap.
Imports CadLib
Imports MXCadDrawClass
Imports MxDrawXLib

Public Class MXGirderBreakClass
    ''' <summary>
    ''' End points of line pieces, two entries per piece: piece i runs from MediPs(2*i) to
    ''' MediPs(2*i+1), and its fid, type and width sit at index i of SelectFids, SelectTypes and
    ''' lineWidth, so MediPs must stay exactly twice as long as those arrays.
    ''' </summary>
    Public MediPs() As PointDouble
    ''' <summary>
    ''' Type value per line piece, taken from GetEntityType for pieces of existing entities or from
    ''' the caller for pieces of the new line, and handed back when the piece is redrawn.
    ''' </summary>
    Public SelectTypes() As Integer
    ''' <summary>
    ''' Source of each line piece: -1 marks a piece of the new line, a positive value is the id of
    ''' the existing entity it was cut from (deleted after the pieces are redrawn), and 0 makes the
    ''' redraw skip the piece.
    ''' </summary>
    Public SelectFids() As Long

    ''' <summary>
    ''' Width per line piece, filled only on the width-aware path; existing widths come from the
    ''' LineWidth property and fall back to 0 when that text is missing or not numeric.
    ''' </summary>
    Public lineWidth() As Double


    ''' <summary>
    ''' Arc pieces with angles in degrees; EndAngle may exceed 360 for a piece that passes 0
    ''' degrees, e.g. 300 to 420. Index i lines up with ArcSelectFids, ArcSelectTypes and arcWidth.
    ''' </summary>
    Public MidArcs() As ArcShape
    ''' <summary>
    ''' Same coding as SelectFids, per arc piece: -1 new, positive for the id of the arc it was cut
    ''' from, 0 skipped.
    ''' </summary>
    Public ArcSelectFids() As Long
    Public ArcSelectTypes() As Integer


    ''' <summary>
    ''' The arc being drawn by the current DrawArc call, used as the reference that existing lines
    ''' and arcs are intersected with and as the source of the new arc's pieces.
    ''' </summary>
    Public rArcs As ArcShape

    Public arcWidth() As Double

    ''' <summary>
    ''' Intersection points found during one call, kept free of near-duplicates by SaveCrossPS;
    ''' NewLineBreak and NewArcBreak read them last to cut the new geometry.
    ''' </summary>
    Public CrossPS As New ArrayList

    ''' <summary>
    ''' End points of the new line; NewLineBreak replaces it with consecutive pairs, one pair per
    ''' piece of the split new line.
    ''' </summary>
    Public rPS() As PointDouble
    ''' <summary>
    ''' Drawing wrapper used for every query, draw, edit and delete this class makes.
    ''' </summary>
    Public MxCadObj As New MXCadDrawClass.MXCadDrawClass

    ''' <summary>
    ''' Draws two sets of lines and arcs with type 0, arcs first, each through DrawArc or DrawLine
    ''' so every item is broken against what is already drawn, including items drawn earlier in this
    ''' same call. Only the first two points of each polyline are used. Block angles become drawing
    ''' angles by swapping the ends and taking 360 minus each: StartAng 30 and EndAng 90 give a
    ''' start of 270 and an end of 330.
    ''' </summary>
    Public Sub DrawObj(ByVal LineObjs1() As PolyLineBlock, ByVal ArcObjs1() As ArcBlock, ByVal LineObjs2() As PolyLineBlock, ByVal ArcObjs2() As ArcBlock)
        If ArcObjs1 IsNot Nothing Then
            For i As Integer = 0 To ArcObjs1.Length - 1
                Dim OPt As PointDouble = GetOriginPtByMbr(ArcObjs1(i).DblMbr)
                Dim R As Double = GetRadiusByMbr(ArcObjs1(i).DblMbr)
                Dim st As Double = 360 - ArcObjs1(i).EndAng
                Dim EA As Double = 360 - ArcObjs1(i).StartAng
                DrawArc(OPt, R, st, EA, 0)
            Next
        End If

        If ArcObjs2 IsNot Nothing Then
            For i As Integer = 0 To ArcObjs2.Length - 1
                Dim OPt As PointDouble = GetOriginPtByMbr(ArcObjs2(i).DblMbr)
                Dim R As Double = GetRadiusByMbr(ArcObjs2(i).DblMbr)
                Dim st As Double = 360 - ArcObjs2(i).EndAng
                Dim EA As Double = 360 - ArcObjs2(i).StartAng
                DrawArc(OPt, R, st, EA, 0)
            Next
        End If

        If LineObjs1 IsNot Nothing Then
            For i As Integer = 0 To LineObjs1.Length - 1
                DrawLine(LineObjs1(i).ps(0), LineObjs1(i).ps(1), 0)
            Next
        End If

        If LineObjs2 IsNot Nothing Then
            For i As Integer = 0 To LineObjs2.Length - 1
                DrawLine(LineObjs2(i).ps(0), LineObjs2(i).ps(1), 0)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Dispatches on block kind. A union draws each member, using only the first segment of a
    ''' polyline member and treating any other member as an arc. A polyline draws every consecutive
    ''' pair of points as its own segment. An ellipse becomes a full 0 to 360 circle with centre and
    ''' radius taken from its bounding rectangle. An arc is drawn with mirrored, swapped angles.
    ''' Nothing, and any other kind, draws nothing.
    ''' </summary>
    Public Sub DrawObj(ByVal Obj As GraphicsBlock, ByVal type As Integer)
        If Obj Is Nothing Then Exit Sub
        If TypeOf Obj Is UnionBlock Then
            Dim TmpObj As GraphicsBlock
            ' The union's data collection is indexed from 1, so the loop runs from 1 to Count
            ' rather than from 0.
            For i As Integer = 1 To CType(Obj, UnionBlock).data.Count
                TmpObj = CType(Obj, UnionBlock).data.Item(i)
                If TypeOf TmpObj Is PolyLineBlock Then
                    DrawLine(CType(TmpObj, PolyLineBlock).ps(0), CType(TmpObj, PolyLineBlock).ps(1), type)

                Else
                    ' Members reaching this branch are cast to ArcBlock, so a union is expected to
                    ' hold only polylines and arcs; the cast throws for anything else.
                    Dim OPt As PointDouble = GetOriginPtByMbr(TmpObj.DblMbr)
                    Dim R As Double = GetRadiusByMbr(TmpObj.DblMbr)
                    Dim ST As Double = 360 - CType(TmpObj, ArcBlock).EndAng
                    Dim EA As Double = 360 - CType(TmpObj, ArcBlock).StartAng
                    DrawArc(OPt, R, ST, EA, type)
                End If
            Next
        ElseIf TypeOf Obj Is PolyLineBlock Then
            ' The upper bound Length - 2 pairs point i with point i+1: a polyline of 4 points
            ' gives 3 segments, and one of fewer than two points draws nothing.
            For i As Integer = 0 To CType(Obj, PolyLineBlock).ps.Length - 2
                DrawLine(CType(Obj, PolyLineBlock).ps(i), CType(Obj, PolyLineBlock).ps(i + 1), type)
            Next
        ElseIf TypeOf Obj Is EllipseBlock Then
            Dim OPt As PointDouble = GetOriginPtByMbr(Obj.DblMbr)
            Dim R As Double = GetRadiusByMbr(Obj.DblMbr)
            ' Only the bounding rectangle is read, so an ellipse is drawn as a circle whose radius
            ' GetRadiusByMbr derives from that rectangle.
            DrawArc(OPt, R, 0, 360, type)
        ElseIf TypeOf Obj Is ArcBlock Then
            Dim OPt As PointDouble = GetOriginPtByMbr(Obj.DblMbr)
            Dim R As Double = GetRadiusByMbr(Obj.DblMbr)
            Dim ST As Double = 360 - CType(Obj, ArcBlock).EndAng
            Dim EA As Double = 360 - CType(Obj, ArcBlock).StartAng
            DrawArc(OPt, R, ST, EA, type)
        Else

        End If
    End Sub
    ''' <summary>
    ''' Same dispatch as the overload above; width is passed down so DrawLine and DrawArc take their
    ''' width-aware break and redraw path, which keeps each existing piece's own width and gives new
    ''' pieces this one.
    ''' </summary>
    Public Sub DrawObj(ByVal Obj As GraphicsBlock, ByVal type As Integer, ByVal width As Double)
        If Obj Is Nothing Then Exit Sub
        If TypeOf Obj Is UnionBlock Then
            Dim TmpObj As GraphicsBlock
            For i As Integer = 1 To CType(Obj, UnionBlock).data.Count
                TmpObj = CType(Obj, UnionBlock).data.Item(i)
                If TypeOf TmpObj Is PolyLineBlock Then
                    DrawLine(CType(TmpObj, PolyLineBlock).ps(0), CType(TmpObj, PolyLineBlock).ps(1), type, width)

                Else
                    Dim OPt As PointDouble = GetOriginPtByMbr(TmpObj.DblMbr)
                    Dim R As Double = GetRadiusByMbr(TmpObj.DblMbr)
                    Dim ST As Double = 360 - CType(TmpObj, ArcBlock).EndAng
                    Dim EA As Double = 360 - CType(TmpObj, ArcBlock).StartAng
                    DrawArc(OPt, R, ST, EA, type, width)
                End If
            Next
        ElseIf TypeOf Obj Is PolyLineBlock Then
            For i As Integer = 0 To CType(Obj, PolyLineBlock).ps.Length - 2
                DrawLine(CType(Obj, PolyLineBlock).ps(i), CType(Obj, PolyLineBlock).ps(i + 1), type, width)
            Next
        ElseIf TypeOf Obj Is EllipseBlock Then
            Dim OPt As PointDouble = GetOriginPtByMbr(Obj.DblMbr)
            Dim R As Double = GetRadiusByMbr(Obj.DblMbr)
            DrawArc(OPt, R, 0, 360, type, width)
        ElseIf TypeOf Obj Is ArcBlock Then
            Dim OPt As PointDouble = GetOriginPtByMbr(Obj.DblMbr)
            Dim R As Double = GetRadiusByMbr(Obj.DblMbr)
            Dim ST As Double = 360 - CType(Obj, ArcBlock).EndAng
            Dim EA As Double = 360 - CType(Obj, ArcBlock).StartAng
            DrawArc(OPt, R, ST, EA, type, width)
        Else

        End If
    End Sub

    ''' <summary>
    ''' Computes the window enclosing the given blocks with the shared GetZoomWindow, which fills
    ''' the four bounds by reference, and applies it to the view; the zero starting values are only
    ''' what is passed in.
    ''' </summary>
    Public Sub SetZoomWindow(ByVal objs() As GraphicsBlock)
        Dim xmin As Double = 0
        Dim ymin As Double = 0
        Dim xmax As Double = 0
        Dim ymax As Double = 0
        MXCadDrawClass.MXCadDrawClass.GetZoomWindow(objs, xmin, ymin, xmax, ymax)
        MxCadObj.SetZoomWindow(xmin, ymin, xmax, ymax)
    End Sub
    ''' <summary>
    ''' Draws a mixed array with type 0: polylines by their first segment, every other element cast
    ''' to ArcBlock and drawn with swapped, mirrored angles as in the other overloads.
    ''' </summary>
    Public Sub DrawObj(ByVal Objs() As CadLib.GraphicsBlock)
        If Objs IsNot Nothing Then
            For i As Integer = 0 To Objs.Length - 1
                If TypeOf Objs(i) Is CadLib.PolyLineBlock Then
                    Dim lO As CadLib.PolyLineBlock = Objs(i)
                    DrawLine(lO.ps(0), lO.ps(1), 0)
                Else
                    Dim aO As CadLib.ArcBlock = Objs(i)
                    Dim OPt As CadLib.PointDouble = GetOriginPtByMbr(aO.DblMbr)
                    Dim R As Double = GetRadiusByMbr(aO.DblMbr)
                    Dim ST As Double = 360 - aO.EndAng
                    Dim EA As Double = 360 - aO.StartAng
                    DrawArc(OPt, R, ST, EA, 0)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Redraws drawing-library lines and arcs through the breaking path with type 0, skipping other
    ''' entity kinds. Arc angles arrive in radians and are only converted to degrees, without the
    ''' 360-minus mirroring used for blocks: pi/2 becomes 90.
    ''' </summary>
    Public Sub DrawEntity(ByVal Objs() As MxDrawEntity)
        If Objs IsNot Nothing Then
            For i As Integer = 0 To Objs.Length - 1
                If TypeOf Objs(i) Is MxDrawLine Then
                    Dim StPT As PointDouble = MXCadDrawClass.MXCadDrawClass.MxDrawPointToPointDouble(CType(Objs(i), MxDrawLine).StartPoint)
                    Dim EnPT As PointDouble = MXCadDrawClass.MXCadDrawClass.MxDrawPointToPointDouble(CType(Objs(i), MxDrawLine).EndPoint)
                    DrawLine(StPT, EnPT, 0)
                ElseIf TypeOf Objs(i) Is MxDrawArc Then
                    Dim aO As MxDrawXLib.MxDrawArc = CType(Objs(i), MxDrawXLib.MxDrawArc)
                    Dim OPt As PointDouble = MXCadDrawClass.MXCadDrawClass.MxDrawPointToPointDouble(aO.Center)
                    Dim R As Double = aO.Radius
                    Dim st As Double = (aO.StartAngle * 180 / Math.PI)
                    Dim EA As Double = (aO.EndAngle * 180 / Math.PI)
                    DrawArc(OPt, R, st, EA, 0)
                End If
            Next

        End If
    End Sub
    ''' <summary>
    ''' Resets all per-call state so the next DrawLine or DrawArc starts empty; the piece methods
    ''' test these arrays for Nothing to choose between creating and extending them, so a missed
    ''' reset would mix pieces of two calls.
    ''' </summary>
    Private Sub SetInitState()
        MediPs = Nothing
        SelectFids = Nothing
        SelectTypes = Nothing
        lineWidth = Nothing
        MidArcs = Nothing
        ArcSelectFids = Nothing
        ArcSelectTypes = Nothing
        rArcs = Nothing
        arcWidth = Nothing
        CrossPS.Clear()
        rPS = Nothing
    End Sub

    '预处理弧段
    '步骤1：获取与其平行的所有梁
    Private Sub YCLArc()
        ' Searches the bounding rectangle of the new arc, from GetMbrByArc, for crossing entities,
        ' and passes each arc that IsArcParallel accepts against rArcs to ArcParallel, which
        ' deletes or trims the part lying on the new arc. Lines and unconvertible entities are
        ' skipped here; they are handled later by ArcBreak.
        Dim TmpMBR As New MBRVar
        Dim tmp As MBRDoubleVar = OverlayClass.GetMbrByArc( _
                rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle)

        Dim MBRxML As MxDrawXLib.MxDrawPoint = MXCadDrawClass.MXCadDrawClass.PointDoubleToMxDrawPoint(New PointDouble(tmp.XMin, tmp.YMin))
        Dim MBRxmX As MxDrawXLib.MxDrawPoint = MXCadDrawClass.MXCadDrawClass.PointDoubleToMxDrawPoint(New PointDouble(tmp.XMax, tmp.YMax))
        ' GetEntityByCorssing returns Nothing when nothing is hit, which leaves the drawing
        ' unchanged.
        Dim sobjs As List(Of MxDrawXLib.MxDrawEntity) = MxCadObj.GetEntityByCorssing(MBRxML, MBRxmX)
        If sobjs Is Nothing Then Exit Sub
        For i As Integer = 0 To sobjs.Count - 1
            Dim objT As MxDrawXLib.MxDrawEntity = sobjs(i)
            Dim sGra As GraphicsBlock = Nothing
            '1.图元转换
            sGra = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(objT)
            If sGra Is Nothing Then Continue For

            If TypeOf sGra Is ArcBlock Then
                '获取要修剪的另一个参照弧段的圆心，半径，起点角，终点角
                If IsArcParallel(rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, GetOriginPtByMbr(sGra.DblMbr), GetRadiusByMbr(sGra.DblMbr)) Then
                    ArcParallel(rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, sGra, objT.ObjectID)
                Else
                    Continue For
                End If
            Else
                Continue For
            End If
        Next
    End Sub
    '预处理直线段
    Private Sub YCLLine(ByRef pt1 As PointDouble, ByRef pt2 As PointDouble)
        ' Queries the rectangle spanned by the new end points. Each line found goes to Parallel,
        ' which deletes, shortens or splits an existing line lying on the new one. pt1 and pt2 are
        ' passed by reference but only read here.
        Dim MBRxML As MxDrawXLib.MxDrawPoint = MXCadDrawClass.MXCadDrawClass.PointDoubleToMxDrawPoint(pt1)
        Dim MBRxmX As MxDrawXLib.MxDrawPoint = MXCadDrawClass.MXCadDrawClass.PointDoubleToMxDrawPoint(pt2)
        Dim sobjs As List(Of MxDrawXLib.MxDrawEntity) = MxCadObj.GetEntityByCorssing(MBRxML, MBRxmX)
        If sobjs Is Nothing Then Exit Sub
        For i As Integer = 0 To sobjs.Count - 1
            Dim objT As MxDrawXLib.MxDrawEntity = sobjs(i)
            If TypeOf objT Is MxDrawXLib.MxDrawLine Then
                Dim St As PointDouble = MXCadDrawClass.MXCadDrawClass.MxDrawPointToPointDouble(CType(objT, MxDrawXLib.MxDrawLine).StartPoint)
                Dim En As PointDouble = MXCadDrawClass.MXCadDrawClass.MxDrawPointToPointDouble(CType(objT, MxDrawXLib.MxDrawLine).EndPoint)
                Parallel(pt1, pt2, St, En, objT.ObjectID)

            ElseIf TypeOf objT Is MxDrawXLib.MxDrawArc Then
                Dim objTxp As GraphicsBlock = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(objT)

                ' For an arc that IsLineOnArc accepts, the angles of both new end points as seen
                ' from the arc's centre are put into ascending order in sa2 and ea2.
                If IsLineOnArc(pt1, pt2, objTxp) Then
                    Dim sa2 As Double = 0
                    Dim ea2 As Double = 0
                    Dim oPt As PointDouble = GetOriginPtByMbr(objTxp.DblMbr)
                    Dim R As Double = GetRadiusByMbr(objTxp.DblMbr)
                    sa2 = GetLineAngle(pt1, oPt)
                    ea2 = GetLineAngle(pt2, oPt)
                    ' MiddPT is the point on the circle in the direction of the chord midpoint;
                    ' comparing GetTowLinesAngle for pt1-pt2 and pt1-MiddPT picks which way round
                    ' the angles are ordered.
                    Dim tmpMiddI As Double = GetLineAngle(New PointDouble() With {.X = (pt1.X + pt2.X) / 2, .Y = (pt1.Y + pt2.Y) / 2}, oPt)
                    Dim MiddPT As PointDouble = GetExtendPt(oPt, tmpMiddI, R)
                    If GetTowLinesAngle(pt1, pt2, oPt) > GetTowLinesAngle(pt1, MiddPT, oPt) Then
                        ' Keeps the range ascending across 0 degrees: sa2 350 and ea2 10 become
                        ' 350 and 370.
                        If sa2 > ea2 Then ea2 += 360
                    Else
                        ' Swaps the ends; if the old end was larger it is wrapped: sa2 10 and ea2
                        ' 350 become sa2 350, ea2 370, while sa2 350 and ea2 10 simply become 10
                        ' and 350.
                        If ea2 > sa2 Then
                            Dim tmp As Double = ea2
                            ea2 = sa2 + 360
                            sa2 = tmp
                        Else
                            Dim tmp As Double = ea2
                            ea2 = sa2
                            sa2 = tmp
                        End If
                    End If
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes one existing entity by id; used when a new line or arc fully covers it.
    ''' </summary>
    Private Sub DeleteObj(ByVal fid As Long)
        MxCadObj.DeleteObj(fid)
    End Sub

    ''' <summary>
    ''' Replaces an existing line or arc by two straight lines, Opt1 to Npt1 and Opt2 to Npt2, then
    ''' erases it; Parallel uses this to keep both outer ends of an existing line whose middle the
    ''' new line covers. The type of both lines is the Long stored in the entity's extended data
    ''' under LineFidStr at index 0, and entities that are neither lines nor arcs are left
    ''' untouched.
    ''' </summary>
    Private Sub EditObj(ByVal fid As Long, ByVal Opt1 As PointDouble, ByVal Npt1 As PointDouble, _
                        ByVal Opt2 As PointDouble, ByVal Npt2 As PointDouble)
        Dim Obj As MxDrawXLib.MxDrawEntity = MxCadObj.EntityIdToEntity(fid)
        Dim Lineid As Integer = 0
        If TypeOf Obj Is MxDrawXLib.MxDrawLine Then
            CType(Obj, MxDrawXLib.MxDrawLine).GetxDataLong(LineFidStr, 0, Lineid)
        ElseIf TypeOf Obj Is MxDrawXLib.MxDrawArc Then
            Dim [Cobj] As MxDrawXLib.MxDrawArc = Obj
            [Cobj].GetxDataLong(LineFidStr, 0, Lineid)
        Else
            Exit Sub
        End If
        '得到直线的所在的图层
        MxCadObj.DrawLine(Opt1, Npt1, Lineid)
        MxCadObj.DrawLine(Opt2, Npt2, Lineid)
        Obj.Erase()
    End Sub

    ''' <summary>
    ''' Zero-length pieces, which arise when a crossing lands on an end point, are not drawn and
    ''' give Nothing.
    ''' </summary>
    Private Function AddLine(ByVal type As Integer, ByVal pt1 As PointDouble, ByVal pt2 As PointDouble) As MxDrawXLib.MxDrawLine
        If IsSamePoint(pt1, pt2) Then Return Nothing
        Return MxCadObj.DrawLine(pt1, pt2, type)
    End Function
    Private Function AddLine(ByVal type As Integer, ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal width As Double) As MxDrawXLib.MxDrawLine
        If IsSamePoint(pt1, pt2) Then Return Nothing
        Return MxCadObj.DrawLine(pt1, pt2, type, width)
    End Function
    ''' <summary>
    ''' No length check here; ApendGirder skips arc pieces whose start angle exceeds their end angle
    ''' before calling this.
    ''' </summary>
    Private Sub AddArc(ByVal type As Integer, ByVal pt As PointDouble, ByVal r As Double, ByVal StartAngle As Double, ByVal EndAngle As Double)
        MxCadObj.DrawArc(pt, r, StartAngle, EndAngle, type)
    End Sub
    Private Sub AddArc(ByVal type As Integer, ByVal pt As PointDouble, ByVal r As Double, ByVal StartAngle As Double, ByVal EndAngle As Double, ByVal width As Double)
        MxCadObj.DrawArc(pt, r, StartAngle, EndAngle, type, width)
    End Sub
    ''' <summary>
    ''' Moves both ends of an existing line in place, keeping its id and properties; fid must refer
    ''' to a line or the cast throws.
    ''' </summary>
    Private Sub EditObj(ByVal fid As Long, ByVal pt1 As PointDouble, ByVal pt2 As PointDouble)
        Dim pobj As MxDrawXLib.MxDrawEntity = MxCadObj.EntityIdToEntity(fid)
        CType(pobj, MxDrawXLib.MxDrawLine).StartPoint = MXCadDrawClass.MXCadDrawClass.PointDoubleToMxDrawPoint(pt1)
        CType(pobj, MxDrawXLib.MxDrawLine).EndPoint = MXCadDrawClass.MXCadDrawClass.PointDoubleToMxDrawPoint(pt2)
    End Sub
    ''' <summary>
    ''' The drawing stores arc angles in radians, so degrees are converted here: 90 becomes pi/2.
    ''' </summary>
    Private Sub EditArcObj(ByVal fid As Long, ByVal StartAngle As Double, ByVal EndAngle As Double)
        Dim pobj As MxDrawXLib.MxDrawEntity = MxCadObj.EntityIdToEntity(fid)
        CType(pobj, MxDrawXLib.MxDrawArc).StartAngle = StartAngle * Math.PI / 180
        CType(pobj, MxDrawXLib.MxDrawArc).EndAngle = EndAngle * Math.PI / 180
    End Sub
    ''' <summary>
    ''' Splits an existing arc into two arcs on the given centre and radius, StartAngle1 to
    ''' EndAngle1 and StartAngle2 to EndAngle2, carrying over its GetEntityType value, then erases
    ''' it.
    ''' </summary>
    Private Sub EditArcObj(ByVal fid As Long, ByVal Orig As PointDouble, ByVal r As Double, ByVal StartAngle1 As Double, _
                           ByVal EndAngle1 As Double, ByVal StartAngle2 As Double, ByVal EndAngle2 As Double)
        Dim Obj As MxDrawXLib.MxDrawEntity = MxCadObj.EntityIdToEntity(fid)
        Dim ArcId As Integer = MxCadObj.GetEntityType(fid)

        MxCadObj.DrawArc(Orig, r, StartAngle1, EndAngle1, ArcId)
        MxCadObj.DrawArc(Orig, r, StartAngle2, EndAngle2, ArcId)
        Obj.Erase()
    End Sub

    ''' <summary>
    ''' Handles an existing line (line2, id fid) that is parallel to the new line (line1). When they
    ''' share an end point, the two directions pointing away from that point decide whether they
    ''' overlap. If they overlap, the existing line is deleted when the new one is at least as long,
    ''' otherwise shortened to start at the new line's far end. When no end is shared, collinear
    ''' overlaps are removed by projecting end points. Parallel lines that are not collinear are
    ''' left alone.
    ''' </summary>
    Private Sub Parallel(ByVal line1pt1 As PointDouble, ByVal line1pt2 As PointDouble, _
                                    ByVal line2pt1 As PointDouble, ByVal line2pt2 As PointDouble, ByVal fid As Long)
        If Not IsParallel(line1pt1, line1pt2, line2pt1, line2pt2) Then Exit Sub
        If IsSamePoint(line1pt1, line2pt1) Then
            ' Shared start points: a new (0,0)-(5,0) and existing (0,0)-(10,0) both point at 0
            ' degrees, 5 < 10, so the existing line becomes (5,0)-(10,0).
            Dim a1 As Double = GetLineAngle(line1pt2, line1pt1)
            Dim a2 As Double = GetLineAngle(line2pt2, line2pt1)
            If ComponentMath.IsSameAngle1(a1, a2) Then
                If CalcDistance(line1pt1, line1pt2) >= CalcDistance(line2pt1, line2pt2) Then
                    DeleteObj(fid)
                Else
                    EditObj(fid, line1pt2, line2pt2)
                End If
            Else
                ' Opposite directions from the shared point mean the lines only touch there, so
                ' there is nothing to trim.
                Exit Sub
            End If
        ElseIf IsSamePoint(line1pt1, line2pt2) Then
            Dim a1 As Double = GetLineAngle(line1pt2, line1pt1)
            Dim a2 As Double = GetLineAngle(line2pt1, line2pt2)
            If ComponentMath.IsSameAngle1(a1, a2) Then
                If CalcDistance(line1pt1, line1pt2) >= CalcDistance(line2pt1, line2pt2) Then
                    DeleteObj(fid)
                Else
                    EditObj(fid, line1pt2, line2pt1)
                End If
            Else
                Exit Sub
            End If

        ElseIf IsSamePoint(line1pt2, line2pt1) Then
            Dim a1 As Double = GetLineAngle(line1pt1, line1pt2)
            Dim a2 As Double = GetLineAngle(line2pt2, line2pt1)
            If ComponentMath.IsSameAngle1(a1, a2) Then
                If CalcDistance(line1pt1, line1pt2) >= CalcDistance(line2pt1, line2pt2) Then
                    DeleteObj(fid)
                Else
                    EditObj(fid, line1pt1, line2pt2)
                End If
            Else
                Exit Sub
            End If


        ElseIf IsSamePoint(line1pt2, line2pt2) Then
            Dim a1 As Double = GetLineAngle(line1pt1, line1pt2)
            Dim a2 As Double = GetLineAngle(line2pt1, line2pt2)
            If ComponentMath.IsSameAngle1(a1, a2) Then
                If CalcDistance(line1pt1, line1pt2) >= CalcDistance(line2pt1, line2pt2) Then
                    DeleteObj(fid)
                Else
                    EditObj(fid, line1pt1, line2pt1)
                End If
            Else
                Exit Sub
            End If


        Else
            ' Distance of the new start from the existing line's carrier; 1 unit or more counts as
            ' a separate parallel line.
            Dim ds As Double = GetPtToLine(line2pt1, line2pt2, line1pt1)
            If ds >= 1 Then
                Exit Sub
            Else
                If Math.Abs(ds - 0) < 1 Then
                    Dim cutPt As New PointDouble
                    cutPt = Nothing
                    ' Newpt2 and Newpt3 are where the new start and end land on the existing
                    ' line's carrier via NormalLineInterSect; IsBreakLine then tells whether each
                    ' lies on the existing segment.
                    Dim Newpt2 As PointDouble = NormalLineInterSect(line1pt1, line2pt1, line2pt2)
                    Dim Newpt3 As PointDouble = NormalLineInterSect(line1pt2, line2pt1, line2pt2)
                    If IsBreakLine(line2pt1, line2pt2, Newpt2) AndAlso IsBreakLine(line2pt1, line2pt2, Newpt3) Then
                        ' Both ends fall inside, so the existing line keeps two outer pieces:
                        ' existing (0,0)-(10,0) and new (3,0)-(6,0) give (0,0)-(3,0) and
                        ' (10,0)-(6,0), pairing each foot with the nearer existing end.
                        If CalcDistance(Newpt2, line2pt1) < CalcDistance(Newpt3, line2pt1) Then
                            EditObj(fid, line2pt1, Newpt2, line2pt2, Newpt3)
                        Else
                            EditObj(fid, line2pt1, Newpt3, line2pt2, Newpt2)
                        End If

                    Else
                        If IsBreakLine(line2pt1, line2pt2, Newpt2) Then
                            cutPt = Newpt2
                        ElseIf IsBreakLine(line2pt1, line2pt2, Newpt3) Then
                            cutPt = Newpt3
                        Else
                            ' Neither new end falls inside; if the existing start lands inside the
                            ' new line, the new line covers it completely and it is deleted.
                            Newpt2 = NormalLineInterSect(line2pt1, line1pt1, line1pt2)
                            If IsBreakLine(line1pt1, line1pt2, Newpt2) Then DeleteObj(fid)
                            Exit Sub
                        End If
                        Dim keptEndPt As New PointDouble
                        keptEndPt = Nothing
                        ' Keeps the existing end that lies outside the new line: existing
                        ' (0,0)-(10,0) and new (-5,0)-(4,0) give cutPt (4,0); (0,0) lands inside
                        ' the new line, so the existing line becomes (10,0)-(4,0).
                        Newpt2 = NormalLineInterSect(line2pt1, line1pt1, line1pt2)
                        If IsBreakLine(line1pt1, line1pt2, Newpt2) Then
                            keptEndPt = line2pt2
                        Else
                            keptEndPt = line2pt1
                        End If
                        EditObj(fid, keptEndPt, cutPt)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Trims an existing arc lying on the same circle as the reference arc, using the reference's
    ''' end points and the existing arc's mirrored angles sa and Ea. If both existing ends lie on
    ''' the reference, it is deleted when the two arcs' mid points coincide. If one end lies on it,
    ''' that side is cut back to the reference's end. If the reference lies wholly inside it, the
    ''' existing arc is split around the reference.
    ''' </summary>
    Public Sub ArcParallel(ByVal Orign As PointDouble, ByVal Radius As Double, ByVal StartAngle As Double, _
                           ByVal EndAngle As Double, ByVal ArcObj As ArcBlock, ByVal fid As Long)
        If Not IsArcParallel(Orign, Radius, StartAngle, EndAngle, GetOriginPtByMbr(ArcObj.DblMbr), GetRadiusByMbr(ArcObj.DblMbr)) Then
            Exit Sub
        End If
        Dim BegP1 As PointDouble
        Dim EndP1 As PointDouble
        Dim Ps() As PointDouble = New PointDouble(1) {}
        GetArcTowPs(Orign, Radius, StartAngle, EndAngle, Ps)
        BegP1 = Ps(0)
        EndP1 = Ps(1)

        Dim BegP2 As PointDouble
        Dim EndP2 As PointDouble
        Dim sa As Double = 360 - ArcObj.EndAng
        Dim Ea As Double = 360 - ArcObj.StartAng
        Dim ORig2 As PointDouble = GetOriginPtByMbr(ArcObj.DblMbr)
        Dim R2 As Double = GetRadiusByMbr(ArcObj.DblMbr)
        BegP2 = GetExtendPt(ORig2, sa, R2)

        EndP2 = GetExtendPt(ORig2, Ea, R2)
        If IsBreakArc(Orign, Radius, StartAngle, EndAngle, BegP2) Then
            If IsBreakArc(Orign, Radius, StartAngle, EndAngle, EndP2) Then
                ' Both mid points are taken on the reference circle, so only the mid angles are
                ' compared: the arcs must cover the same span, not merely share end points.
                Dim Mpt1 As PointDouble = GetExtendPt(Orign, (StartAngle + EndAngle) / 2, Radius)
                Dim Mpt2 As PointDouble = GetExtendPt(Orign, (sa + Ea) / 2, Radius)
                If IsSamePoint(Mpt1, Mpt2) Then
                    DeleteObj(fid)
                End If
            Else
                ' The existing start lies on the reference, so it now starts where the reference
                ' ends: reference 0..90 and existing 60..150 leave 90..150.
                Dim tmp As PointDouble = GetExtendPt(Orign, EndAngle, Radius)
                Dim ta As Double = GetLineAngle(tmp, ORig2)
                EditArcObj(fid, ta, Ea)
            End If
        Else
            If IsBreakArc(Orign, Radius, StartAngle, EndAngle, EndP2) Then
                ' The existing end lies on the reference, so it now ends where the reference
                ' starts: reference 90..180 and existing 30..120 leave 30..90.
                Dim tmp As PointDouble = GetExtendPt(Orign, StartAngle, Radius)
                Dim ta As Double = GetLineAngle(tmp, ORig2)
                EditArcObj(fid, sa, ta)
            Else
                ' Neither existing end lies on the reference, but both reference ends lie within
                ' the existing span: reference 60..90 inside existing 0..180 leaves 0..60 and
                ' 90..180.
                If IsBreakArc(Orign, Radius, sa, Ea, EndP1) AndAlso IsBreakArc(Orign, Radius, sa, Ea, BegP1) Then
                    Dim tmp1 As PointDouble = GetExtendPt(Orign, StartAngle, Radius)
                    Dim ta1 As Double = GetLineAngle(tmp1, ORig2)
                    Dim tmp2 As PointDouble = GetExtendPt(Orign, EndAngle, Radius)
                    Dim ta2 As Double = GetLineAngle(tmp2, ORig2)
                    EditArcObj(fid, Orign, Radius, sa, ta1, ta2, Ea)
                End If

            End If

        End If

    End Sub
    ''' <summary>
    ''' Draws plain line and arc shapes with type 0 through the breaking path, lines first; arc
    ''' angles are used as given, with no mirroring.
    ''' </summary>
    Public Sub AddLineArc(ByVal lines() As LineShape, ByVal Arcs() As ArcShape)
        If lines IsNot Nothing Then
            For i As Integer = 0 To lines.Length - 1
                DrawLine(lines(i).Pt1, lines(i).pt2, 0)
            Next
        End If
        If Arcs IsNot Nothing Then
            For i = 0 To Arcs.Length - 1
                DrawArc(Arcs(i).OriginPt, Arcs(i).Radius, Arcs(i).StartAngle, Arcs(i).EndAngle, 0)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs one full line draw in order: store the ends in rPS, trim overlapping collinear lines,
    ''' collect and split crossing entities, redraw all pieces, then clear state. Each later step
    ''' reads the arrays the earlier one filled.
    ''' </summary>
    Public Sub DrawLine(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal type As Integer)
        ReDim rPS(1)
        rPS(0) = pt1
        rPS(1) = pt2
        YCLLine(rPS(0), rPS(1))
        ' When the ends coincide, state is cleared first; LineBreak then finds rPS Nothing, seeds
        ' only its placeholder entry and returns before querying the drawing.
        If IsSamePoint(rPS(0), rPS(1)) Then SetInitState()
        LineBreak(type)


        ApendGirder()
        '打断后增加梁
        '更新至新的软件上
        SetInitState()
    End Sub

    ''' <summary>
    ''' Width-aware line draw; a zero-length line is discarded after the overlap trim, and no break
    ''' or redraw happens for it.
    ''' </summary>
    Public Sub DrawLine(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal type As Integer, ByVal width As Double)
        ReDim rPS(1)
        rPS(0) = pt1
        rPS(1) = pt2
        YCLLine(rPS(0), rPS(1))
        If IsSamePoint(rPS(0), rPS(1)) Then
            SetInitState()
        Else
            LineBreak(type, width)

            ApendWithWidthGirder()
            '打断后增加梁
            '更新至新的软件上
            SetInitState()
        End If
    End Sub
    ''' <summary>
    ''' Runs one full arc draw: fill rArcs, trim concentric overlaps, split crossing entities and
    ''' the new arc, redraw pieces, clear state.
    ''' </summary>
    Public Sub DrawArc(ByVal OriginPt As PointDouble, ByVal Radius As Double, ByVal StartAngle As Double, _
                       ByVal EndAngle As Double, ByVal type As Integer)
        rArcs.OriginPt = OriginPt
        rArcs.Radius = Radius
        rArcs.StartAngle = StartAngle
        rArcs.EndAngle = EndAngle
        YCLArc()
        ArcBreak(type)

        ApendGirder()


        SetInitState()

    End Sub

    Public Sub DrawArc(ByVal OriginPt As PointDouble, ByVal Radius As Double, ByVal StartAngle As Double, _
                       ByVal EndAngle As Double, ByVal type As Integer, ByVal width As Double)

        rArcs.OriginPt = OriginPt
        rArcs.Radius = Radius
        rArcs.StartAngle = StartAngle
        rArcs.EndAngle = EndAngle
        YCLArc()
        ArcWithWidthBreak(type, width)

        ApendWithWidthGirder()
        SetInitState()
    End Sub

    ''' <summary>
    ''' Redraws every recorded piece, then deletes the originals. Line piece i uses MediPs(2*i) and
    ''' MediPs(2*i+1); new pieces (-1) and pieces of existing entities (positive id) are drawn the
    ''' same way with their own type. Entries with fid 0 are skipped.
    ''' </summary>
    Private Sub ApendGirder()
        If SelectFids IsNot Nothing AndAlso SelectFids.Length > 0 Then
            Dim s As Integer
            For i As Integer = 0 To SelectFids.Length - 1
                s = i * 2
                If SelectFids(i) = 0 Then
                    Continue For
                ElseIf SelectFids(i) = -1 Then
                    AddLine(SelectTypes(i), MediPs(s), MediPs(s + 1))
                ElseIf SelectFids(i) > 0 Then
                    AddLine(SelectTypes(i), MediPs(s), MediPs(s + 1))
                End If
            Next
            ' Deletion runs only after all pieces are drawn, because several pieces cut from one
            ' entity carry the same id and each needs its geometry drawn first.
            For i As Integer = 0 To SelectFids.Length - 1
                If SelectFids(i) > 0 Then
                    MxCadObj.DeleteObj(SelectFids(i))
                End If
            Next
        End If


        If ArcSelectFids IsNot Nothing AndAlso ArcSelectFids.Length > 0 Then
            Dim sPT As PointDouble
            Dim ePT As PointDouble
            For i As Integer = 0 To ArcSelectFids.Length - 1
                If ArcSelectFids(i) = 0 Then
                    Continue For
                Else
                    sPT = GetExtendPt(MidArcs(i).OriginPt, MidArcs(i).StartAngle, MidArcs(i).Radius)
                    ePT = GetExtendPt(MidArcs(i).OriginPt, MidArcs(i).EndAngle, MidArcs(i).Radius)
                    ' A piece whose start angle is above its end angle is treated as empty and not
                    ' drawn; its original, if any, is still deleted below.
                    If MidArcs(i).StartAngle > MidArcs(i).EndAngle Then
                        Continue For
                    End If
                End If
                If ArcSelectFids(i) = -1 Then
                    AddArc(ArcSelectTypes(i), MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle)
                ElseIf ArcSelectFids(i) > 0 Then
                    AddArc(ArcSelectTypes(i), MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle)
                End If
            Next
            For i As Integer = 0 To ArcSelectFids.Length - 1
                If ArcSelectFids(i) > 0 Then
                    MxCadObj.DeleteObj(ArcSelectFids(i))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same redraw and delete sequence as ApendGirder, passing each piece's own width from
    ''' lineWidth or arcWidth.
    ''' </summary>
    Private Sub ApendWithWidthGirder()
        Dim s As Integer
        Dim RG As New GraphyRec
        If SelectFids IsNot Nothing AndAlso SelectFids.Length > 0 Then
            For i As Integer = 0 To SelectFids.Length - 1
                s = i * 2
                If SelectFids(i) = 0 Then
                    Continue For
                ElseIf SelectFids(i) = -1 Then
                    AddLine(SelectTypes(i), MediPs(s), MediPs(s + 1), lineWidth(i))
                ElseIf SelectFids(i) > 0 Then
                    AddLine(SelectTypes(i), MediPs(s), MediPs(s + 1), lineWidth(i))
                End If
            Next
            For i As Integer = 0 To SelectFids.Length - 1
                If SelectFids(i) > 0 Then
                    MxCadObj.DeleteObj(SelectFids(i))
                End If
            Next
        End If


        If ArcSelectFids IsNot Nothing AndAlso ArcSelectFids.Length > 0 Then
            Dim sPT As PointDouble
            Dim ePT As PointDouble
            For i As Integer = 0 To ArcSelectFids.Length - 1
                If ArcSelectFids(i) = 0 Then
                    Continue For
                Else
                    sPT = GetExtendPt(MidArcs(i).OriginPt, MidArcs(i).StartAngle, MidArcs(i).Radius)
                    ePT = GetExtendPt(MidArcs(i).OriginPt, MidArcs(i).EndAngle, MidArcs(i).Radius)
                    If MidArcs(i).StartAngle > MidArcs(i).EndAngle Then
                        Continue For
                    End If
                End If
                If ArcSelectFids(i) = -1 Then
                    AddArc(ArcSelectTypes(i), MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, arcWidth(i))
                ElseIf ArcSelectFids(i) > 0 Then
                    AddArc(ArcSelectTypes(i), MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, arcWidth(i))
                End If
            Next
            For i As Integer = 0 To ArcSelectFids.Length - 1
                If ArcSelectFids(i) > 0 Then
                    MxCadObj.DeleteObj(ArcSelectFids(i))
                End If
            Next
        End If
        RG = Nothing
    End Sub

    ''' <summary>
    ''' Splits the new arc at the collected crossings. ComminuteNewArc returns the arc's start, the
    ''' crossings and its end in order along the arc, and each consecutive pair becomes one new
    ''' piece whose angles are measured from rArcs' centre. With no crossings the whole arc is one
    ''' piece.
    ''' </summary>
    Private Sub NewArcBreak(ByVal type As Integer)
        If CrossPS IsNot Nothing AndAlso CrossPS.Count > 0 Then   '存在交点
            Dim obPs() As PointDouble = Nothing
            Dim RCrossPs(CrossPS.Count - 1) As PointDouble
            For i As Integer = 0 To CrossPS.Count - 1
                RCrossPs(i) = CrossPS(i)
            Next
            ComminuteNewArc(RCrossPs, obPs)
            Dim HadF, Con As Boolean
            HadF = True
            Con = True
            Dim Beg, EndA As Double
            Beg = 0
            EndA = 0
            ' HadF and Con are both set True just above, so the first loop is the one taken: every
            ' consecutive pair of ordered points gives a piece, 3 points giving 2 pieces.
            If HadF = True AndAlso Con = True Then
                For i As Integer = 0 To obPs.Length - 2
                    Beg = GetLineAngle(obPs(i), rArcs.OriginPt)
                    EndA = GetLineAngle(obPs(i + 1), rArcs.OriginPt)
                    ' Keeps each piece ascending across 0 degrees: from 350 to 10 gives 350 to
                    ' 370.
                    If EndA < Beg Then EndA += 360
                    CalNewArcInfo(rArcs.OriginPt, rArcs.Radius, Beg, EndA, type)
                Next

            ElseIf HadF = True Then
                For i As Integer = 0 To obPs.Length - 3
                    Beg = GetLineAngle(obPs(i), rArcs.OriginPt)
                    EndA = GetLineAngle(obPs(i + 1), rArcs.OriginPt)
                    If EndA < Beg Then EndA += 360

                    CalNewArcInfo(rArcs.OriginPt, rArcs.Radius, Beg, EndA, type)
                Next
            ElseIf Con = True Then
                For i As Integer = 1 To obPs.Length - 2
                    Beg = GetLineAngle(obPs(i), rArcs.OriginPt)
                    EndA = GetLineAngle(obPs(i + 1), rArcs.OriginPt)
                    If EndA < Beg Then EndA += 360
                    CalNewArcInfo(rArcs.OriginPt, rArcs.Radius, Beg, EndA, type)
                Next
            Else
                If obPs.Length = 3 Then Exit Sub
                For i As Integer = 1 To obPs.Length - 3
                    Beg = GetLineAngle(obPs(i), rArcs.OriginPt)
                    EndA = GetLineAngle(obPs(i + 1), rArcs.OriginPt)
                    If EndA < Beg Then EndA += 360
                    CalNewArcInfo(rArcs.OriginPt, rArcs.Radius, Beg, EndA, type)
                Next
            End If
        Else
            CalNewArcInfo(rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, type)
        End If
    End Sub
    ''' <summary>
    ''' Width-aware copy of NewArcBreak; every new piece gets the same width.
    ''' </summary>
    Private Sub NewWithWidthArcBreak(ByVal type As Integer, ByVal width As Double)
        If CrossPS IsNot Nothing AndAlso CrossPS.Count > 0 Then   '存在交点
            Dim obPs() As PointDouble = Nothing
            Dim RCrossPs(CrossPS.Count - 1) As PointDouble
            For i As Integer = 0 To CrossPS.Count - 1
                RCrossPs(i) = CrossPS(i)
            Next
            ComminuteNewArc(RCrossPs, obPs)
            Dim HadF, Con As Boolean
            HadF = True
            Con = True
            Dim Beg, EndA As Double
            Beg = 0
            EndA = 0
            If HadF = True AndAlso Con = True Then
                For i As Integer = 0 To obPs.Length - 2
                    Beg = GetLineAngle(obPs(i), rArcs.OriginPt)
                    EndA = GetLineAngle(obPs(i + 1), rArcs.OriginPt)
                    If EndA < Beg Then EndA += 360
                    CalWithWidthNewArcInfo(rArcs.OriginPt, rArcs.Radius, Beg, EndA, type, width)
                Next

            ElseIf HadF = True Then
                For i As Integer = 0 To obPs.Length - 3
                    Beg = GetLineAngle(obPs(i), rArcs.OriginPt)
                    EndA = GetLineAngle(obPs(i + 1), rArcs.OriginPt)
                    If EndA < Beg Then EndA += 360

                    CalWithWidthNewArcInfo(rArcs.OriginPt, rArcs.Radius, Beg, EndA, type, width)
                Next
            ElseIf Con = True Then
                For i As Integer = 1 To obPs.Length - 2
                    Beg = GetLineAngle(obPs(i), rArcs.OriginPt)
                    EndA = GetLineAngle(obPs(i + 1), rArcs.OriginPt)
                    If EndA < Beg Then EndA += 360
                    CalWithWidthNewArcInfo(rArcs.OriginPt, rArcs.Radius, Beg, EndA, type, width)
                Next
            Else
                If obPs.Length = 3 Then Exit Sub
                For i As Integer = 1 To obPs.Length - 3
                    Beg = GetLineAngle(obPs(i), rArcs.OriginPt)
                    EndA = GetLineAngle(obPs(i + 1), rArcs.OriginPt)
                    If EndA < Beg Then EndA += 360
                    CalWithWidthNewArcInfo(rArcs.OriginPt, rArcs.Radius, Beg, EndA, type, width)
                Next
            End If
        Else
            CalWithWidthNewArcInfo(rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, type, width)
        End If
    End Sub
    ''' <summary>
    ''' Splits the new line at the collected crossings. A crossing that matches an end point
    ''' replaces that end, so neighbouring pieces share exact coordinates. Other crossings are
    ''' inserted between the ends, and the ordered points are rebuilt into consecutive pairs in rPS,
    ''' each stored as a new piece.
    ''' </summary>
    Private Sub NewLineBreak(ByVal type As Integer)
        Dim Ls1() As PointDouble
        Dim Ls2() As PointDouble
        If CrossPS IsNot Nothing AndAlso CrossPS.Count > 0 Then   '存在交点
            ' Ls1 refers to the same array as rPS, so it still holds the (possibly snapped)
            ' original ends after rPS is reallocated below.
            Ls1 = rPS
            ReDim Ls2(0)
            Ls2(0) = rPS(0)
            For i As Integer = 0 To CrossPS.Count - 1
                If IsSamePoint(CrossPS(i), rPS(0)) Then
                    Ls2(0) = CrossPS(i)
                ElseIf IsSamePoint(CrossPS(i), rPS(1)) Then
                    rPS(1) = CrossPS(i)
                Else
                    ReDim Preserve Ls2(Ls2.Length)
                    Ls2(Ls2.Length - 1) = CrossPS(i)
                End If
            Next
            ReDim Preserve Ls2(Ls2.Length)
            Ls2(Ls2.Length - 1) = rPS(1)
            ' A line whose end X values differ by less than 3 is treated as vertical and its
            ' points go to MinPointToY; any other goes to MinPointToX.
            If Math.Abs(Ls1(0).X - Ls1(1).X) < 3 Then
                MinPointToY(Ls2)

            Else
                MinPointToX(Ls2)
            End If

            ' n ordered points give n-1 pieces and 2*(n-1) entries: 4 points give rPS(0..5), pairs
            ' (p0,p1), (p1,p2), (p2,p3).
            ReDim rPS((Ls2.Length - 1) * 2 - 1)
            For i As Integer = 0 To Ls2.Length - 2
                rPS(i * 2) = Ls2(i)
                rPS(i * 2 + 1) = Ls2(i + 1)
            Next
        End If

        For i As Integer = 0 To rPS.Length - 1 Step 2
            ' Exact zero-length pairs, e.g. from a crossing equal to an end point, are not stored.
            If CalcDistance(rPS(i), rPS(i + 1)) = 0 Then Continue For
            CalNewLineInfo(rPS(i), rPS(i + 1), type)
        Next

    End Sub
    ''' <summary>
    ''' Width-aware line split. For lines longer than 10, the point ordering is chosen by direction
    ''' instead of the X difference alone.
    ''' </summary>
    Private Sub NewWithHalPlyLineBreak(ByVal type As Integer, ByVal width As Double)
        Dim Ls1() As PointDouble
        Dim Ls2() As PointDouble
        If CrossPS IsNot Nothing AndAlso CrossPS.Count > 0 Then   '存在交点
            Ls1 = rPS
            ReDim Ls2(0)
            Ls2(0) = rPS(0)
            For i As Integer = 0 To CrossPS.Count - 1
                If IsSamePoint(CrossPS(i), rPS(0)) Then
                    Ls2(0) = CrossPS(i)
                ElseIf IsSamePoint(CrossPS(i), rPS(1)) Then
                    rPS(1) = CrossPS(i)
                Else
                    ReDim Preserve Ls2(Ls2.Length)
                    Ls2(Ls2.Length - 1) = CrossPS(i)
                End If
            Next
            ReDim Preserve Ls2(Ls2.Length)
            Ls2(Ls2.Length - 1) = rPS(1)
            If CalcDistance(Ls1(0), Ls1(1)) > 10 Then
                Dim Angle As Double = GetLineAngle(Ls1(0), Ls1(1))
                ' The angle is folded into 0..180 so both directions of a line agree: 200 becomes
                ' 20 and goes to MinPointToX, while 100 goes to MinPointToY.
                If Angle > 180 Then Angle -= 180
                If Angle > 45 AndAlso Angle < 135 Then
                    MinPointToY(Ls2)
                Else
                    MinPointToX(Ls2)
                End If
            Else
                If Math.Abs(Ls1(0).X - Ls1(1).X) < 3 Then
                    MinPointToY(Ls2)
                Else
                    MinPointToX(Ls2)
                End If
            End If

            ReDim rPS((Ls2.Length - 1) * 2 - 1)
            For i As Integer = 0 To Ls2.Length - 2
                rPS(i * 2) = Ls2(i)
                rPS(i * 2 + 1) = Ls2(i + 1)
            Next
        End If

        For i As Integer = 0 To rPS.Length - 1 Step 2
            If CalcDistance(rPS(i), rPS(i + 1)) = 0 Then Continue For
            CalWithWidthNewLineInfo(rPS(i), rPS(i + 1), type, width)
        Next

    End Sub

    '重组弧段
    Private Sub ComminuteNewArc(ByVal CrossPs() As PointDouble, ByRef Ps() As PointDouble)
        ' Builds the ordered split points of the new arc: its start from GetArcTowPs, every
        ' crossing not equal to either end, then its end. The loop below reorders them along the
        ' arc.
        Dim ps1() As PointDouble = Nothing
        GetArcTowPs(rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, ps1)
        ReDim Ps(0)
        Ps(0) = ps1(0)
        For i As Integer = 0 To CrossPs.Length - 1
            If IsSamePoint(CrossPs(i), ps1(0)) OrElse IsSamePoint(CrossPs(i), ps1(1)) Then
                Continue For
            Else
                ReDim Preserve Ps(Ps.Length)
                Ps(Ps.Length - 1) = CrossPs(i)
            End If
        Next
        ReDim Preserve Ps(Ps.Length)
        Ps(Ps.Length - 1) = ps1(1)

        Dim t1, t2 As Double
        t1 = 1000
        t2 = 0
        Dim PP As New PointDouble

        ' Nearest-neighbour ordering: for each point, the later point with the smallest
        ' GetTowLinesAngle about the centre is swapped into the next slot. Taking that as the
        ' angle subtended at the centre, [0, 60, 30, 90] degrees becomes [0, 30, 60, 90].
        For i As Integer = 0 To Ps.Length - 3
            t1 = GetTowLinesAngle(Ps(i), Ps(i + 1), rArcs.OriginPt)
            For j As Integer = i + 2 To Ps.Length - 1
                t2 = GetTowLinesAngle(Ps(i), Ps(j), rArcs.OriginPt)
                If t2 < t1 Then
                    t1 = t2
                    PP = Ps(i + 1)
                    Ps(i + 1) = Ps(j)
                    Ps(j) = PP
                End If
            Next
        Next

    End Sub


    ''' <summary>
    ''' Seeds a single new piece (fid -1) holding the raw new line, which alone is redrawn when
    ''' nothing crosses it. When entities are found, the seed is dropped and each one is recorded as
    ''' a line or arc piece under its own id. Existing pieces are then split at crossings with the
    ''' new line, after which the new line itself is split.
    ''' </summary>
    Private Sub LineBreak(ByVal type As Integer)
        ReDim SelectFids(0)
        ReDim SelectTypes(0)
        ReDim MediPs(1)
        SelectFids(0) = -1
        SelectTypes(0) = type
        If rPS Is Nothing Then Exit Sub
        MediPs(0) = rPS(0)
        MediPs(1) = rPS(1)
        Dim MBRxML As MxDrawXLib.MxDrawPoint = MXCadDrawClass.MXCadDrawClass.PointDoubleToMxDrawPoint(rPS(0))
        Dim MBRxmX As MxDrawXLib.MxDrawPoint = MXCadDrawClass.MXCadDrawClass.PointDoubleToMxDrawPoint(rPS(1))
        '获取交叉的实体
        Dim sobjs As List(Of MxDrawXLib.MxDrawEntity) = MxCadObj.GetEntityByCorssing(MBRxML, MBRxmX)
        If sobjs Is Nothing Then
            Exit Sub
        End If

        ' Clears the seed so the arrays hold only existing pieces; NewLineBreak re-adds the new
        ' line's pieces at the end.
        MediPs = Nothing
        MidArcs = Nothing
        For Li As Integer = 0 To sobjs.Count - 1
            '1.图元转换
            Dim objT As MxDrawXLib.MxDrawEntity = sobjs(Li)
            Dim stmp As GraphicsBlock = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(objT)
            If stmp Is Nothing Then Continue For
            '2.保存原线段信息
            If TypeOf stmp Is PolyLineBlock Then
                GetOldLineInfoByfid(objT.ObjectID)
            Else
                GetOldArcInfoByfid(objT.ObjectID)
            End If
        Next
        '交点分三类，他们有着不同的情况： 1.起点、终点是交点 2、中点是交点 3、含其中两个点
        OldLineBreakByLine()
        OldArcBreakByLine()
        ' Must run last: it reads CrossPS, which the two passes above have just filled.
        NewLineBreak(type)

    End Sub

    ''' <summary>
    ''' Width-aware LineBreak; the seed and every recorded piece also get an entry in lineWidth, and
    ''' the new line's pieces are split by NewWithHalPlyLineBreak.
    ''' </summary>
    Private Sub LineBreak(ByVal type As Integer, ByVal width As Double)
        ReDim SelectFids(0)
        ReDim SelectTypes(0)
        ReDim lineWidth(0)
        ReDim MediPs(1)
        SelectFids(0) = -1
        SelectTypes(0) = type
        lineWidth(0) = width
        If rPS Is Nothing Then Exit Sub
        MediPs(0) = rPS(0)
        MediPs(1) = rPS(1)
        Dim MBRxML As MxDrawXLib.MxDrawPoint = MXCadDrawClass.MXCadDrawClass.PointDoubleToMxDrawPoint(rPS(0))
        Dim MBRxmX As MxDrawXLib.MxDrawPoint = MXCadDrawClass.MXCadDrawClass.PointDoubleToMxDrawPoint(rPS(1))
        '获取交叉的实体
        Dim sobjs As List(Of MxDrawXLib.MxDrawEntity) = MxCadObj.GetEntityByCorssing(MBRxML, MBRxmX)
        If sobjs Is Nothing Then
            Exit Sub
        End If

        MediPs = Nothing
        MidArcs = Nothing
        For Li As Integer = 0 To sobjs.Count - 1
            '1.图元转换
            Dim objT As MxDrawXLib.MxDrawEntity = sobjs(Li)
            Dim stmp As GraphicsBlock = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(objT)
            If stmp Is Nothing Then Continue For
            '2.保存原线段信息
            If TypeOf stmp Is PolyLineBlock Then
                GetWithWidthOldLineInfoByfid(objT.ObjectID)
            Else
                GetWithWidthOldArcInfoByfid(objT.ObjectID)
            End If
        Next
        '交点分三类，他们有着不同的情况： 1.起点、终点是交点 2、中点是交点 3、含其中两个点
        OldWithWidthLineBreakByLine()
        OldWithWidthArcBreakByLine()

        NewWithHalPlyLineBreak(type, width)

    End Sub

    Private Sub ArcBreak(ByVal type As Integer)
        ' Seeds the new arc as one piece (fid -1), which alone is redrawn when nothing crosses its
        ' bounding rectangle; otherwise the seed is dropped and rebuilt from rArcs by NewArcBreak
        ' after the crossings are found.
        ReDim MidArcs(0)
        ReDim ArcSelectFids(0)
        ReDim ArcSelectTypes(0)
        ArcSelectFids(0) = -1
        ArcSelectTypes(0) = type
        '构建ARCINFO信息
        MidArcs(0).OriginPt = rArcs.OriginPt
        MidArcs(0).Radius = rArcs.Radius
        MidArcs(0).StartAngle = rArcs.StartAngle
        MidArcs(0).EndAngle = rArcs.EndAngle

        '得到弧段的外接矩形
        Dim MMbr As New MBRVar
        ' The search area is the arc's bounding rectangle from GetMbrByArc, not just its end
        ' points, so entities crossing its bulge are found.
        Dim tmp As MBRDoubleVar = OverlayClass.GetMbrByArc( _
        MidArcs(0).OriginPt, MidArcs(0).Radius, MidArcs(0).StartAngle, MidArcs(0).EndAngle)
        Dim MBRxML As MxDrawXLib.MxDrawPoint = MXCadDrawClass.MXCadDrawClass.PointDoubleToMxDrawPoint(New PointDouble(tmp.XMin, tmp.YMin))
        Dim MBRxmX As MxDrawXLib.MxDrawPoint = MXCadDrawClass.MXCadDrawClass.PointDoubleToMxDrawPoint(New PointDouble(tmp.XMax, tmp.YMax))
        Dim sobjs As List(Of MxDrawXLib.MxDrawEntity) = MxCadObj.GetEntityByCorssing(MBRxML, MBRxmX)
        If sobjs Is Nothing Then Exit Sub

        ' Clears line and arc piece arrays before recording crossing entities, so nothing from the
        ' seed step remains.
        MediPs = Nothing

        '保存原来段的数据信息

        SelectFids = Nothing
        MidArcs = Nothing
        ArcSelectFids = Nothing
        For Li As Integer = 0 To sobjs.Count - 1
            Dim objT As MxDrawXLib.MxDrawEntity = sobjs(Li)
            Dim stmp As GraphicsBlock = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(objT)
            If stmp Is Nothing Then Continue For
            If TypeOf stmp Is PolyLineBlock Then
                GetOldLineInfoByfid(objT.ObjectID)
            Else
                GetOldArcInfoByfid(objT.ObjectID)
            End If
        Next
        '交点分三类，他们有着不同的情况： 1.起点、终点是交点 2、中点是交点 3、含其中两个点
        OldLineBreakByArc()
        OldArcBreakByArc()

        ' Splits the new arc last, after the two passes above have collected the crossings in
        ' CrossPS.
        NewArcBreak(type)
    End Sub

    ''' <summary>
    ''' Width-aware ArcBreak: recorded pieces take their own LineWidth, and the new arc's pieces all
    ''' get width.
    ''' </summary>
    Private Sub ArcWithWidthBreak(ByVal type As Integer, ByVal width As Double)
        ReDim MidArcs(0)
        ReDim ArcSelectFids(0)
        ReDim ArcSelectTypes(0)
        ReDim arcWidth(0)
        ArcSelectFids(0) = -1
        ArcSelectTypes(0) = type
        arcWidth(0) = width
        '构建ARCINFO信息
        MidArcs(0).OriginPt = rArcs.OriginPt
        MidArcs(0).Radius = rArcs.Radius
        MidArcs(0).StartAngle = rArcs.StartAngle
        MidArcs(0).EndAngle = rArcs.EndAngle

        '得到弧段的外接矩形
        Dim MMbr As New MBRVar
        Dim tmp As MBRDoubleVar = OverlayClass.GetMbrByArc( _
        MidArcs(0).OriginPt, MidArcs(0).Radius, MidArcs(0).StartAngle, MidArcs(0).EndAngle)
        Dim MBRxML As MxDrawXLib.MxDrawPoint = MXCadDrawClass.MXCadDrawClass.PointDoubleToMxDrawPoint(New PointDouble(tmp.XMin, tmp.YMin))
        Dim MBRxmX As MxDrawXLib.MxDrawPoint = MXCadDrawClass.MXCadDrawClass.PointDoubleToMxDrawPoint(New PointDouble(tmp.XMax, tmp.YMax))
        Dim sobjs As List(Of MxDrawXLib.MxDrawEntity) = MxCadObj.GetEntityByCorssing(MBRxML, MBRxmX)
        If sobjs Is Nothing Then Exit Sub

        MediPs = Nothing


        SelectFids = Nothing
        MidArcs = Nothing
        ArcSelectFids = Nothing
        For Li As Integer = 0 To sobjs.Count - 1
            Dim objT As MxDrawXLib.MxDrawEntity = sobjs(Li)
            Dim stmp As GraphicsBlock = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(objT)
            If stmp Is Nothing Then Continue For
            If TypeOf stmp Is PolyLineBlock Then
                GetWithWidthOldLineInfoByfid(CType(objT.ObjectID, Integer))
            Else
                GetWithWidthOldArcInfoByfid(CType(objT.ObjectID, Integer))
            End If
        Next
        OldWithWidthLineBreakByArc()
        OldWithWidthArcBreakByArc()

        NewWithWidthArcBreak(type, width)
    End Sub
    '梁打断弯段
    Private Sub OldLineBreakByArc()
        ' Splits every existing line piece at its crossings with the new arc. An interior crossing
        ' splits the piece in two, and a crossing at an end snaps that end to the computed point.
        ' Every accepted crossing is added to CrossPS.
        If MediPs Is Nothing Then Exit Sub
        Dim li As Integer
        Dim newPs() As PointDouble = Nothing
        ' The For bound is evaluated once, so pieces appended by SaveOldLineInfo during the loop
        ' are not visited again.
        For li = 0 To MediPs.Length - 1 Step 2
            GetArcLineIntersectPt(MediPs(li), MediPs(li + 1), rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, newPs)
            If newPs Is Nothing OrElse newPs.Length = 0 Then Continue For
            ' Farthest crossing first: SaveOldLineInfo keeps the start part in place, so nearer
            ' crossings still fall on it. Line (0,0)-(10,0) with crossings at x 3 and 7 first
            ' becomes 0..7 plus 7..10, then 0..3 plus 3..7.
            SortByDistanceDesc(MediPs(li), newPs)
            For i As Integer = 0 To newPs.Length - 1
                Dim HadF, Con As Boolean
                HadF = True
                Con = True
                If IsArcLineBreak(rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, MediPs(li), MediPs(li + 1), newPs(i)) Then
                    If IsSamePoint(MediPs(li), newPs(i)) Then  '交点为起点
                        HadF = False
                    ElseIf IsSamePoint(MediPs(li + 1), newPs(i)) Then '交点为终点
                        Con = False
                    Else
                        HadF = True
                        Con = True
                    End If
                    If HadF = True AndAlso Con = True Then  '交点在内部
                        SaveOldLineInfo(li, newPs(i))
                        SaveCrossPS(newPs(i))
                    ElseIf Con = True Then '交点为起点
                        ' Crossing at the start: the piece is turned round to run from its old end
                        ' to the exact crossing point, e.g. (0,0)-(10,0) crossed at (0,0) becomes
                        ' (10,0)-(0,0) with the computed point.
                        MediPs(li) = MediPs(li + 1)
                        MediPs(li + 1) = newPs(i)
                        SaveCrossPS(newPs(i))
                    Else  '交点为终点
                        Dim n As Integer
                        n = 0
                        ' Crossing at the end: only the end is replaced by the computed point so
                        ' neighbouring pieces share exact coordinates.
                        MediPs(li + 1) = newPs(i)
                        SaveCrossPS(newPs(i))

                    End If
                Else
                    Continue For
                End If
            Next


        Next


    End Sub
    ''' <summary>
    ''' Width-aware copy of OldLineBreakByArc; split pieces inherit the width of the piece they came
    ''' from.
    ''' </summary>
    Private Sub OldWithWidthLineBreakByArc()
        If MediPs Is Nothing Then Exit Sub
        Dim li As Integer
        Dim newPs() As PointDouble = Nothing
        For li = 0 To MediPs.Length - 1 Step 2
            GetArcLineIntersectPt(MediPs(li), MediPs(li + 1), rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, newPs)
            If newPs Is Nothing OrElse newPs.Length = 0 Then Continue For
            SortByDistanceDesc(MediPs(li), newPs)
            For i As Integer = 0 To newPs.Length - 1
                Dim HadF, Con As Boolean
                HadF = True
                Con = True
                If IsArcLineBreak(rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, MediPs(li), MediPs(li + 1), newPs(i)) Then
                    If IsSamePoint(MediPs(li), newPs(i)) Then  '交点为起点
                        HadF = False
                    ElseIf IsSamePoint(MediPs(li + 1), newPs(i)) Then '交点为终点
                        Con = False
                    Else
                        HadF = True
                        Con = True
                    End If
                    If HadF = True AndAlso Con = True Then  '交点在内部
                        SaveWithWidthOldLineInfo(li, newPs(i))
                        SaveCrossPS(newPs(i))
                    ElseIf Con = True Then '交点为起点
                        MediPs(li) = MediPs(li + 1)
                        MediPs(li + 1) = newPs(i)
                        SaveCrossPS(newPs(i))
                    Else  '交点为终点
                        Dim n As Integer
                        n = 0
                        MediPs(li + 1) = newPs(i)
                        SaveCrossPS(newPs(i))

                    End If
                Else
                    Continue For
                End If
            Next


        Next


    End Sub
    '弯段打断弯段
    Private Sub OldArcBreakByArc()
        ' Splits every existing arc piece at its crossings with the new arc. A crossing at an arc
        ' end is only recorded, and an interior crossing within the piece's angle range splits it.
        ' Crossings are processed farthest along the arc first, for the same reason as on lines.
        If MidArcs Is Nothing Then Exit Sub
        Dim newPs() As PointDouble = Nothing
        For li As Integer = 0 To MidArcs.Length - 1
            GetTowArcIntersectPt( _
                rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, _
                MidArcs(li).OriginPt, MidArcs(li).Radius, MidArcs(li).StartAngle, MidArcs(li).EndAngle, newPs)
            If newPs Is Nothing Then Continue For
            ' Sorting by sweep from the piece's start, largest first, keeps each next crossing
            ' inside the shrinking first part: 300..420 crossed at 330 and 390 is cut at 390, then
            ' at 330.
            SortBySweepDesc(MidArcs(li).OriginPt, MidArcs(li).StartAngle, newPs)
            Dim pts() As PointDouble = Nothing
            GetArcTowPs(MidArcs(li).OriginPt, MidArcs(li).Radius, MidArcs(li).StartAngle, MidArcs(li).EndAngle, pts)
            For n As Integer = 0 To newPs.Length - 1
                '对所有的交点进行判定
                If IsArcArcBreak( _
                        rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, _
                        MidArcs(li).OriginPt, MidArcs(li).Radius, MidArcs(li).StartAngle, MidArcs(li).EndAngle, newPs(n)) Then
                    If IsSamePoint(pts(0), newPs(n)) Or IsSamePoint(pts(1), newPs(n)) Then
                        SaveCrossPS(newPs(n))
                    Else
                        Dim crossAngle As Double = GetLineAngle(newPs(n), MidArcs(li).OriginPt)
                        If MidArcs(li).EndAngle > 360 Then
                            ' For a piece passing 0 degrees, angles below its start are lifted by
                            ' 360: on 300..420 a crossing at 30 becomes 390 and counts as inside.
                            If crossAngle < MidArcs(li).StartAngle Then crossAngle += 360
                        End If
                        If crossAngle > MidArcs(li).EndAngle OrElse crossAngle < MidArcs(li).StartAngle Then
                        Else
                            SaveOldArcInfo(li, newPs(n))
                            SaveCrossPS(newPs(n))
                        End If
                    End If

                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Width-aware copy of OldArcBreakByArc; split pieces inherit arcWidth of their source.
    ''' </summary>
    Private Sub OldWithWidthArcBreakByArc()
        If MidArcs Is Nothing Then Exit Sub
        Dim newPs() As PointDouble = Nothing
        For li As Integer = 0 To MidArcs.Length - 1
            GetTowArcIntersectPt( _
                rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, _
                MidArcs(li).OriginPt, MidArcs(li).Radius, MidArcs(li).StartAngle, MidArcs(li).EndAngle, newPs)
            If newPs Is Nothing Then Continue For
            SortBySweepDesc(MidArcs(li).OriginPt, MidArcs(li).StartAngle, newPs)
            Dim pts() As PointDouble = Nothing
            GetArcTowPs(MidArcs(li).OriginPt, MidArcs(li).Radius, MidArcs(li).StartAngle, MidArcs(li).EndAngle, pts)
            For n As Integer = 0 To newPs.Length - 1
                '对所有的交点进行判定
                If IsArcArcBreak( _
                        rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, _
                        MidArcs(li).OriginPt, MidArcs(li).Radius, MidArcs(li).StartAngle, MidArcs(li).EndAngle, newPs(n)) Then
                    If IsSamePoint(pts(0), newPs(n)) Or IsSamePoint(pts(1), newPs(n)) Then
                        SaveCrossPS(newPs(n))
                    Else
                        Dim crossAngle As Double = GetLineAngle(newPs(n), MidArcs(li).OriginPt)
                        If MidArcs(li).EndAngle > 360 Then
                            If crossAngle < MidArcs(li).StartAngle Then crossAngle += 360
                        End If
                        If crossAngle > MidArcs(li).EndAngle OrElse crossAngle < MidArcs(li).StartAngle Then
                        Else
                            SaveWithWidthOldArcInfo(li, newPs(n))
                            SaveCrossPS(newPs(n))
                        End If
                    End If

                End If
            Next
        Next
    End Sub
    '梁打断直段
    Private Sub OldLineBreakByLine()
        ' Splits every existing line piece at its single crossing with the new line. A crossing at
        ' a piece end is only recorded, since that piece needs no cut.
        If MediPs Is Nothing Then Exit Sub
        Dim NewPD As New PointDouble
        NewPD = Nothing
        For li As Integer = 0 To MediPs.Length - 1 Step 2
            NewPD = GetTowLineIntersecPt(rPS(0), rPS(1), MediPs(li), MediPs(li + 1))
            ' Parallel or non-meeting lines give no point from GetTowLineIntersecPt and are
            ' skipped.
            If IsPtDblNothing(NewPD) Then Continue For
            If IsLineLineBreak(rPS(0), rPS(1), MediPs(li), MediPs(li + 1), NewPD) Then
                If IsSamePoint(MediPs(li + 1), NewPD) Or IsSamePoint(MediPs(li), NewPD) Then
                    '仅改变点的坐标就行了
                    SaveCrossPS(NewPD)
                Else
                    SaveOldLineInfo(li, NewPD)
                    SaveCrossPS(NewPD)
                End If

            Else
                Continue For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Width-aware copy of OldLineBreakByLine.
    ''' </summary>
    Private Sub OldWithWidthLineBreakByLine()
        If MediPs Is Nothing Then Exit Sub
        Dim NewPD As New PointDouble
        NewPD = Nothing
        For li As Integer = 0 To MediPs.Length - 1 Step 2
            NewPD = GetTowLineIntersecPt(rPS(0), rPS(1), MediPs(li), MediPs(li + 1))
            If IsPtDblNothing(NewPD) Then Continue For
            If IsLineLineBreak(rPS(0), rPS(1), MediPs(li), MediPs(li + 1), NewPD) Then
                If IsSamePoint(MediPs(li + 1), NewPD) Or IsSamePoint(MediPs(li), NewPD) Then
                    '仅改变点的坐标就行了
                    SaveCrossPS(NewPD)
                Else
                    SaveWithWidthOldLineInfo(li, NewPD)
                    SaveCrossPS(NewPD)
                End If

            Else
                Continue For
            End If
        Next
    End Sub
    '弯段打断直段
    Private Sub OldArcBreakByLine()
        ' Splits every existing arc piece at its crossings with the new line. FB and LB say
        ' whether the first and second intersection points are valid breaks. The cases then
        ' separate crossings at arc ends, which only snap that end, from interior ones, which
        ' split the arc once or, for two interior points, twice.
        If MidArcs Is Nothing Then Exit Sub
        Dim newPs() As PointDouble = Nothing
        For i As Integer = 0 To MidArcs.Length - 1
            GetArcLineIntersectPt( _
                rPS(0), rPS(1), MidArcs(i).OriginPt, MidArcs(i).Radius, _
                MidArcs(i).StartAngle, MidArcs(i).EndAngle, newPs)
            If newPs Is Nothing Then Continue For
            Dim FB As Boolean = False
            Dim LB As Boolean = False
            ' A single point means the line touches the circle, so only FB can be set.
            If newPs.Length = 1 Then '切线了
                FB = IsArcLineBreak(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, rPS(0), rPS(1), newPs(0))

            Else

                ' Two coinciding points are treated as one touching point.
                If IsSamePoint(newPs(0), newPs(1)) Then
                    FB = IsArcLineBreak(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, rPS(0), rPS(1), newPs(0))
                    LB = False
                Else
                    FB = IsArcLineBreak(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, rPS(0), rPS(1), newPs(0))
                    LB = IsArcLineBreak(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, rPS(0), rPS(1), newPs(1))
                End If
            End If
            '打断的情况 
            '1、起点、终点是交点 
            '2、中点是交点 
            '  2.1 一个交点
            '  2.2 两个交点
            '3、其中一个点、两个交点   
            If FB AndAlso LB Then
                Dim arcEnds() As PointDouble = New PointDouble(1) {}
                GetArcTowPs(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, arcEnds)
                Dim st1, ed1 As PointDouble
                st1 = arcEnds(0)
                ed1 = arcEnds(1)
                ' With both points valid and one at an arc end, only the other point can split the
                ' arc; when both sit on the two ends there is nothing to cut.
                If IsSamePoint(ed1, newPs(0)) Then   '终点 与 交点 相等 
                    If IsSamePoint(st1, newPs(1)) Then Continue For '起点也相等
                    Dim crossAngle As Double = GetLineAngle(newPs(1), MidArcs(i).OriginPt)
                    If crossAngle > MidArcs(i).EndAngle Then
                        Continue For
                    Else
                        SaveOldArcInfo(i, newPs(1))
                        SaveCrossPS(newPs(1))
                    End If
                ElseIf IsSamePoint(st1, newPs(0)) Then '交点 与起点相等
                    If IsSamePoint(ed1, newPs(1)) Then '终点也相等 
                        Continue For
                    Else
                        Dim crossAngle As Double = GetLineAngle(newPs(1), MidArcs(i).OriginPt)
                        If crossAngle > MidArcs(i).EndAngle Then
                            Continue For
                        Else
                            SaveOldArcInfo(i, newPs(1))
                            SaveCrossPS(newPs(1))
                        End If
                    End If
                ElseIf IsSamePoint(ed1, newPs(1)) Then '两交点 其中一个点 是终点
                    Dim crossAngle As Double = GetLineAngle(newPs(0), MidArcs(i).OriginPt)
                    If crossAngle > MidArcs(i).EndAngle Then
                        Continue For
                    Else
                        SaveOldArcInfo(i, newPs(0))
                        SaveCrossPS(newPs(0))
                    End If
                ElseIf IsSamePoint(st1, newPs(1)) Then '中一个点 是起点
                    Dim crossAngle As Double = GetLineAngle(newPs(0), MidArcs(i).OriginPt)
                    If crossAngle > MidArcs(i).EndAngle Then
                        Continue For
                    Else
                        SaveOldArcInfo(i, newPs(0))
                        SaveCrossPS(newPs(0))
                    End If
                Else
                    '不相等的情况下  对交点进行检测  是否在弧段上 
                    '这里仅存在部分在弧段上  有一个部分在圆弧上
                    Dim crossAngle As Double = GetLineAngle(newPs(0), MidArcs(i).OriginPt)
                    ' Both points are interior, so the arc is split into three pieces in one step
                    ' by the two-point SaveOldArcInfo.
                    Dim crossAngle2 As Double = GetLineAngle(newPs(1), MidArcs(i).OriginPt)
                    If crossAngle > MidArcs(i).EndAngle Then Continue For
                    If crossAngle2 > MidArcs(i).EndAngle Then Continue For
                    SaveOldArcInfo(i, newPs(0), newPs(1))
                    SaveCrossPS(newPs(0))
                    SaveCrossPS(newPs(1))

                End If

            ElseIf FB Then
                Dim arcEnds() As PointDouble = New PointDouble(1) {}
                GetArcTowPs(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, arcEnds)
                Dim st1, ed1 As PointDouble
                st1 = arcEnds(0)
                ed1 = arcEnds(1)
                ' A single crossing at the arc end snaps the end angle to it, lifted by 360 if it
                ' would fall below the start, e.g. start 300 and crossing at 0 give 360.
                If IsSamePoint(ed1, newPs(0)) Then  '相等
                    MidArcs(i).EndAngle = GetLineAngle(newPs(0), MidArcs(i).OriginPt)
                    If MidArcs(i).StartAngle > MidArcs(i).EndAngle Then MidArcs(i).EndAngle += 360
                    SaveCrossPS(newPs(0))
                ElseIf IsSamePoint(st1, newPs(0)) Then
                    ' A single crossing at the arc start replaces the start angle directly.
                    MidArcs(i).StartAngle = GetLineAngle(newPs(0), MidArcs(i).OriginPt)
                    SaveCrossPS(newPs(0))
                Else
                    Dim crossAngle As Double = GetLineAngle(newPs(0), MidArcs(i).OriginPt)
                    If crossAngle > MidArcs(i).EndAngle Then
                        Continue For
                    Else
                        SaveOldArcInfo(i, newPs(0))
                        SaveCrossPS(newPs(0))
                    End If
                End If
            ElseIf LB Then
                Dim arcEnds() As PointDouble = New PointDouble(1) {}
                GetArcTowPs(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, arcEnds)
                Dim st1, ed1 As PointDouble
                st1 = arcEnds(0)
                ed1 = arcEnds(1)
                If IsSamePoint(ed1, newPs(1)) Then  '相等
                    MidArcs(i).EndAngle = GetLineAngle(newPs(1), MidArcs(i).OriginPt)
                    If MidArcs(i).StartAngle > MidArcs(i).EndAngle Then MidArcs(i).EndAngle += 360
                    SaveCrossPS(newPs(1))
                ElseIf IsSamePoint(st1, newPs(1)) Then
                    MidArcs(i).StartAngle = GetLineAngle(newPs(1), MidArcs(i).OriginPt)
                    SaveCrossPS(newPs(1))
                Else
                    Dim crossAngle As Double = GetLineAngle(newPs(1), MidArcs(i).OriginPt)
                    If crossAngle > MidArcs(i).EndAngle Then
                        Continue For
                    Else
                        SaveOldArcInfo(i, newPs(1))
                        SaveCrossPS(newPs(1))
                    End If
                End If
            Else
                Continue For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Width-aware copy of OldArcBreakByLine; split pieces inherit arcWidth of their source.
    ''' </summary>
    Private Sub OldWithWidthArcBreakByLine()
        If MidArcs Is Nothing Then Exit Sub
        Dim newPs() As PointDouble = Nothing
        For i As Integer = 0 To MidArcs.Length - 1
            GetArcLineIntersectPt( _
                rPS(0), rPS(1), MidArcs(i).OriginPt, MidArcs(i).Radius, _
                MidArcs(i).StartAngle, MidArcs(i).EndAngle, newPs)
            If newPs Is Nothing Then Continue For
            Dim FB As Boolean = False
            Dim LB As Boolean = False
            If newPs.Length = 1 Then '切线了
                FB = IsArcLineBreak(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, rPS(0), rPS(1), newPs(0))

            Else

                If IsSamePoint(newPs(0), newPs(1)) Then
                    FB = IsArcLineBreak(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, rPS(0), rPS(1), newPs(0))
                    LB = False
                Else
                    FB = IsArcLineBreak(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, rPS(0), rPS(1), newPs(0))
                    LB = IsArcLineBreak(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, rPS(0), rPS(1), newPs(1))
                End If
            End If
            '打断的情况 
            '1、起点、终点是交点 
            '2、中点是交点 
            '  2.1 一个交点
            '  2.2 两个交点
            '3、其中一个点、两个交点   
            If FB AndAlso LB Then
                Dim arcEnds() As PointDouble = New PointDouble(1) {}
                GetArcTowPs(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, arcEnds)
                Dim st1, ed1 As PointDouble
                st1 = arcEnds(0)
                ed1 = arcEnds(1)
                If IsSamePoint(ed1, newPs(0)) Then   '终点 与 交点 相等 
                    If IsSamePoint(st1, newPs(1)) Then Continue For '起点也相等
                    Dim crossAngle As Double = GetLineAngle(newPs(1), MidArcs(i).OriginPt)
                    If crossAngle > MidArcs(i).EndAngle Then
                        Continue For
                    Else
                        SaveWithWidthOldArcInfo(i, newPs(1))
                        SaveCrossPS(newPs(1))
                    End If
                ElseIf IsSamePoint(st1, newPs(0)) Then '交点 与起点相等
                    If IsSamePoint(ed1, newPs(1)) Then '终点也相等 
                        Continue For
                    Else
                        Dim crossAngle As Double = GetLineAngle(newPs(1), MidArcs(i).OriginPt)
                        If crossAngle > MidArcs(i).EndAngle Then
                            Continue For
                        Else
                            SaveWithWidthOldArcInfo(i, newPs(1))
                            SaveCrossPS(newPs(1))
                        End If
                    End If
                ElseIf IsSamePoint(ed1, newPs(1)) Then '两交点 其中一个点 是终点
                    Dim crossAngle As Double = GetLineAngle(newPs(0), MidArcs(i).OriginPt)
                    If crossAngle > MidArcs(i).EndAngle Then
                        Continue For
                    Else
                        SaveWithWidthOldArcInfo(i, newPs(0))
                        SaveCrossPS(newPs(0))
                    End If
                ElseIf IsSamePoint(st1, newPs(1)) Then '中一个点 是起点
                    Dim crossAngle As Double = GetLineAngle(newPs(0), MidArcs(i).OriginPt)
                    If crossAngle > MidArcs(i).EndAngle Then
                        Continue For
                    Else
                        SaveWithWidthOldArcInfo(i, newPs(0))
                        SaveCrossPS(newPs(0))
                    End If
                Else
                    '不相等的情况下  对交点进行检测  是否在弧段上 
                    '这里仅存在部分在弧段上  有一个部分在圆弧上
                    Dim crossAngle As Double = GetLineAngle(newPs(0), MidArcs(i).OriginPt)
                    Dim crossAngle2 As Double = GetLineAngle(newPs(1), MidArcs(i).OriginPt)
                    If crossAngle > MidArcs(i).EndAngle Then Continue For
                    If crossAngle2 > MidArcs(i).EndAngle Then Continue For
                    SaveWithWidthOldArcInfo(i, newPs(0), newPs(1))
                    SaveCrossPS(newPs(0))
                    SaveCrossPS(newPs(1))

                End If

            ElseIf FB Then
                Dim arcEnds() As PointDouble = New PointDouble(1) {}
                GetArcTowPs(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, arcEnds)
                Dim st1, ed1 As PointDouble
                st1 = arcEnds(0)
                ed1 = arcEnds(1)
                If IsSamePoint(ed1, newPs(0)) Then  '相等
                    MidArcs(i).EndAngle = GetLineAngle(newPs(0), MidArcs(i).OriginPt)
                    If MidArcs(i).StartAngle > MidArcs(i).EndAngle Then MidArcs(i).EndAngle += 360
                    SaveCrossPS(newPs(0))
                ElseIf IsSamePoint(st1, newPs(0)) Then
                    MidArcs(i).StartAngle = GetLineAngle(newPs(0), MidArcs(i).OriginPt)
                    SaveCrossPS(newPs(0))
                Else
                    Dim crossAngle As Double = GetLineAngle(newPs(0), MidArcs(i).OriginPt)
                    If crossAngle > MidArcs(i).EndAngle Then
                        Continue For
                    Else
                        SaveWithWidthOldArcInfo(i, newPs(0))
                        SaveCrossPS(newPs(0))
                    End If
                End If
            ElseIf LB Then
                Dim arcEnds() As PointDouble = New PointDouble(1) {}
                GetArcTowPs(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, arcEnds)
                Dim st1, ed1 As PointDouble
                st1 = arcEnds(0)
                ed1 = arcEnds(1)
                If IsSamePoint(ed1, newPs(1)) Then  '相等
                    MidArcs(i).EndAngle = GetLineAngle(newPs(1), MidArcs(i).OriginPt)
                    If MidArcs(i).StartAngle > MidArcs(i).EndAngle Then MidArcs(i).EndAngle += 360
                    SaveCrossPS(newPs(1))
                ElseIf IsSamePoint(st1, newPs(1)) Then
                    MidArcs(i).StartAngle = GetLineAngle(newPs(1), MidArcs(i).OriginPt)
                    SaveCrossPS(newPs(1))
                Else
                    Dim crossAngle As Double = GetLineAngle(newPs(1), MidArcs(i).OriginPt)
                    If crossAngle > MidArcs(i).EndAngle Then
                        Continue For
                    Else
                        SaveWithWidthOldArcInfo(i, newPs(1))
                        SaveCrossPS(newPs(1))
                    End If
                End If
            Else
                Continue For
            End If
        Next
    End Sub
    '内部函数

    Private Sub CalNewLineInfo(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal type As Integer)
        ' Appends one piece of the new line with fid -1, growing all three parallel arrays
        ' together so MediPs keeps two entries per piece.
        If MediPs Is Nothing Then
            ReDim MediPs(1)
            ReDim SelectFids(0)
            ReDim SelectTypes(0)
        Else
            ReDim Preserve MediPs(MediPs.Length + 1)
            ReDim Preserve SelectFids(SelectFids.Length)
            ReDim Preserve SelectTypes(SelectTypes.Length)
        End If
        SelectFids(SelectFids.Length - 1) = -1
        SelectTypes(SelectTypes.Length - 1) = type
        MediPs(MediPs.Length - 2) = pt1
        MediPs(MediPs.Length - 1) = pt2
    End Sub
    Private Sub CalWithWidthNewLineInfo(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal type As Integer, ByVal width As Double)
        ' Width-aware CalNewLineInfo, also growing lineWidth in step.
        If MediPs Is Nothing Then
            ReDim MediPs(1)
            ReDim SelectFids(0)
            ReDim SelectTypes(0)
            ReDim lineWidth(0)
        Else
            ReDim Preserve MediPs(MediPs.Length + 1)
            ReDim Preserve SelectFids(SelectFids.Length)
            ReDim Preserve SelectTypes(SelectTypes.Length)
            ReDim Preserve lineWidth(lineWidth.Length)
        End If
        SelectFids(SelectFids.Length - 1) = -1
        SelectTypes(SelectTypes.Length - 1) = type
        lineWidth(lineWidth.Length - 1) = width
        MediPs(MediPs.Length - 2) = pt1
        MediPs(MediPs.Length - 1) = pt2
    End Sub
    Private Sub CalNewArcInfo(ByVal OriginPt As PointDouble, ByVal Radius As Double, _
                              ByVal StartAngle As Double, ByVal EndAngle As Double, ByVal type As Integer)
        ' Appends one piece of the new arc with fid -1; all arc arrays grow together so index i
        ' keeps referring to one piece.
        If MidArcs Is Nothing Then
            ReDim MidArcs(0)
            ReDim ArcSelectFids(0)
            ReDim ArcSelectTypes(0)
        Else
            ReDim Preserve MidArcs(MidArcs.Length)
            ReDim Preserve ArcSelectFids(ArcSelectFids.Length)
            ReDim Preserve ArcSelectTypes(ArcSelectTypes.Length)
        End If
        ArcSelectFids(ArcSelectFids.Length - 1) = -1
        ArcSelectTypes(ArcSelectTypes.Length - 1) = type
        MidArcs(MidArcs.Length - 1).OriginPt = OriginPt
        MidArcs(MidArcs.Length - 1).Radius = Radius
        MidArcs(MidArcs.Length - 1).StartAngle = StartAngle
        MidArcs(MidArcs.Length - 1).EndAngle = EndAngle
    End Sub

    Private Sub CalWithWidthNewArcInfo(ByVal OriginPt As PointDouble, ByVal Radius As Double, _
                              ByVal StartAngle As Double, ByVal EndAngle As Double, ByVal type As Integer, ByVal width As Double)
        ' Width-aware CalNewArcInfo, also growing arcWidth in step.
        If MidArcs Is Nothing Then
            ReDim MidArcs(0)
            ReDim ArcSelectFids(0)
            ReDim ArcSelectTypes(0)
            ReDim arcWidth(0)
        Else
            ReDim Preserve MidArcs(MidArcs.Length)
            ReDim Preserve ArcSelectFids(ArcSelectFids.Length)
            ReDim Preserve ArcSelectTypes(ArcSelectTypes.Length)
            ReDim Preserve arcWidth(arcWidth.Length)
        End If
        ArcSelectFids(ArcSelectFids.Length - 1) = -1
        ArcSelectTypes(ArcSelectTypes.Length - 1) = type
        arcWidth(arcWidth.Length - 1) = width
        MidArcs(MidArcs.Length - 1).OriginPt = OriginPt
        MidArcs(MidArcs.Length - 1).Radius = Radius
        MidArcs(MidArcs.Length - 1).StartAngle = StartAngle
        MidArcs(MidArcs.Length - 1).EndAngle = EndAngle
    End Sub
    Private Sub GetOldArcInfoByfid(ByVal fid As Long)
        ' Records an existing arc by id and type. Its geometry is rebuilt from the converted
        ' block: centre and radius from the bounding rectangle, angles swapped and mirrored as 360
        ' minus each.
        Dim type As Integer = MxCadObj.GetEntityType(fid)
        If MidArcs Is Nothing Then
            ReDim MidArcs(0)
            ReDim ArcSelectFids(0)
            ReDim ArcSelectTypes(0)
        Else
            ReDim Preserve MidArcs(MidArcs.Length)
            ReDim Preserve ArcSelectFids(ArcSelectFids.Length)
            ReDim Preserve ArcSelectTypes(ArcSelectTypes.Length)
        End If
        ArcSelectFids(ArcSelectFids.Length - 1) = fid
        ArcSelectTypes(ArcSelectTypes.Length - 1) = type
        '换成ARC形式 然后 获取实体 
        Dim objT As MxDrawXLib.MxDrawEntity = MxCadObj.EntityIdToEntity(fid)
        Dim stmp As GraphicsBlock = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(objT)
        ' The caller sends here every converted entity that is not a polyline, so the entity is
        ' expected to convert to an ArcBlock.
        Dim aobj As ArcBlock = stmp
        MidArcs(MidArcs.Length - 1).OriginPt = GetOriginPtByMbr(aobj.DblMbr)
        MidArcs(MidArcs.Length - 1).Radius = GetRadiusByMbr(aobj.DblMbr)
        MidArcs(MidArcs.Length - 1).StartAngle = 360 - aobj.EndAng
        MidArcs(MidArcs.Length - 1).EndAngle = 360 - aobj.StartAng
    End Sub
    Private Sub GetWithWidthOldArcInfoByfid(ByVal fid As Integer)
        ' Width-aware GetOldArcInfoByfid; width is the LineWidth property parsed as a number, 0
        ' when missing or not numeric.
        Dim type As Integer = MxCadObj.GetEntityType(fid)
        If MidArcs Is Nothing Then
            ReDim MidArcs(0)
            ReDim ArcSelectFids(0)
            ReDim ArcSelectTypes(0)
            ReDim arcWidth(0)
        Else
            ReDim Preserve MidArcs(MidArcs.Length)
            ReDim Preserve ArcSelectFids(ArcSelectFids.Length)
            ReDim Preserve ArcSelectTypes(ArcSelectTypes.Length)
            ReDim Preserve arcWidth(arcWidth.Length)
        End If
        ArcSelectFids(ArcSelectFids.Length - 1) = fid
        ArcSelectTypes(ArcSelectTypes.Length - 1) = type
        Dim width As Double = 0
        Dim s As String = MxCadObj.GetEntityProperty(fid, "LineWidth", 1)
        If s IsNot Nothing Then
            If IsNumeric(s) Then width = CType(s, Double)
        End If
        arcWidth(arcWidth.Length - 1) = width
        '换成ARC形式 然后 获取实体 
        Dim objT As MxDrawXLib.MxDrawEntity = MxCadObj.EntityIdToEntity(fid)
        Dim stmp As GraphicsBlock = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(objT)
        Dim aobj As ArcBlock = stmp
        MidArcs(MidArcs.Length - 1).OriginPt = GetOriginPtByMbr(aobj.DblMbr)
        MidArcs(MidArcs.Length - 1).Radius = GetRadiusByMbr(aobj.DblMbr)
        MidArcs(MidArcs.Length - 1).StartAngle = 360 - aobj.EndAng
        MidArcs(MidArcs.Length - 1).EndAngle = 360 - aobj.StartAng
    End Sub
    Private Sub GetOldLineInfoByfid(ByVal fid As Long)
        ' Records an existing line by id and type; GetBegEndPoint writes its two end points
        ' straight into the two new MediPs slots.
        Dim type As Integer = MxCadObj.GetEntityType(fid)
        If MediPs Is Nothing Then
            ReDim MediPs(1)
            ReDim SelectFids(0)
            ReDim SelectTypes(0)
        Else
            ReDim Preserve MediPs(MediPs.Length + 1)
            ReDim Preserve SelectFids(SelectFids.Length)
            ReDim Preserve SelectTypes(SelectTypes.Length)
        End If
        SelectFids(SelectFids.Length - 1) = fid
        SelectTypes(SelectTypes.Length - 1) = type
        Dim objT As MxDrawXLib.MxDrawEntity = MxCadObj.EntityIdToEntity(fid)
        Dim stmp As GraphicsBlock = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(objT)
        stmp.GetBegEndPoint(MediPs(MediPs.Length - 2), MediPs(MediPs.Length - 1))
    End Sub
    Private Sub GetWithWidthOldLineInfoByfid(ByVal fid As Integer)
        ' Width-aware GetOldLineInfoByfid, storing the parsed LineWidth or 0.
        Dim type As Integer = MxCadObj.GetEntityType(fid)
        If MediPs Is Nothing Then
            ReDim MediPs(1)
            ReDim SelectFids(0)
            ReDim SelectTypes(0)
            ReDim lineWidth(0)
        Else
            ReDim Preserve MediPs(MediPs.Length + 1)
            ReDim Preserve SelectFids(SelectFids.Length)
            ReDim Preserve SelectTypes(SelectTypes.Length)
            ReDim Preserve lineWidth(lineWidth.Length)
        End If
        SelectFids(SelectFids.Length - 1) = fid
        SelectTypes(SelectTypes.Length - 1) = type
        Dim width As Double = 0
        Dim s As String = MxCadObj.GetEntityProperty(fid, "LineWidth", 1)
        If s IsNot Nothing Then
            If IsNumeric(s) Then width = CType(s, Double)
        End If
        lineWidth(lineWidth.Length - 1) = width
        Dim objT As MxDrawXLib.MxDrawEntity = MxCadObj.EntityIdToEntity(fid)
        Dim stmp As GraphicsBlock = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(objT)
        stmp.GetBegEndPoint(MediPs(MediPs.Length - 2), MediPs(MediPs.Length - 1))
    End Sub
    ''' <summary>
    ''' Splits the line piece starting at MediPs(index) at Crosspt. The piece keeps its start and
    ''' ends at the crossing, and a new piece with the same fid and type runs from the old end to
    ''' the crossing. (0,0)-(10,0) cut at (4,0) gives (0,0)-(4,0) and (10,0)-(4,0).
    ''' </summary>
    Private Sub SaveOldLineInfo(ByVal index As Integer, ByVal Crosspt As PointDouble)
        ReDim Preserve SelectFids(SelectFids.Length)
        ReDim Preserve SelectTypes(SelectTypes.Length)
        ReDim Preserve MediPs(MediPs.Length + 1)

        ' index is a MediPs position and always even here, since callers step by 2, so index / 2
        ' is the whole piece number: 6 gives 3.
        SelectFids(SelectFids.Length - 1) = SelectFids(index / 2)
        SelectTypes(SelectTypes.Length - 1) = SelectTypes(index / 2)


        MediPs(MediPs.Length - 2) = MediPs(index + 1)
        MediPs(MediPs.Length - 1) = Crosspt
        MediPs(index + 1) = Crosspt
    End Sub
    ''' <summary>
    ''' Width-aware SaveOldLineInfo; the new piece copies the width of piece index / 2.
    ''' </summary>
    Private Sub SaveWithWidthOldLineInfo(ByVal index As Integer, ByVal Crosspt As PointDouble)
        ReDim Preserve SelectFids(SelectFids.Length)
        ReDim Preserve SelectTypes(SelectTypes.Length)
        ReDim Preserve lineWidth(lineWidth.Length)
        ReDim Preserve MediPs(MediPs.Length + 1)

        SelectFids(SelectFids.Length - 1) = SelectFids(index / 2)
        SelectTypes(SelectTypes.Length - 1) = SelectTypes(index / 2)
        lineWidth(lineWidth.Length - 1) = lineWidth(index / 2)


        MediPs(MediPs.Length - 2) = MediPs(index + 1)
        MediPs(MediPs.Length - 1) = Crosspt
        MediPs(index + 1) = Crosspt
    End Sub
    ''' <summary>
    ''' Splits arc piece index at Crosspt: the piece now ends at the crossing angle, and a new piece
    ''' with the same fid and type runs from that angle to the old end.
    ''' </summary>
    Private Sub SaveOldArcInfo(ByVal index As Integer, ByVal Crosspt As PointDouble)
        ReDim Preserve ArcSelectFids(ArcSelectFids.Length)
        ReDim Preserve ArcSelectTypes(ArcSelectTypes.Length)
        ReDim Preserve MidArcs(MidArcs.Length)
        ArcSelectFids(ArcSelectFids.Length - 1) = ArcSelectFids(index)
        ArcSelectTypes(ArcSelectTypes.Length - 1) = ArcSelectTypes(index)

        MidArcs(MidArcs.Length - 1).OriginPt = MidArcs(index).OriginPt
        MidArcs(MidArcs.Length - 1).Radius = MidArcs(index).Radius
        Dim newAngle As Double = GetLineAngle(Crosspt, MidArcs(index).OriginPt)
        ' For a piece passing 0 degrees the crossing angle is lifted into its range: on 300..420 a
        ' crossing at 30 becomes 390, giving 300..390 and 390..420.
        If MidArcs(index).EndAngle > 360 Then
            If newAngle < MidArcs(index).StartAngle Then
                If newAngle + 360 < MidArcs(index).EndAngle Then
                    newAngle += 360
                End If
            End If
        End If
        MidArcs(MidArcs.Length - 1).StartAngle = newAngle
        MidArcs(MidArcs.Length - 1).EndAngle = MidArcs(index).EndAngle
        MidArcs(index).EndAngle = newAngle
    End Sub
    ''' <summary>
    ''' Width-aware SaveOldArcInfo; the new piece copies arcWidth(index).
    ''' </summary>
    Private Sub SaveWithWidthOldArcInfo(ByVal index As Integer, ByVal Crosspt As PointDouble)
        ReDim Preserve ArcSelectFids(ArcSelectFids.Length)
        ReDim Preserve ArcSelectTypes(ArcSelectTypes.Length)
        ReDim Preserve arcWidth(arcWidth.Length)
        ReDim Preserve MidArcs(MidArcs.Length)
        ArcSelectFids(ArcSelectFids.Length - 1) = ArcSelectFids(index)
        ArcSelectTypes(ArcSelectTypes.Length - 1) = ArcSelectTypes(index)
        arcWidth(arcWidth.Length - 1) = arcWidth(index)

        MidArcs(MidArcs.Length - 1).OriginPt = MidArcs(index).OriginPt
        MidArcs(MidArcs.Length - 1).Radius = MidArcs(index).Radius
        Dim newAngle As Double = GetLineAngle(Crosspt, MidArcs(index).OriginPt)
        If MidArcs(index).EndAngle > 360 Then
            If newAngle < MidArcs(index).StartAngle Then
                If newAngle + 360 < MidArcs(index).EndAngle Then
                    newAngle += 360
                End If
            End If
        End If
        MidArcs(MidArcs.Length - 1).StartAngle = newAngle
        MidArcs(MidArcs.Length - 1).EndAngle = MidArcs(index).EndAngle
        MidArcs(index).EndAngle = newAngle
    End Sub

    ''' <summary>
    ''' Splits arc piece index at two crossings into three pieces sharing its fid and type. The
    ''' angles are ordered first, so arc 0..180 crossed at 120 and 60 becomes 0..60, a middle piece
    ''' 60..120 and a tail 120..180.
    ''' </summary>
    Private Sub SaveOldArcInfo(ByVal index As Integer, ByVal Crosspt1 As PointDouble, ByVal CrossPt2 As PointDouble)
        ReDim Preserve ArcSelectFids(ArcSelectFids.Length + 1)
        ReDim Preserve ArcSelectTypes(ArcSelectTypes.Length + 1)
        ReDim Preserve MidArcs(MidArcs.Length + 1)
        ArcSelectFids(ArcSelectFids.Length - 2) = ArcSelectFids(index)
        ArcSelectTypes(ArcSelectTypes.Length - 2) = ArcSelectTypes(index)

        ArcSelectFids(ArcSelectFids.Length - 1) = ArcSelectFids(index)
        ArcSelectTypes(ArcSelectTypes.Length - 1) = ArcSelectTypes(index)

        MidArcs(MidArcs.Length - 2).OriginPt = MidArcs(index).OriginPt
        MidArcs(MidArcs.Length - 2).Radius = MidArcs(index).Radius

        MidArcs(MidArcs.Length - 1).OriginPt = MidArcs(index).OriginPt
        MidArcs(MidArcs.Length - 1).Radius = MidArcs(index).Radius

        Dim newAngle1 As Double = GetLineAngle(Crosspt1, MidArcs(index).OriginPt)
        Dim newAngle2 As Double = GetLineAngle(CrossPt2, MidArcs(index).OriginPt)

        ' On a piece passing 0 degrees, both angles below the start are lifted by 360 before
        ' ordering, so they compare on the piece's own scale.
        If MidArcs(index).EndAngle > 360 Then
            If newAngle1 < MidArcs(index).StartAngle Then
                newAngle1 += 360
            End If
            If newAngle2 < MidArcs(index).StartAngle Then
                newAngle2 += 360
            End If
        End If
        If newAngle1 > newAngle2 Then
            MidArcs(MidArcs.Length - 2).StartAngle = newAngle2
            MidArcs(MidArcs.Length - 2).EndAngle = newAngle1

            MidArcs(MidArcs.Length - 1).StartAngle = newAngle1
            MidArcs(MidArcs.Length - 1).EndAngle = MidArcs(index).EndAngle
            MidArcs(index).EndAngle = newAngle2
        Else
            MidArcs(MidArcs.Length - 2).StartAngle = newAngle1
            MidArcs(MidArcs.Length - 2).EndAngle = newAngle2

            MidArcs(MidArcs.Length - 1).StartAngle = newAngle2
            MidArcs(MidArcs.Length - 1).EndAngle = MidArcs(index).EndAngle
            MidArcs(index).EndAngle = newAngle1
        End If

    End Sub

    ''' <summary>
    ''' Width-aware two-point split; both new pieces copy arcWidth(index).
    ''' </summary>
    Private Sub SaveWithWidthOldArcInfo(ByVal index As Integer, ByVal Crosspt1 As PointDouble, ByVal CrossPt2 As PointDouble)
        ReDim Preserve ArcSelectFids(ArcSelectFids.Length + 1)
        ReDim Preserve ArcSelectTypes(ArcSelectTypes.Length + 1)
        ReDim Preserve arcWidth(arcWidth.Length + 1)
        ReDim Preserve MidArcs(MidArcs.Length + 1)
        ArcSelectFids(ArcSelectFids.Length - 2) = ArcSelectFids(index)
        ArcSelectTypes(ArcSelectTypes.Length - 2) = ArcSelectTypes(index)
        arcWidth(arcWidth.Length - 2) = arcWidth(index)
        ArcSelectFids(ArcSelectFids.Length - 1) = ArcSelectFids(index)
        ArcSelectTypes(ArcSelectTypes.Length - 1) = ArcSelectTypes(index)
        arcWidth(arcWidth.Length - 1) = arcWidth(index)
        MidArcs(MidArcs.Length - 2).OriginPt = MidArcs(index).OriginPt
        MidArcs(MidArcs.Length - 2).Radius = MidArcs(index).Radius

        MidArcs(MidArcs.Length - 1).OriginPt = MidArcs(index).OriginPt
        MidArcs(MidArcs.Length - 1).Radius = MidArcs(index).Radius

        Dim newAngle1 As Double = GetLineAngle(Crosspt1, MidArcs(index).OriginPt)
        Dim newAngle2 As Double = GetLineAngle(CrossPt2, MidArcs(index).OriginPt)

        If MidArcs(index).EndAngle > 360 Then
            If newAngle1 < MidArcs(index).StartAngle Then
                newAngle1 += 360
            End If
            If newAngle2 < MidArcs(index).StartAngle Then
                newAngle2 += 360
            End If
        End If
        If newAngle1 > newAngle2 Then
            MidArcs(MidArcs.Length - 2).StartAngle = newAngle2
            MidArcs(MidArcs.Length - 2).EndAngle = newAngle1

            MidArcs(MidArcs.Length - 1).StartAngle = newAngle1
            MidArcs(MidArcs.Length - 1).EndAngle = MidArcs(index).EndAngle
            MidArcs(index).EndAngle = newAngle2
        Else
            MidArcs(MidArcs.Length - 2).StartAngle = newAngle1
            MidArcs(MidArcs.Length - 2).EndAngle = newAngle2

            MidArcs(MidArcs.Length - 1).StartAngle = newAngle2
            MidArcs(MidArcs.Length - 1).EndAngle = MidArcs(index).EndAngle
            MidArcs(index).EndAngle = newAngle1
        End If

    End Sub

    ''' <summary>
    ''' Adds a crossing unless a point IsSamePoint considers equal is already stored, so
    ''' near-duplicates from several entities meeting at one spot yield one split point.
    ''' </summary>
    Private Sub SaveCrossPS(ByVal CrossPt As PointDouble)
        '添加判断
        '如果在相邻数组中相同 则不添加
        Dim a As Integer = CrossPS.IndexOf(CrossPt)
        If CrossPsContains(CrossPt) Then Exit Sub
        CrossPS.Add(CrossPt)
    End Sub

    ''' <summary>
    ''' Linear tolerance search; IndexOf would need exact equality, while this accepts any point
    ''' IsSamePoint matches.
    ''' </summary>
    Private Function CrossPsContains(ByVal CPt As PointDouble) As Boolean
        Dim i As Integer
        For i = 0 To CrossPS.Count - 1
            If IsSamePoint(CPt, CrossPS(i)) Then
                Return True
            Else
                Continue For
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Angle swept from StartAngle to the point, in 0..360: start 300 and a point at 20 give -280
    ''' Mod 360 = -280, plus 360 = 80.
    ''' </summary>
    Private Function GetSweepAngle(ByVal pt As PointDouble, ByVal Orig As PointDouble, ByVal StartAngle As Double) As Double
        Dim a As Double = (GetLineAngle(pt, Orig) - StartAngle) Mod 360
        If a < 0 Then a += 360
        Return a
    End Function

    ''' <summary>
    ''' Sorts Ps in place, farthest from Pt first, by comparing b with a; the caller sees the new
    ''' order through the shared array.
    ''' </summary>
    Private Sub SortByDistanceDesc(ByVal Pt As PointDouble, ByVal Ps() As PointDouble)
        Array.Sort(Ps, Function(a, b) CalcDistance(Pt, b).CompareTo(CalcDistance(Pt, a)))
    End Sub

    ''' <summary>
    ''' Sorts Ps in place by sweep from StartAngle, largest first, so arc crossings are handled from
    ''' the far end of the piece back towards its start.
    ''' </summary>
    Private Sub SortBySweepDesc(ByVal Orig As PointDouble, ByVal StartAngle As Double, ByVal Ps() As PointDouble)
        Array.Sort(Ps, Function(a, b) GetSweepAngle(b, Orig, StartAngle).CompareTo(GetSweepAngle(a, Orig, StartAngle)))
    End Sub

End Class
