' Decides spatial relations between drawing blocks and builds transformed copies of them; the
' methods are Shared and keep no state of their own. The intersection and containment tests
' dispatch on the concrete block type (polyline, arc, ellipse, or a union of polylines and arcs).
' They reduce each pair to candidate points from ComponentMath, then accept a point only after a
' second ComponentMath check against both pieces. The offset, rotate, move and mapping routines
' rebuild geometry through ConstructGraphy, recomputing arc angles from transformed end points
' where needed, and copy pen and pattern codes where they do. Stored arc angles are passed to
' ComponentMath and ConstructGraphy as 360 minus the stored value, end before start.
Imports System.Drawing.Drawing2D
Imports CadLib

Partial Public Class LayerObjectClass

    '======================================================
    '函数功能:判断obj1 与obj2的构体类型是否相同
    '
    '返回值：
    '       =true:相同 =false:不相同
    Public Shared Function IsSameType(ByVal obj1 As GraphicsBlock, ByVal obj2 As GraphicsBlock) As Boolean
        ' Only the four geometry types are compared. Two TextObjectBlocks, any other pair outside
        ' those four, or a Nothing on either side all give False.
        If obj1 Is Nothing Or obj2 Is Nothing Then Return False
        If TypeOf obj1 Is PolyLineBlock Then
            If TypeOf obj2 Is PolyLineBlock Then
                Return True
            Else
                Return False
            End If
        ElseIf TypeOf obj1 Is ArcBlock Then
            If TypeOf obj2 Is ArcBlock Then
                Return True
            Else
                Return False
            End If
        ElseIf TypeOf obj1 Is UnionBlock Then
            If TypeOf obj2 Is UnionBlock Then
                Return True
            Else
                Return False
            End If
        ElseIf TypeOf obj1 Is EllipseBlock Then
            If TypeOf obj2 Is EllipseBlock Then
                Return True
            Else
                Return False
            End If
        End If
        Return False
    End Function


    '====================================================================
    '功能：判断 lineObj是否与 areaobj相交
    '输入   lineObj  - 线性对象
    '       areaobj  - 面性对象
    '输出   
    '返回   True - 相交   False - 相离 
    '====================================================================
    Public Shared Function IsIntersection(ByVal lineObj As GraphicsBlock, ByVal areaobj As GraphicsBlock) As Boolean
        ' Dispatch is on lineObj first, then on areaobj. Pairs without a branch fall through to
        ' False: an ellipse or union as lineObj, or an arc tested against an ellipse.
        If lineObj Is Nothing OrElse areaobj Is Nothing Then Return False
        If TypeOf lineObj Is PolyLineBlock Then

            Dim obj As PolyLineBlock = lineObj
            If TypeOf areaobj Is PolyLineBlock Then
                Return LinePolyArea(obj, areaobj)
            ElseIf TypeOf areaobj Is ArcBlock Then
                Return LineArcArea(obj, areaobj)
            ElseIf TypeOf areaobj Is EllipseBlock Then
                Return LineEllipArea(obj, areaobj)
            ElseIf TypeOf areaobj Is UnionBlock Then
                ' Union members are tried one by one, and the first hit returns True. A member
                ' that is not a polyline is cast to ArcBlock, so the code expects only polylines
                ' and arcs in data.
                For Each value As GraphicsBlock In CType(areaobj, UnionBlock).data
                    If TypeOf value Is PolyLineBlock Then
                        If LinePolyArea(obj, value) Then Return True
                    Else
                        If LineArcArea(obj, CType(value, ArcBlock)) Then Return True
                    End If
                Next
            End If

        ElseIf TypeOf lineObj Is ArcBlock Then

            Dim obj As ArcBlock = lineObj
            If TypeOf areaobj Is PolyLineBlock Then
                Return ArcPolyArea(obj, areaobj)
            ElseIf TypeOf areaobj Is ArcBlock Then
                Return ArcArcArea(obj, areaobj)
            ElseIf TypeOf areaobj Is UnionBlock Then
                ' Same member loop as above, with the arc as the line object.
                For Each value As GraphicsBlock In CType(areaobj, UnionBlock).data
                    If TypeOf value Is PolyLineBlock Then
                        If ArcPolyArea(obj, value) Then Return True
                    Else
                        If ArcArcArea(obj, CType(value, ArcBlock)) Then Return True
                    End If
                Next
            End If
        End If

        Return False

    End Function


    '====================================================================
    '函数功能：识别线与面是否相交
    '
    '入口参数：带识别的线lineObj  
    '          带识别的面 polyObj
    '返回值：
    '         True:相交，False：相离
    '====================================================================
    Public Shared Function LinePolyArea(ByVal lineObj As PolyLineBlock, ByVal polyObj As PolyLineBlock) As Boolean

        '线在面内
        Dim linej As PointDouble = lineObj.ps(0)
        ' Only the first segment of lineObj, ps(0) to ps(1), is tested, so later points are
        ' ignored. lineObj needs at least two points.
        Dim linei As PointDouble = lineObj.ps(1)

        ' Each pair of neighbouring points of polyObj is one edge, so n points give n-1 edges; the
        ' ring is closed only if the last point repeats the first. The result is True only when
        ' IsLineOnLine accepts an edge or an intersection point passes IsLineLineBreak. No inside
        ' test is made, and a polyObj with fewer than two points gives False.
        For i As Integer = 0 To polyObj.ps.Length - 2 Step 1
            If ComponentMath.IsLineOnLine(linej, linei, polyObj.ps(i), polyObj.ps(i + 1)) Then
                Return True
            End If

            ' GetTowLineIntersecPt yields one candidate point. An empty point (IsPtDblNothing)
            ' means there is none and the edge is skipped; otherwise IsLineLineBreak decides from
            ' both segments and the point whether they meet.
            Dim jxPt As PointDouble = ComponentMath.GetTowLineIntersecPt(lineObj.ps(0), lineObj.ps(1), polyObj.ps(i), polyObj.ps(i + 1))

            If ComponentMath.IsPtDblNothing(jxPt) Then

            Else
                If ComponentMath.IsLineLineBreak(lineObj.ps(0), lineObj.ps(1), polyObj.ps(i), polyObj.ps(i + 1), _
                                   jxPt) Then

                    '当两面性相交时仅通过交点进行判定
                    Return True

                End If

            End If

        Next


        Return False
    End Function
    '====================================================================
    '函数功能：识别线与圆是否相交
    '
    '入口参数：带识别的线lineObj  
    '          带识别的弧 arcObj
    '返回值：
    '         True:相交，False：相离
    '====================================================================
    Public Shared Function LineArcArea(ByVal lineObj As PolyLineBlock, ByVal arcObj As ArcBlock) As Boolean
        ' ----------------- 求线与圆的交点 ---------------------------------
        Dim jxpt() As PointDouble = Nothing
        ' Centre and radius come from the arc's MBR. The stored angles are flipped as 360 minus
        ' each value, which reverses the direction of measurement, so end and start swap places to
        ' keep the same span. For example, StartAng 30 and EndAng 90 are passed as 270 to 330.
        ' jxpt is filled by reference with candidate points, or left Nothing.
        ComponentMath.GetArcLineIntersectPt(lineObj.ps(0), lineObj.ps(1), _
                                            ComponentMath.GetOriginPtByMbr(arcObj.DblMbr), _
                                            ComponentMath.GetRadiusByMbr(arcObj.DblMbr), _
                                             360 - arcObj.EndAng, 360 - arcObj.StartAng, _
                                            jxpt)

        ' No candidate means no contact. Otherwise each candidate is passed again, with the
        ' converted arc and the segment, to IsArcLineBreak, and the first accepted point gives
        ' True.
        If jxpt Is Nothing Then Return False
        For i As Integer = 0 To jxpt.Length - 1
            If ComponentMath.IsArcLineBreak(ComponentMath.GetOriginPtByMbr(arcObj.DblMbr), _
                                ComponentMath.GetRadiusByMbr(arcObj.DblMbr), _
                                360 - arcObj.EndAng, 360 - arcObj.StartAng, _
                                lineObj.ps(0), lineObj.ps(1), _
                                jxpt(i)) Then
                Return True
            End If
        Next

        Return False
    End Function
    '====================================================================
    '函数功能：识别圆弧与面是否相交
    '
    '入口参数：带识别的弧 arcObj
    '          带识别的面 polyObj
    '返回值：
    '         True:相交，False：相离
    '====================================================================
    Public Shared Function ArcPolyArea(ByVal arcObj As ArcBlock, ByVal polyObj As PolyLineBlock) As Boolean

        ' Every edge of polyObj is tested against the arc the way LineArcArea tests its one
        ' segment. Edges without candidates are skipped, and the first accepted point ends the
        ' search with True. A polyObj with fewer than two points has no edges and gives False.
        For i As Integer = 0 To polyObj.ps.Length - 2 Step 1
            Dim jxPt() As PointDouble = Nothing
            ComponentMath.GetArcLineIntersectPt(polyObj.ps(i), _
                                  polyObj.ps(i + 1), _
                                  ComponentMath.GetOriginPtByMbr(arcObj.DblMbr), _
                                  ComponentMath.GetRadiusByMbr(arcObj.DblMbr), _
                                  360 - arcObj.EndAng, 360 - arcObj.StartAng, _
                                 jxPt)

            If jxPt Is Nothing Then
                Continue For
            Else
                For n As Integer = 0 To jxPt.Length - 1 Step 1
                    If ComponentMath.IsArcLineBreak(ComponentMath.GetOriginPtByMbr(arcObj.DblMbr), ComponentMath.GetRadiusByMbr(arcObj.DblMbr), _
                                      360 - arcObj.EndAng, 360 - arcObj.StartAng, _
                                      polyObj.ps(i), polyObj.ps(i + 1), jxPt(n)) Then
                        Return True
                    End If
                Next
            End If

        Next
        Return False
    End Function

    '====================================================================
    '函数功能：识别线与椭圆是否相交
    '
    '入口参数：带识别的线 lineObj
    '          带识别的椭圆 arcObj
    '返回值：
    '         True:相交，False：相离
    '====================================================================
    Public Shared Function LineEllipArea(ByVal lineObj As PolyLineBlock, ByVal arcObj As EllipseBlock) As Boolean

        ' ---------------- 线与椭圆线相交的时候 ----------------
        Dim jxpt() As PointDouble = Nothing
        ' The ellipse is tested as a full 0 to 360 sweep of a circle whose centre and radius
        ' GetOriginPtByMbr and GetRadiusByMbr derive from its MBR. No angle conversion is applied
        ' here.
        ComponentMath.GetArcLineIntersectPt(lineObj.ps(0), lineObj.ps(1), _
                                            ComponentMath.GetOriginPtByMbr(arcObj.DblMbr), _
                                            ComponentMath.GetRadiusByMbr(arcObj.DblMbr), _
                                            0, 360, _
                                            jxpt)

        If jxpt Is Nothing Then Return False
        For i As Integer = 0 To jxpt.Length - 1
            If ComponentMath.IsArcLineBreak(ComponentMath.GetOriginPtByMbr(arcObj.DblMbr), _
                                ComponentMath.GetRadiusByMbr(arcObj.DblMbr), _
                                0, 360, _
                                lineObj.ps(0), lineObj.ps(1), _
                                jxpt(i)) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' 识别两圆弧是否相交
    ''' </summary>
    Public Shared Function ArcArcArea(ByVal arcObj As ArcBlock, ByVal arcArea As ArcBlock) As Boolean

        Dim jxpt() As PointDouble = Nothing

        ' Intersection points of the two full circles are found first, with no angles involved.
        ' Each point is then passed with both converted spans to IsArcArcBreak, and the first
        ' accepted one gives True.
        ComponentMath.GetTowArcIntersectPt(ComponentMath.GetOriginPtByMbr(arcObj.DblMbr), ComponentMath.GetRadiusByMbr(arcObj.DblMbr), _
                                            ComponentMath.GetOriginPtByMbr(arcArea.DblMbr), ComponentMath.GetRadiusByMbr(arcArea.DblMbr), _
                                            jxpt)

        If jxpt Is Nothing Then Return False

        For i As Integer = 0 To jxpt.Length - 1
            If ComponentMath.IsArcArcBreak(ComponentMath.GetOriginPtByMbr(arcObj.DblMbr), ComponentMath.GetRadiusByMbr(arcObj.DblMbr), 360 - arcObj.EndAng, 360 - arcObj.StartAng, _
                            ComponentMath.GetOriginPtByMbr(arcArea.DblMbr), ComponentMath.GetRadiusByMbr(arcArea.DblMbr), 360 - arcArea.EndAng, 360 - arcArea.StartAng, jxpt(i)) Then

                Return True
            End If
        Next
        Return False



    End Function

    ''' <summary>
    ''' 线段或圆弧多段线是否完全位于复杂面或矩形闭合面内部
    ''' </summary>
    Public Shared Function IsFullContain(ByVal srcObj As GraphicsBlock, ByVal destObj As GraphicsBlock) As Boolean
        ' srcObj is first turned into a GraphicsPath; if GraphyTransPath yields none, the answer
        ' is False. GetNotOverLineArc then reports the lines and arcs it finds not overlapped, and
        ' containment holds only when both result arrays stay Nothing.
        Dim sGpath As GraphicsPath = Nothing
        GraphyTransPath(srcObj, sGpath)
        If sGpath Is Nothing Then Return False
        Dim NotOverlineObj() As PolyLineBlock = Nothing
        Dim NotOverArcObj() As ArcBlock = Nothing
        OverlayClass.GetNotOverLineArc(destObj, srcObj, sGpath, NotOverlineObj, NotOverArcObj, False)
        If NotOverlineObj Is Nothing AndAlso NotOverArcObj Is Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Works like IsFullContain, but also hands GetNotOverLineArc the MBR and key-point collection
    ''' that GetMbrByAreaObj builds for each object.
    ''' </summary>
    Public Shared Function IsAreaFullContain(ByVal srcObj As GraphicsBlock, ByVal destObj As GraphicsBlock) As Boolean
        Dim sGpath As GraphicsPath = Nothing
        GraphyTransPath(srcObj, sGpath)
        If sGpath Is Nothing Then Return False
        Dim NotOverlineObj() As PolyLineBlock = Nothing
        Dim NotOverArcObj() As ArcBlock = Nothing
        Dim col_destKeyptList As Collection = Nothing
        ' The names are crossed. srcObj's MBR and key points go into destObjMbr and
        ' col_destKeyptList, and destObj's go into srcObjMbr and col_SrcKeyptList. Each set is
        ' then passed next to the object it came from: destObj with srcObjMbr, srcObj with
        ' destObjMbr.
        Dim destObjMbr As MBRDoubleVar = OverlayClass.GetMbrByAreaObj(srcObj, col_destKeyptList)
        Dim col_SrcKeyptList As Collection = Nothing
        Dim srcObjMbr As MBRDoubleVar = OverlayClass.GetMbrByAreaObj(destObj, col_SrcKeyptList)
        OverlayClass.GetNotOverLineArc(destObj, srcObjMbr, col_SrcKeyptList, srcObj, destObjMbr, col_destKeyptList, sGpath, NotOverlineObj, NotOverArcObj, False)
        If NotOverlineObj Is Nothing AndAlso NotOverArcObj Is Nothing Then
            Return True
        Else
            Return False
        End If
    End Function


    '===========================================================
    '函数功能：根据偏移量获取移动对象
    '
    '入口：obj-待移动的对象
    '      Ply--移动的垂直偏移量。
    '      outPt--待移动的点
    '返回：moveObj-移动后的对象。
    '===========================================================
    Public Shared Function GetMoveObj(ByVal obj As GraphicsBlock, ByVal Ply As Double, ByVal outPt As PointDouble) As GraphicsBlock

        ' Builds a new object offset sideways by Ply. Only polylines and arcs are handled; other
        ' types give Nothing.
        If obj Is Nothing Then Return Nothing
        If TypeOf obj Is PolyLineBlock Then
            ' Only the first two points of the polyline are used, so the result is always a single
            ' two-point segment.
            Dim kx1 As PointDouble = CType(obj, PolyLineBlock).ps(0)
            Dim kx2 As PointDouble = CType(obj, PolyLineBlock).ps(1)

            ' EnsurEddyAngle relates the segment to outPt, and adding 90 gives the direction in
            ' which both end points are pushed, each by Ply. Because both ends move by the same
            ' vector, the new segment is parallel to the old one.
            Dim Angle As Double = ComponentMath.EnsurEddyAngle(kx1, kx2, outPt) + 90
            kx1 = ComponentMath.GetExtendPt(kx1, Angle, Ply)
            kx2 = ComponentMath.GetExtendPt(kx2, Angle, Ply)
            Return ConstructGraphy(kx1, kx2)

        ElseIf TypeOf obj Is ArcBlock Then

            Dim r As Double = ComponentMath.GetRadiusByMbr(obj.DblMbr)
            Dim orgPt As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
            ' The arc grows or shrinks about the same centre depending on which side of it outPt
            ' lies. With r 10 and Ply 2, an outPt 15 from the centre gives radius 12 and one at 5
            ' gives 8; a point exactly on the circle counts as inside. dist is reused to hold the
            ' new radius.
            Dim dist As Double = ComponentMath.CalcDistance(orgPt, outPt)
            ' Angles are converted as in the intersection tests and passed end first, matching how
            ' ConstructGraphy receives them elsewhere in this class.
            Dim EndAng As Double = 360 - CType(obj, ArcBlock).EndAng
            Dim StartAng As Double = 360 - CType(obj, ArcBlock).StartAng
            If dist > r Then
                dist = r + Ply
            Else
                dist = r - Ply
            End If

            Return ConstructGraphy(orgPt, dist, EndAng, StartAng)
        Else
            Return Nothing
        End If
    End Function

    '===========================================================
    '函数功能：根据旋转角度获取旋转后的对象
    '
    '入口：obj-待旋转的对象
    '      rotateAng--待旋转的角度。
    '      pt  旋转的中心点
    '返回：旋转后的对象。
    '===========================================================
    Public Shared Function GetRotateObj(ByVal obj As GraphicsBlock, ByVal rotateAng As Double, ByVal pt As PointDouble) As GraphicsBlock

        If obj Is Nothing Then Return Nothing
        ' outObj stays Nothing for unsupported types, and the check before the pen codes turns
        ' that into a Nothing result.
        Dim outObj As GraphicsBlock = Nothing
        If TypeOf obj Is PolyLineBlock Then
            Dim pts() As PointDouble = Nothing
            ' The points are put into a new array, and each is rotated about pt by RotatePoint,
            ' which changes its first argument in place since no result is assigned.
            ReDim pts(CType(obj, PolyLineBlock).ps.Length - 1)
            For i As Integer = 0 To pts.Length - 1 Step 1
                pts(i) = CType(obj, PolyLineBlock).ps(i)
                ComponentMath.RotatePoint(pts(i), rotateAng, pt, 0.01)
            Next
            outObj = ConstructGraphy(pts)
        ElseIf TypeOf obj Is ArcBlock Then

            ' The radius is kept. The centre and both end points are rotated, and the new angles
            ' are measured from the rotated end points to the rotated centre, so the arc keeps its
            ' span. GetBegEndPt fills pt1 and pt2 by reference.
            Dim r As Double = ComponentMath.GetRadiusByMbr(obj.DblMbr)
            Dim orgPt As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
            ComponentMath.RotatePoint(orgPt, rotateAng, pt, 0.01)
            Dim pt1, pt2 As PointDouble
            ComponentMath.GetBegEndPt(obj, pt1, pt2)
            ComponentMath.RotatePoint(pt1, rotateAng, pt, 0.01)
            ComponentMath.RotatePoint(pt2, rotateAng, pt, 0.01)

            Dim Ang1 As Double = ComponentMath.GetLineAngle(pt1, orgPt)
            Dim Ang2 As Double = ComponentMath.GetLineAngle(pt2, orgPt)

            outObj = ConstructGraphy(orgPt, r, Ang1, Ang2)

        ElseIf TypeOf obj Is EllipseBlock Then


            ' An ellipse is rebuilt from its rotated centre and the single radius taken from its
            ' MBR, so only its position changes.
            Dim orgPt As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
            Dim r As Double = ComponentMath.GetRadiusByMbr(obj.DblMbr)
            ComponentMath.RotatePoint(orgPt, rotateAng, pt, 0.01)
            outObj = ConstructGraphy(orgPt, r)
        ElseIf TypeOf obj Is UnionBlock Then
            ' data is read from index 1 to Count, and members other than polylines and arcs are
            ' not carried into the new union. SetUnionDblMbr runs after all members are added, so
            ' the union's bounds cover the rotated pieces.
            Dim onObj As GraphicsBlock = Nothing
            Dim unionObj As New UnionBlock
            Dim k As Integer
            Dim cn As Integer = CType(obj, UnionBlock).data.Count
            For k = 1 To cn Step 1
                onObj = CType(obj, UnionBlock).data(k)
                If TypeOf onObj Is PolyLineBlock Then
                    Dim pts() As PointDouble = Nothing
                    ReDim pts(CType(onObj, PolyLineBlock).ps.Length - 1)
                    For i As Integer = 0 To CType(onObj, PolyLineBlock).ps.Length - 1 Step 1
                        pts(i) = CType(onObj, PolyLineBlock).ps(i)
                        ComponentMath.RotatePoint(pts(i), rotateAng, pt, 0.01)
                    Next
                    onObj = ConstructGraphy(pts)
                    unionObj.data.Add(onObj)
                ElseIf TypeOf onObj Is ArcBlock Then

                    Dim orgPt As PointDouble = ComponentMath.GetOriginPtByMbr(onObj.DblMbr)
                    ComponentMath.RotatePoint(orgPt, rotateAng, pt, 0.01)
                    Dim r As Double = ComponentMath.GetRadiusByMbr(onObj.DblMbr)
                    Dim pt1, pt2 As PointDouble
                    ComponentMath.GetBegEndPt(onObj, pt1, pt2)
                    ComponentMath.RotatePoint(pt1, rotateAng, pt, 0.01)
                    ComponentMath.RotatePoint(pt2, rotateAng, pt, 0.01)

                    Dim Ang1 As Double = ComponentMath.GetLineAngle(pt1, orgPt)
                    Dim Ang2 As Double = ComponentMath.GetLineAngle(pt2, orgPt)

                    onObj = ConstructGraphy(orgPt, r, Ang1, Ang2)
                    unionObj.data.Add(onObj)
                End If
            Next
            SetUnionDblMbr(unionObj)
            outObj = unionObj
        ElseIf TypeOf obj Is TextObjectBlock Then
            ' Text is changed in place rather than rebuilt. Its anchor is rotated about pt, and
            ' rotateAng is rounded by CInt before being subtracted from Angle, so 30.6 degrees
            ' takes 31 off. The same object is returned.
            Dim refPt As PointDouble

            refPt.X = CType(obj, TextObjectBlock).X
            refPt.Y = CType(obj, TextObjectBlock).Y
            ComponentMath.RotatePoint(refPt, rotateAng, pt, 0.01)
            CType(obj, TextObjectBlock).X = refPt.X
            CType(obj, TextObjectBlock).Y = refPt.Y
            CType(obj, TextObjectBlock).Angle -= CInt(rotateAng)
            outObj = obj
        End If
        If outObj Is Nothing Then Return Nothing
        ' Pen and pattern codes are carried over to the new object; for text this assigns the
        ' codes to themselves.
        outObj.PenCode = obj.PenCode
        outObj.PatternCode = obj.PatternCode

        Return outObj
    End Function
    '===========================================================
    '函数功能：根据偏移量获取移动对象
    '
    '入口：obj-待移动的对象
    '      Movedist--移动的偏移偏离。
    '      MoveAngle--移动角度
    '出口：moveObj-移动后的对象。
    '===========================================================
    Public Shared Sub GetMoveObj(ByVal obj As GraphicsBlock, ByVal Movedist As Double, _
                                 ByVal MoveAngle As Double, ByRef MoveObj As GraphicsBlock)
        ' Translates obj by Movedist along MoveAngle, and unlike the offset overload every
        ' polyline point is moved. If obj is Nothing or of another type, MoveObj keeps whatever
        ' the caller passed in.
        If obj Is Nothing Then Return
        Dim i As Integer = 0

        If TypeOf obj Is PolyLineBlock Then
            Dim kx(CType(obj, PolyLineBlock).ps.Length - 1) As PointDouble

            For i = 0 To CType(obj, PolyLineBlock).ps.Length - 1 Step 1
                kx(i) = ComponentMath.GetExtendPt(CType(obj, PolyLineBlock).ps(i), MoveAngle, Movedist)
            Next

            MoveObj = ConstructGraphy(kx)

        ElseIf TypeOf obj Is ArcBlock Then
            ' An arc moves by shifting only its centre. The radius and converted angles are passed
            ' unchanged, end angle first.
            Dim OrgPt As PointDouble
            OrgPt = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
            Dim r As Double = ComponentMath.GetRadiusByMbr(obj.DblMbr)
            Dim EndAng As Double = 360 - CType(obj, ArcBlock).EndAng
            Dim StartAng As Double = 360 - CType(obj, ArcBlock).StartAng
            OrgPt = ComponentMath.GetExtendPt(OrgPt, MoveAngle, Movedist)

            MoveObj = ConstructGraphy(OrgPt, r, EndAng, StartAng)
        ElseIf TypeOf obj Is EllipseBlock Then
            Dim OrgPt As PointDouble
            OrgPt = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
            Dim r As Double = ComponentMath.GetRadiusByMbr(obj.DblMbr)
            OrgPt = ComponentMath.GetExtendPt(OrgPt, MoveAngle, Movedist)

            MoveObj = ConstructGraphy(OrgPt, r)
        ElseIf TypeOf obj Is UnionBlock Then
            Dim Ipobj1 As GraphicsBlock = Nothing
            Dim unionobj1 As New UnionBlock
            ' Members are read from index 1 to Count, and only polylines and arcs are moved into
            ' the new union. Its bounds are set by SetUnionDblMbr once all members are in.
            Dim cn As Integer = CType(obj, UnionBlock).data.Count
            For i = 1 To cn Step 1
                Ipobj1 = CType(obj, UnionBlock).data(i)
                If TypeOf Ipobj1 Is PolyLineBlock Then
                    Dim kx1(CType(Ipobj1, PolyLineBlock).ps.Length - 1) As PointDouble
                    Dim j As Integer
                    For j = 0 To CType(Ipobj1, PolyLineBlock).ps.Length - 1 Step 1
                        kx1(j) = ComponentMath.GetExtendPt(CType(Ipobj1, PolyLineBlock).ps(j), MoveAngle, Movedist)
                    Next
                    Ipobj1 = ConstructGraphy(kx1)
                    unionobj1.data.Add(Ipobj1)
                ElseIf TypeOf Ipobj1 Is ArcBlock Then
                    Dim OrgPt As PointDouble
                    OrgPt = ComponentMath.GetOriginPtByMbr(Ipobj1.DblMbr)
                    Dim r As Double = ComponentMath.GetRadiusByMbr(Ipobj1.DblMbr)
                    Dim EndAng As Double = 360 - CType(Ipobj1, ArcBlock).EndAng
                    Dim StartAng As Double = 360 - CType(Ipobj1, ArcBlock).StartAng
                    OrgPt = ComponentMath.GetExtendPt(OrgPt, MoveAngle, Movedist)

                    Ipobj1 = ConstructGraphy(OrgPt, r, EndAng, StartAng)
                    unionobj1.data.Add(Ipobj1)
                End If

            Next
            SetUnionDblMbr(unionobj1)
            MoveObj = unionobj1

        ElseIf TypeOf obj Is TextObjectBlock Then

            ' Text is moved in place and returned as the same object, so the caller's original
            ' changes as well.
            Dim Pt As PointDouble
            Pt.X = CType(obj, TextObjectBlock).X
            Pt.Y = CType(obj, TextObjectBlock).Y

            Pt = ComponentMath.GetExtendPt(Pt, MoveAngle, Movedist)

            CType(obj, TextObjectBlock).X = Pt.X
            CType(obj, TextObjectBlock).Y = Pt.Y

            MoveObj = obj

        End If

        If MoveObj Is Nothing Then Return
        MoveObj.PenCode = obj.PenCode
        MoveObj.PatternCode = obj.PatternCode

    End Sub

    '===========================================================
    '函数功能：获取传入对象的MBR中心点，并延长jxAngle角度一定长度过该映射点，
    '          求该线与原始线段相交的点，并作为传入点返回
    '入口：
    '      obj-待求取映射点的对象
    '      jxAngle--映射角度
    '      jxPt  待映射点
    '返回：jxPt-映射后的点
    '===========================================================
    Public Shared Sub GetJxPt(ByVal obj As GraphicsBlock, ByVal jxAngle As Double, ByRef jxPt As PointDouble)
        ' The axis runs through the centre of obj's MBR at jxAngle; the second point, 10000 units
        ' along that angle, only fixes its direction. GetJXPt maps the incoming jxPt against that
        ' axis, and the result replaces it. obj must not be Nothing, since its DblMbr is read
        ' first.
        Dim orgPt As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)

        Dim tempPt As PointDouble = ComponentMath.GetExtendPt(orgPt, jxAngle, 10000)

        jxPt = ComponentMath.GetJXPt(orgPt, tempPt, jxPt)

    End Sub

    '===========================================================
    '函数功能：获取传入对象的该对象的映射对象
    '
    '入口：
    '      obj-待映射的对象
    '      jxAngle--映射角度
    '出口：jxObj-映射后的对象。
    '===========================================================
    Public Shared Sub GetJXObj(ByVal obj As GraphicsBlock, ByVal jxAngle As Double, ByRef jxObj As GraphicsBlock)
        ' Every piece is mapped against one axis, built as in GetJxPt from the MBR centre of the
        ' whole object, so all union members share it. Ellipses are returned as the same object,
        ' and other types leave jxObj as passed.
        Dim orgPt As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)

        Dim tempPt As PointDouble = ComponentMath.GetExtendPt(orgPt, jxAngle, 10000)

        If TypeOf obj Is PolyLineBlock Then
            ' kx is a copy of the source polyline's ps, so the source keeps its own points.
            Dim kx() As PointDouble = CType(CType(obj, PolyLineBlock).ps.Clone(), PointDouble())
            For i As Integer = 0 To kx.Length - 1 Step 1
                kx(i) = ComponentMath.GetJXPt(orgPt, tempPt, kx(i))
            Next

            jxObj = ConstructGraphy(kx)

        ElseIf TypeOf obj Is ArcBlock Then
            ' For a lone arc, this centre equals orgPt, so it lies on the axis; only the end
            ' points are mapped, and the angles are rebuilt from them. Mirroring reverses the
            ' sweep, so the mapped end point gives the new start angle.
            Dim arcOrgPt As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
            Dim r As Double = ComponentMath.GetRadiusByMbr(obj.DblMbr)
            Dim EndAng As Double = 360 - CType(obj, ArcBlock).EndAng
            Dim StartAng As Double = 360 - CType(obj, ArcBlock).StartAng

            Dim tmp As PointDouble = ComponentMath.GetExtendPt(arcOrgPt, EndAng, r)
            Dim tmp1 As PointDouble = ComponentMath.GetExtendPt(arcOrgPt, StartAng, r)
            Dim tt As PointDouble = ComponentMath.GetJXPt(orgPt, tempPt, tmp)
            Dim tt1 As PointDouble = ComponentMath.GetJXPt(orgPt, tempPt, tmp1)

            Dim Ang1 As Double = ComponentMath.GetLineAngle(tt, arcOrgPt)
            Dim Ang2 As Double = ComponentMath.GetLineAngle(tt1, arcOrgPt)

            jxObj = ConstructGraphy(arcOrgPt, r, Ang2, Ang1)
        ElseIf TypeOf obj Is UnionBlock Then
            ' Ipobj has Count+1 slots. Members fill slots 1 to Count, and slot 0 is still Nothing
            ' when the array goes to ConstructGraphy.
            Dim Ipobj(CType(obj, UnionBlock).data.Count) As GraphicsBlock
            Dim cn As Integer = CType(obj, UnionBlock).data.Count
            For Number As Integer = 1 To cn Step 1
                Dim temp As GraphicsBlock = CType(obj, UnionBlock).data(Number)
                If TypeOf temp Is PolyLineBlock Then
                    ' A polyline member is reduced to the begin and end points from
                    ' GetBegEndPoint, so its middle vertices are not kept in the mapped union.
                    Dim begpt, endpt As PointDouble
                    begpt = New PointDouble
                    endpt = New PointDouble
                    temp.GetBegEndPoint(begpt, endpt)
                    begpt = ComponentMath.GetJXPt(orgPt, tempPt, begpt)
                    endpt = ComponentMath.GetJXPt(orgPt, tempPt, endpt)
                    Ipobj(Number) = ConstructGraphy(begpt, endpt)
                Else
                    Dim arcOrgPt As PointDouble = ComponentMath.GetOriginPtByMbr(temp.DblMbr)
                    Dim r As Double = ComponentMath.GetRadiusByMbr(temp.DblMbr)
                    Dim EndAng As Double = 360 - CType(temp, ArcBlock).EndAng
                    Dim StartAng As Double = 360 - CType(temp, ArcBlock).StartAng

                    Dim tmp As PointDouble = ComponentMath.GetExtendPt(arcOrgPt, EndAng, r)
                    Dim tmp1 As PointDouble = ComponentMath.GetExtendPt(arcOrgPt, StartAng, r)
                    Dim tt As PointDouble = ComponentMath.GetJXPt(orgPt, tempPt, tmp)
                    Dim tt1 As PointDouble = ComponentMath.GetJXPt(orgPt, tempPt, tmp1)
                    ' Unlike a lone arc, a member's centre generally lies off the shared axis. It
                    ' is therefore mapped too, and the new angles are measured from the mapped
                    ' centre.
                    arcOrgPt = ComponentMath.GetJXPt(orgPt, tempPt, arcOrgPt)

                    Dim Ang1 As Double = ComponentMath.GetLineAngle(tt, arcOrgPt)
                    Dim Ang2 As Double = ComponentMath.GetLineAngle(tt1, arcOrgPt)

                    Ipobj(Number) = ConstructGraphy(arcOrgPt, r, Ang2, Ang1)
                End If
            Next
            jxObj = ConstructGraphy(Ipobj)
        ElseIf TypeOf obj Is EllipseBlock Then
            ' The ellipse object itself is returned. Its MBR centre lies on the axis, which passes
            ' through that same centre.
            jxObj = obj
        Else


        End If

    End Sub

End Class
