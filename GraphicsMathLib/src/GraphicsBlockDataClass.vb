' Keeps a set of line and arc blocks, each under an integer tkey, and inserts each newly drawn
' line or arc so that the new shape and the stored objects it crosses are split at their crossing
' points. DrawLine and DrawArc run a fixed sequence. YCLLine or YCLArc first trims, splits or
' deletes stored objects that overlap the new shape along the same line or circle. LineBreak or
' ArcBreak then loads nearby stored objects into shared working arrays and cuts them and the new
' shape at the crossings. ApendBreakBlock writes the pieces back under fresh keys and deletes the
' originals, and SetInitState clears the working state. BlockInfoDic holds the objects, QuadTree
' indexes them by bounding box, and DelSameObj removes duplicates as judged by IsSameLine and
' IsSameArc.
Imports CadLib

Public Class GraphicsBlockDataClass
    ''' <summary>
    ''' Working list of line pieces during one draw. Piece k runs from MediPs(2k) to MediPs(2k+1)
    ''' and is described by SelectFids(k), SelectTypes(k) and lineWidth(k), so these four arrays
    ''' must grow together.
    ''' </summary>
    Dim MediPs() As PointDouble '中间点(奇数为源对象端点，偶数为新对象端点)

    Dim SelectTypes() As Integer '打断的新对象的类型（每条线只有一个类型，（分段点数-1）/2）
    ''' <summary>
    ''' Positive values are the tkey of the stored line the piece came from. Pieces cut from the
    ''' same stored line share that key, and ApendBreakBlock deletes the key after re-adding the
    ''' pieces.
    ''' </summary>
    Dim SelectFids() As Integer  '打断的新对象关联的原对象id  0表示未找到原对象   -1 表示新对象

    Dim lineWidth() As Double '记录线宽
    ''' <summary>
    ''' Working list of arc pieces, kept parallel by index to ArcSelectFids, ArcSelectTypes and
    ''' arcWidth. Angles are in the drawing frame (360 minus the block's angles, swapped), and
    ''' EndAngle can exceed 360 for a piece that runs past 0 degrees, e.g. 300 to 420.
    ''' </summary>
    Dim MidArcs() As ArcShape '中间圆弧信息
    Dim ArcSelectFids() As Integer
    Dim ArcSelectTypes() As Integer
    ''' <summary>
    ''' The arc being drawn by DrawArc. YCLArc, ArcBreak, OldLineBreakByArc, OldArcBreakByArc,
    ''' ComminuteNewArc and NewArcBreak read it, and SetInitState resets it.
    ''' </summary>
    Dim rArcs As ArcShape
    Dim arcWidth() As Double

    ''' <summary>
    ''' Points where the shape being drawn meets stored objects. It is filled through SaveCrossPS,
    ''' so near-coincident points are kept once. NewLineBreak and NewArcBreak cut the new shape at
    ''' these points.
    ''' </summary>
    Dim CrossPS As New ArrayList '记录交点
    ''' <summary>
    ''' Endpoints of the line being drawn; NewLineBreak replaces them with consecutive point pairs,
    ''' one pair per piece of the new line.
    ''' </summary>
    Dim rPS() As PointDouble
    ''' <summary>
    ''' Last key handed out by GetNextTkey. Keys therefore start at 1, which leaves 0 and -1 free as
    ''' markers in SelectFids and ArcSelectFids.
    ''' </summary>
    Dim curTkey As Integer = 0

    ''' <summary>
    ''' Every key ever issued. DeleteObj and DelSameObj leave it untouched, so its count tells only
    ''' whether anything has been inserted.
    ''' </summary>
    Public Tkeylist As New List(Of Integer)
    Public BlockInfoDic As New Dictionary(Of Integer, BlockInfo) '(tkey,block)
    ''' <summary>
    ''' Spatial index from bounding box to tkey, kept in step with BlockInfoDic by ApendBlockInfo
    ''' and DeleteObj.
    ''' </summary>
    Dim QuadTree As New QuadTreeClass
    ''' <summary>
    ''' Draws two groups of arcs and then two groups of lines, all with type 0 and width 0; any
    ''' group may be Nothing. Only the first two vertices of each polyline are passed on, so each
    ''' polyline contributes one segment here.
    ''' </summary>
    Public Sub DrawObj(LineObjs1() As PolyLineBlock, ArcObjs1() As ArcBlock, LineObjs2() As PolyLineBlock, ArcObjs2() As ArcBlock)
        If ArcObjs1 IsNot Nothing Then
            For i As Integer = 0 To ArcObjs1.Length - 1
                Dim OriginPt As PointDouble = GetOriginPtByMbr(ArcObjs1(i).DblMbr)
                Dim Radius As Double = GetRadiusByMbr(ArcObjs1(i).DblMbr)
                ' Block angles are moved into the drawing frame by taking 360 minus each and
                ' swapping them, which keeps start below end: a block from 30 to 90 becomes 270 to
                ' 330.
                Dim StartAngle As Double = 360 - ArcObjs1(i).EndAng
                Dim EndAngle As Double = 360 - ArcObjs1(i).StartAng
                DrawArc(OriginPt, Radius, StartAngle, EndAngle, 0)
            Next
        End If
        If ArcObjs2 IsNot Nothing Then
            For i As Integer = 0 To ArcObjs2.Length - 1
                Dim OriginPt As PointDouble = GetOriginPtByMbr(ArcObjs2(i).DblMbr)
                Dim Radius As Double = GetRadiusByMbr(ArcObjs2(i).DblMbr)
                Dim StartAngle As Double = 360 - ArcObjs2(i).EndAng
                Dim EndAngle As Double = 360 - ArcObjs2(i).StartAng
                DrawArc(OriginPt, Radius, StartAngle, EndAngle, 0)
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
    ''' Finds a stored line crossed by obj and returns a point on it in plPs, using the centre of
    ''' obj's bounding box and the point NormalLineInterSect gives on the stored line. If that point
    ''' is within 10 units of one end, the end itself is added and the scan goes on. If it lies well
    ''' inside, the line is split there into two lines with the same type and width, the point is
    ''' added, and the scan stops.
    ''' </summary>
    Public Sub DrawPL(obj As GraphicsBlock, type As Integer, ByRef plPs As ArrayList)
        Dim mbr As MBRVar = Nothing
        GetMbrValue(obj, mbr)
        Dim originPt As PointDouble = GetOriginPtByMbr(obj.DblMbr)
        Dim tkeys As List(Of Integer) = Nothing
        Dim dblMbr As MBRDoubleVar = GetDblMbrbyMbr(mbr)
        GetTkeyListBymbr(dblMbr, tkeys)
        ' tkeys stays Nothing when nothing has been inserted yet.
        If tkeys Is Nothing Then Return
        For i As Integer = 0 To tkeys.Count - 1
            Dim binfo As BlockInfo = GetBlockInfoByTkey(tkeys(i))
            Dim bobj As GraphicsBlock = binfo.Obj
            If IsLineOverAreaGraphy(bobj, obj) Then
                Dim BPt1 As PointDouble = New PointDouble
                Dim BPt2 As PointDouble = New PointDouble
                bobj.GetBegEndPoint(BPt1, BPt2)
                Dim crossPt As PointDouble = NormalLineInterSect(originPt, BPt1, BPt2)
                Dim lg1 As Double = CalcDistance(crossPt, BPt1)
                Dim lg2 As Double = CalcDistance(crossPt, BPt2)
                ' Example: for a stored line (0,0)-(100,0) and a computed point (5,0), lg1 is 5
                ' and lg2 is 95, so (0,0) is added. Both distances under 10 can only happen on a
                ' line shorter than 20 units, which is skipped.
                If lg1 < 10 Or lg2 < 10 Then
                    If lg1 < 10 AndAlso lg2 < 10 Then
                        Continue For
                    ElseIf lg1 < 10 Then
                        plPs.Add(BPt1)
                    Else
                        plPs.Add(BPt2)
                    End If
                Else
                    ' The old key is removed and the two halves get new keys, so the split point
                    ' becomes a shared endpoint of both.
                    DeleteObj(tkeys(i))
                    AddLine(crossPt, BPt1, binfo.Type, binfo.Width)
                    AddLine(crossPt, BPt2, binfo.Type, binfo.Width)
                    plPs.Add(crossPt)
                    Exit For
                End If
            End If
        Next
    End Sub
    '绘制对象 小tb使用
    Public Sub DrawObj(Obj As GraphicsBlock, type As Integer)
        DrawObj(Obj, type, 0)
    End Sub
    '绘制对象（出头铁塔）
    Public Sub DrawObj(Obj As GraphicsBlock, type As Integer, width As Double)
        ' Dispatches by block type; a block that matches none of the branches draws nothing.
        If Obj Is Nothing Then
            Return
        End If
        If TypeOf (Obj) Is UnionBlock Then
            Dim block As GraphicsBlock
            Dim num As Integer = DirectCast(Obj, UnionBlock).Data.Count
            ' UnionBlock.Data is read from index 1 to Count. Members that are not PolyLineBlock
            ' are cast to ArcBlock, which throws for any other type.
            For i As Integer = 1 To num
                block = DirectCast(Obj, UnionBlock).Data(i)
                If TypeOf (block) Is PolyLineBlock Then
                    ' Only the first two vertices of a polyline member are drawn.
                    DrawLine(DirectCast(block, PolyLineBlock).ps(0), DirectCast(block, PolyLineBlock).ps(1), type, width)
                Else
                    Dim OriginPt As PointDouble = GetOriginPtByMbr(block.DblMbr)
                    Dim Radius As Double = GetRadiusByMbr(block.DblMbr)
                    Dim StartAngle As Double = 360 - DirectCast(block, ArcBlock).EndAng
                    Dim EndAngle As Double = 360 - DirectCast(block, ArcBlock).StartAng
                    DrawArc(OriginPt, Radius, StartAngle, EndAngle, type, width)
                End If
            Next
        ElseIf TypeOf (Obj) Is PolyLineBlock Then
            ' Each pair of neighbouring vertices becomes a separate DrawLine call. A polyline of n
            ' points is therefore inserted as n-1 lines, each split against everything stored
            ' before it, including its own earlier segments.
            For i As Integer = 0 To DirectCast(Obj, PolyLineBlock).ps.Length - 2
                DrawLine(DirectCast(Obj, PolyLineBlock).ps(i), DirectCast(Obj, PolyLineBlock).ps(i + 1), type, width)
            Next
        ElseIf TypeOf (Obj) Is EllipseBlock Then
            ' An ellipse is drawn as a full circle from 0 to 360, with the radius taken from its
            ' bounding box by GetRadiusByMbr.
            Dim OriginPt As PointDouble = GetOriginPtByMbr(Obj.DblMbr)
            Dim Radius As Double = GetRadiusByMbr(Obj.DblMbr)
            DrawArc(OriginPt, Radius, 0, 360, type, width)
        ElseIf TypeOf (Obj) Is ArcBlock Then
            Dim OriginPt As PointDouble = GetOriginPtByMbr(Obj.DblMbr)
            Dim Radius As Double = GetRadiusByMbr(Obj.DblMbr)
            Dim StartAngle As Double = 360 - DirectCast(Obj, ArcBlock).EndAng
            Dim EndAngle As Double = 360 - DirectCast(Obj, ArcBlock).StartAng
            DrawArc(OriginPt, Radius, StartAngle, EndAngle, type, width)
        Else
        End If
    End Sub
    ''' <summary>
    ''' Draws a mixed array with type 0. Entries that are not PolyLineBlock are cast to ArcBlock, so
    ''' any other block type throws InvalidCastException.
    ''' </summary>
    Public Sub DrawObj(Objs() As GraphicsBlock)
        If Objs IsNot Nothing Then
            For i As Integer = 0 To Objs.Length - 1
                If TypeOf (Objs(i)) Is PolyLineBlock Then
                    With DirectCast(Objs(i), PolyLineBlock)
                        DrawLine(.ps(0), .ps(1), 0)
                    End With
                Else
                    Dim barc As ArcBlock = DirectCast(Objs(i), ArcBlock)
                    Dim OriginPt As PointDouble = GetOriginPtByMbr(barc.DblMbr)
                    Dim Radius As Double = GetRadiusByMbr(barc.DblMbr)
                    Dim StartAngle As Double = 360 - barc.EndAng
                    Dim EndAngle As Double = 360 - barc.StartAng
                    DrawArc(OriginPt, Radius, StartAngle, EndAngle, 0)
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Drops a zero-length line before any work is done.
    ''' </summary>
    Public Sub DrawLine(pt1 As PointDouble, pt2 As PointDouble, type As Integer)
        If IsSamePoint(pt1, pt2) Then Return
        DrawLine(pt1, pt2, type, 0)
    End Sub

    ''' <summary>
    ''' Runs the insertion pipeline for one line. rPS is set first because YCLLine, LineBreak and
    ''' NewLineBreak all read it. SetInitState runs on both exits so that the next draw starts from
    ''' empty working arrays.
    ''' </summary>
    Public Sub DrawLine(pt1 As PointDouble, pt2 As PointDouble, type As Integer, width As Double)
        ReDim rPS(1)
        rPS(0) = pt1
        rPS(1) = pt2
        YCLLine(rPS(0), rPS(1))
        ' A second zero-length check, which also covers calls that reach this overload directly,
        ' e.g. from DrawObj with a width. The early exit still clears rPS.
        If IsSamePoint(rPS(0), rPS(1)) Then
            SetInitState()
            Return
        End If
        ' LineBreak only fills the working arrays; nothing reaches BlockInfoDic or QuadTree until
        ' ApendBreakBlock commits them.
        LineBreak(type, width)
        ApendBreakBlock()
        SetInitState()
    End Sub


    Public Sub DrawArc(OriginPt As PointDouble, Radius As Double, StartAngle As Double, EndAngle As Double, type As Integer)
        DrawArc(OriginPt, Radius, StartAngle, EndAngle, type, 0)
    End Sub
    ''' <summary>
    ''' Same pipeline as DrawLine for an arc whose angles are already in the drawing frame; no
    ''' zero-length check is made here.
    ''' </summary>
    Public Sub DrawArc(OriginPt As PointDouble, Radius As Double, StartAngle As Double, EndAngle As Double, type As Integer, width As Double)
        rArcs.OriginPt = OriginPt
        rArcs.Radius = Radius
        rArcs.StartAngle = StartAngle
        rArcs.EndAngle = EndAngle
        YCLArc()
        ArcBreak(type, width)
        ApendBreakBlock()
        SetInitState()
    End Sub

    ''' <summary>
    ''' Resets all per-draw working state. The helpers that add pieces treat a Nothing array as the
    ''' start of a fresh list, and NewLineBreak and NewArcBreak cut at every point in CrossPS.
    ''' Leftovers would therefore leak pieces or cut points into the next draw.
    ''' </summary>
    Private Sub SetInitState()
        MediPs = Nothing
        SelectFids = Nothing
        SelectTypes = Nothing
        lineWidth = Nothing
        MidArcs = Nothing
        ArcSelectFids = Nothing
        ArcSelectTypes = Nothing
        arcWidth = Nothing
        rArcs = Nothing
        CrossPS.Clear()
        rPS = Nothing
    End Sub

    ''' <summary>
    ''' Before breaking, resolves overlap between the new arc and stored arcs that IsArcParallel
    ''' matches to it, through ArcParallel. Stored lines are left to ArcBreak.
    ''' </summary>
    Private Sub YCLArc()
        Dim newMBR = New MBRVar
        Dim mbrdbl As MBRDoubleVar = GetMbrByArc(rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle)
        Dim list As List(Of Integer) = Nothing '获取缓冲区内对象
        GetTkeyListBymbr(mbrdbl, list)
        If list Is Nothing OrElse list.Count = 0 Then
            Return
        End If
        For i As Integer = 0 To list.Count - 1
            Dim obj As GraphicsBlock = GetGraphicsBlockByTkey(list(i))
            If obj Is Nothing Then
                Continue For
            ElseIf TypeOf (obj) Is ArcBlock Then
                If IsArcParallel(rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, GetOriginPtByMbr(obj.DblMbr), GetRadiusByMbr(obj.DblMbr)) Then
                    ArcParallel(rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, obj, list(i))
                Else
                End If
            Else
            End If
        Next
    End Sub

    ''' <summary>
    ''' Keys grow by one per call and are never reused, even after DeleteObj.
    ''' </summary>
    Private Function GetNextTkey() As Integer
        curTkey += 1
        Return curTkey
    End Function

    ''' <summary>
    ''' Registers one object under tkey in Tkeylist, BlockInfoDic and QuadTree. BlockInfoDic.Add
    ''' throws if the key already exists, so tkey must come from GetNextTkey. Width is an Integer
    ''' here and in AddLine and AddArc, so a Double width from the Draw methods is rounded to the
    ''' nearest integer, with halves going to even (2.5 becomes 2).
    ''' </summary>
    Private Sub ApendBlockInfo(tkey As Integer, Obj As GraphicsBlock, type As Integer, width As Integer)
        Tkeylist.Add(tkey)
        Dim block As New BlockInfo
        block.Obj = Obj
        block.Type = type
        block.Width = width
        BlockInfoDic.Add(tkey, block)
        QuadTree.InsertObj(tkey, Obj)
    End Sub
    ''' <summary>
    ''' When no key has ever been issued, retTkeyList is left unchanged, and it is Nothing at every
    ''' call site. Otherwise it receives the quad tree's ids for the box, which can include keys
    ''' already removed from BlockInfoDic by DelSameObj.
    ''' </summary>
    Private Sub GetTkeyListBymbr(mbr As MBRDoubleVar, ByRef retTkeyList As List(Of Integer))
        If Tkeylist Is Nothing OrElse Tkeylist.Count = 0 Then Return
        retTkeyList = QuadTree.GetIdListByMBR(mbr)
    End Sub
    ''' <summary>
    ''' Returns in Tkeys the keys whose boxes meet the integer window (x1,y1)-(x2,y2). It returns
    ''' False when nothing was ever inserted or nothing is hit. x1,y1 are used as the minimum corner
    ''' without reordering.
    ''' </summary>
    Public Function GetLayerObj(x1%, y1%, x2%, y2%, ByRef Tkeys() As Integer) As Boolean
        If Tkeylist Is Nothing OrElse Tkeylist.Count = 0 Then Return False
        Dim dblMbr = New MBRDoubleVar
        dblMbr.XMin = x1
        dblMbr.YMin = y1
        dblMbr.XMax = x2
        dblMbr.YMax = y2
        Tkeys = QuadTree.GetIdListByMBR(dblMbr).ToArray
        If Tkeys Is Nothing OrElse Tkeys.Length = 0 Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Returns Nothing for keys no longer in BlockInfoDic, such as ones DelSameObj removed that the
    ''' quad tree still reports.
    ''' </summary>
    Private Function GetBlockInfoByTkey(tkey As Integer) As BlockInfo
        If BlockInfoDic.ContainsKey(tkey) Then
            Return BlockInfoDic(tkey)
        Else
            Return Nothing
        End If
    End Function
    Private Function GetGraphicsBlockByTkey(tkey As Integer) As GraphicsBlock
        If BlockInfoDic.ContainsKey(tkey) Then
            Return BlockInfoDic(tkey).Obj
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Copies an MBRVar into an MBRDoubleVar field by field, for the quad tree query.
    ''' </summary>
    Private Function GetDblMbrbyMbr(mbr As MBRVar) As MBRDoubleVar
        Dim newMBR = New MBRDoubleVar
        newMBR.XMax = mbr.XMax
        newMBR.XMin = mbr.XMin
        newMBR.YMax = mbr.YMax
        newMBR.YMin = mbr.YMin
        Return newMBR
    End Function
    ''' <summary>
    ''' Resolves overlap between the new line and stored objects lying along it before LineBreak
    ''' runs. Stored lines go through Parallel and stored arcs through ArcParallel. pt1 and pt2 are
    ''' passed on by value, so the new line itself is not changed here.
    ''' </summary>
    Private Sub YCLLine(ByRef pt1 As PointDouble, ByRef pt2 As PointDouble)
        Dim newMBR = New MBRVar
        GetMbrValue(pt1, pt2, newMBR)
        Dim dblmbr As MBRDoubleVar = Nothing
        dblmbr = GetDblMbrbyMbr(newMBR)
        Dim list As List(Of Integer) = Nothing '获取缓冲区内对象
        GetTkeyListBymbr(dblmbr, list)
        If list Is Nothing OrElse list.Count = 0 Then
            Return
        End If
        Dim obj As GraphicsBlock = Nothing
        For i As Integer = 0 To list.Count - 1
            obj = GetGraphicsBlockByTkey(list(i))
            If obj Is Nothing Then
                Continue For
            ElseIf TypeOf (obj) Is PolyLineBlock Then
                Dim Lpt1, Lpt2 As PointDouble
                Lpt1 = Nothing
                Lpt2 = Nothing
                '获取碰撞对象的端点
                Lpt1 = DirectCast(obj, PolyLineBlock).ps(0)
                Lpt2 = DirectCast(obj, PolyLineBlock).ps(1)
                ' Only the first two vertices of the stored line are compared.
                Parallel(pt1, pt2, Lpt1, Lpt2, list(i))
            ElseIf TypeOf (obj) Is ArcBlock Then
                If IsSamePoint(pt1, pt2) Then
                    Continue For
                End If
                ' A line that IsLineOnArc places on the stored arc's circle is recast as an arc on
                ' that circle, so that ArcParallel can trim the stored arc. The angles of pt1 and
                ' pt2 about the centre become the arc's bounds.
                If IsLineOnArc(pt1, pt2, obj) Then
                    Dim StartAngle As Double = 0
                    Dim EndAngle As Double = 0
                    Dim originPt As PointDouble = GetOriginPtByMbr(obj.DblMbr)
                    Dim Radius As Double = GetRadiusByMbr(obj.DblMbr)
                    StartAngle = GetLineAngle(pt1, originPt)
                    EndAngle = GetLineAngle(pt2, originPt)
                    '获取线的角度
                    Dim NewMidPt As New PointDouble
                    Dim NewMidPt_LineTo_OriginPt_Angle As Double = Nothing
                    NewMidPt.X = (pt1.X + pt2.X) / 2
                    NewMidPt.Y = (pt1.Y + pt2.Y) / 2
                    NewMidPt_LineTo_OriginPt_Angle = GetLineAngle(NewMidPt, originPt)
                    ' ExtendPt is the point on the circle in the direction of the chord's
                    ' midpoint. Comparing the angle pt1-pt2 with the angle pt1-ExtendPt decides
                    ' which way round the circle the recast arc runs.
                    Dim ExtendPt As PointDouble = GetExtendPt(originPt, NewMidPt_LineTo_OriginPt_Angle, Radius)
                    ' This branch keeps pt1's angle as the start and adds 360 to the end when the
                    ' end is smaller, so 350 and 10 become 350 to 370.
                    If GetTowLinesAngle(pt1, pt2, originPt) > GetTowLinesAngle(pt1, ExtendPt, originPt) Then
                        If StartAngle > EndAngle Then
                            EndAngle = EndAngle + 360
                        Else
                        End If
                    Else
                        ' This branch makes pt2's angle the start. Start 10 with end 350 gives 350
                        ' to 370; start 350 with end 10 gives 10 to 350.
                        If EndAngle > StartAngle Then
                            Dim Temp As Double = EndAngle
                            EndAngle = StartAngle + 360
                            StartAngle = Temp
                        Else
                            Dim Temp As Double = EndAngle
                            EndAngle = StartAngle
                            StartAngle = Temp
                        End If
                    End If
                    ArcParallel(originPt, Radius, StartAngle, EndAngle, obj, list(i))
                End If
            Else
            End If
        Next
    End Sub

    ''' <summary>
    ''' Handles a stored line (line2) that lies along the new line (line1). Nothing happens unless
    ''' IsParallel holds and both new endpoints are less than 1 unit from the stored line's
    ''' extension. The stored line is then deleted, trimmed or split so that only the new line
    ''' covers the shared stretch.
    ''' </summary>
    Private Sub Parallel(line1pt1 As PointDouble, line1pt2 As PointDouble, line2pt1 As PointDouble, line2pt2 As PointDouble, ByVal tkey As Integer)
        If IsParallel(line1pt1, line1pt2, line2pt1, line2pt2) = False Then Return
        Dim Dist1 As Double = GetPtToLine(line2pt1, line2pt2, line1pt1)
        Dim Dist2 As Double = GetPtToLine(line2pt1, line2pt2, line1pt2)
        If Dist1 >= 1 OrElse Dist2 >= 1 Then Return
        ' Shared-endpoint cases. When the lines overlap beyond the shared end, a new line at least
        ' as long removes the stored one; otherwise the stored line is cut back to start at the
        ' new line's far end. Example: new (0,0)-(5,0) and stored (0,0)-(10,0) share (0,0); (5,0)
        ' lies on the stored line and the new line is shorter, so the stored line becomes
        ' (5,0)-(10,0).
        If IsSamePoint(line1pt1, line2pt1) Then '1字型
            If IsOnSect(line2pt2, line1pt1, line1pt2) OrElse IsOnSect(line1pt2, line2pt1, line2pt2) Then
                If CalcDistance(line1pt1, line1pt2) >= CalcDistance(line2pt1, line2pt2) Then
                    DeleteObj(tkey)
                    Return
                Else
                    EditObj(tkey, line1pt2, line2pt2)
                    Return
                End If
            End If
        ElseIf IsSamePoint(line1pt1, line2pt2) Then '1字型
            If IsOnSect(line2pt1, line1pt1, line1pt2) OrElse IsOnSect(line1pt2, line2pt1, line2pt2) Then
                If CalcDistance(line1pt1, line1pt2) >= CalcDistance(line2pt1, line2pt2) Then
                    DeleteObj(tkey)
                    Return
                Else
                    EditObj(tkey, line1pt2, line2pt1)
                    Return
                End If
            End If
        ElseIf IsSamePoint(line1pt2, line2pt1) Then '1字型
            If IsOnSect(line2pt2, line1pt1, line1pt2) OrElse IsOnSect(line1pt1, line2pt1, line2pt2) Then
                If CalcDistance(line1pt1, line1pt2) >= CalcDistance(line2pt1, line2pt2) Then
                    DeleteObj(tkey)
                    Return
                Else
                    EditObj(tkey, line1pt1, line2pt2)
                    Return
                End If
            End If
        ElseIf IsSamePoint(line1pt2, line2pt2) Then '1字型
            If IsOnSect(line2pt1, line1pt1, line1pt2) OrElse IsOnSect(line1pt1, line2pt1, line2pt2) Then
                If CalcDistance(line1pt1, line1pt2) >= CalcDistance(line2pt1, line2pt2) Then
                    DeleteObj(tkey)
                    Return
                Else
                    EditObj(tkey, line1pt1, line2pt1)
                    Return
                End If
            End If
        ElseIf Math.Abs(Dist1 - 0) < 1 Then   '断头碰倒
            Dim Cpt1, Cpt2, CrossPt As PointDouble
            Cpt1 = Nothing
            Cpt2 = Nothing
            CrossPt = Nothing
            Cpt1 = line1pt1
            Cpt2 = line1pt2
            ' Both new endpoints lie inside the stored line. It is replaced by its two outer
            ' parts, each stored end paired with the nearer new end. Example: stored (0,0)-(10,0)
            ' and new (3,0)-(6,0) give (0,0)-(3,0) and (10,0)-(6,0).
            If IsBreakLine(line2pt1, line2pt2, Cpt1) AndAlso IsBreakLine(line2pt1, line2pt2, Cpt2) Then
                If CalcDistance(Cpt1, line2pt1) < CalcDistance(Cpt2, line2pt1) Then
                    EditObj(tkey, line2pt1, Cpt1, line2pt2, Cpt2)
                Else
                    EditObj(tkey, line2pt1, Cpt2, line2pt2, Cpt1)
                End If
            Else
                ' Only one new endpoint lies inside the stored line; that point becomes CrossPt,
                ' the end of the part that is kept.
                If IsBreakLine(line2pt1, line2pt2, Cpt1) Then
                    CrossPt = Cpt1
                ElseIf IsBreakLine(line2pt1, line2pt2, Cpt2) Then
                    CrossPt = Cpt2
                Else
                    ' Neither new endpoint lies inside. The stored line is deleted when its first
                    ' endpoint lies on the new line; otherwise it is kept as it is.
                    Cpt1 = line2pt1
                    If IsBreakLine(line1pt1, line1pt2, Cpt1) Then '在线上删除掉
                        DeleteObj(tkey)
                        Return
                    Else
                        Return
                    End If
                End If
                Dim ThepathPt As PointDouble
                ThepathPt = Nothing
                Cpt1 = line2pt1
                ' Keeps the stored end that is not inside the new line. Example: stored
                ' (0,0)-(10,0) and new (6,0)-(15,0) give CrossPt (6,0); (0,0) is outside the new
                ' line, so the stored line becomes (0,0)-(6,0).
                If IsBreakLine(line1pt1, line1pt2, Cpt1) Then ThepathPt = line2pt2 Else ThepathPt = line2pt1
                ' A stored line that would shrink to a single point is deleted instead.
                If IsSamePoint(ThepathPt, CrossPt) Then
                    DeleteObj(tkey)
                Else
                    EditObj(tkey, ThepathPt, CrossPt)
                End If
            End If
            Return
        Else
        End If
    End Sub
    '平行圆弧碰撞
    Sub ArcParallel(Orign As PointDouble, Radius As Double, StartAngle As Double, EndAngle As Double, ArcObj As ArcBlock, tkey As Integer)
        ' Trims a stored arc on the same circle as the new arc (Orign, Radius, StartAngle to
        ' EndAngle in the drawing frame) so that the two do not overlap. YCLLine also calls it
        ' with a line recast as an arc.
        If IsArcParallel(Orign, Radius, StartAngle, EndAngle, GetOriginPtByMbr(ArcObj.DblMbr), GetRadiusByMbr(ArcObj.DblMbr)) = False Then
            Return
        End If
        Dim GetTowpt1, GetTowpt2 As PointDouble
        GetTowpt1 = Nothing
        GetTowpt2 = Nothing
        Dim pts() As PointDouble = New PointDouble(1) {}
        ' The two points GetArcTowPs returns for the new arc are checked below: GetTowpt1 against
        ' the stored arc's start and GetTowpt2 against its end.
        GetArcTowPs(Orign, Radius, StartAngle, EndAngle, pts)
        GetTowpt1 = pts(0)
        GetTowpt2 = pts(1)
        '新的端点(yclpt)需进行方向处理-start
        Dim yclpt1, yclpt2 As PointDouble
        yclpt1 = Nothing
        yclpt2 = Nothing
        Dim EndAngle1, StartAngle1 As Double
        ' EndAngle1 holds the stored arc's start and StartAngle1 its end in the drawing frame (360
        ' minus the block angles, swapped). So yclpt1 is the stored arc's start point and yclpt2
        ' is its end point.
        EndAngle1 = 360 - ArcObj.EndAng
        StartAngle1 = 360 - ArcObj.StartAng
        '获取碰撞对象的端点
        yclpt1 = GetExtendPt(GetOriginPtByMbr(ArcObj.DblMbr), EndAngle1, GetRadiusByMbr(ArcObj.DblMbr))
        yclpt2 = GetExtendPt(GetOriginPtByMbr(ArcObj.DblMbr), StartAngle1, GetRadiusByMbr(ArcObj.DblMbr))  '获取碰撞对象的端点
        ' When the ends are identical, the new arc replaces the stored one.
        If IsSamePoint(GetTowpt1, yclpt1) AndAlso IsSamePoint(GetTowpt2, yclpt2) Then  '平行对象完全一致
            DeleteObj(tkey)
        ElseIf IsBreakArc(Orign, Radius, StartAngle, EndAngle, yclpt1) Then
            If IsBreakArc(Orign, Radius, StartAngle, EndAngle, yclpt2) Then  '中间有圆弧
                If IsBreakArc(Orign, Radius, EndAngle1, StartAngle1, GetTowpt1) Then
                    If IsBreakArc(Orign, Radius, EndAngle1, StartAngle1, GetTowpt2) Then
                        Dim Tpt As PointDouble = GetExtendPt(Orign, StartAngle, Radius)
                        Dim TAngle As Double = GetLineAngle(Tpt, GetOriginPtByMbr(ArcObj.DblMbr))
                        '需要打断
                        EditArcObj(tkey, EndAngle, EndAngle + 360 - (EndAngle - StartAngle))
                        Return
                    End If
                End If
                DeleteObj(tkey)
            Else
                ' Only the stored start is covered. When it merely touches the new arc's end,
                ' nothing changes. Otherwise the stored arc is made to start where the new arc
                ' ends; e.g. new 0 to 60 and stored 30 to 120 leave 60 to 120.
                If IsSamePoint(GetTowpt2, yclpt1) Then
                    Return
                Else
                    Dim Tpt As PointDouble = GetExtendPt(Orign, EndAngle, Radius)
                    Dim TAngle As Double = GetLineAngle(Tpt, GetOriginPtByMbr(ArcObj.DblMbr))
                    EditArcObj(tkey, TAngle, StartAngle1)
                    Return
                End If
            End If
        ElseIf IsBreakArc(Orign, Radius, StartAngle, EndAngle, yclpt2) Then
            If IsSamePoint(yclpt2, GetTowpt1) Then
                Return
            Else
                Dim Tpt As PointDouble = GetExtendPt(Orign, StartAngle, Radius)
                Dim TAngle As Double = GetLineAngle(Tpt, GetOriginPtByMbr(ArcObj.DblMbr))
                EditArcObj(tkey, EndAngle1, TAngle)
                Return
            End If
        Else
            ' Neither stored end is covered, but the new arc's second point lies on the stored
            ' arc, so the new arc sits inside it. The stored arc is split into old start to new
            ' start and new end to old end; e.g. stored 0 to 180 and new 60 to 120 give 0 to 60
            ' and 120 to 180.
            If IsBreakArc(Orign, Radius, EndAngle1, StartAngle1, GetTowpt2) AndAlso IsBreakArc(Orign, Radius, EndAngle1, StartAngle1, GetTowpt2) Then   '圆弧矢量方向被遮挡
                Dim Tpt1 As PointDouble = GetExtendPt(Orign, StartAngle, Radius)
                Dim TAngle1 As Double = GetLineAngle(Tpt1, GetOriginPtByMbr(ArcObj.DblMbr))
                Dim Tpt As PointDouble = GetExtendPt(Orign, EndAngle, Radius)
                Dim TAngle As Double = GetLineAngle(Tpt, GetOriginPtByMbr(ArcObj.DblMbr))
                EditArcObj(tkey, Orign, Radius, EndAngle1, TAngle1, TAngle, StartAngle1)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Removes the key from BlockInfoDic and QuadTree; Tkeylist keeps it.
    ''' </summary>
    Private Sub DeleteObj(tkey As Integer)
        BlockInfoDic.Remove(tkey)
        QuadTree.DeleteObj(tkey)
    End Sub
    ''' <summary>
    ''' Replaces a stored line with two lines, Opt1-Npt1 and Opt2-Npt2, carrying its type and width.
    ''' The BlockInfo is read before the delete, and AddLine drops any zero-length part.
    ''' </summary>
    Private Sub EditObj(tkey As Integer, Opt1 As PointDouble, Npt1 As PointDouble, Opt2 As PointDouble, Npt2 As PointDouble)
        Dim BlockInfo As BlockInfo = BlockInfoDic(tkey)
        AddLine(Opt1, Npt1, BlockInfo.Type, BlockInfo.Width)
        AddLine(Opt2, Npt2, BlockInfo.Type, BlockInfo.Width)
        DeleteObj(tkey)
    End Sub
    ''' <summary>
    ''' Zero-length lines are never stored; every other line gets a fresh key.
    ''' </summary>
    Private Sub AddLine(pt1 As PointDouble, pt2 As PointDouble, type As Integer, width As Integer)
        If IsSamePoint(pt1, pt2) Then Return
        Dim nPl As PolyLineBlock = ConstructGraphy(pt1, pt2)
        ApendBlockInfo(GetNextTkey, nPl, type, width)
    End Sub

    Private Sub AddArc(pt As PointDouble, r As Double, StartAngle As Double, EndAngle As Double, type As Integer, width As Integer)
        Dim ar As ArcBlock = ConstructGraphy(pt, r, StartAngle, EndAngle)
        ApendBlockInfo(GetNextTkey, ar, type, width)
    End Sub
    ''' <summary>
    ''' Gives the key's BlockInfo new geometry, keeping its key, type and width.
    ''' </summary>
    Private Sub EditLine(pt1 As PointDouble, pt2 As PointDouble, tkey As Integer)
        Dim BlockInfo As BlockInfo = BlockInfoDic(tkey)
        BlockInfo.Obj = ConstructGraphy(pt1, pt2)
    End Sub
    Private Sub EditArc(tkey As Integer, Orig As PointDouble, r As Double, StartAng As Double, EndAng As Double)
        Dim BlockInfo As BlockInfo = BlockInfoDic(tkey)
        BlockInfo.Obj = ConstructGraphy(Orig, r, StartAng, EndAng)
    End Sub
    ''' <summary>
    ''' Single-line counterpart of the five-argument EditObj: the stored line keeps its key and
    ''' becomes pt1-pt2.
    ''' </summary>
    Private Sub EditObj(tkey As Integer, pt1 As PointDouble, pt2 As PointDouble)
        EditLine(pt1, pt2, tkey)
    End Sub
    '更新绘制的对象
    Private Sub EditArcObj(tkey As Integer, StartAngle As Double, EndAngle As Double)
        ' Keeps the centre and radius taken from the stored arc's bounding box and replaces only
        ' its angles. A missing key is ignored.
        Dim BlockOBj As GraphicsBlock = GetGraphicsBlockByTkey(tkey)
        If BlockOBj Is Nothing Then
            Return
        End If
        Dim Orign As PointDouble = GetOriginPtByMbr(BlockOBj.DblMbr)
        Dim Radius As Double = GetRadiusByMbr(BlockOBj.DblMbr)
        EditArc(tkey, Orign, Radius, StartAngle, EndAngle)
    End Sub
    '更新绘制的圆弧对象
    Private Sub EditArcObj(tkey As Integer, Orig As PointDouble, r As Double, StartAngle1 As Double, EndAngle1 As Double, StartAngle2 As Double, EndAngle2 As Double)
        Dim BlockInfo As BlockInfo = BlockInfoDic(tkey)
        Dim type As Integer = BlockInfo.Type
        Dim width As Integer = BlockInfo.Width
        Dim mappingTkey As Integer = GetNextTkey()
        Dim ar As GraphicsBlock = ConstructGraphy(Orig, r, StartAngle1, EndAngle1)
        ApendBlockInfo(mappingTkey, ar, type, width)
        mappingTkey = GetNextTkey()
        ar = ConstructGraphy(Orig, r, StartAngle2, EndAngle2)
        ApendBlockInfo(mappingTkey, ar, type, width)
        DeleteObj(tkey)
    End Sub


    ''' <summary>
    ''' Inserts plain shapes with type 0 and width 0: lines first, then arcs, each through the full
    ''' DrawLine or DrawArc pipeline.
    ''' </summary>
    Public Sub AddLineArc(lines() As LineShape, Arcs() As ArcShape)
        If lines IsNot Nothing Then
            For i As Integer = 0 To lines.Length - 1
                DrawLine(lines(i).pt1, lines(i).pt2, 0)
            Next
        End If
        If Arcs IsNot Nothing Then
            For i As Integer = 0 To Arcs.Length - 1
                DrawArc(Arcs(i).OriginPt, Arcs(i).Radius, Arcs(i).StartAngle, Arcs(i).EndAngle, 0)
            Next
        End If
    End Sub
    '更新绘制的对象
    Private Sub ApendBreakBlock()
        ' Commits line pieces. Kept pieces, whether new (-1) or cut from a stored line (positive
        ' key), are added under fresh keys, and then each original key is deleted. Because
        ' additions come first and keys are never reused, the deletions cannot hit a newly added
        ' piece; DeleteObj runs once per piece that carries the key.
        If SelectFids IsNot Nothing AndAlso SelectFids.Length > 0 Then
            Dim selfid As Integer
            For i As Integer = 0 To SelectFids.Length - 1
                ' Piece i sits at MediPs(2i) and MediPs(2i+1).
                selfid = i * 2
                If SelectFids(i) = 0 Then  '舍去
                    Continue For
                ElseIf SelectFids(i) = -1 Then
                    AddLine(MediPs(selfid), MediPs(selfid + 1), SelectTypes(i), lineWidth(i))
                ElseIf SelectFids(i) > 0 Then
                    AddLine(MediPs(selfid), MediPs(selfid + 1), SelectTypes(i), lineWidth(i))
                End If
            Next
            For i As Integer = 0 To SelectFids.Length - 1 '删除原有对象
                If SelectFids(i) <= 0 Then
                    Continue For
                End If
                DeleteObj(SelectFids(i))
            Next
        End If

        ' Commits arc pieces the same way. A piece whose start exceeds its end is shifted down by
        ' 360 when the start is above 360 (370 to 20 becomes 10 to 20) and is dropped otherwise
        ' (200 to 100).
        If ArcSelectFids IsNot Nothing AndAlso ArcSelectFids.Length > 0 Then
            Dim Pt1, Pt2 As PointDouble
            For i As Integer = 0 To ArcSelectFids.Length - 1
                If ArcSelectFids(i) = 0 Then  '舍去
                    Continue For
                Else
                    Pt1 = GetExtendPt(MidArcs(i).OriginPt, MidArcs(i).StartAngle, MidArcs(i).Radius)
                    Pt2 = GetExtendPt(MidArcs(i).OriginPt, MidArcs(i).EndAngle, MidArcs(i).Radius)
                    If MidArcs(i).StartAngle > MidArcs(i).EndAngle Then

                        If MidArcs(i).StartAngle > 360 Then
                            MidArcs(i).StartAngle = MidArcs(i).StartAngle - 360
                        Else
                            Continue For
                        End If
                    End If
                    If ArcSelectFids(i) = -1 Then
                        AddArc(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, ArcSelectTypes(i), arcWidth(i))
                    ElseIf ArcSelectFids(i) > 0 Then
                        AddArc(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, ArcSelectTypes(i), arcWidth(i))
                    End If
                End If
            Next
            For i As Integer = 0 To ArcSelectFids.Length - 1 '删除原有对象
                If ArcSelectFids(i) <= 0 Then
                    Continue For
                End If
                DeleteObj(ArcSelectFids(i))
            Next
        End If
    End Sub

    '绘制出头铁塔线段与圆弧碰撞
    Private Sub NewArcBreak(type As Integer, width As Double)
        ' With no crossings, the whole new arc is queued as one piece. With crossings,
        ' ComminuteNewArc orders the arc's ends and the crossing points along the arc, and each
        ' consecutive pair becomes one piece.
        If CrossPS IsNot Nothing AndAlso CrossPS.Count > 0 Then
            Dim PtS2() As PointDouble = Nothing  '所有的点集数组
            Dim CrossPsArr(CrossPS.Count - 1) As PointDouble
            For i As Integer = 0 To CrossPS.Count - 1
                CrossPsArr(i) = CType(CrossPS.Item(i), PointDouble)
            Next
            ComminuteNewArc(CrossPsArr, PtS2)
            Dim IstA As Boolean = True
            Dim Angp2 As Boolean = True

            Dim StAngle As Double = 0.0
            Dim EnAngle As Double = 0.0

            If Angp2 AndAlso IstA Then
                For j As Integer = 0 To PtS2.Length - 2
                    StAngle = GetLineAngle(PtS2(j), rArcs.OriginPt)
                    EnAngle = GetLineAngle(PtS2(j + 1), rArcs.OriginPt)
                    ' Unwraps across 0 degrees: points at 350 and 10 give the piece 350 to 370.
                    If EnAngle < StAngle Then
                        EnAngle += 360
                    End If
                    CalNewArcInfo(rArcs.OriginPt, rArcs.Radius, StAngle, EnAngle, type, width)
                Next
            ElseIf IstA Then
                For j As Integer = 0 To PtS2.Length - 3
                    StAngle = GetLineAngle(PtS2(j), rArcs.OriginPt)
                    EnAngle = GetLineAngle(PtS2(j + 1), rArcs.OriginPt)
                    If EnAngle < StAngle Then
                        EnAngle += 360
                    End If
                    CalNewArcInfo(rArcs.OriginPt, rArcs.Radius, StAngle, EnAngle, type, width)
                Next
            ElseIf Angp2 Then
                For j As Integer = 1 To PtS2.Length - 2
                    StAngle = GetLineAngle(PtS2(j), rArcs.OriginPt)
                    EnAngle = GetLineAngle(PtS2(j + 1), rArcs.OriginPt)
                    If EnAngle < StAngle Then
                        EnAngle += 360
                    End If
                    CalNewArcInfo(rArcs.OriginPt, rArcs.Radius, StAngle, EnAngle, type, width)
                Next
            Else
                If PtS2.Length = 3 Then
                    Return
                End If
                For j As Integer = 1 To PtS2.Length - 3
                    StAngle = GetLineAngle(PtS2(j), rArcs.OriginPt)
                    EnAngle = GetLineAngle(PtS2(j + 1), rArcs.OriginPt)
                    If EnAngle < StAngle Then
                        EnAngle += 360
                    End If
                    CalNewArcInfo(rArcs.OriginPt, rArcs.Radius, StAngle, EnAngle, type, width)
                Next
            End If

        Else
            CalNewArcInfo(rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, type, width)
        End If
    End Sub

    '绘制出头铁塔线与线碰撞
    '0.断线端在线上 1，0
    '1.断线端不在线上 
    Private Sub NewLineBreak(type As Integer, width As Double)
        ' Cuts the new line at the recorded crossings. A crossing that matches an endpoint
        ' replaces that endpoint, so the pieces end exactly on the stored objects; the remaining
        ' crossings are placed between the two endpoints in PtS2.
        If CrossPS IsNot Nothing AndAlso CrossPS.Count > 0 Then
            Dim PtS() As PointDouble = rPS  '所有的点集数组
            Dim PtS2(0) As PointDouble '最终点集数组
            PtS2(0) = rPS(0) '该端点总是断线端点
            For i As Integer = 0 To CrossPS.Count - 1
                If IsSamePoint(CType(CrossPS.Item(i), PointDouble), rPS(0)) Then
                    PtS2(0) = CType(CrossPS.Item(i), PointDouble)
                ElseIf IsSamePoint(CType(CrossPS.Item(i), PointDouble), rPS(1)) Then
                    rPS(1) = CType(CrossPS.Item(i), PointDouble)
                Else
                    ReDim Preserve PtS2(PtS2.Length)
                    PtS2(PtS2.Length - 1) = CType(CrossPS.Item(i), PointDouble)
                End If
            Next
            ReDim Preserve PtS2(PtS2.Length)
            PtS2(PtS2.Length - 1) = rPS(1)
            ' Chooses the ordering from the line's direction. For lines longer than 10, the angle
            ' is folded below 180, and a value strictly between 45 and 135 selects MinPointToY:
            ' 270 folds to 90 and uses Y, while 200 folds to 20 and uses X. Shorter lines use
            ' MinPointToY when their X extent is under 3.
            If CalcDistance(PtS(0), PtS(1)) > 10 Then
                Dim angle As Double = GetLineAngle(PtS(0), PtS(1))
                If angle > 180 Then
                    angle = angle - 180
                End If
                If angle > 45 AndAlso angle < 135 Then
                    MinPointToY(PtS2)
                Else
                    MinPointToX(PtS2)
                End If
            Else
                If Math.Abs(PtS(0).X - PtS(1).X) < 3 Then
                    MinPointToY(PtS2)
                Else
                    MinPointToX(PtS2)
                End If
            End If
            ' Rebuilds rPS as neighbouring pairs: n points give 2n-2 entries, so [p0,c1,c2,p1]
            ' gives (p0,c1), (c1,c2) and (c2,p1).
            ReDim rPS(PtS2.Length * 2 - 3)
            For i As Integer = 0 To PtS2.Length - 2
                rPS(i * 2) = PtS2(i)
                rPS(i * 2 + 1) = PtS2(i + 1)
            Next
        End If
        ' Pieces of exactly zero length are skipped; each remaining piece is queued as new with
        ' key -1. Without crossings, rPS still holds the original pair.
        For i2 As Integer = 0 To rPS.Length - 1 Step 2
            If CalcDistance(rPS(i2), rPS(i2 + 1)) = 0 Then
                Continue For
            End If
            CalNewLineInfo(rPS(i2), rPS(i2 + 1), type, width)
        Next
    End Sub

    ''' <summary>
    ''' Returns in Ps the new arc's two end points from GetArcTowPs with the crossings between them,
    ''' leaving out crossings that match an end. It then reorders the points: for each position i,
    ''' the later point with the smallest GetTowLinesAngle from Ps(i) about the centre is swapped
    ''' into i+1. Example: start 0, crossings 80 and 40, end 120 end up as 0, 40, 80, 120.
    ''' </summary>
    Private Sub ComminuteNewArc(CrossPts() As PointDouble, ByRef Ps() As PointDouble)
        Dim MidPt() As PointDouble = Nothing
        GetArcTowPs(rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, MidPt)
        ReDim Ps(0)
        Ps(0) = MidPt(0)
        For i As Integer = 0 To CrossPts.Length - 1
            If IsSamePoint(CrossPts(i), MidPt(0)) OrElse IsSamePoint(CrossPts(i), MidPt(1)) Then
                Continue For
            Else
                ReDim Preserve Ps(Ps.Length)
                Ps(Ps.Length - 1) = CrossPts(i)
            End If
        Next
        ReDim Preserve Ps(Ps.Length)
        Ps(Ps.Length - 1) = MidPt(1)
        Dim Small As Double = 1000
        Dim Small1 As Double = 0
        Dim ptemp As PointDouble = Nothing
        For i As Integer = 0 To Ps.Length - 3
            Small = GetTowLinesAngle(Ps(i), Ps(i + 1), rArcs.OriginPt)
            For j As Integer = i + 2 To Ps.Length - 1
                Small1 = GetTowLinesAngle(Ps(i), Ps(j), rArcs.OriginPt)
                If Small1 < Small Then
                    Small = Small1
                    ptemp = Ps(i + 1)
                    Ps(i + 1) = Ps(j)
                    Ps(j) = ptemp
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Seeds the working set with the new line alone as a -1 piece. ApendBreakBlock adds it
    ''' unchanged when no stored object's box meets the line's box.
    ''' </summary>
    Private Sub LineBreak(type As Integer, width As Double)
        ReDim SelectFids(0)
        ReDim SelectTypes(0)
        ReDim lineWidth(0)
        ReDim MediPs(1)
        SelectFids(0) = -1
        SelectTypes(0) = type
        lineWidth(0) = width
        MediPs(0) = rPS(0)
        MediPs(1) = rPS(1)
        Dim newMBR = New MBRVar
        GetMbrValue(MediPs, newMBR)
        Dim dblmbr As MBRDoubleVar = GetDblMbrbyMbr(newMBR)
        Dim list As List(Of Integer) = Nothing '获取缓冲区内对象
        GetTkeyListBymbr(dblmbr, list)
        If list Is Nothing OrElse list.Count = 0 Then
            Return
        End If
        ' When candidates exist, the seed is dropped and the arrays are rebuilt from the stored
        ' lines and arcs; NewLineBreak queues the new line again later. SelectFids and its partner
        ' arrays still hold the seed, but every helper that adds a line piece re-creates them
        ' while MediPs is Nothing.
        MediPs = Nothing
        MidArcs = Nothing
        Dim obj As GraphicsBlock = Nothing
        For i As Integer = 0 To list.Count - 1
            obj = GetGraphicsBlockByTkey(list(i))
            If obj Is Nothing Then
                Continue For
            ElseIf TypeOf (obj) Is PolyLineBlock Then '获取线段原对象与新实体的碰撞信息
                GetOldLineInfoBytkey(list(i))
            Else  '获取圆弧原对象与新实体的碰撞信息
                ' Any block that is not a PolyLineBlock is read as an arc.
                GetOldArcInfoBytkey(list(i))
            End If
        Next
        ' Stored pieces are cut first because that step fills CrossPS; NewLineBreak then cuts the
        ' new line at those points.
        OldLineBreakByLine()
        OldArcBreakByLine()
        NewLineBreak(type, width)
    End Sub

    '圆弧打断
    Private Sub ArcBreak(type As Integer, width As Double)
        ' Same scheme as LineBreak for an arc: the new arc is seeded as a -1 piece, the seed is
        ' replaced by the stored objects in range, those are cut, and then the new arc is cut.
        ReDim MidArcs(0)
        ReDim ArcSelectFids(0)
        ReDim ArcSelectTypes(0)
        ReDim arcWidth(0)
        ArcSelectFids(0) = -1
        ArcSelectTypes(0) = type
        arcWidth(0) = width
        MidArcs(0).OriginPt = rArcs.OriginPt
        MidArcs(0).Radius = rArcs.Radius
        MidArcs(0).StartAngle = rArcs.StartAngle
        MidArcs(0).EndAngle = rArcs.EndAngle
        Dim newMBR = New MBRVar
        Dim mbrdbl As MBRDoubleVar = GetMbrByArc(MidArcs(0).OriginPt, MidArcs(0).Radius, MidArcs(0).StartAngle, MidArcs(0).EndAngle)
        Dim list As List(Of Integer) = Nothing '获取缓冲区内对象
        GetTkeyListBymbr(mbrdbl, list)
        If list Is Nothing OrElse list.Count = 0 Then
            Return
        End If
        MediPs = Nothing
        SelectFids = Nothing
        MidArcs = Nothing
        ArcSelectFids = Nothing
        Dim obj As GraphicsBlock = Nothing
        For i As Integer = 0 To list.Count - 1
            obj = GetGraphicsBlockByTkey(list(i))
            If obj Is Nothing Then
                Continue For
            ElseIf TypeOf (obj) Is PolyLineBlock Then '获取线段原对象与新实体的碰撞信息
                GetOldLineInfoBytkey(list(i))
            Else  '获取圆弧原对象与新实体的碰撞信息
                GetOldArcInfoBytkey(list(i))
            End If
        Next
        OldLineBreakByArc()
        OldArcBreakByArc()
        NewArcBreak(type, width)
    End Sub

    ''' <summary>
    ''' Cuts each stored line piece where it meets the new arc and records the points in CrossPS.
    ''' The loop bound is evaluated once, so pieces that SaveOldLineInfo appends are not scanned
    ''' again in this pass.
    ''' </summary>
    Private Sub OldLineBreakByArc()
        If MediPs Is Nothing Then Return
        Dim i As Integer
        Dim PtS() As PointDouble = Nothing
        For i = 0 To MediPs.Length - 1 Step 2
            GetArcLineIntersectPt(MediPs(i), MediPs(i + 1), rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, PtS)
            If PtS Is Nothing OrElse PtS.Length = 0 Then Continue For
            ' Farthest crossing first: an interior split keeps the piece's start, so the nearer
            ' crossing still lies on the shortened piece.
            Dim BegPt As PointDouble = MediPs(i)
            Array.Sort(PtS, Function(a, b) CalcDistance(BegPt, b).CompareTo(CalcDistance(BegPt, a)))
            For k As Integer = 0 To PtS.Length - 1
                Dim Ang1 As Boolean = True
                Dim Ang2 As Boolean = True
                If IsArcLineBreak(rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, MediPs(i), MediPs(i + 1), PtS(k)) Then
                    '去除冲突点
                    If IsSamePoint(MediPs(i), PtS(k)) Then
                        Ang1 = False
                    ElseIf IsSamePoint(MediPs(i + 1), PtS(k)) Then
                        Ang2 = False
                    Else
                        Ang1 = True
                        Ang2 = True
                    End If
                    ' An interior crossing splits the piece; a crossing at the piece's start or
                    ' end only replaces that endpoint with the exact crossing.
                    If Ang1 AndAlso Ang2 Then '在线段中间 两端打断
                        SaveOldLineInfo(i, PtS(k))
                        SaveCrossPS(PtS(k))
                    ElseIf Ang2 Then '末端打断
                        ' For a crossing at the start, the piece is stored reversed, from its old
                        ' end to the crossing.
                        MediPs(i) = MediPs(i + 1)
                        MediPs(i + 1) = PtS(k)
                        SaveCrossPS(PtS(k))
                    ElseIf Ang1 Then '首端打断
                        Dim temp As Integer = 0
                        ' For a crossing at the end, the end is snapped to the crossing.
                        MediPs(i + 1) = PtS(k)
                        SaveCrossPS(PtS(k))
                    Else

                    End If
                Else '相切不做处理
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Cuts each stored arc piece where it meets the new arc and records the crossings. The loop
    ''' bound is fixed at entry, so appended pieces are not revisited.
    ''' </summary>
    Private Sub OldArcBreakByArc()
        If MidArcs Is Nothing Then Return
        Dim Ptss() As PointDouble = Nothing
        For i As Integer = 0 To MidArcs.Length - 1
            GetTowArcIntersectPt(rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, Ptss)
            If Ptss Is Nothing Then
                Continue For
            Else
                Dim Ptss2() As PointDouble = Nothing
                GetArcTowPs(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, Ptss2)
                ' Farthest crossing from the start first: a split keeps the piece's start, so the
                ' nearer crossing still lies on the shortened piece.
                Dim Orig As PointDouble = MidArcs(i).OriginPt
                Dim StAng As Double = MidArcs(i).StartAngle
                ' The sort key is the angle measured forward from the piece's start and folded
                ' into 0 to 360: with start 300, a crossing at 10 degrees scores (10 - 300 + 720)
                ' mod 360 = 70.
                Array.Sort(Ptss, Function(a, b) ((GetLineAngle(b, Orig) - StAng + 720) Mod 360).CompareTo((GetLineAngle(a, Orig) - StAng + 720) Mod 360))
                For k As Integer = 0 To Ptss.Length - 1
                    If IsArcArcBreak(rArcs.OriginPt, rArcs.Radius, rArcs.StartAngle, rArcs.EndAngle, MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, Ptss(k)) Then
                        '相切点
                        If IsSamePoint(Ptss2(0), Ptss(k)) Or IsSamePoint(Ptss2(1), Ptss(k)) Then
                            ' A crossing at either end of the stored piece leaves it whole and
                            ' only cuts the new arc there.
                            SaveCrossPS(Ptss(k))
                            Continue For
                        End If
                        '求交点点角度
                        Dim ThePtAngle As Double = GetLineAngle(Ptss(k), MidArcs(i).OriginPt)
                        '交点不在on段圆弧上
                        If MidArcs(i).EndAngle > 360 Then
                            ' For a piece running past 360, angles below its start are unwrapped
                            ' so they compare correctly with its bounds: for a piece from 300 to
                            ' 420, a crossing at 30 becomes 390.
                            If ThePtAngle < MidArcs(i).StartAngle Then
                                ThePtAngle += 360
                            End If
                        End If
                        ' Crossings outside the piece's span are skipped.
                        If ThePtAngle > MidArcs(i).EndAngle OrElse ThePtAngle < MidArcs(i).StartAngle Then
                            Continue For
                        End If
                        '保存新加入的圆弧
                        SaveOldArcInfo(i, Ptss(k))
                        '保存交点
                        SaveCrossPS(Ptss(k))
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Cuts each stored line piece at its crossing with the new line. A crossing at either end
    ''' snaps that end, one inside splits the piece, and in all three cases the point goes to
    ''' CrossPS.
    ''' </summary>
    Private Sub OldLineBreakByLine()
        If MediPs Is Nothing Then Return
        Dim CrossPt As PointDouble
        CrossPt = Nothing
        Dim i As Integer
        For i = 0 To MediPs.Length - 1 Step 2
            ' IsPtDblNothing marks lines that do not meet.
            CrossPt = GetTowLineIntersecPt(MediPs(i), MediPs(i + 1), rPS(0), rPS(1))
            '不相交
            If IsPtDblNothing(CrossPt) Then
                Continue For
            End If
            If IsLineLineBreak(rPS(0), rPS(1), MediPs(i), MediPs(i + 1), CrossPt) Then '完全打断
                If IsSamePoint(MediPs(i + 1), CrossPt) Then
                    MediPs(i + 1) = CrossPt
                    SaveCrossPS(CrossPt)
                Else
                    If IsSamePoint(MediPs(i), CrossPt) Then
                        MediPs(i) = CrossPt
                        SaveCrossPS(CrossPt)
                    Else
                        SaveOldLineInfo(i, CrossPt)
                        SaveCrossPS(CrossPt)
                    End If

                End If
            Else '部分打断
                '不处理
            End If
        Next
    End Sub

    ''' <summary>
    ''' Cuts each stored arc piece at the new line's one or two crossings with it; two equal points
    ''' count as a single touching point. Crossings at the piece's ends adjust its angles, inner
    ''' crossings split it, and each crossing used goes to CrossPS.
    ''' </summary>
    Private Sub OldArcBreakByLine()
        If MidArcs Is Nothing Then Return
        Dim PtS() As PointDouble = Nothing
        For i As Integer = 0 To MidArcs.Length - 1
            GetArcLineIntersectPt(rPS(0), rPS(1), MidArcs(i).OriginPt,
                            MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, PtS)
            If PtS Is Nothing Then
                Continue For
            Else
                Dim breakSt As Boolean = False
                Dim breakEn As Boolean = False
                If PtS.Length = 1 Then
                    breakSt = IsArcLineBreak(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, rPS(0), rPS(1), PtS(0))
                Else
                    If IsSamePoint(PtS(0), PtS(1)) Then
                        breakSt = IsArcLineBreak(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, rPS(0), rPS(1), PtS(0))
                        breakEn = False
                    Else
                        breakSt = IsArcLineBreak(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, rPS(0), rPS(1), PtS(0))
                        breakEn = IsArcLineBreak(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, rPS(0), rPS(1), PtS(1))
                    End If
                End If
                ' Both crossings are usable. If they are the piece's two ends, nothing is cut. If
                ' one is an end, only the other one splits the piece. Otherwise SaveOldArcInfo
                ' cuts the piece into three.
                If breakSt AndAlso breakEn Then
                    Dim Ptss() As PointDouble = New PointDouble(1) {}
                    GetArcTowPs(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, Ptss)
                    Dim Ptst As PointDouble = Ptss(0)
                    Dim Pten As PointDouble = Ptss(1)
                    '相切点
                    If IsSamePoint(Pten, PtS(0)) Then
                        If IsSamePoint(Ptst, PtS(1)) Then
                            Continue For
                        Else
                            Dim temp As Double = GetLineAngle(PtS(1), MidArcs(i).OriginPt)
                            If temp > MidArcs(i).EndAngle Then
                                Continue For
                            End If
                            SaveOldArcInfo(i, PtS(1))
                            SaveCrossPS(PtS(1))
                        End If

                    ElseIf IsSamePoint(Ptst, PtS(0)) Then
                        If IsSamePoint(Pten, PtS(1)) Then
                            Continue For
                        Else
                            Dim temp As Double = GetLineAngle(PtS(1), MidArcs(i).OriginPt)
                            If temp > MidArcs(i).EndAngle Then
                                Continue For
                            End If
                            SaveOldArcInfo(i, PtS(1))
                            SaveCrossPS(PtS(1))
                        End If
                    ElseIf IsSamePoint(Pten, PtS(1)) Then
                        Dim temp As Double = GetLineAngle(PtS(0), MidArcs(i).OriginPt)
                        If temp > MidArcs(i).EndAngle Then
                            Continue For
                        End If
                        SaveOldArcInfo(i, PtS(0))
                        SaveCrossPS(PtS(0))
                    ElseIf IsSamePoint(Ptst, PtS(1)) Then
                        Dim temp As Double = GetLineAngle(PtS(0), MidArcs(i).OriginPt)
                        If temp > MidArcs(i).EndAngle Then
                            Continue For
                        End If
                        SaveOldArcInfo(i, PtS(0))
                        SaveCrossPS(PtS(0))
                    Else
                        ' Each crossing's angle is tested against the piece's end angle, and the
                        ' piece is left uncut when either lies beyond it.
                        Dim temp As Double = GetLineAngle(PtS(0), MidArcs(i).OriginPt)
                        Dim temp2 As Double = GetLineAngle(PtS(1), MidArcs(i).OriginPt)
                        If temp > MidArcs(i).EndAngle Then
                            Continue For
                        End If
                        If temp2 > MidArcs(i).EndAngle Then
                            Continue For
                        End If
                        SaveOldArcInfo(i, PtS(0), PtS(1))
                        SaveCrossPS(PtS(0))
                        SaveCrossPS(PtS(1))
                    End If
                ElseIf breakSt Then
                    Dim Ptss() As PointDouble = New PointDouble(1) {}
                    GetArcTowPs(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, Ptss)
                    Dim Ptst As PointDouble = Ptss(0)
                    Dim Pten As PointDouble = Ptss(1)

                    ' Only the first crossing is usable. At the piece's end it becomes the end
                    ' angle, at the piece's start it becomes the start angle, and inside the piece
                    ' it splits the piece.
                    If IsSamePoint(Pten, PtS(0)) Then
                        '起点靠近pts(0)
                        MidArcs(i).EndAngle = GetLineAngle(PtS(0), MidArcs(i).OriginPt)
                        ' Keeps the end above the start: start 350 with a crossing at 5 gives end
                        ' 365.
                        If MidArcs(i).StartAngle > MidArcs(i).EndAngle Then
                            MidArcs(i).EndAngle += 360
                        End If
                        SaveCrossPS(PtS(0))
                    ElseIf IsSamePoint(Ptst, PtS(0)) Then
                        '末端靠近pts（0）
                        Dim t As Double = GetLineAngle(PtS(0), MidArcs(i).OriginPt)
                        ' For a piece past 360, the new start is unwrapped when it falls below the
                        ' old start: a piece from 370 to 400 whose crossing reads as 10 keeps
                        ' start 370.
                        If MidArcs(i).EndAngle > 360 Then
                            If MidArcs(i).StartAngle > t Then
                                t += 360
                            End If
                        End If

                        MidArcs(i).StartAngle = t
                        SaveCrossPS(PtS(0))
                    Else '交点在中间
                        '保存新加入的圆弧
                        Dim temp As Double = GetLineAngle(PtS(0), MidArcs(i).OriginPt)
                        If temp > MidArcs(i).EndAngle Then
                            Continue For
                        End If

                        SaveOldArcInfo(i, PtS(0))
                        '保存交点
                        SaveCrossPS(PtS(0))
                    End If
                ElseIf breakEn Then
                    Dim Ptss() As PointDouble = New PointDouble(1) {}
                    GetArcTowPs(MidArcs(i).OriginPt, MidArcs(i).Radius, MidArcs(i).StartAngle, MidArcs(i).EndAngle, Ptss)
                    Dim Ptst As PointDouble = Ptss(0)
                    Dim Pten As PointDouble = Ptss(1)
                    ' Only the second crossing is usable; PtS(1) is handled as PtS(0) is above,
                    ' but a new start angle is not unwrapped.
                    If IsSamePoint(Pten, PtS(1)) Then
                        '起点靠近pts(1)
                        MidArcs(i).EndAngle = GetLineAngle(PtS(1), MidArcs(i).OriginPt)
                        If MidArcs(i).StartAngle > MidArcs(i).EndAngle Then
                            MidArcs(i).EndAngle += 360
                        End If

                        SaveCrossPS(PtS(1))
                    ElseIf IsSamePoint(Ptst, PtS(1)) Then
                        '末端靠近pts（1）
                        MidArcs(i).StartAngle = GetLineAngle(PtS(1), MidArcs(i).OriginPt)
                        SaveCrossPS(PtS(1))
                    Else '交点在中间
                        Dim temp As Double = GetLineAngle(PtS(1), MidArcs(i).OriginPt)
                        If temp > MidArcs(i).EndAngle Then
                            Continue For
                        End If
                        '保存新加入的圆弧
                        SaveOldArcInfo(i, PtS(1))
                        '保存交点
                        SaveCrossPS(PtS(1))
                    End If
                Else
                    '不处理
                End If
            End If
        Next
    End Sub

    '计算output，赋值 （新打断的对象信息）
    Private Sub CalNewLineInfo(pt1 As PointDouble, pt2 As PointDouble, type As Integer, width As Double)
        ' Queues one piece of the new line with key -1, starting the four line arrays afresh when
        ' MediPs is Nothing.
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

    ''' <summary>
    ''' Queues one piece of the new arc with key -1, starting the arc arrays afresh when MidArcs is
    ''' Nothing.
    ''' </summary>
    Private Sub CalNewArcInfo(OriginPt As PointDouble, Radius As Double, StartAngle As Double, EndAngle As Double, type As Integer, width As Double)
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


    ''' <summary>
    ''' Appends a stored arc as a piece carrying its own key, type and width, with its angles moved
    ''' into the drawing frame (360 minus each, swapped). An object here that is not an ArcBlock
    ''' fails on the conversion to ArcBlock.
    ''' </summary>
    Private Sub GetOldArcInfoBytkey(tkey As Integer)
        Dim bInfo As BlockInfo = BlockInfoDic(tkey)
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

        ArcSelectFids(ArcSelectFids.Length - 1) = tkey
        ArcSelectTypes(ArcSelectTypes.Length - 1) = bInfo.Type
        arcWidth(arcWidth.Length - 1) = bInfo.Width
        Dim oarc As ArcBlock = bInfo.Obj
        MidArcs(MidArcs.Length - 1).OriginPt = GetOriginPtByMbr(oarc.DblMbr)
        MidArcs(MidArcs.Length - 1).Radius = GetRadiusByMbr(oarc.DblMbr)
        MidArcs(MidArcs.Length - 1).StartAngle = 360 - oarc.EndAng
        MidArcs(MidArcs.Length - 1).EndAngle = 360 - oarc.StartAng
    End Sub

    ''' <summary>
    ''' Appends a stored line's first two vertices as a piece carrying its key, type and width.
    ''' </summary>
    Private Sub GetOldLineInfoBytkey(tkey As Integer)
        Dim bInfo As BlockInfo = BlockInfoDic(tkey)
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

        SelectFids(SelectFids.Length - 1) = tkey
        SelectTypes(SelectTypes.Length - 1) = bInfo.Type
        lineWidth(lineWidth.Length - 1) = bInfo.Width
        Dim oline As PolyLineBlock = bInfo.Obj
        MediPs(MediPs.Length - 2) = oline.ps(0)
        MediPs(MediPs.Length - 1) = oline.ps(1)
    End Sub

    ''' <summary>
    ''' Splits line piece index/2 at Crosspt. The original keeps its start and now ends at Crosspt,
    ''' and a new piece from the old end to Crosspt is appended with the same key, type and width.
    ''' index is the even MediPs position, so index / 2 is exact. Example: (0,0)-(10,0) cut at (4,0)
    ''' leaves (0,0)-(4,0) and appends (10,0)-(4,0).
    ''' </summary>
    Private Sub SaveOldLineInfo(index As Integer, Crosspt As PointDouble)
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
    ''' Splits arc piece index at Crosspt. The original now ends at the crossing angle, and a new
    ''' piece from that angle to the old end is appended with the same key, type and width.
    ''' </summary>
    Private Sub SaveOldArcInfo(index As Integer, Crosspt As PointDouble)
        ReDim Preserve ArcSelectFids(ArcSelectFids.Length)
        ReDim Preserve ArcSelectTypes(ArcSelectTypes.Length)
        ReDim Preserve arcWidth(arcWidth.Length)
        ReDim Preserve MidArcs(MidArcs.Length)
        ArcSelectFids(ArcSelectFids.Length - 1) = ArcSelectFids(index)
        ArcSelectTypes(ArcSelectTypes.Length - 1) = ArcSelectTypes(index)
        arcWidth(arcWidth.Length - 1) = arcWidth(index)
        MidArcs(MidArcs.Length - 1).OriginPt = MidArcs(index).OriginPt
        MidArcs(MidArcs.Length - 1).Radius = MidArcs(index).Radius
        '旧圆弧的夹角小于0的情况
        Dim Ang As Double = GetLineAngle(Crosspt, MidArcs(index).OriginPt)
        ' The crossing is unwrapped for a piece running past 360 only when the unwrapped angle
        ' stays inside the piece. Example: a piece from 300 to 420 with a crossing at 30 gives
        ' 390, so the pieces become 300 to 390 and 390 to 420.
        If MidArcs(index).EndAngle > 360 Then
            If Ang < MidArcs(index).StartAngle Then
                If Ang + 360 < MidArcs(index).EndAngle Then
                    Ang += 360
                End If
            End If
        End If
        MidArcs(MidArcs.Length - 1).StartAngle = Ang
        MidArcs(MidArcs.Length - 1).EndAngle = MidArcs(index).EndAngle
        MidArcs(index).EndAngle = Ang
    End Sub

    ''' <summary>
    ''' Splits arc piece index at two crossings into three pieces that share its key, type and
    ''' width, putting the two angles in order first.
    ''' </summary>
    Private Sub SaveOldArcInfo(index As Integer, Crosspt1 As PointDouble, CrossPt2 As PointDouble)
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
        Dim Ang As Double = GetLineAngle(Crosspt1, MidArcs(index).OriginPt)
        Dim Ang2 As Double = GetLineAngle(CrossPt2, MidArcs(index).OriginPt)

        If MidArcs(index).EndAngle > 360 Then
            If Ang < MidArcs(index).StartAngle Then
                Ang += 360
            End If
            If Ang2 < MidArcs(index).StartAngle Then
                Ang2 += 360
            End If
        End If
        ' Example: a piece from 0 to 180 with crossings at 120 and 45 becomes 0 to 45, 45 to 120
        ' and 120 to 180.
        If Ang > Ang2 Then
            MidArcs(MidArcs.Length - 2).StartAngle = Ang2
            MidArcs(MidArcs.Length - 2).EndAngle = Ang
            MidArcs(MidArcs.Length - 1).StartAngle = Ang
            MidArcs(MidArcs.Length - 1).EndAngle = MidArcs(index).EndAngle
            MidArcs(index).EndAngle = Ang2
        Else
            MidArcs(MidArcs.Length - 2).StartAngle = Ang
            MidArcs(MidArcs.Length - 2).EndAngle = Ang2
            MidArcs(MidArcs.Length - 1).StartAngle = Ang2
            MidArcs(MidArcs.Length - 1).EndAngle = MidArcs(index).EndAngle
            MidArcs(index).EndAngle = Ang
        End If

    End Sub

    ''' <summary>
    ''' Appends the point unless IsSamePoint finds an equal one already recorded.
    ''' </summary>
    Private Sub SaveCrossPS(CrossPt As PointDouble)
        Dim SaveCross As Integer = CrossPS.IndexOf(CrossPt)
        If CrossPsContains(CrossPt) = False Then  '加一道过滤
            CrossPS.Add(CrossPt)
        End If
    End Sub

    ''' <summary>
    ''' Linear scan that compares with IsSamePoint tolerance rather than exact equality.
    ''' </summary>
    Private Function CrossPsContains(CPt As PointDouble) As Boolean
        For i As Integer = 0 To CrossPS.Count - 1
            If IsSamePoint(CPt, CType(CrossPS(i), PointDouble)) Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Removes duplicate stored lines and arcs. For each key, the objects whose boxes meet its box
    ''' are compared with IsSameLine or IsSameArc, and every match is marked. A marked key is not
    ''' used as a reference later, so in each duplicate group the key visited first stays. Removal
    ''' touches BlockInfoDic only; QuadTree and Tkeylist keep the key, and later lookups get Nothing
    ''' for it.
    ''' </summary>
    Public Sub DelSameObj()
        Dim tkeys As New List(Of Integer)
        If BlockInfoDic Is Nothing OrElse BlockInfoDic.Count = 0 Then Return
        Dim keyList As List(Of Integer) = BlockInfoDic.Keys.ToList
        Dim tki As Integer
        ' The last key is not used as a reference, but it can still be found as a match of an
        ' earlier key.
        For i As Integer = 0 To keyList.Count - 2
            tki = keyList(i)
            If tkeys.Contains(tki) OrElse BlockInfoDic.ContainsKey(tki) = False Then Continue For
            Dim iblock As BlockInfo = BlockInfoDic(tki)
            Dim ilist As List(Of Integer) = Nothing
            GetTkeyListBymbr(iblock.Obj.DblMbr, ilist)
            For j As Integer = 0 To ilist.Count - 1
                If tki = ilist(j) Then Continue For
                If tkeys.Contains(ilist(j)) OrElse BlockInfoDic.ContainsKey(ilist(j)) = False Then Continue For
                Dim jblock As BlockInfo = BlockInfoDic(ilist(j))
                If TypeOf (iblock.Obj) Is PolyLineBlock AndAlso TypeOf (jblock.Obj) Is PolyLineBlock Then
                    '线
                    Dim ipt1 As New PointDouble
                    Dim ipt2 As New PointDouble
                    iblock.Obj.GetBegEndPoint(ipt1, ipt2)
                    Dim jpt1 As New PointDouble
                    Dim jpt2 As New PointDouble
                    jblock.Obj.GetBegEndPoint(jpt1, jpt2)
                    If ComponentMath.IsSameLine(ipt1, ipt2, jpt1, jpt2) Then
                        tkeys.Add(ilist(j))
                    End If
                ElseIf TypeOf (iblock.Obj) Is ArcBlock AndAlso TypeOf (jblock.Obj) Is ArcBlock Then
                    Dim iArc As ArcBlock = iblock.Obj
                    Dim jArc As ArcBlock = jblock.Obj
                    Dim iOriginPt As PointDouble = GetOriginPtByMbr(iArc.DblMbr)
                    Dim iRadius As Double = GetRadiusByMbr(iArc.DblMbr)
                    Dim iStartAng As Double = iArc.StartAng
                    Dim iEndAng As Double = iArc.EndAng
                    Dim jOriginPt As PointDouble = GetOriginPtByMbr(jArc.DblMbr)
                    Dim jRadius As Double = GetRadiusByMbr(jArc.DblMbr)
                    Dim jStartAng As Double = jArc.StartAng
                    Dim jEndAng As Double = jArc.EndAng
                    ' The raw block angles are compared, which is consistent because both arcs use
                    ' the same frame.
                    If ComponentMath.IsSameArc(iOriginPt, iRadius, iStartAng, iEndAng,
                                   jOriginPt, jRadius, jStartAng, jEndAng) Then
                        tkeys.Add(ilist(j))
                    End If
                End If
            Next
        Next
        ' Removal waits until the scan ends, so keyList and the ContainsKey checks see an
        ' unchanged dictionary throughout the scan.
        For Each key As Integer In tkeys
            BlockInfoDic.Remove(key)
        Next
    End Sub
End Class
