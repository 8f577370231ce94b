' Answers geometric and layer questions about drawing objects held in a CadCore. It tests whether
' a wall and a girder overlap along their length (straight polylines or arcs), whether a girder
' lies on a board, and whether a point falls inside a shape. It also finds which neighbouring line
' leaves a shared end point at the smallest turning angle, and deletes layer objects, optionally
' filtered by pen code. Layer numbers are split into a paper id (the quotient by 100000) and a
' layer code (the remainder). Layer queries first collect object ids with GetAllObjs or
' GetLayerObj, then read each object with GetObjValue using the same layer number and id.
Imports System.Drawing
Imports CadLib

Partial Public Class LayerObjectClass

    ''' <summary>
    ''' Returns True only when both objects are polylines or both are arcs and they run together.
    ''' For polylines only ps(0) and ps(1) of each are used: the lines must be parallel, the wall
    ''' start must lie within half the wall thickness of the girder line, and the shared length must
    ''' be at least half the wall length. For arcs the radii must match within 0.1, the centres must
    ''' lie closer than half the thickness, and the shorter span must fall inside the longer one.
    ''' Any other pairing of types returns False.
    ''' </summary>
    Public Shared Function HaveWallUpGirder(ByVal wallobj As GraphicsBlock, ByVal wallPly As Integer, ByVal girderLineObj As GraphicsBlock) As Boolean
        If TypeOf girderLineObj Is PolyLineBlock AndAlso TypeOf wallobj Is PolyLineBlock Then
            Dim begpt1 As PointDouble = CType(girderLineObj, PolyLineBlock).ps(0)
            Dim endpt1 As PointDouble = CType(girderLineObj, PolyLineBlock).ps(1)
            Dim begpt2 As PointDouble = CType(wallobj, PolyLineBlock).ps(0)
            Dim endpt2 As PointDouble = CType(wallobj, PolyLineBlock).ps(1)
            If ComponentMath.IsParallel(begpt1, endpt1, begpt2, endpt2) Then
                ' CInt rounds the distance to the nearest integer. With wallPly 15 the limit is
                ' CInt(7.5) = 8, so a distance of 7.6 rounds to 8 and still passes, while 8.6
                ' rounds to 9 and is rejected.
                Dim jl As Integer = CInt(ComponentMath.GetPtToLine(begpt1, endpt1, begpt2))
                If jl > CInt(wallPly / 2) Then
                    Return False
                End If
                ' The wall copy built by GetMoveObj from the distance jl and the girder start
                ' point is measured against the girder. The original wall object is not changed.
                Dim wallcopy As GraphicsBlock = GetMoveObj(wallobj, jl, begpt1)
                Dim len As Integer = GetCrossPartLen(wallcopy, girderLineObj)
                If len = 0 Then
                    Return False
                End If
                ' The overlap is compared with half the wall length. With CalcLen 3000, a shared
                ' length of 1500 returns True and 1499 returns False.
                If len >= wallobj.CalcLen / 2 Then
                    Return True
                End If
                Return False
            Else
                Return False
            End If
        ElseIf TypeOf girderLineObj Is ArcBlock AndAlso TypeOf wallobj Is ArcBlock Then
            If Math.Abs(ComponentMath.GetRadiusByMbr(CType(girderLineObj, ArcBlock).DblMbr) - ComponentMath.GetRadiusByMbr(CType(wallobj, ArcBlock).DblMbr)) < 0.1 Then
                Dim cpt1 As PointDouble = ComponentMath.GetOriginPtByMbr(girderLineObj.DblMbr)
                Dim cpt2 As PointDouble = ComponentMath.GetOriginPtByMbr(wallobj.DblMbr)
                Dim dis As Double = ComponentMath.CalcDistance(cpt1, cpt2)
                If dis < wallPly / 2 Then
                    Dim pt1 As PointDouble, pt2 As PointDouble
                    Dim pt3 As PointDouble, pt4 As PointDouble
                    ComponentMath.GetBegEndPt(girderLineObj, pt1, pt2)
                    ComponentMath.GetBegEndPt(wallobj, pt3, pt4)

                    ' Subtracting from 360 mirrors each angle, which also swaps start and end. The
                    ' span therefore still runs from startang to endang.
                    Dim startang1 As Double = 360 - CType(girderLineObj, ArcBlock).EndAng
                    Dim endang1 As Double = 360 - CType(girderLineObj, ArcBlock).StartAng
                    Dim startang2 As Double = 360 - CType(wallobj, ArcBlock).EndAng
                    Dim endang2 As Double = 360 - CType(wallobj, ArcBlock).StartAng
                    Dim ang1 As Double = ComponentMath.GetArcAngle(startang1, endang1)
                    Dim ang2 As Double = ComponentMath.GetArcAngle(startang2, endang2)
                    ' The arc with the larger span is treated as the container. Both ends of the
                    ' other arc, measured with GetArcAngle from the container's start, must lie
                    ' within the container's span. And is used rather than AndAlso, so both
                    ' GetArcAngle calls run every time.
                    If ang1 > ang2 Then
                        If ang1 > ComponentMath.GetArcAngle(startang1, startang2) And ang1 > ComponentMath.GetArcAngle(startang1, endang2) Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        If ang2 > ComponentMath.GetArcAngle(startang2, startang1) And ang2 > ComponentMath.GetArcAngle(startang2, endang1) Then
                            Return True
                        Else
                            Return False
                        End If
                    End If
                End If
                Return False
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Works like HaveWallUpGirder, but measures against the girder. The tolerance is half the
    ''' girder thickness, and the overlap must reach half the girder length. For arcs, IsArcParallel
    ''' with half the girder thickness replaces the separate radius and centre checks, and the test
    ''' is based on corner angles taken at the centres.
    ''' </summary>
    Public Shared Function HaveGirderUnderWall(ByVal girderLineObj As GraphicsBlock, ByVal girderPly As Integer, ByVal wallobj As GraphicsBlock) As Boolean

        If TypeOf girderLineObj Is PolyLineBlock AndAlso TypeOf wallobj Is PolyLineBlock Then
            Dim begpt1 As PointDouble = CType(girderLineObj, PolyLineBlock).ps(0)
            Dim endpt1 As PointDouble = CType(girderLineObj, PolyLineBlock).ps(1)
            Dim begpt2 As PointDouble = CType(wallobj, PolyLineBlock).ps(0)
            Dim endpt2 As PointDouble = CType(wallobj, PolyLineBlock).ps(1)
            If ComponentMath.IsParallel(begpt1, endpt1, begpt2, endpt2) Then
                Dim jl As Integer = CInt(ComponentMath.GetPtToLine(begpt1, endpt1, begpt2))
                ' This test uses >=, unlike the > in HaveWallUpGirder. With girderPly 300 the
                ' limit is 150, so a distance of exactly 150 is rejected here but would be
                ' accepted there.
                If jl >= CInt(girderPly / 2) Then
                    Return False
                End If
                Dim wallcopy As GraphicsBlock = GetMoveObj(wallobj, jl, begpt1)
                Dim len As Integer = GetCrossPartLen(wallcopy, girderLineObj)
                If len = 0 Then
                    Return False
                End If
                ' The threshold is half the girder length, not half the wall length. With a girder
                ' CalcLen of 4000, the overlap must be at least 2000.
                If len >= girderLineObj.CalcLen / 2 Then
                    Return True
                End If
                Return False
            Else
                Return False
            End If
        ElseIf TypeOf girderLineObj Is ArcBlock AndAlso TypeOf wallobj Is ArcBlock Then

            Dim cpt1 As PointDouble = ComponentMath.GetOriginPtByMbr(girderLineObj.DblMbr)
            Dim r1 As Double = ComponentMath.GetRadiusByMbr(girderLineObj.DblMbr)
            Dim startang1 As Double = 360 - CType(girderLineObj, ArcBlock).EndAng
            Dim endang1 As Double = 360 - CType(girderLineObj, ArcBlock).StartAng
            Dim cpt2 As PointDouble = ComponentMath.GetOriginPtByMbr(wallobj.DblMbr)
            Dim r2 As Double = ComponentMath.GetRadiusByMbr(wallobj.DblMbr)

            If ComponentMath.IsArcParallel(cpt1, r1, startang1, endang1, cpt2, r2, CInt(girderPly / 2)) Then
                Dim pt1 As PointDouble, pt2 As PointDouble
                Dim pt3 As PointDouble, pt4 As PointDouble
                ComponentMath.GetBegEndPt(girderLineObj, pt1, pt2)
                ComponentMath.GetBegEndPt(wallobj, pt3, pt4)

                ' ang1 is the angle the girder subtends at its own centre. ang2 and ang3 are the
                ' angles from the girder start to the two wall ends, so an end counts as within
                ' the girder when its angle is smaller than ang1.
                Dim ang1 As Double = ComponentMath.GetConnerAngle(pt1, pt2, cpt1)
                Dim ang2 As Double = ComponentMath.GetConnerAngle(pt1, pt3, cpt1)
                Dim ang3 As Double = ComponentMath.GetConnerAngle(pt1, pt4, cpt1)

                ' If at least one wall end lies within the girder, the girder may not exceed twice
                ' the angle of what it covers. When both ends are inside, that is the wall's own
                ' angle: ang1 80 against a wall angle of 20 fails, since 80 > 40. When only one
                ' end is inside, the limit is twice the angle to that end: ang1 60 with ang2 20
                ' fails, while ang2 40 passes.
                If ang1 > ang2 OrElse ang1 > ang3 Then
                    If ang1 > ang2 AndAlso ang1 > ang3 Then
                        If ang1 > ComponentMath.GetConnerAngle(pt3, pt4, cpt1) * 2 Then
                            Return False
                        End If
                    ElseIf ang1 > ang2 Then
                        If ang1 > ang2 * 2 Then
                            Return False
                        End If
                    ElseIf ang1 > ang3 * 2 Then
                        Return False
                    End If
                    Return True
                End If
                ' Neither wall end fell within the girder, so the check runs from the wall side
                ' instead. It returns True when the girder start lies within the wall's angle,
                ' measured from the wall start at the wall centre.
                ang1 = ComponentMath.GetConnerAngle(pt3, pt4, cpt2)
                ang2 = ComponentMath.GetConnerAngle(pt3, pt1, cpt2)
                If ang1 > ang2 Then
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

    ''' <summary>
    ''' A looser form of HaveGirderUnderWall. For polylines, any nonzero shared length returns True.
    ''' For arcs, the radii must agree within 0.1, the centres must lie closer than half the girder
    ''' thickness, and at least one wall end must lie within the girder's angle measured from the
    ''' girder start.
    ''' </summary>
    Public Shared Function HaveGirderUnderWall1(ByVal girderLineObj As GraphicsBlock, ByVal girderPly As Integer, ByVal wallobj As GraphicsBlock) As Boolean

        If TypeOf girderLineObj Is PolyLineBlock AndAlso TypeOf wallobj Is PolyLineBlock Then
            Dim begpt1 As PointDouble = CType(girderLineObj, PolyLineBlock).ps(0)
            Dim endpt1 As PointDouble = CType(girderLineObj, PolyLineBlock).ps(1)
            Dim begpt2 As PointDouble = CType(wallobj, PolyLineBlock).ps(0)
            Dim endpt2 As PointDouble = CType(wallobj, PolyLineBlock).ps(1)
            If ComponentMath.IsParallel(begpt1, endpt1, begpt2, endpt2) Then
                Dim jl As Integer = CInt(ComponentMath.GetPtToLine(begpt1, endpt1, begpt2))
                ' Like HaveWallUpGirder, this uses >, so a distance equal to the rounded half
                ' thickness is still accepted.
                If jl > CInt(girderPly / 2) Then
                    Return False
                End If
                Dim wallcopy As GraphicsBlock = GetMoveObj(wallobj, jl, begpt1)
                Dim len As Integer = GetCrossPartLen(wallcopy, girderLineObj)
                If len = 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        ElseIf TypeOf girderLineObj Is ArcBlock AndAlso TypeOf wallobj Is ArcBlock Then
            If Math.Abs(ComponentMath.GetRadiusByMbr(CType(girderLineObj, ArcBlock).DblMbr) - ComponentMath.GetRadiusByMbr(CType(wallobj, ArcBlock).DblMbr)) < 0.1 Then
                Dim cpt1 As PointDouble = ComponentMath.GetOriginPtByMbr(girderLineObj.DblMbr)
                Dim cpt2 As PointDouble = ComponentMath.GetOriginPtByMbr(wallobj.DblMbr)
                Dim dis As Double = ComponentMath.CalcDistance(cpt1, cpt2)
                If dis < girderPly / 2 Then
                    Dim pt1 As PointDouble, pt2 As PointDouble
                    Dim pt3 As PointDouble, pt4 As PointDouble
                    ComponentMath.GetBegEndPt(girderLineObj, pt1, pt2)
                    ComponentMath.GetBegEndPt(wallobj, pt3, pt4)

                    Dim cpt As PointDouble = ComponentMath.GetOriginPtByMbr(girderLineObj.DblMbr)
                    Dim ang1 As Double = ComponentMath.GetConnerAngle(pt1, pt2, cpt)
                    Dim ang2 As Double = ComponentMath.GetConnerAngle(pt1, pt3, cpt)
                    Dim ang3 As Double = ComponentMath.GetConnerAngle(pt1, pt4, cpt)

                    ' ang2 and ang3 are the angles from the girder start to each wall end. A
                    ' single end inside the girder's angle ang1 is enough.
                    If ang1 > ang2 OrElse ang1 > ang3 Then
                        '梁与墙在同一个弧上
                        Return True
                    Else
                        Return False
                    End If

                End If
                Return False
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns True when the board wholly contains the girder. Failing that, it returns True when
    ''' OverlayClass reports the girder line lying over the board's area; otherwise False.
    ''' </summary>
    Public Shared Function HaveGirderUpBaord(ByVal girderLineObj As GraphicsBlock, ByVal boardObj As GraphicsBlock) As Boolean

        If ComponentMath.IsFullContain(boardObj, girderLineObj) Then
            Return True
        End If

        If OverlayClass.IsLineOverAreaGraphy(girderLineObj, boardObj) Then
            Return True
        End If

        Return False
    End Function

    '清空图层
    Public Shared Sub ClearLayer(ByVal fnos() As Integer, ByVal PenCode As Integer, ByVal CadObj As CadCore)
        ' Only fnos(0) decides the mode, so fnos must hold at least one element. For layer code 1,
        ' every object of each listed layer is deleted and PenCode is ignored. For any other code,
        ' ids are read from fnos(0) only, and each id is deleted from every layer in fnos. This
        ' relies on matching objects sharing ids across the layers.
        Dim FidArr() As Integer = Nothing
        If fnos Is Nothing Then
            Exit Sub
        End If
        Dim Fno As Integer = fnos(0)
        If GetFNO(Fno) = 1 Then
            'pline
            For k As Integer = 0 To fnos.Length - 1
                '获取FNO中所有对象
                CadObj.GetAllObjs(fnos(k), FidArr)
                ' A layer with no objects is skipped, and the remaining layers are still cleared.
                If FidArr Is Nothing Then
                    Continue For
                End If
                For i As Integer = 0 To FidArr.Length - 1
                    CadObj.DeleteObject(fnos(k), FidArr(i))
                Next
            Next
        Else
            '获取FNO中所有对象
            CadObj.GetAllObjs(Fno, FidArr)
            If FidArr Is Nothing OrElse FidArr.Length = 0 Then
                Exit Sub
            End If
            ' A PenCode of -1 deletes every id found in the first layer, with no pen filter.
            If PenCode = -1 Then
                For i As Integer = 0 To FidArr.Length - 1
                    For k As Integer = 0 To fnos.Length - 1
                        CadObj.DeleteObject(fnos(k), FidArr(i))
                    Next
                Next
            Else
                '获取对象
                For i As Integer = 0 To FidArr.Length - 1
                    Dim tmpObj As GraphicsBlock = CadObj.GetObjValue(Fno, FidArr(i))
                    If tmpObj Is Nothing Then
                        Continue For
                    End If
                    ' Both the pen code and the next one are deleted. With PenCode 4, objects
                    ' drawn with pens 4 and 5 go, and pen 6 stays.
                    If tmpObj.PenCode <> PenCode And tmpObj.PenCode <> PenCode + 1 Then
                        Continue For
                    End If
                    For k As Integer = 0 To fnos.Length - 1
                        CadObj.DeleteObject(fnos(k), FidArr(i))
                    Next
                Next
            End If
            Dim fl As Integer = GetFNO(Fno)
            ' For layer code 201, the following layer Fno + 1 is cleared as well, with the same
            ' pen rule. This second pass is independent of the other layers in fnos.
            If fl = 201 Then
                FidArr = Nothing
                CadObj.GetAllObjs(Fno + 1, FidArr)
                If FidArr Is Nothing Then
                    Exit Sub
                End If
                If PenCode = -1 Then
                    For i As Integer = 0 To FidArr.Length - 1
                        CadObj.DeleteObject(Fno + 1, FidArr(i))
                    Next
                Else
                    For i As Integer = 0 To FidArr.Length - 1
                        Dim tmp2Obj As GraphicsBlock = CadObj.GetObjValue(Fno + 1, FidArr(i))
                        If tmp2Obj Is Nothing Then
                            Continue For
                        End If
                        '清除标注钢筋
                        If tmp2Obj.PenCode <> PenCode And tmp2Obj.PenCode <> PenCode + 1 Then
                            Continue For
                        End If
                        CadObj.DeleteObject(Fno + 1, FidArr(i))
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes every object of a single layer whose value can be read. Ids for which GetObjValue
    ''' returns Nothing are left in place.
    ''' </summary>
    Public Shared Sub ClearLayer(ByVal fno As Integer, ByVal CadObj As CadCore)
        Dim FidArr() As Integer = Nothing
        '获取FNO中所有对象
        CadObj.GetAllObjs(fno, FidArr)
        If FidArr Is Nothing OrElse FidArr.Length = 0 Then
            Exit Sub
        End If
        '获取对象
        For i As Integer = 0 To FidArr.Length - 1
            Dim tmpObj As GraphicsBlock = CadObj.GetObjValue(fno, FidArr(i))
            If tmpObj Is Nothing Then
                Continue For
            End If
            CadObj.DeleteObject(fno, FidArr(i))
        Next
    End Sub

    '是否有层属性
    Public Shared Function IsReIns(ByVal type As Integer, ByVal fno As Integer, ByVal paperid As Integer, ByVal cadobj As CadCore) As Boolean
        ' The layer number is first mapped through GetRealFno for the given paper, and the field
        ' query runs on that real layer.
        Dim realFno As Integer = cadobj.GetRealFno(paperid, fno)
        Dim FidArr() As Integer = Nothing
        ' True if any object's FieldCode.Type field equals type.
        cadobj.GetFidsByField(realFno, FidArr, FieldCode.Type, type)
        If FidArr Is Nothing OrElse FidArr.Length = 0 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' A cheap MBR overlap check against a box built from the point rejects most misses first. Arcs
    ''' and ellipses are then hit-tested on a GraphicsPath, with the point narrowed to Single.
    ''' Unions use the crossing count in IsPointInUnion, and all other objects use the even-odd
    ''' polygon test.
    ''' </summary>
    Public Shared Function IsVisible(ByVal obj As GraphicsBlock, ByVal pt As PointDouble) As Boolean
        If obj Is Nothing Then
            Return False
        End If
        Dim objmbr As New MBRDoubleVar
        GetMbrValue(pt, objmbr)
        If OverlayClass.IsMbrOver(obj.DblMbr, objmbr) = False Then
            Return False
        End If

        If TypeOf obj Is ArcBlock OrElse TypeOf obj Is EllipseBlock Then
            Dim pth As New Drawing2D.GraphicsPath
            GraphyTransPath(obj, pth)
            If pth Is Nothing Then
                Return False
            End If
            Dim isv As Boolean = pth.IsVisible(New PointF(CSng(pt.X), CSng(pt.Y)))
            ' The path holds GDI+ resources, so it is disposed as soon as the hit test has
            ' produced its result.
            pth.Dispose()
            Return isv
        End If
        If TypeOf obj Is UnionBlock Then
            Return IsPointInUnion(CType(obj, UnionBlock), pt)
        End If

        Return IsPointInPolygon(obj, pt)
    End Function

    ''' <summary>
    ''' The polyline's points are converted by PsDblToPs and added as an open figure.
    ''' GraphicsPath.IsVisible fills open figures as if closed, so the last point implicitly joins
    ''' the first.
    ''' </summary>
    Public Shared Function IsVisible1(ByVal polyObj As PolyLineBlock, ByVal pt As PointDouble) As Boolean
        If polyObj Is Nothing Then
            Return False
        End If
        Dim pth As New Drawing2D.GraphicsPath
        Dim points() As Point = Nothing
        ComponentMath.PsDblToPs(polyObj.ps, points)
        pth.AddLines(points)
        Dim isv As Boolean = pth.IsVisible(ComponentMath.PointDblToPoint(pt))
        pth.Dispose()
        pth = Nothing
        Return isv
    End Function

    ''' <summary>
    ''' The union boundary is built as a path by UnionTransPath. A path that comes back as Nothing
    ''' means no hit.
    ''' </summary>
    Public Shared Function IsVisible1(ByVal union As UnionBlock, ByVal pt As PointDouble) As Boolean
        If union Is Nothing Then
            Return False
        End If
        Dim pth As System.Drawing.Drawing2D.GraphicsPath = Nothing
        UnionTransPath(union, pth)
        If pth Is Nothing Then
            Return False
        End If
        Dim isv As Boolean = pth.IsVisible(ComponentMath.PointDblToPoint(pt))
        pth.Dispose()
        pth = Nothing
        Return isv
    End Function

    ''' <summary>
    ''' The ellipse is drawn from its bounding box, so it is always axis-aligned inside its MBR. The
    ''' left and top edges keep their fractional part as Single.
    ''' </summary>
    Public Shared Function IsVisible(ByVal ellip As EllipseBlock, ByVal pt As PointDouble) As Boolean
        If ellip Is Nothing Then
            Return False
        End If
        Dim pth As New Drawing2D.GraphicsPath
        Dim rec As New RectangleF
        rec.X = CSng(ellip.DblMbr.XMin)
        rec.Y = CSng(ellip.DblMbr.YMin)
        rec.Width = CInt(ellip.DblMbr.XMax - ellip.DblMbr.XMin)
        ' The width and height, rounded by CInt, are the MBR width and height.
        rec.Height = CInt(ellip.DblMbr.YMax - ellip.DblMbr.YMin)
        pth.AddEllipse(rec)
        Dim isv As Boolean = pth.IsVisible(ComponentMath.PointDblToPoint(pt))
        pth.Dispose()
        pth = Nothing
        Return isv
    End Function

    ''' <summary>
    ''' Even-odd ray test. j trails i by one, wrapping from the last vertex to the first, so every
    ''' edge is visited. Each edge that straddles the horizontal line through Pt toggles Result when
    ''' Pt lies left of the edge's x at that height. For the square (0,0),(10,0),(10,10),(0,10) and
    ''' Pt (5,5), only the edge at x = 10 toggles, so the result is True.
    ''' </summary>
    Private Shared Function IsPointInPolygon(ByVal graphy As GraphicsBlock, ByVal Pt As PointDouble) As Boolean
        Dim pts() As PointDouble = Nothing
        ComponentMath.GetObjPs(graphy, pts)
        If pts Is Nothing Then
            Return False
        End If
        Dim Result As Boolean = False
        Dim j As Integer = pts.Length - 1
        For i As Integer = 0 To pts.Length - 1
            Dim p As PointDouble = pts(i)
            Dim q As PointDouble = pts(j)
            ' The straddle test includes the lower end of the edge and excludes the upper one, so
            ' a vertex shared by two edges is counted once.
            If ((p.Y <= Pt.Y) AndAlso (Pt.Y < q.Y)) OrElse ((q.Y <= Pt.Y) AndAlso (Pt.Y < p.Y)) Then
                If (q.Y - p.Y = 0.0) Then
                    Return False
                End If
                If Pt.X - p.X < (q.X - p.X) * (Pt.Y - p.Y) / (q.Y - p.Y) Then
                    Result = Not Result
                End If
            End If
            j = i
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Counts crossings of a ray running right from pt across the union's members; data is indexed
    ''' from 1. An odd count means inside. A tolerance of 1 unit treats near-equal coordinates as
    ''' equal.
    ''' </summary>
    Private Shared Function IsPointInUnion(ByVal graphy As UnionBlock, ByVal pt As PointDouble) As Boolean
        Dim isin As Boolean = False
        For i As Integer = 1 To graphy.data.Count
            If TypeOf (graphy.data(i)) Is PolyLineBlock Then '直线类型

                Dim pt1 As New PointDouble
                Dim pt2 As New PointDouble
                CType(graphy.data(i), PolyLineBlock).GetBegEndPoint(pt1, pt2)
                ' Segments rising by 1 unit or less are ignored, as is any point within 1 unit of
                ' a segment's upper end, so shared vertices are not counted twice.
                If Math.Abs(pt2.Y - pt1.Y) <= 1 Then Continue For
                If Math.Abs(pt.Y - Math.Max(pt1.Y, pt2.Y)) <= 1 Then Continue For
                Dim IntsectY1 As Double = 0, IntsectY2 As Double = 0, IntsectX1 As Double = 0, IntsectX2 As Double = 0
                If pt1.Y > pt2.Y Then
                    IntsectY1 = pt1.Y
                    IntsectY2 = pt2.Y
                    IntsectX1 = pt1.X
                    IntsectX2 = pt2.X
                Else
                    IntsectY2 = pt1.Y
                    IntsectY1 = pt2.Y
                    IntsectX2 = pt1.X
                    IntsectX1 = pt2.X
                End If

                If Math.Abs(pt.Y - IntsectY1) <= 1 OrElse pt.Y > IntsectY1 Then Continue For
                If pt.Y < IntsectY2 AndAlso Not (Math.Abs(pt.Y - IntsectY2) <= 1) Then Continue For
                ' Segments lying wholly left of the point, or touching it within 1 unit, cannot
                ' cross a rightward ray.
                If Math.Abs(pt.X - Math.Max(pt1.X, pt2.X)) <= 1 OrElse pt.X > Math.Max(pt1.X, pt2.X) Then Continue For
                ' A segment lying wholly right of the point is crossed outright. For a point
                ' within the segment's x-range, the slope from the lower end to the point is
                ' compared with the segment's own slope to decide the side.
                If Math.Abs(pt.X - Math.Min(pt1.X, pt2.X)) <= 1 OrElse pt.X < Math.Min(pt1.X, pt2.X) Then
                    isin = Not isin
                    Continue For
                ElseIf (pt.Y - IntsectY2) / (pt.X - IntsectX2) > (IntsectY1 - IntsectY2) / (IntsectX1 - IntsectX2) Then
                    isin = Not isin
                    Continue For
                End If

            ElseIf TypeOf graphy.data(i) Is ArcBlock Then '圆弧
                ' An arc is considered only when pt.Y lies between its MBR bottom (within 1 unit)
                ' and its top, excluding the top itself.
                If (Math.Abs(CType(graphy.data(i), ArcBlock).DblMbr.YMin - pt.Y) <= 1 OrElse CType(graphy.data(i), ArcBlock).DblMbr.YMin < pt.Y) AndAlso pt.Y < CType(graphy.data(i), ArcBlock).DblMbr.YMax Then
                    Dim arc As ArcBlock = CType(graphy.data(i), ArcBlock)
                    Dim Cpt As PointDouble = ComponentMath.GetOriginPtByMbr(arc.DblMbr)
                    Dim Radius As Double = ComponentMath.GetRadiusByMbr(arc.DblMbr)
                    Dim EndAng As Double = 360 - arc.EndAng
                    Dim StartAng As Double = 360 - arc.StartAng
                    ' Start and end angles within 0.1 of each other are taken as a full circle,
                    ' which toggles once when pt lies inside the radius.
                    If Math.Abs(EndAng - StartAng) < 0.1 Then
                        If ComponentMath.CalcDistance(Cpt, pt) < Radius Then
                            isin = Not isin
                        Else
                            Continue For
                        End If
                    Else
                        Dim ptArr() As PointDouble = Nothing
                        ' The ray is a segment 10000 units long to the right of pt. The code then
                        ' reads ptArr(0) and ptArr(1), so the intersection call must yield at
                        ' least two points.
                        ComponentMath.GetArcLineIntersectPt(pt, New PointDouble(pt.X + 10000, pt.Y), Cpt, Radius, EndAng, StartAng, ptArr)
                        Dim begpt As New PointDouble, endpt As New PointDouble
                        arc.GetBegEndPoint(begpt, endpt)
                        ' Tangent slopes are folded into the range [0, 360). An intersection at an
                        ' arc end then counts only when that end's tangent points the right way,
                        ' so an end shared with a neighbour is counted once.
                        Dim Slopeangle1 As Double = GetTangentSlope(begpt, Cpt, Radius, EndAng, StartAng, (EndAng + StartAng) / 2)
                        If Slopeangle1 < 0 Then
                            Slopeangle1 += 360
                        ElseIf Slopeangle1 >= 360 Then
                            Slopeangle1 -= 360
                        End If
                        Dim Slopeangle2 As Double = GetTangentSlope(endpt, Cpt, Radius, EndAng, StartAng, (EndAng + StartAng) / 2)
                        If Slopeangle2 < 0 Then
                            Slopeangle2 += 360
                        ElseIf Slopeangle2 >= 360 Then
                            Slopeangle2 -= 360
                        End If

                        Dim midpt1 As PointDouble = ptArr(0)
                        Dim Slopeangle3 As Double = GetTangentSlope(midpt1, Cpt, Radius, EndAng, StartAng, (EndAng + StartAng) / 2)
                        If Slopeangle3 < 0 Then
                            Slopeangle3 += 360
                        ElseIf Slopeangle3 >= 360 Then
                            Slopeangle3 -= 360
                        End If
                        Dim midpt2 As PointDouble = ptArr(1)
                        If pt.X < midpt1.X Then
                            If ComponentMath.IsOnArc(midpt1, CType(graphy.data(i), ArcBlock)) Then
                                If ComponentMath.CalcDistance(midpt1, begpt) < 2 Then
                                    If Slopeangle1 > 0.1 AndAlso Slopeangle1 <= 180 Then
                                        isin = Not isin
                                    End If
                                ElseIf ComponentMath.CalcDistance(midpt1, endpt) < 2 Then
                                    If Slopeangle2 >= 0 AndAlso Slopeangle2 < 180 Then
                                        isin = Not isin
                                    End If
                                ElseIf Slopeangle3 <> 0 AndAlso Slopeangle3 <> 180 Then
                                    isin = Not isin
                                End If
                            End If
                        End If

                        If pt.X < midpt2.X Then
                            ' The second intersection is skipped when it lies within 2 units of
                            ' the first, so a tangent touch is counted once.
                            If Not (ComponentMath.CalcDistance(midpt1, midpt2) < 2) Then
                                If ComponentMath.IsOnArc(midpt2, CType(graphy.data(i), ArcBlock)) Then
                                    If ComponentMath.CalcDistance(midpt2, begpt) < 2 Then
                                        If Slopeangle1 > 0.1 AndAlso Slopeangle1 <= 180 Then
                                            isin = Not isin
                                        End If
                                    ElseIf ComponentMath.CalcDistance(midpt2, endpt) < 2 Then
                                        If Slopeangle2 >= 0 AndAlso Slopeangle2 < 180 Then
                                            isin = Not isin
                                        End If
                                    Else
                                        isin = Not isin
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next i
        Return isin
    End Function

    ''' <summary>
    ''' Keeps the paper part of fno and replaces the layer code. Swalefno(300012, 45) returns
    ''' 300045.
    ''' </summary>
    Public Shared Function Swalefno(ByVal fno As Integer, ByVal Mfno As Integer) As Integer
        Return (fno \ 100000) * 100000 + Mfno
    End Function

    ''' <summary>
    ''' Integer division by 100000, so 300012 gives paper 3.
    ''' </summary>
    Public Shared Function GetPaperIdByFno(ByVal fno As Integer) As Integer
        Return fno \ 100000
    End Function

    ''' <summary>
    ''' Returns the layer code as the remainder by 100000. Negative values are shifted up: -5 gives
    ''' 99995, and -100000 gives 100000, so negative input lands in 1 to 100000.
    ''' </summary>
    Public Shared Function GetFNO(ByVal fno As Integer) As Integer
        If fno < 0 Then
            fno = fno Mod 100000
            fno = 100000 + fno
        Else
            fno = fno Mod 100000
        End If
        Return fno
    End Function

    ''' <summary>
    ''' Appends to fids, which is ByRef and not reset, the ids in layer cno whose record type equals
    ''' type. The array grows by one slot per match. When nothing matches, fids is left as it was,
    ''' possibly Nothing.
    ''' </summary>
    Public Shared Sub GetFidsByType(ByVal cno As Integer, ByVal CadObj As CadCore, ByVal type As Integer, ByRef fids() As Integer)
        Dim fidArr() As Integer = Nothing
        '获取图层中所有对象
        CadObj.GetAllObjs(cno, fidArr)

        If fidArr Is Nothing OrElse fidArr.Length < 1 Then
            Exit Sub
        End If

        Dim rec As New GraphyRec
        For i As Integer = 0 To fidArr.Length - 1
            CadObj.GetRecByfid(cno, fidArr(i), rec)
            If rec.type <> type Then
                Continue For
            End If
            If fids Is Nothing Then
                ReDim fids(0)
            Else
                ReDim Preserve fids(fids.Length)
            End If
            fids(fids.Length - 1) = fidArr(i)
        Next
    End Sub

    ''' <summary>
    ''' Counts the objects in layer fno, found within graphy's MBR rounded by CInt, that start or
    ''' end at cpt. An object is counted at most once. graphy itself counts when it sits in that
    ''' layer with an end at cpt.
    ''' </summary>
    Public Shared Function GetPtCountByMbr(ByVal CadObj As CadCore, ByVal graphy As GraphicsBlock, ByVal fno As Integer, ByVal cpt As PointDouble) As Integer

        Dim fidarr() As Integer = Nothing

        CadObj.GetLayerObj(fno, CInt(graphy.DblMbr.XMin), CInt(graphy.DblMbr.YMin), CInt(graphy.DblMbr.XMax), CInt(graphy.DblMbr.YMax), fidarr, True)

        If fidarr Is Nothing OrElse fidarr.Length = 0 Then
            Return 0
        End If

        Dim count As Integer = 0

        Dim bpt As New PointDouble
        Dim ept As New PointDouble
        Dim tmpobj As GraphicsBlock = Nothing

        For i As Integer = 0 To fidarr.Length - 1
            tmpobj = CadObj.GetObjValue(fno, fidarr(i))
            ' Unions and ellipses are skipped, and so are ids whose value reads as Nothing.
            If tmpobj Is Nothing OrElse TypeOf tmpobj Is UnionBlock OrElse TypeOf tmpobj Is EllipseBlock Then
                Continue For
            End If
            tmpobj.GetBegEndPoint(bpt, ept)
            If ComponentMath.IsSamePoint(bpt, cpt) Then
                count += 1
            ElseIf ComponentMath.IsSamePoint(ept, cpt) Then
                count += 1
            End If
        Next

        Return count

    End Function

    'IsS -顺时针时是否是小的那个
    Public Shared Function GetNeedLQPt(ByVal CadObj As CadCore, ByVal graphy As GraphicsBlock, ByVal fno As Integer, ByVal pt As PointDouble, ByVal IsS As Boolean) As PointDouble

        ' Returns Nothing for a null object, for types other than polylines and arcs, or when no
        ' object is found near the line.
        If graphy Is Nothing Then
            Return Nothing
        End If

        ' pts(0) is set to the end at pt. The reference direction is the line angle from the far
        ' end toward pt, or the arc tangent at pt, rounded to an integer.
        If TypeOf graphy Is PolyLineBlock OrElse TypeOf graphy Is ArcBlock Then

            Dim CompareFid As Integer = 0
            Dim pts(1) As PointDouble
            Dim slopeang As Integer = 0
            Dim bpt As New PointDouble
            Dim ept As New PointDouble
            graphy.GetBegEndPoint(bpt, ept)
            If ComponentMath.IsSamePoint(bpt, pt) Then
                pts(0) = bpt
                pts(1) = ept
            Else
                pts(0) = ept
                pts(1) = bpt
            End If
            If TypeOf graphy Is PolyLineBlock Then
                slopeang = CInt(ComponentMath.GetLineAngle(pts(1), pts(0)))
            ElseIf TypeOf graphy Is ArcBlock Then
                slopeang = CInt(GetTangentSlope(pts(0), ComponentMath.GetOriginPtByMbr(graphy.DblMbr), ComponentMath.GetRadiusByMbr(graphy.DblMbr), 360 - CType(graphy, ArcBlock).EndAng, 360 - CType(graphy, ArcBlock).StartAng, (CType(graphy, ArcBlock).EndAng + CType(graphy, ArcBlock).StartAng) / 2))
            End If
            Dim mbr As New MBRVar
            GetMbrValue(pts, mbr)

            Dim fidArr() As Integer = Nothing
            ' Candidates come from layer fno within the box spanned by the line's two ends. Each
            ' candidate must have an end at pt and is measured the same way.
            CadObj.GetLayerObj(fno, mbr.XMin, mbr.YMin, mbr.XMax, mbr.YMax, fidArr, True)
            If fidArr Is Nothing OrElse fidArr.Length = 0 Then
                Return Nothing
            End If
            Dim mins As Integer = Integer.MaxValue
            Dim bpts(1) As PointDouble
            Dim temppts(1) As PointDouble
            Dim templine As GraphicsBlock = Nothing
            For i As Integer = 0 To fidArr.Length - 1
                templine = CadObj.GetObjValue(fno, fidArr(i))
                If templine Is Nothing Then
                    Continue For
                End If
                templine.GetBegEndPoint(temppts(0), temppts(1))
                If ComponentMath.IsSamePoint(temppts(0), pt) Then
                    bpts(0) = temppts(0)
                    bpts(1) = temppts(1)
                ElseIf ComponentMath.IsSamePoint(temppts(1), pt) Then
                    bpts(0) = temppts(1)
                    bpts(1) = temppts(0)
                Else
                    Continue For
                End If
                Dim cang As Integer = 0
                '获取第一个斜率
                If TypeOf templine Is PolyLineBlock Then
                    cang = CInt(ComponentMath.GetLineAngle(bpts(1), bpts(0)))
                ElseIf TypeOf templine Is ArcBlock Then
                    cang = CInt(GetTangentSlope(bpts(0), ComponentMath.GetOriginPtByMbr(templine.DblMbr), ComponentMath.GetRadiusByMbr(templine.DblMbr), 360 - CType(templine, ArcBlock).EndAng, 360 - CType(templine, ArcBlock).StartAng, (CType(templine, ArcBlock).StartAng + CType(templine, ArcBlock).EndAng) / 2))
                Else
                    Continue For
                End If
                ' With IsS the turn is cang - slopeang, otherwise slopeang - cang, and negative
                ' results are lifted by 360. With slopeang 90 and candidates at 30 and 200, IsS
                ' gives 300 and 110 and picks 200, while the other direction gives 60 and 250 and
                ' picks 30. A candidate with the same angle scores 0 and wins.
                Dim count As Integer = 0
                If IsS Then
                    count = cang - slopeang
                    If count < 0 Then
                        count = count + 360
                    End If
                    If count < mins Then
                        mins = count
                        CompareFid = fidArr(i)
                    Else
                        Continue For
                    End If
                Else
                    count = slopeang - cang
                    If count < 0 Then
                        count = count + 360
                    End If
                    If count < mins Then
                        mins = count
                        CompareFid = fidArr(i)
                    Else
                        Continue For
                    End If
                End If
            Next

            Dim firstData As PointDouble
            Dim ThreeData As PointDouble
            ' Layers fno + 1 and fno + 2 are read with the chosen id, so at least one candidate
            ' must have matched. Otherwise CompareFid stays 0 and the lookups use id 0. The end
            ' taken from each follows graphy's orientation at pt.
            If ComponentMath.IsSamePoint(bpt, pt) Then
                templine = CadObj.GetObjValue(fno + 1, CompareFid)
                templine.GetBegEndPoint(temppts(0), temppts(1))
                firstData = temppts(0)
                templine = CadObj.GetObjValue(fno + 2, CompareFid)
                templine.GetBegEndPoint(temppts(0), temppts(1))
                ThreeData = temppts(0)
            Else
                templine = CadObj.GetObjValue(fno + 1, CompareFid)
                templine.GetBegEndPoint(temppts(0), temppts(1))
                firstData = temppts(1)
                templine = CadObj.GetObjValue(fno + 2, CompareFid)
                templine.GetBegEndPoint(temppts(0), temppts(1))
                ThreeData = temppts(1)
            End If
            Dim disS1 As Double = ComponentMath.CalcDistance(pts(1), firstData)
            Dim disS3 As Double = ComponentMath.CalcDistance(pts(1), ThreeData)
            ' When the smallest turn exceeds 180, the point farther from graphy's far end is
            ' returned; otherwise the nearer one is returned.
            If mins > 180 Then
                If disS1 > disS3 Then
                    Return firstData
                Else
                    Return ThreeData
                End If
            Else
                If disS1 < disS3 Then
                    Return firstData
                Else
                    Return ThreeData
                End If
            End If
        End If
        Return Nothing
    End Function

End Class
