' Shared geometry helpers for a CAD drawing model built from polyline, arc, ellipse, text and
' union blocks. They derive bounding boxes and outline rectangles, offset bands, center lines,
' intersections, distances and angles, merge touching collinear lines or co-circular arcs, split
' lines at crossings, and test whether two union outlines match under rotation. Closed regions are
' found by drawing segments and arcs into a scratch drawing object (MXGirderBreakClass or
' GraphicsBlockDataClass) and handing it to a closure finder, whose loops become blocks again
' through the CreateUnion overloads. Arc angles are mostly converted as 360 − EndAng for the start
' and 360 − StartAng for the end before they reach ComponentMath or LayerObjectClass, and
' UnionBlock.data is indexed from 1. The quadtree routines walk the tree's graphics by position
' and, after a merge or deletion, examine the same position again instead of advancing.
Imports CadLib
Imports GraphicsMathLib

''' <summary>
''' Holds no fields, so every result depends only on the arguments and the helper libraries. All
''' members are Shared except BreakLineByIntersect, which needs an instance even though it reads no
''' instance state.
''' </summary>
Public Class CADCommGraphyClass
    ''' <summary>
    '''Method Description: Obtain MBR graphics based on the MBR boundary box.
    ''' </summary>
    Public Shared Function GetUnionGraphyByMbr(ByVal mbr As MBRDoubleVar) As GraphicsBlock
        Dim objs(3) As PolyLineBlock
        Dim sp As New PointDouble(mbr.XMax, mbr.YMax)
        Dim ep As New PointDouble(mbr.XMax, mbr.YMin)
        Dim ob1 As PolyLineBlock = LayerObjectClass.ConstructGraphy(sp, ep)
        objs(0) = ob1

        sp = New PointDouble(mbr.XMax, mbr.YMin)
        ep = New PointDouble(mbr.XMin, mbr.YMin)
        Dim ob2 As PolyLineBlock = LayerObjectClass.ConstructGraphy(sp, ep)
        objs(1) = ob2

        sp = New PointDouble(mbr.XMin, mbr.YMin)
        ep = New PointDouble(mbr.XMin, mbr.YMax)
        Dim ob3 As PolyLineBlock = LayerObjectClass.ConstructGraphy(sp, ep)
        objs(2) = ob3

        sp = New PointDouble(mbr.XMin, mbr.YMax)
        ep = New PointDouble(mbr.XMax, mbr.YMax)
        Dim ob4 As PolyLineBlock = LayerObjectClass.ConstructGraphy(sp, ep)
        objs(3) = ob4


        ' The arc array is Nothing because the outline has only straight edges.
        Return LayerObjectClass.ConstructAreaGraphy(objs, Nothing)
    End Function
    ''' <summary>
    ''' Based on the boundary of the graphic to obtain All graphic MBR.
    ''' </summary>
    Public Shared Function GetGraphyMBR(obj As GraphicsBlock) As MBRDoubleVar
        Dim mbr As MBRDoubleVar = Nothing
        If TypeOf obj Is PolyLineBlock OrElse TypeOf obj Is EllipseBlock Then
            Return obj.DblMbr
        ElseIf TypeOf obj Is ArcBlock Then
            ' Arcs get their box from ComponentMath.GetMbr rather than from their stored DblMbr,
            ' while polylines, ellipses and text use DblMbr directly.
            Return GraphicsMathLib.ComponentMath.GetMbr(obj)
        ElseIf TypeOf obj Is UnionBlock Then
            ' Union children are resolved recursively, so nested unions are folded into one box. A
            ' child that yields Nothing is skipped instead of resetting the running box.
            For Each sec As GraphicsBlock In CType(obj, UnionBlock).data
                Dim vv As MBRDoubleVar = GetGraphyMBR(sec)
                If vv IsNot Nothing Then
                    If mbr IsNot Nothing Then
                        mbr = GetMaxMbr(mbr, vv)
                    Else
                        mbr = vv
                    End If
                End If
            Next
        ElseIf TypeOf obj Is TextObjectBlock Then
            Return obj.DblMbr
        End If
        Return mbr
    End Function
    ''' <summary>
    ''' returns the maximum MBR formed by two MBRs.
    ''' </summary>
    Public Shared Function GetMaxMbr(ByVal mbr1 As MBRDoubleVar, ByVal mbr2 As MBRDoubleVar) As MBRDoubleVar
        Dim res As New MBRDoubleVar
        res.XMax = Math.Max(mbr1.XMax, mbr2.XMax)
        res.XMin = Math.Min(mbr1.XMin, mbr2.XMin)
        res.YMax = Math.Max(mbr1.YMax, mbr2.YMax)
        res.YMin = Math.Min(mbr1.YMin, mbr2.YMin)

        Return res
    End Function
    ''' <summary>
    ''' obtain the midpoint of two points.
    ''' </summary>
    Public Shared Function GetLineCenterPoint(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble) As PointDouble
        Dim res As PointDouble
        Dim x As Double = (pt1.X + pt2.X) / 2
        Dim y As Double = (pt1.Y + pt2.Y) / 2
        res = New PointDouble(x, y)
        Return res
    End Function
    ''' <summary>
    '''     Build Area Graphy
    ''' </summary>
    Public Shared Function GetAreaObj(LineObj As GraphicsBlock, ply As Integer) As GraphicsBlock
        If LineObj Is Nothing Then Return Nothing
        ' For a polyline only the begin and end points are used, so intermediate vertices are
        ' ignored and the band is a rectangle along the chord.
        If TypeOf LineObj Is PolyLineBlock Then
            Dim bptcp As PointDouble = New PointDouble
            Dim eptcp As PointDouble = New PointDouble
            LineObj.GetBegEndPoint(bptcp, eptcp)
            Dim ptArray() As PointDouble = New PointDouble() {}
            ReDim Preserve ptArray(1)
            ptArray(0) = bptcp
            ptArray(1) = eptcp
            ' The endpoints are copied into two separate arrays so that the +ply offset and the
            ' −ply offset are each applied by MoveByCross to their own pair of points.
            Dim ptArray2() As PointDouble = New PointDouble() {}
            ReDim Preserve ptArray2(1)
            ptArray2(0) = bptcp
            ptArray2(1) = eptcp

            ComponentMath.MoveByCross(ptArray(0), ptArray(1), ply)
            ComponentMath.MoveByCross(ptArray2(0), ptArray2(1), -ply)

            Dim ptArray3() As PointDouble = New PointDouble() {}
            ' The ring is closed by repeating the first point: offset-begin, opposite-begin,
            ' opposite-end, offset-end, offset-begin. The five points therefore trace the
            ' rectangle in order without crossing themselves.
            ReDim Preserve ptArray3(4)
            ptArray3(0) = ptArray(0)
            ptArray3(1) = ptArray2(0)
            ptArray3(2) = ptArray2(1)
            ptArray3(3) = ptArray(1)
            ptArray3(4) = ptArray3(0)
            Return LayerObjectClass.ConstructGraphy1(ptArray3)
        ElseIf TypeOf LineObj Is ArcBlock Then
            Dim polyObjzLines() As PolyLineBlock = New PolyLineBlock() {}
            ReDim Preserve polyObjzLines(1)
            Dim ArcObjs() As ArcBlock = New ArcBlock() {}
            ReDim Preserve ArcObjs(1)
            Dim origPt As PointDouble = ComponentMath.GetOriginPtByMbr(LineObj.DblMbr)
            Dim R As Double = ComponentMath.GetRadiusByMbr(LineObj.DblMbr)
            ' The stored angles are mirrored and swapped: sAng comes from EndAng and eAng from
            ' StartAng, each subtracted from 360. Example: StartAng 30 and EndAng 90 give sAng 270
            ' and eAng 330. The same conversion recurs throughout this class.
            Dim sAng As Double = 360 - CType(LineObj, ArcBlock).EndAng
            Dim eAng As Double = 360 - CType(LineObj, ArcBlock).StartAng
            Dim SLinePt As PointDouble = ComponentMath.GetExtendPt(origPt, sAng, R + ply)
            Dim ELinePt As New PointDouble
            ' When the inner radius R − ply would be zero or negative, the radial edge stops at
            ' the center and no inner arc is made, so the annular sector becomes a pie wedge.
            ' Example: R 100 and ply 20 give radii 120 and 80; R 10 and ply 20 give a wedge of
            ' radius 30.
            If R - ply <= 0 Then
                ELinePt = origPt
            Else
                ELinePt = ComponentMath.GetExtendPt(origPt, sAng, R - ply)
            End If
            polyObjzLines(0) = LayerObjectClass.ConstructGraphy(SLinePt, ELinePt)
            SLinePt = ComponentMath.GetExtendPt(origPt, eAng, R + ply)
            If R - ply <= 0 Then
                ELinePt = origPt
            Else
                ELinePt = ComponentMath.GetExtendPt(origPt, eAng, R - ply)
            End If
            ' This second radial edge is built from its inner point to its outer point, the
            ' reverse of the first one.
            polyObjzLines(1) = LayerObjectClass.ConstructGraphy(ELinePt, SLinePt)
            ArcObjs(0) = LayerObjectClass.ConstructGraphy1(origPt, R + ply, sAng, eAng)
            ' In the wedge case ArcObjs(1) stays Nothing, so ConstructGraphy receives a two-slot
            ' arc array with one empty slot.
            If R - ply > 0 Then ArcObjs(1) = LayerObjectClass.ConstructGraphy1(origPt, R - ply, sAng, eAng)
            Return LayerObjectClass.ConstructGraphy(polyObjzLines, ArcObjs)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' get the boundary of surrounding two lines.
    ''' </summary>
    Public Shared Function GetAreaObj(LineObj1 As GraphicsBlock, LineObj2 As GraphicsBlock) As GraphicsBlock
        If LineObj1 Is Nothing OrElse LineObj2 Is Nothing Then Return Nothing
        If TypeOf LineObj1 Is PolyLineBlock Then

            Dim len As Double = GraphyToGraphyMinDistance(LineObj1, LineObj2)
            Dim centerObj As GraphicsBlock = GetCenterLine(LineObj1, LineObj2)
            ' The half-width is rounded with CInt, which rounds halves to even: a gap of 25 gives
            ' 12 and a gap of 27 gives 14.
            Return GetAreaObj(centerObj, CInt(len / 2))
        ElseIf TypeOf LineObj1 Is ArcBlock Then

        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Get the centerline based on the four points entered.
    ''' </summary>
    Public Shared Function GetCenterLine(pt1 As PointDouble, pt2 As PointDouble, pt3 As PointDouble, pt4 As PointDouble) As PolyLineBlock
        Dim pts(3) As PointDouble
        pts(0) = pt1
        pts(1) = pt2
        pts(2) = pt3
        pts(3) = pt4
        Dim Len As Double = ComponentMath.GetPtToLine(pts(0), pts(1), pts(2))
        ComponentMath.MoveByCross(pts(0), pts(1), CInt(Len / 2), pts(2))
        ComponentMath.MoveByCross(pts(2), pts(3), CInt(Len / 2), pts(0))

        OrderClass.PtOrder(pts, 2)
        Return LayerObjectClass.ConstructGraphy(pts(0), pts(3))
    End Function

    ''' <summary>
    ''' Same construction as the point overload, but it takes the endpoints of two blocks and orders
    ''' them with PtOrder mode 5. Len is an Integer, so the distance is rounded once on assignment
    ''' and again after halving: 9.6 becomes 10 and then 5.
    ''' </summary>
    Public Shared Function GetCenterLine(obj1 As GraphicsBlock, obj2 As GraphicsBlock) As GraphicsBlock
        Dim pts(3) As PointDouble
        Dim bptcp1 As New PointDouble
        Dim eptcp1 As PointDouble
        obj1.GetBegEndPoint(bptcp1, eptcp1)
        Dim bptcp2 As PointDouble
        Dim eptcp2 As PointDouble
        obj2.GetBegEndPoint(bptcp2, eptcp2)
        pts(0) = bptcp1
        pts(1) = eptcp1
        pts(2) = bptcp2
        pts(3) = eptcp2
        Dim Len As Integer = ComponentMath.GetPtToLine(bptcp1, eptcp1, bptcp2)
        ComponentMath.MoveByCross(pts(0), pts(1), CInt(Len / 2), pts(2))
        ComponentMath.MoveByCross(pts(2), pts(3), CInt(Len / 2), pts(0))
        OrderClass.PtOrder(pts, 5)
        Return LayerObjectClass.ConstructGraphy(pts(0), pts(3))
    End Function
    ''' <summary>
    ''' Obtain the starting(ending) angle based on the direction from the tract.
    ''' </summary>
    Public Shared Function GetLineAngle(obj As GraphicsBlock) As Double
        Dim bptcp1 As PointDouble
        Dim eptcp1 As PointDouble
        If TypeOf obj IsNot PolyLineBlock Then Return 0
        obj.GetBegEndPoint(bptcp1, eptcp1)
        Return ComponentMath.GetLineAngle(bptcp1, eptcp1)
    End Function
    ''' <summary>
    ''' Classifies pt against the infinite line through pt1 and pt2 as 1, −1 or 0. The non-vertical
    ''' result does not depend on which of pt1 and pt2 comes first, because the test uses only pt1's
    ''' position and the line's slope.
    ''' </summary>
    Public Shared Function GetDirection(pt1 As PointDouble, pt2 As PointDouble, pt As PointDouble) As Integer
        ' Lines whose X coordinates differ by less than 1 are treated as vertical. A point within
        ' 1 unit of pt1.X is on the line (0), a point to the right gives −1 and one to the left
        ' gives 1.
        If Math.Abs(pt1.X - pt2.X) < 1 Then
            If Math.Abs(pt.X - pt1.X) < 1 Then '在同一条线上
                Return 0
            Else
                If pt.X > pt1.X Then
                    Return -1
                Else
                    Return 1
                End If
            End If
        Else
            '判断点在直线左边右边  
            Dim lArea As Double = pt.Y - pt1.Y - (pt1.Y - pt2.Y) / (pt1.X - pt2.X) * (pt.X - pt1.X)
            ' lArea is the vertical offset of pt from the line, not the perpendicular distance, so
            ' the tolerance of 3 covers less true distance as the line steepens. Example: pt1
            ' (0,0), pt2 (10,10) and pt (5,10) give 10 − 1·5 = 5, above the line, so 1; pt (5,7)
            ' gives 2, within tolerance, so 0.
            If Math.Abs(lArea) > 3 Then
                If lArea > 0 Then
                    Return 1
                Else
                    Return -1
                End If
            Else
                Return 0
            End If
        End If
    End Function
    ''' <summary>
    '''Determine the position of the point through the line.
    ''' </summary>
    Public Shared Function JudgePtOrientation(ByVal linePt0 As CadLib.PointDouble, ByVal linePt1 As CadLib.PointDouble, Pt As CadLib.PointDouble) As String
        Dim lArea As Double = (linePt0.Y - linePt1.Y) * Pt.X + (linePt1.X - linePt0.X) * Pt.Y + (linePt0.X * linePt1.Y - linePt1.X * linePt0.Y)
        '叉积等于0，共线；叉积<0，。。。右侧；叉积>0，。。。左侧
        Dim _orintation As String = String.Empty
        ' Results within 0.0001 of zero get the collinear label, and callers receive one of three
        ' fixed text labels that they must compare as strings. A NaN coordinate fails all three
        ' tests and leaves the empty string.
        If Math.Abs(lArea) < 0.0001 Then
            _orintation = "共线"
        Else
            If lArea < 0 Then
                _orintation = "顺时针方向"
            ElseIf lArea > 0 Then
                _orintation = "逆时针方向"
            End If
        End If
        Return _orintation
    End Function
    ''' <summary>
    '''Expand the MBR based on the incoming point.
    ''' </summary>
    Public Shared Function GetMbrByPoint(pt As PointDouble, extenLen As Double) As MBRDoubleVar
        Dim newMbr As New MBRDoubleVar
        newMbr.XMax = pt.X + extenLen
        newMbr.XMin = pt.X - extenLen
        newMbr.YMax = pt.Y + extenLen
        newMbr.YMin = pt.Y - extenLen
        Return newMbr
    End Function
    ''' <summary>
    ''' Expand the MBR by the given length.
    ''' </summary>
    Public Shared Function ExtenMBR(mbr As MBRDoubleVar, extendLength As Double) As MBRDoubleVar
        Dim newMbr As New MBRDoubleVar
        newMbr.XMax = mbr.XMax + extendLength
        newMbr.XMin = mbr.XMin - extendLength
        newMbr.YMax = mbr.YMax + extendLength
        newMbr.YMin = mbr.YMin - extendLength
        Return newMbr
    End Function

    '获取圆弧元素 半径，圆心，起始角度，结束角度
    Public Shared Sub GetArcData(obj As ArcBlock, ByRef origPt As PointDouble, ByRef R As Double, Optional ByRef sAng1 As Double = 0, Optional ByRef eAng1 As Double = 0)
        origPt = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
        R = ComponentMath.GetRadiusByMbr(obj.DblMbr)
        sAng1 = 360 - obj.EndAng
        eAng1 = 360 - obj.StartAng
    End Sub
    ''' <summary>
    '''Union based on the list of incoming object elements to return the Object collection.
    ''' </summary>
    Public Shared Function CreateUnionByObj(objs As List(Of GraphicsBlock), Optional isMax As Boolean = False) As Collection
        Dim objes() As GraphicsBlock = Nothing

        ' The list is copied into an array that grows by one slot per element with ReDim Preserve,
        ' because SetZoomWindow and DrawObj take an array.
        For Each singobj In objs
            If objes Is Nothing Then
                ReDim Preserve objes(0)
            Else
                ReDim Preserve objes(objes.Length)
            End If
            objes(objes.Length - 1) = singobj
        Next

        Dim girderBreakOver As New MXGirderBreakClass
        ' The zoom window is set from all objects before drawing, and CalParam runs before either
        ' closure query. MXCloseClass reads the drawing through girderBreakOver.MxCadObj.
        girderBreakOver.SetZoomWindow(objes)
        girderBreakOver.DrawObj(objes)
        Dim MxClo As New MXCloseClass(girderBreakOver.MxCadObj)
        Dim DictCol() As Collection = Nothing
        MxClo.CalParam()
        If isMax Then
            Dim MaxArea() As Collection = Nothing
            MxClo.GetMaxCloseArea(DictCol, MaxArea)
        Else
            MxClo.GetAllClose(DictCol)
        End If

        If DictCol Is Nothing OrElse DictCol.Length = 0 Then Return Nothing
        Dim objcol As New Collection
        For ii As Integer = 0 To DictCol.Length - 1
            ' Loop collections with fewer than four items are skipped, so the returned collection
            ' may be empty even when loops were found.
            If DictCol(ii).Count < 4 Then Continue For
            CreateUnion(DictCol(ii), objcol)
        Next
        Return objcol
    End Function

    ''' <summary>
    ''' Turns one loop collection into a block. PsTransToUnion builds a union, and
    ''' LayerObjectClass.UionObjToUnion (that class's version, not the one in this class)
    ''' post-processes it. Only a non-Nothing result is appended to objcol.
    ''' </summary>
    Public Shared Sub CreateUnion(col As Collection, ByRef objcol As Collection)
        Dim UnionObj As UnionBlock = Nothing
        LayerObjectClass.PsTransToUnion(col, UnionObj)
        Dim reObj As GraphicsBlock = Nothing
        LayerObjectClass.UionObjToUnion(UnionObj, reObj)

        If reObj Is Nothing Then Return
        objcol.Add(reObj)
    End Sub
    ''' <summary>
    '''Get the GraphicsBlock Boundary Collection.
    ''' </summary>
    Public Shared Sub GetMaxClose(ByVal objList As List(Of GraphicsBlock), ByRef closeList As List(Of GraphicsBlock))
        closeList = New List(Of GraphicsBlock)
        ' The number obtained here is passed to DelLayer at the end of the method.
        Dim tmpLayname As Integer = PubModule.CadObj.GetRealFno(1, 99)
        Dim girderBreakOver As New MXGirderBreakClass
        Dim objes() As GraphicsBlock = Nothing
        ' This first pass only gathers the blocks, so the zoom window can cover them. Union
        ' children are read from index 1 to data.Count because the union's collection is 1-based.
        For ii As Integer = 0 To objList.Count - 1
            If TypeOf objList(ii) Is UnionBlock Then
                For j As Integer = 1 To CType(objList(ii), UnionBlock).data.Count

                    Dim nsingleObject As GraphicsBlock = CType(objList(ii), UnionBlock).data(j)

                    If objes Is Nothing Then
                        ReDim Preserve objes(0)
                    Else
                        ReDim Preserve objes(objes.Length)
                    End If

                    objes(objes.Length - 1) = nsingleObject
                Next
            ElseIf TypeOf objList(ii) Is PolyLineBlock Then
                Dim nsingleObject As GraphicsBlock = CType(objList(ii), PolyLineBlock)
                If objes Is Nothing Then
                    ReDim Preserve objes(0)
                Else
                    ReDim Preserve objes(objes.Length)
                End If
                objes(objes.Length - 1) = nsingleObject
            ElseIf TypeOf objList(ii) Is ArcBlock Then
                Dim nsingleObject As GraphicsBlock = CType(objList(ii), ArcBlock)
                If objes Is Nothing Then
                    ReDim Preserve objes(0)
                Else
                    ReDim Preserve objes(objes.Length)
                End If
                objes(objes.Length - 1) = (nsingleObject)
            ElseIf TypeOf objList(ii) Is EllipseBlock Then
                closeList.Add(objList(ii))
            End If
        Next
        ' With nothing drawable, closeList holds only the loose ellipses.
        If objes Is Nothing Then Return
        girderBreakOver.SetZoomWindow(objes)
        ' Second pass: each polyline is drawn as one DrawLine per consecutive vertex pair, so a
        ' polyline with n points gives n − 1 segments, and arcs are drawn with the converted
        ' angles. Loose ellipses were already taken; ellipse children of unions are neither drawn
        ' nor copied.
        For i As Integer = 0 To objList.Count - 1
            Dim singObj As GraphicsBlock = objList(i)
            ' Nothing entries are skipped here. In the first pass every TypeOf test fails for
            ' them, so they are skipped there too.
            If singObj Is Nothing Then Continue For
            If TypeOf singObj Is UnionBlock Then
                For j As Integer = 1 To CType(singObj, UnionBlock).data.Count
                    If TypeOf CType(singObj, UnionBlock).data(j) Is PolyLineBlock Then
                        Dim pts() As PointDouble = CType(CType(singObj, UnionBlock).data(j), PolyLineBlock).ps
                        For k As Integer = 0 To pts.Length - 2
                            girderBreakOver.DrawLine(pts(k), pts(k + 1), 0)
                        Next
                    ElseIf TypeOf CType(singObj, UnionBlock).data(j) Is ArcBlock Then
                        Dim origPt As PointDouble = ComponentMath.GetOriginPtByMbr(CType(CType(singObj, UnionBlock).data(j), ArcBlock).DblMbr)
                        Dim R As Double = ComponentMath.GetRadiusByMbr(CType(CType(singObj, UnionBlock).data(j), ArcBlock).DblMbr)

                        Dim sAng1 As Double = 360 - CType(CType(singObj, UnionBlock).data(j), ArcBlock).EndAng
                        Dim eAng1 As Double = 360 - CType(CType(singObj, UnionBlock).data(j), ArcBlock).StartAng
                        girderBreakOver.DrawArc(origPt, R, sAng1, eAng1, 0)
                    End If
                Next
            ElseIf TypeOf singObj Is PolyLineBlock Then
                Dim pts() As PointDouble = CType(singObj, PolyLineBlock).ps
                For j As Integer = 0 To pts.Length - 2
                    girderBreakOver.DrawLine(pts(j), pts(j + 1), 0)
                Next
            ElseIf TypeOf singObj Is ArcBlock Then
                Dim origPt As PointDouble = ComponentMath.GetOriginPtByMbr(CType(singObj, ArcBlock).DblMbr)
                Dim R As Double = ComponentMath.GetRadiusByMbr(CType(singObj, ArcBlock).DblMbr)
                Dim sAng1 As Double = 360 - CType(singObj, ArcBlock).EndAng
                Dim eAng1 As Double = 360 - CType(singObj, ArcBlock).StartAng
                girderBreakOver.DrawArc(origPt, R, sAng1, eAng1, 0)
            End If
        Next

        Dim MxClo As New MXCloseClass(girderBreakOver.MxCadObj)
        Dim DictCol() As Collection = Nothing
        Dim MaxArea As Collection() = Nothing
        MxClo.CalParam()
        ' Unlike CreateUnionByObj, only GetMaxCloseArea is used and no minimum size is applied to
        ' the loops.
        MxClo.GetMaxCloseArea(DictCol, MaxArea)
        If DictCol IsNot Nothing AndAlso DictCol.Length > 0 Then
            For ii As Integer = 0 To DictCol.Length - 1
                CreateUnion(DictCol(ii), closeList)

            Next
        End If
        PubModule.CadObj.DelLayer(tmpLayname, True)
    End Sub
    ''' <summary>
    ''' get a list of closed graphics
    ''' </summary>
    Public Shared Function GetCloseGraphy(objList As List(Of GraphicsBlock), Optional isMax As Boolean = True) As List(Of GraphicsBlock)
        Dim closelist As New List(Of GraphicsBlock)
        GetCloseUnion(objList, closelist, isMax)
        For i As Integer = 0 To closelist.Count - 1
            Dim union = closelist(i)
            If SameGraphyClass.IsYX(union) Then
                Dim arc As ArcBlock = CType(CType(union, UnionBlock).data(1), ArcBlock)
                Dim origPt = ComponentMath.GetOriginPtByMbr(arc.DblMbr)
                Dim R = ComponentMath.GetRadiusByMbr(arc.DblMbr)
                Dim closeGraphy = LayerObjectClass.ConstructGraphy(origPt, R)
                If closeGraphy Is Nothing Then
                    Exit For
                Else
                    closelist(i) = closeGraphy
                End If
            End If
        Next
        Return closelist
    End Function

    ''' <summary>
    ''' Access to closed close, the closed area graphics.
    ''' </summary>
    Public Shared Sub GetCloseUnion(objList As List(Of GraphicsBlock), ByRef closeList As List(Of GraphicsBlock), Optional isMax As Boolean = True)
        Dim mxcad1 As New GraphicsBlockDataClass
        Dim ellList As New List(Of GraphicsBlock)
        Dim SingAreaDict As New Collection
        Dim ComplexAreaDict As New Collection
        For Each sing In objList
            ' Nothing entries are skipped; block types other than union, ellipse, polyline and arc
            ' are ignored.
            If sing Is Nothing Then Continue For
            If TypeOf sing Is UnionBlock Then
                For j = 1 To CType(sing, UnionBlock).data.Count
                    If TypeOf CType(sing, UnionBlock).data(j) Is PolyLineBlock Then
                        Dim pts() As PointDouble = CType(CType(sing, UnionBlock).data(j), PolyLineBlock).ps
                        For k As Integer = 0 To pts.Length - 2
                            mxcad1.DrawLine(pts(k), pts(k + 1), 0)
                        Next
                    ElseIf TypeOf CType(sing, UnionBlock).data(j) Is EllipseBlock Then
                        ellList.Add(CType(sing, UnionBlock).data(j))
                    ElseIf TypeOf CType(sing, UnionBlock).data(j) Is ArcBlock Then
                        Dim origPt As PointDouble = ComponentMath.GetOriginPtByMbr(CType(CType(sing, UnionBlock).data(j), ArcBlock).DblMbr)
                        Dim R As Double = ComponentMath.GetRadiusByMbr(CType(CType(sing, UnionBlock).data(j), ArcBlock).DblMbr)

                        Dim sAng1 As Double = 360 - CType(CType(sing, UnionBlock).data(j), ArcBlock).EndAng
                        Dim eAng1 As Double = 360 - CType(CType(sing, UnionBlock).data(j), ArcBlock).StartAng
                        mxcad1.DrawArc(origPt, R, sAng1, eAng1, 0)
                    End If
                Next
            ElseIf TypeOf sing Is EllipseBlock Then
                ellList.Add(sing)
            ElseIf TypeOf sing Is PolyLineBlock Then
                Dim pts() As PointDouble = CType(sing, PolyLineBlock).ps
                For j As Integer = 0 To pts.Length - 2
                    mxcad1.DrawLine(pts(j), pts(j + 1), 0)
                Next
            ElseIf TypeOf sing Is ArcBlock Then
                Dim tmpA As ArcBlock = sing
                Dim origPt As PointDouble = ComponentMath.GetOriginPtByMbr(tmpA.DblMbr)
                Dim R As Double = ComponentMath.GetRadiusByMbr(tmpA.DblMbr)

                Dim sAng1 As Double = 360 - tmpA.EndAng
                Dim eAng1 As Double = 360 - tmpA.StartAng
                mxcad1.DrawArc(origPt, R, sAng1, eAng1, 0)
            End If
        Next
        Dim CloseClass As New CloseClassNew

        Dim clodict() As Collection = Nothing
        ' SetData runs after all drawing so the closure finder receives every segment.
        CloseClass.SetData(mxcad1.Tkeylist, mxcad1.BlockInfoDic)
        Dim MaxArea() As Collection = Nothing
        If isMax Then
            CloseClass.GetMaxCloseArea(clodict, MaxArea)
        Else
            CloseClass.GetAllClose(clodict)
        End If


        If clodict Is Nothing OrElse clodict.Length = 0 Then Return
        For ii As Integer = 0 To clodict.Length - 1
            CreateUnion(CloseClass, clodict(ii), closeList)
        Next
    End Sub

    ''' <summary>
    ''' Turns full-circle arcs, and arcs that join into a full circle, into circles appended to
    ''' closeList. Both lists belong to the caller and are changed in place, because only the
    ''' references are passed ByVal.
    ''' </summary>
    Public Shared Sub GetEllipses(ByVal closeList As List(Of GraphicsBlock), ByVal arcList As List(Of ArcBlock))
        Dim k As Integer = 0

        While k <= arcList.Count - 1
            Dim arc1 = arcList(k)
            Dim eAng1 As Double = 360 - arc1.EndAng
            Dim sAng1 As Double = 360 - arc1.StartAng
            ' A full circle is detected by an exact difference of 360 between the converted
            ' angles, e.g. StartAng 0 and EndAng 360. The arc is removed and k is not advanced, so
            ' the element that slides into position k is examined next.
            If Math.Abs(eAng1 - sAng1) = 360 Then
                Dim origPt As PointDouble = ComponentMath.GetOriginPtByMbr(arc1.DblMbr)
                Dim R As Double = ComponentMath.GetRadiusByMbr(arc1.DblMbr)
                Dim closeGraphy = LayerObjectClass.ConstructGraphy(origPt, R)
                If closeGraphy IsNot Nothing Then
                    closeList.Add(closeGraphy)
                    arcList.RemoveAt(k)
                    Continue While
                End If
            End If
            For i As Integer = arcList.Count - 1 To 0 Step -1
                If k = i Then Continue For
                Dim arc2 = arcList(i)
                Dim uniArc As ArcBlock = Nothing
                ' Each other arc lying on the same line or circle within tolerance 2 is merged
                ' with arc1 by LayerObjectClass.UnionTowObj, with an empty PointDouble passed as
                ' the contact point.
                If CADComponentMath.IsOnSameLineOrArc(arc1, arc2, 2) Then
                    LayerObjectClass.UnionTowObj(arc1, arc2, New PointDouble, uniArc)
                    If uniArc Is Nothing Then Continue For

                    arc1 = uniArc
                    eAng1 = 360 - uniArc.EndAng
                    sAng1 = 360 - uniArc.StartAng
                    ' When the merge does not yet span 360, the pair must also share a part
                    ' according to GetCrossPartObj; otherwise the candidate is skipped.
                    If Math.Abs(eAng1 - sAng1) <> 360 Then
                        Dim crossArc = LayerObjectClass.GetCrossPartObj(arc1, arc2)
                        If crossArc Is Nothing Then Continue For
                    End If

                    Dim origPt As PointDouble = ComponentMath.GetOriginPtByMbr(uniArc.DblMbr)
                    Dim R As Double = ComponentMath.GetRadiusByMbr(uniArc.DblMbr)
                    ' After a successful merge, the circle comes from the merged arc's center and
                    ' radius and arc i is removed. The scan then restarts from k = 0, so earlier
                    ' arcs are examined again against the shortened list.
                    Dim closeGraphy = LayerObjectClass.ConstructGraphy(origPt, R)
                    ' If the circle cannot be built, the inner scan stops and k advances.
                    If closeGraphy Is Nothing Then Exit For

                    arcList.RemoveAt(i)
                    closeList.Add(closeGraphy)
                    k = 0

                    Continue While
                End If
            Next

            k += 1
        End While

    End Sub

    ''' <summary>
    ''' Create a composite graphic based on a collection of incoming point sequence values.
    ''' </summary>
    Public Shared Sub CreateUnion(col As Collection, ByRef closeList As List(Of GraphicsBlock))
        Dim UnionObj As UnionBlock = Nothing
        LayerObjectClass.PsTransToUnion(col, UnionObj)
        Dim reObj As GraphicsBlock = Nothing
        LayerObjectClass.UionObjToUnion(UnionObj, reObj)
        If reObj Is Nothing Then Return
        closeList.Add(reObj)
    End Sub

    ''' <summary>
    ''' Builds the union directly from the loop collection with LayerObjectClass.ConstructAreaGraphy
    ''' instead of PsTransToUnion, then post-processes it the same way. This is the form
    ''' GetCloseUnion uses for CloseClassNew results.
    ''' </summary>
    Public Shared Sub CreateUnion(clo As CloseClassNew, col As Collection, ByRef closeList As List(Of GraphicsBlock))
        Dim UnionObj As UnionBlock = Nothing
        UnionObj = LayerObjectClass.ConstructAreaGraphy(col)
        Dim reObj As GraphicsBlock = Nothing
        LayerObjectClass.UionObjToUnion(UnionObj, reObj)
        If reObj Is Nothing Then Return
        closeList.Add(reObj)
    End Sub
    ''' <summary>
    '''Connect the beginning and endpoint coordinate points in the quadtree structure by maxlen, and complete the connection with the minimum graphics as the base.
    ''' </summary>
    Public Shared Function ConnectJoinLineIsSamePoint(ByVal graphyQuadTree As QuadTreeClass, Optional ByVal maxLen As Double = 1) As QuadTreeClass
        Dim GraphyDict As Dictionary(Of Integer, GraphicsBlock) = graphyQuadTree.GetAllGraphy()
        If GraphyDict Is Nothing OrElse GraphyDict.Count = 0 Then Return graphyQuadTree
        Dim i As Integer = 0
        While i <= GraphyDict.Count - 1
            Dim sing As KeyValuePair(Of Integer, GraphicsBlock) = GraphyDict.ElementAt(i)
            Dim key As Integer = sing.Key
            Dim obj As GraphicsBlock = sing.Value
            Dim newMbr As MBRDoubleVar = ExtenMBR(obj.DblMbr, maxLen)
            Dim idList As List(Of Integer) = graphyQuadTree.GetIdListByMBR(newMbr)
            If idList Is Nothing OrElse idList.Count = 0 Then
                i += 1
                Continue While
            End If
            ' Duplicate ids are removed so no neighbour is tested or merged twice in one pass.
            idList = idList.Distinct.ToList
            Dim isFind As Boolean = False
            For ii As Integer = idList.Count - 1 To 0 Step -1
                Dim sid As Integer = idList(ii)
                If sid = key Then
                    Continue For
                End If
                Dim objJoin As GraphicsBlock = graphyQuadTree.GetGraphyById(sid)
                If objJoin Is Nothing Then Continue For
                Dim objReturn As GraphicsBlock = ConnectObjs(objJoin, obj, maxLen)
                If objReturn Is Nothing Then Continue For
                ' A merge is accepted only if the result is at least as long as each input.
                ' Example: lengths 10 and 8 merging into 17 pass, while a result of 9 is rejected.
                If objReturn.CalcLen < objJoin.CalcLen OrElse objReturn.CalcLen < obj.CalcLen Then Continue For
                graphyQuadTree.DeleteObj(sid)
                ' obj becomes the merged result, so later neighbours in the same pass are tested
                ' against the growing line rather than the original.
                obj = objReturn
                isFind = True
            Next
            If isFind Then
                graphyQuadTree.DeleteObj(key)
                graphyQuadTree.InsertObj(key, obj)
            Else
                i += 1
            End If
        End While
        Return graphyQuadTree
    End Function
    ''' <summary>
    '''Check whether two lines are connected.
    ''' </summary>
    Public Shared Function IsConnected(ByVal lineObj1 As PolyLineBlock, ByVal lineObj2 As PolyLineBlock, ByVal MaxLen As Double) As Boolean
        Dim bptcp1 As PointDouble = New PointDouble
        Dim eptcp1 As PointDouble = New PointDouble
        lineObj1.GetBegEndPoint(bptcp1, eptcp1)
        Dim bptcp2 As PointDouble = New PointDouble
        Dim eptcp2 As PointDouble = New PointDouble
        lineObj2.GetBegEndPoint(bptcp2, eptcp2)
        If ComponentMath.IsOnSameLine(bptcp1, eptcp1, bptcp2, eptcp2) Then
            Dim minlen As Double = ComponentMath.GetSectToSectMinLen(bptcp1, eptcp1, bptcp2, eptcp2)
            If minlen > MaxLen Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    '''For all objects in the set that are basically connected without breaking the line, uniformly connect to form a new GraphicsBlock.
    ''' </summary>
    Public Shared Sub ConnectJoinLineIsSamePoint(ByRef list As List(Of GraphicsBlock), Optional ByVal wcAng As Double = 1)
        If list.Count = 0 Then Return
        Dim ii As Integer = 0
        While ii <= list.Count - 2
            Dim obj1 As GraphicsBlock = list(ii)
            Dim obj2 As GraphicsBlock = list(ii + 1)

            Dim liobj As GraphicsBlock = ConnectJoinLines(obj1, obj2)

            If liobj Is Nothing Then
                ii += 1
                Continue While
            End If
            ' RemoveAt shifts obj2 into position ii, which is then overwritten with the merged
            ' block, so the list shrinks by one per merge.
            list.RemoveAt(ii)
            list(ii) = liobj
        End While

    End Sub
    ''' <summary>
    '''Convert two Object into a single similar polyline.
    ''' </summary>
    Public Shared Function ConnectJoinLines(ByVal obj1 As GraphicsBlock, ByVal obj2 As GraphicsBlock) As GraphicsBlock
        If CADComponentMath.IsOnSameLineOrArc(obj1, obj2, 2) = False Then Return Nothing

        If TypeOf obj1 Is PolyLineBlock AndAlso TypeOf obj2 Is PolyLineBlock Then
            Dim allPts() As PointDouble = Nothing
            OrderClass.GetOrderPs(obj1, obj2, allPts)
            ' allPts(1) and allPts(2) are used as the inner pair of the four ordered endpoints and
            ' must coincide. Only segments that touch end to end are joined; segments that overlap
            ' or leave a gap are rejected. The result runs from allPts(0) to allPts(3).
            If allPts IsNot Nothing AndAlso allPts.Length = 4 Then
                If ComponentMath.IsSamePoint(allPts(1), allPts(2)) = False Then Return Nothing
                Return LayerObjectClass.ConstructGraphy(allPts(0), allPts(allPts.Length - 1))
            Else
                Return Nothing
            End If

        ElseIf TypeOf obj1 Is ArcBlock AndAlso TypeOf obj2 Is ArcBlock Then

            Dim arc1 As ArcBlock = CType(obj1, ArcBlock)
            Dim arc2 As ArcBlock = CType(obj2, ArcBlock)
            Dim origPt1 As PointDouble = ComponentMath.GetOriginPtByMbr(arc1.DblMbr)
            Dim origPt2 As PointDouble = ComponentMath.GetOriginPtByMbr(arc2.DblMbr)
            Dim R1 As Double = ComponentMath.GetRadiusByMbr(arc1.DblMbr)
            Dim R2 As Double = ComponentMath.GetRadiusByMbr(arc2.DblMbr)

            Dim sAng1 As Double = 360 - arc1.EndAng
            Dim eAng1 As Double = 360 - arc1.StartAng
            Dim sAng2 As Double = 360 - arc2.EndAng
            Dim eAng2 As Double = 360 - arc2.StartAng

            ' Arcs are joined if IsArcAtArc accepts the pair or they share an endpoint.
            ' ConstructMaxArcObj can still return Nothing when the radii differ by more than 1 or
            ' the centers are more than 1 apart.
            If ComponentMath.IsArcAtArc(origPt1, R1, sAng1, eAng1, origPt2, R2, sAng2, eAng2) = False AndAlso IsSamePointOnLines(arc1, arc2) = False Then Return Nothing
            Return (ConstructMaxArcObj(arc1, arc2))
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' True when any of the four begin/end pairings coincide under ComponentMath.IsSamePoint's
    ''' default tolerance.
    ''' </summary>
    Public Shared Function IsSamePointOnLines(obj1 As GraphicsBlock, obj2 As GraphicsBlock) As Boolean
        Dim bptcp1 As PointDouble
        Dim eptcp1 As PointDouble
        obj1.GetBegEndPoint(bptcp1, eptcp1)
        Dim bptcp2 As PointDouble
        Dim eptcp2 As PointDouble
        obj2.GetBegEndPoint(bptcp2, eptcp2)
        If ComponentMath.IsSamePoint(bptcp1, bptcp2) = False AndAlso
           ComponentMath.IsSamePoint(bptcp1, eptcp2) = False AndAlso
           ComponentMath.IsSamePoint(eptcp1, bptcp2) = False AndAlso
           ComponentMath.IsSamePoint(eptcp1, eptcp2) = False Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Obtain the maximum similar polyline.
    ''' </summary>
    Public Shared Function GetMaxLneLine(ByVal lineObj1 As PolyLineBlock, ByVal lineObj2 As PolyLineBlock) As GraphicsBlock
        Dim allPts() As PointDouble = Nothing
        OrderClass.GetOrderPs(lineObj1, lineObj2, allPts)
        If allPts IsNot Nothing AndAlso allPts.Length = 4 Then
            Return LayerObjectClass.ConstructGraphy(allPts(0), allPts(allPts.Length - 1))
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' connect two simple objects.
    ''' </summary>
    Public Shared Function ConnectObjs(ByRef obj1 As GraphicsBlock, ByRef obj2 As GraphicsBlock, Optional ByVal wcValue As Double = 1) As GraphicsBlock
        Dim allPts() As PointDouble = Nothing

        OrderClass.GetOrderPs(obj1, obj2, allPts)
        If CADComponentMath.IsOnSameLineOrArc(obj1, obj2, 2) = False Then Return Nothing

        If ComponentMath.IsSamePoint(allPts(1), allPts(2), wcValue) = False AndAlso
            LayerObjectClass.IsIntersection(obj1, obj2) = False Then Return Nothing
        Dim newObj As GraphicsBlock = Nothing

        newObj = LayerObjectClass.ConstructGraphy(allPts(0), allPts(3))
        Return newObj
    End Function
    ''' <summary>
    '''Extend the two straight line endpoints to the same point. Return true to be successfully extended.
    ''' </summary>
    Public Shared Function ExtendLinesToSamePt(ByRef obj1 As GraphicsBlock, ByRef obj2 As GraphicsBlock) As Boolean
        Dim allPts() As PointDouble = Nothing

        OrderClass.GetOrderPs(obj1, obj2, allPts)
        If allPts Is Nothing OrElse allPts.Length <> 4 Then Return False
        Dim bptcp1 As PointDouble
        Dim eptcp1 As PointDouble
        obj1.GetBegEndPoint(bptcp1, eptcp1)
        Dim bptcp2 As PointDouble
        Dim eptcp2 As PointDouble
        obj2.GetBegEndPoint(bptcp2, eptcp2)
        Dim midPt As New PointDouble((allPts(1).X + allPts(2).X) / 2, (allPts(1).Y + allPts(2).Y) / 2)
        ' On a tie the end point is kept, because the begin point wins only when it is strictly
        ' farther.
        If ComponentMath.CalcDistance(bptcp1, allPts(1)) > ComponentMath.CalcDistance(eptcp1, allPts(1)) Then
            obj1 = LayerObjectClass.ConstructGraphy(bptcp1, allPts(1))
        Else
            obj1 = LayerObjectClass.ConstructGraphy(eptcp1, allPts(1))
        End If

        If ComponentMath.CalcDistance(bptcp2, allPts(1)) > ComponentMath.CalcDistance(eptcp2, allPts(1)) Then
            obj2 = LayerObjectClass.ConstructGraphy(bptcp2, allPts(1))
        Else
            obj2 = LayerObjectClass.ConstructGraphy(eptcp2, allPts(1))
        End If
        Return True
    End Function
    ''' <summary>
    ''' delete simple graphics that are overlapping with a complex graphic
    ''' </summary>
    Public Shared Sub DeleteOverLine(ByRef lineList As List(Of GraphicsBlock))
        Dim i As Integer = 0
        Dim ii As Integer = 0

        While i <= lineList.Count - 1
            Dim isDelete As Boolean = False
            Dim sds = lineList(i)

            ii = i + 1
            While ii <= lineList.Count - 1
                If i = ii Then
                    ii += 1
                Else
                    Dim sdss = lineList(ii)

                    If CADComponentMath.IsOverLineGraphy(sds, sdss, 2) = False Then
                        ii += 1
                    Else
                        isDelete = True

                        If sds.CalcLen > sdss.CalcLen Then
                            lineList.RemoveAt(ii)
                        Else
                            lineList.RemoveAt(i)
                        End If

                        Exit While
                    End If
                End If
            End While

            ' The empty Then branch keeps i unchanged after a removal. If element i was removed,
            ' the next element has moved into position i; if a later one was removed, i is
            ' compared again against the shortened list.
            If isDelete Then
            Else
                i += 1
            End If

        End While

    End Sub

    ''' <summary>
    ''' Determine whether the object passed in is coincident.
    ''' </summary>
    Public Shared Function IsObjsOver(obj1 As GraphicsBlock, obj2 As GraphicsBlock) As Boolean
        If TowGrapsIsIntersect(obj1, obj2) = False AndAlso
            LayerObjectClass.IsAreaFullContain(obj1, obj2) = False AndAlso
            LayerObjectClass.IsAreaFullContain(obj2, obj1) = False Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Determine whether two elements of graphics are covered.
    '''param obj1: First raster element,
    '''param obj2: Second grid element,
    '''param length: Extension length in float.
    ''' </summary>
    Public Shared Function IsObjsOver(obj1 As GraphicsBlock, obj2 As GraphicsBlock, Optional length As Double = 0) As Boolean
        Dim outList() As UnionBlock = Nothing
        Dim expobj As GraphicsBlock = obj1
        If length <> 0 Then LayerObjectClass.GetExtenGraphy(obj1, length, expobj, False)
        OverlayClass.GetOverGraphy(Nothing, expobj, obj2, outList)
        If outList Is Nothing OrElse outList.Count = 0 Then Return False
        Return True
    End Function
    ''' <summary>
    ''' The angle of the line-line as returned.
    ''' </summary>
    Public Shared Function LineLineAngle(lineObj1 As GraphicsBlock, lineObj2 As GraphicsBlock) As Double
        Dim bptcp1 As PointDouble
        Dim eptcp1 As PointDouble
        lineObj1.GetBegEndPoint(bptcp1, eptcp1)
        Dim bptcp2 As PointDouble
        Dim eptcp2 As PointDouble
        lineObj2.GetBegEndPoint(bptcp2, eptcp2)
        '先获取线与线的交点，然后获取交点对应线的距离
        Dim v As PointDouble = ComponentMath.GetTowLineIntersecPt(bptcp1, eptcp1, bptcp2, eptcp2)
        Dim res As Double = 0 '夹角0
        Dim sp As PointDouble
        Dim ep As PointDouble

        Dim dist As Double = 0
        Dim dist1 As Double = 0
        dist = ComponentMath.CalcDistance(bptcp1, v)
        dist1 = ComponentMath.CalcDistance(eptcp1, v)
        ' Choosing the farther endpoint keeps the arm direction defined when one endpoint lies on
        ' the intersection point.
        If dist > dist1 Then
            sp = bptcp1
        Else
            sp = eptcp1
        End If

        dist = ComponentMath.CalcDistance(bptcp2, v)
        dist1 = ComponentMath.CalcDistance(eptcp2, v)
        If dist > dist1 Then
            ep = bptcp2
        Else
            ep = eptcp2
        End If

        Dim ang1 As Double = ComponentMath.GetLineAngle(sp, v)
        Dim ang2 As Double = ComponentMath.GetLineAngle(ep, v)

        Dim ang As Double = ang2 - ang1
        If ang < 0 Then
            Return ang + 360
        Else
            Return ang
        End If

    End Function

    ''' <summary>
    ''' Determine if the line-line intersects. Returns true if the function is met.
    ''' </summary>
    Public Shared Function ChLineAndIntersection(ByVal lineObj1 As GraphicsBlock, ByVal lineobj2 As GraphicsBlock) As Boolean
        Dim bptcp1 As PointDouble = New PointDouble
        Dim eptcp1 As PointDouble = New PointDouble
        lineObj1.GetBegEndPoint(bptcp1, eptcp1)
        Dim bptcp2 As PointDouble = New PointDouble
        Dim eptcp2 As PointDouble = New PointDouble
        lineobj2.GetBegEndPoint(bptcp2, eptcp2)
        '先判断线和夹角是否，如果相交，然后在判断该点是否在两段线上
        If ComponentMath.IsLineChLine(bptcp1, eptcp1, bptcp2, eptcp2) AndAlso LayerObjectClass.IsIntersection(lineObj1, lineobj2) Then

            Return True
        End If
        Return False
    End Function
    ''' <summary>
    '''param pt1: List member: X (float): point X-coordinate, Y (float): point Y-coordinate,
    '''param pt2:(1) List member: X (float): point X-coordinate, Y (float): point Y-coordinate,
    '''param pt3:(1) List member: X (float): point X-coordinate, Y (float): point Y-coordinate,
    '''param pt4:(1) List member: X (float): point X-coordinate, Y (float): point Y-coordinate.
    ''' </summary>
    Public Shared Function ChLineAndIntersection(pt1 As PointDouble, pt2 As PointDouble, pt3 As PointDouble, pt4 As PointDouble) As Boolean
        If ComponentMath.IsLineChLine(pt1, pt2, pt3, pt4) AndAlso ComponentMath.IsSectSectBreak(pt1, pt2, pt3, pt4) Then

            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' does not intersect the graphic section, and returns the graphic element.
    ''' </summary>
    Public Shared Sub GetFragment(lineObj As GraphicsBlock, JMObjs As List(Of GraphicsBlock), ByRef jmGraphys() As GraphicsBlock)
        Dim lineObjList As New List(Of GraphicsBlock)
        lineObjList.Add(lineObj)
        Dim tgraph() As GraphicsBlock = Nothing
        If JMObjs IsNot Nothing AndAlso JMObjs.Count > 0 Then
            Dim jmGraph() As PolyLineBlock = Nothing
            For i As Integer = 0 To JMObjs.Count - 1
                Dim singObj As GraphicsBlock = JMObjs(i)
                Dim reObjList As New List(Of GraphicsBlock)
                For Each lineOb In lineObjList
                    OverlayClass.FGLineObj1Graphy(PubModule.CadObj, lineOb, singObj, tgraph, jmGraphys)
                    If jmGraphys Is Nothing Then
                        reObjList.Add(lineOb)
                    Else
                        For k As Integer = 0 To jmGraphys.Length - 1
                            reObjList.Add(jmGraphys(k))
                        Next
                    End If
                Next
                lineObjList = reObjList
            Next
        End If

        ' lineObjList starts with lineObj, so with no cutters jmGraphys ends up holding just the
        ' original block.
        If lineObjList.Count > 0 Then
            ReDim jmGraphys(lineObjList.Count - 1)
            For i As Integer = 0 To lineObjList.Count - 1
                jmGraphys(i) = lineObjList(i)
            Next
        End If
    End Sub
    ''' <summary>
    '''Do not intersect the graphic section and return the graphic element.
    ''' </summary>
    Public Shared Sub GetFragment(lineObj As GraphicsBlock, JMObjs As List(Of GraphicsBlock), ByRef jmGraphys As List(Of GraphicsBlock))
        Dim lineObjList As New List(Of GraphicsBlock)

        LineOverObjFragment(JMObjs, lineObj, lineObjList)

        OrderObjParam(lineObj, lineObjList, jmGraphys)

    End Sub


    ''' <summary>
    ''' cut out the element of the graphic plane that does not intersect the portion of the graphic.
    ''' </summary>
    Public Shared Sub LineOverObjFragment(areList As List(Of GraphicsBlock), lineObj As GraphicsBlock, ByRef ObjList As List(Of GraphicsBlock))
        ' Straight lines are extended by a fixed 3000. Arcs are extended by a share of the part of
        ' their circle they do not cover, e.g. about 117.8 for a 90° arc of radius 100.
        Dim extenlen As Double = 3000
        If TypeOf lineObj Is ArcBlock Then

            extenlen = GetArcBlockReasonableExtendLen(lineObj, 0.25)
        End If

        Dim Obj As GraphicsBlock = LayerObjectClass.GetExtendLineArc(lineObj, extenlen)


        For Each ar As GraphicsBlock In areList
            Dim jmGraphys() As GraphicsBlock = Nothing
            OverlayClass.GetOverObj1Graphy(PubModule.CadObj, Obj, ar, jmGraphys)
            If Not jmGraphys Is Nothing AndAlso jmGraphys.Count > 0 Then
                For k As Integer = 0 To jmGraphys.Length - 1
                    ObjList.Add(jmGraphys(k))

                Next
            End If

        Next

    End Sub

    ''' <summary>
    ''' Order the graphics block and return the ordered graphic block.
    ''' </summary>
    Public Shared Sub OrderObjParam(ByVal GraphyObj As GraphicsBlock, ByVal ObjParam As List(Of GraphicsBlock), ByRef reObjParam As List(Of GraphicsBlock))
        reObjParam = New List(Of GraphicsBlock)
        If ObjParam Is Nothing OrElse ObjParam.Count = 0 Then Return
        Dim Obj As GraphicsBlock = GraphyObj
        Dim ReasonableExtendLen As Double
        ' For an arc, ordering uses the arc extended by the same rule as LineOverObjFragment,
        ' while the base's own endpoints are still read from GraphyObj.
        If TypeOf GraphyObj Is ArcBlock Then
            ReasonableExtendLen = GetArcBlockReasonableExtendLen(GraphyObj, 0.25)
            Obj = LayerObjectClass.GetExtendLineArc(GraphyObj, ReasonableExtendLen)
        End If


        Dim ptsParam() As PointDouble

        ptsParam = New PointDouble() {}
        ReDim Preserve ptsParam(1)
        GraphyObj.GetBegEndPoint(ptsParam(0), ptsParam(1))
        Dim bptcp As PointDouble = ptsParam(0)
        Dim eptcp As PointDouble = ptsParam(1)

        For i As Integer = 0 To ObjParam.Count - 1
            Dim singleGraphy As GraphicsBlock = ObjParam(i)
            Dim secPts(1) As PointDouble
            singleGraphy.GetBegEndPoint(secPts(0), secPts(1))
            ' Pieces that ComponentMath.IsSameLine matches against the base endpoints add no
            ' points.
            If ComponentMath.IsSameLine(ptsParam(0), ptsParam(1), secPts(0), secPts(1)) Then Continue For
            If ptsParam Is Nothing Then
                ReDim Preserve ptsParam(1)
            Else
                ' The array grows by two slots per accepted piece, which receive its begin and end
                ' points.
                ReDim Preserve ptsParam(ptsParam.Length + 1)
            End If
            ptsParam(ptsParam.Length - 2) = secPts(0)
            ptsParam(ptsParam.Length - 1) = secPts(1)
        Next

        If ptsParam Is Nothing OrElse ptsParam.Length = 0 Then Return

        ' OrderLineArc sorts the points along Obj. For arcs, OrderArc then refines the order, and
        ' the loop below reverses it.
        ComponentMath.OrderLineArc(ptsParam, Obj)
        If TypeOf GraphyObj Is ArcBlock Then
            OverlayClass.OrderArc(ptsParam, Obj)
        End If

        Dim newPts() As PointDouble = Nothing

        If TypeOf GraphyObj Is ArcBlock Then
            For i As Integer = ptsParam.Length - 1 To 0 Step -1
                If newPts Is Nothing Then
                    ReDim Preserve newPts(0)
                Else
                    ReDim Preserve newPts(newPts.Length)
                End If
                newPts(newPts.Length - 1) = ptsParam(i)
            Next
            ptsParam = newPts
        End If

        If TypeOf GraphyObj Is PolyLineBlock Then
            For i As Integer = 0 To ptsParam.Length - 2
                Dim graphy1 As GraphicsBlock = Nothing
                Dim graphy2 As GraphicsBlock = Nothing
                If ComponentMath.IsSamePoint(ptsParam(i), ptsParam(i + 1)) Then Continue For
                For k As Integer = 0 To ObjParam.Count - 1
                    Dim singleGraphy As GraphicsBlock = ObjParam(k)
                    Dim secPts(1) As PointDouble
                    singleGraphy.GetBegEndPoint(secPts(0), secPts(1))
                    ' In the polyline branch each piece's two endpoints pass through OrderLineArc
                    ' before matching; the arc branch below matches them as stored.
                    ComponentMath.OrderLineArc(secPts, singleGraphy)
                    If ComponentMath.IsSamePoint(ptsParam(i), secPts(1)) Then
                        graphy1 = singleGraphy
                    ElseIf ComponentMath.IsSamePoint(ptsParam(i + 1), secPts(0)) Then
                        graphy2 = singleGraphy
                    End If
                Next
                If graphy1 IsNot Nothing OrElse graphy2 IsNot Nothing Then
                    ' At the second gap, if the first point is the base's begin point and nothing
                    ' has been emitted yet, pts(1) is pulled back to pts(0). The first emitted
                    ' segment then starts at the base's begin point instead of leaving a leading
                    ' gap.
                    If (i = 1) Then
                        '判断第一个元素关系点bpt和pts(i)是否是一点，如果是一点判断bpt是否在第一根线上，如果在第一根线上，就不添加第一根线
                        If ComponentMath.IsSamePoint(ptsParam(i - 1), bptcp) Then
                            If reObjParam Is Nothing OrElse reObjParam.Count = 0 Then
                                ptsParam(i) = ptsParam(i - 1)
                            End If
                        End If

                    End If
                    reObjParam.Add(LayerObjectClass.ConstructGraphy(ptsParam(i), ptsParam(i + 1)))
                Else
                    ' When the last gap is not bounded by a piece but ends at the base's end
                    ' point, the last emitted polyline is stretched from its first vertex to that
                    ' end point.
                    If i = ptsParam.Length - 2 AndAlso ComponentMath.IsSamePoint(ptsParam(i + 1), eptcp) Then
                        If reObjParam IsNot Nothing AndAlso reObjParam.Count > 0 Then
                            Dim lssing As GraphicsBlock = reObjParam(reObjParam.Count - 1)
                            If TypeOf lssing Is PolyLineBlock Then
                                reObjParam(reObjParam.Count - 1) = LayerObjectClass.ConstructGraphy(CType(lssing, PolyLineBlock).ps(0), ptsParam(i + 1))
                            End If
                        End If
                    End If
                End If
            Next
        Else
            Dim cenpt As PointDouble = ComponentMath.GetOriginPtByMbr(GraphyObj.DblMbr)
            Dim r As Double = ComponentMath.GetRadiusByMbr(GraphyObj.DblMbr)
            ' lastBpt records the start of the last emitted arc, so the final stretch in the Else
            ' branch can rebuild that arc up to the base's end.
            Dim lastBpt As New PointDouble
            For i As Integer = 0 To ptsParam.Length - 2
                Dim graphy1 As GraphicsBlock = Nothing
                Dim graphy2 As GraphicsBlock = Nothing
                If ComponentMath.IsSamePoint(ptsParam(i), ptsParam(i + 1)) Then Continue For
                For k As Integer = 0 To ObjParam.Count - 1
                    Dim singleGraphy As GraphicsBlock = ObjParam(k)
                    Dim secPts(1) As PointDouble
                    singleGraphy.GetBegEndPoint(secPts(0), secPts(1))
                    If ComponentMath.IsSamePoint(ptsParam(i), secPts(1)) Then
                        graphy1 = singleGraphy
                    ElseIf ComponentMath.IsSamePoint(ptsParam(i + 1), secPts(0)) Then
                        graphy2 = singleGraphy
                    End If
                Next
                If graphy1 IsNot Nothing OrElse graphy2 IsNot Nothing Then
                    If (i = 1) Then
                        '判断第一个元素关系点bpt和pts(i)是否是一点，如果是一点判断bpt是否在第一根线上，如果在第一根线上，就不添加第一根线
                        If ComponentMath.IsSamePoint(ptsParam(i - 1), bptcp) Then
                            If reObjParam Is Nothing OrElse reObjParam.Count = 0 Then
                                ptsParam(i) = ptsParam(i - 1)
                            End If
                        End If

                    End If
                    Dim bAng As Double = 0
                    Dim eAng As Double = 0
                    ' GetBegEndPtAngle turns the two points into start and end angles on the base
                    ' arc, and each output arc reuses the base's center and radius.
                    LayerObjectClass.GetBegEndPtAngle(ptsParam(i), ptsParam(i + 1), GraphyObj, bAng, eAng)
                    reObjParam.Add(LayerObjectClass.ConstructGraphy(cenpt, r, bAng, eAng))
                    lastBpt = ptsParam(i)
                Else
                    If i = ptsParam.Length - 2 AndAlso ComponentMath.IsSamePoint(ptsParam(i + 1), eptcp) Then
                        If reObjParam IsNot Nothing AndAlso reObjParam.Count > 0 Then
                            Dim lssing As GraphicsBlock = reObjParam(reObjParam.Count - 1)
                            If TypeOf lssing Is ArcBlock Then
                                Dim bAng As Double = 0
                                Dim eAng As Double = 0
                                LayerObjectClass.GetBegEndPtAngle(lastBpt, ptsParam(i + 1), GraphyObj, bAng, eAng)
                                reObjParam(reObjParam.Count - 1) = LayerObjectClass.ConstructGraphy(cenpt, r, bAng, eAng)
                            End If
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' determine if the two graphical element elements intersect.
    ''' </summary>
    Public Shared Function TowGrapsIsIntersect(grap1 As GraphicsBlock, grap2 As GraphicsBlock) As Boolean
        If grap1 Is Nothing OrElse grap2 Is Nothing Then Return False
        If TypeOf grap1 Is PolyLineBlock OrElse TypeOf grap1 Is ArcBlock Then
            If LayerObjectClass.IsIntersection(grap1, grap2) Then Return True
        ElseIf TypeOf grap1 Is UnionBlock Then
            For Each obj As GraphicsBlock In CType(grap1, UnionBlock).data
                If LayerObjectClass.IsIntersection(obj, grap2) Then Return True
            Next
        ElseIf TypeOf grap1 Is EllipseBlock Then
            If TypeOf grap2 Is UnionBlock Then
                For Each obj As GraphicsBlock In CType(grap2, UnionBlock).data
                    If LayerObjectClass.IsIntersection(obj, grap1) Then Return True
                Next
            Else
                If LayerObjectClass.IsIntersection(grap2, grap1) Then Return True
            End If

        End If
        Return False
    End Function
    ''' <summary>
    '''Determine the unsigned graphics element and return the coordinates of the cross point.
    ''' </summary>
    Public Shared Function GetTowObjsIntersectPts(obj1 As GraphicsBlock, obj2 As GraphicsBlock) As List(Of PointDouble)
        Dim intersectpts As New List(Of PointDouble)
        If obj1 Is Nothing OrElse obj2 Is Nothing Then Return intersectpts
        If TowGrapsIsIntersect(obj1, obj2) = False Then Return intersectpts

        If TypeOf obj1 Is UnionBlock Then

            For Each sec1 As GraphicsBlock In CType(obj1, UnionBlock).data
                If TypeOf obj2 Is PolyLineBlock OrElse TypeOf obj2 Is ArcBlock OrElse TypeOf obj2 Is EllipseBlock Then

                    intersectpts.AddRange(GetPtByIntersect(sec1, obj2))
                ElseIf TypeOf obj2 Is UnionBlock Then
                    For Each sec2 As GraphicsBlock In CType(obj2, UnionBlock).data

                        intersectpts.AddRange(GetPtByIntersect(sec1, sec2))
                    Next
                End If
            Next
        ElseIf TypeOf obj1 Is PolyLineBlock OrElse TypeOf obj1 Is ArcBlock OrElse TypeOf obj1 Is EllipseBlock Then
            If TypeOf obj2 Is PolyLineBlock OrElse TypeOf obj2 Is ArcBlock OrElse TypeOf obj2 Is EllipseBlock Then
                intersectpts.AddRange(GetPtByIntersect(obj1, obj2))
            ElseIf TypeOf obj2 Is UnionBlock Then
                For Each sec2 As GraphicsBlock In CType(obj2, UnionBlock).data
                    intersectpts.AddRange(GetPtByIntersect(obj1, sec2))
                Next
            End If
        End If
        ' Points equal to a newly constructed PointDouble are treated as no result and removed.
        ' The loop runs backwards so RemoveAt does not skip entries.
        For i As Integer = intersectpts.Count - 1 To 0 Step -1
            Dim pt As PointDouble = intersectpts(i)
            If pt.Equals(New PointDouble) Then
                intersectpts.RemoveAt(i)
            End If
        Next
        Return intersectpts
    End Function
    ''' <summary>
    ''' Returns the determined coordinate.
    ''' </summary>
    Public Shared Function GetPtByIntersect(obj1 As GraphicsBlock, obj2 As GraphicsBlock) As List(Of PointDouble)
        Dim intersectpts As New List(Of PointDouble)
        If obj1 Is Nothing OrElse obj2 Is Nothing Then Return intersectpts
        If TypeOf obj1 Is PolyLineBlock Then
            Dim bptcp1 As New PointDouble
            Dim eptcp1 As PointDouble
            obj1.GetBegEndPoint(bptcp1, eptcp1)
            ' Candidate points from GetArcLineIntersectPt are kept only if
            ' CADComponentMath.IsOnLineOrArc places them on both blocks within tolerance 2.
            If TypeOf obj2 Is ArcBlock Then
                Dim intPts() As PointDouble = Nothing
                Dim bptcp2 As PointDouble
                Dim eptcp2 As PointDouble
                obj2.GetBegEndPoint(bptcp2, eptcp2)
                Dim origPt As PointDouble = ComponentMath.GetOriginPtByMbr(obj2.DblMbr)
                Dim R As Double = ComponentMath.GetRadiusByMbr(obj2.DblMbr)
                Dim sAng As Double = 360 - CType(obj2, ArcBlock).EndAng
                Dim eAng As Double = 360 - CType(obj2, ArcBlock).StartAng
                ComponentMath.GetArcLineIntersectPt(bptcp1, eptcp1, origPt, R, sAng, eAng, intPts)
                If intPts Is Nothing OrElse intPts.Length = 0 Then Return intersectpts
                For ii As Integer = 0 To intPts.Length - 1
                    If CADComponentMath.IsOnLineOrArc(intPts(ii), obj1, 2) = False OrElse
                        CADComponentMath.IsOnLineOrArc(intPts(ii), obj2, 2) = False Then Continue For
                    intersectpts.Add(intPts(ii))
                Next
            ElseIf TypeOf obj2 Is PolyLineBlock Then

                If LayerObjectClass.IsIntersection(obj2, obj1) Then
                    ' GetTowGraphyPt is called with the arguments in reverse order, obj2 then
                    ' obj1, matching the IsIntersection call above.
                    Dim pt As PointDouble = LayerObjectClass.GetTowGraphyPt(obj2, obj1)
                    intersectpts.Add(pt)
                End If
            ElseIf TypeOf obj2 Is EllipseBlock Then
                If LayerObjectClass.IsIntersection(obj1, obj2) Then
                    Dim cenpt As PointDouble = ComponentMath.GetOriginPtByMbr(obj2.DblMbr)
                    Dim r As Double = ComponentMath.GetRadiusByMbr(obj2.DblMbr)
                    Dim intPts() As PointDouble = Nothing
                    ' The ellipse is handled as a full 0..360 circle with its box-derived center
                    ' and radius. Candidates are kept only if they lie on the line segment.
                    ComponentMath.GetArcLineIntersectPt(bptcp1, eptcp1, cenpt, r, 0, 360, intPts)
                    If intPts Is Nothing OrElse intPts.Length = 0 Then Return intersectpts
                    For ii As Integer = 0 To intPts.Length - 1
                        If ComponentMath.IsOnSect(intPts(ii), bptcp1, eptcp1) = False Then Continue For
                        intersectpts.Add(intPts(ii))
                    Next
                End If
            End If
        ElseIf TypeOf obj1 Is ArcBlock Then
            Dim bptcp1 As PointDouble
            Dim eptcp1 As PointDouble
            obj1.GetBegEndPoint(bptcp1, eptcp1)
            Dim origPt1 As PointDouble = ComponentMath.GetOriginPtByMbr(obj1.DblMbr)
            Dim R1 As Double = ComponentMath.GetRadiusByMbr(obj1.DblMbr)
            Dim sAng1 As Double = 360 - CType(obj1, ArcBlock).EndAng
            Dim eAng1 As Double = 360 - CType(obj1, ArcBlock).StartAng
            If TypeOf obj2 Is PolyLineBlock Then

                Dim bptcp2 As PointDouble
                Dim eptcp2 As PointDouble
                obj2.GetBegEndPoint(bptcp2, eptcp2)
                Dim intPts() As PointDouble = Nothing
                ComponentMath.GetArcLineIntersectPt(bptcp2, eptcp2, origPt1, R1, sAng1, eAng1, intPts)
                If intPts Is Nothing OrElse intPts.Length = 0 Then Return intersectpts
                For ii As Integer = 0 To intPts.Length - 1
                    If CADComponentMath.IsOnLineOrArc(intPts(ii), obj1, 2) = False OrElse
                        CADComponentMath.IsOnLineOrArc(intPts(ii), obj2, 2) = False Then Continue For
                    intersectpts.Add(intPts(ii))
                Next
            ElseIf TypeOf obj2 Is ArcBlock Then
                Dim area As New Collection
                ' ArcArcArea fills a 1-based Collection with X and Y values in turn, so each point
                ' is read from items k and k + 1, stepping by 2.
                ComponentMath.ArcArcArea(obj1, obj2, area, True)

                For k As Integer = 1 To area.Count Step 2
                    Dim bulgepts As New PointDouble()
                    bulgepts.X = area(k)
                    bulgepts.Y = area(k + 1)
                    If CADComponentMath.IsOnLineOrArc(bulgepts, obj1, 2) = False OrElse
                        CADComponentMath.IsOnLineOrArc(bulgepts, obj2, 2) = False Then Continue For
                    intersectpts.Add(bulgepts)
                Next
            ElseIf TypeOf obj2 Is EllipseBlock Then
                Dim origPt2 As PointDouble = ComponentMath.GetOriginPtByMbr(obj2.DblMbr)
                Dim R2 As Double = ComponentMath.GetRadiusByMbr(obj2.DblMbr)
                ' The ellipse is rebuilt as a full 0..360 arc so the arc–arc routine can be
                ' reused. The on-block filter still uses the original ellipse.
                Dim obj2new As GraphicsBlock = LayerObjectClass.ConstructGraphy(origPt2, R2, 0, 360)
                Dim area As New Collection
                ComponentMath.ArcArcArea(obj1, obj2new, area, True)

                For k As Integer = 1 To area.Count Step 2
                    Dim bulgepts As New PointDouble()
                    bulgepts.X = area(k)
                    bulgepts.Y = area(k + 1)
                    If CADComponentMath.IsOnLineOrArc(bulgepts, obj1, 2) = False OrElse
                        CADComponentMath.IsOnLineOrArc(bulgepts, obj2, 2) = False Then Continue For
                    intersectpts.Add(bulgepts)
                Next
            End If
        ElseIf TypeOf obj1 Is EllipseBlock Then
            ' With an ellipse first, both blocks are reduced to full circles from their bounding
            ' boxes whatever obj2's type, and the resulting points are not filtered.
            Dim origPt1 As PointDouble = ComponentMath.GetOriginPtByMbr(obj1.DblMbr)
            Dim R1 As Double = ComponentMath.GetRadiusByMbr(obj1.DblMbr)
            Dim obj1new As GraphicsBlock = LayerObjectClass.ConstructGraphy(origPt1, R1, 0, 360)
            Dim origPt2 As PointDouble = ComponentMath.GetOriginPtByMbr(obj2.DblMbr)
            Dim R2 As Double = ComponentMath.GetRadiusByMbr(obj2.DblMbr)
            Dim obj2new As GraphicsBlock = LayerObjectClass.ConstructGraphy(origPt2, R2, 0, 360)
            Dim area As New Collection
            ComponentMath.ArcArcArea(obj1new, obj2new, area, True)

            For k As Integer = 1 To area.Count Step 2
                Dim bulgepts As New PointDouble()
                bulgepts.X = area(k)
                bulgepts.Y = area(k + 1)
                intersectpts.Add(bulgepts)
            Next

        End If
        Return intersectpts
    End Function

    ''' <summary>
    ''' Calculate the number of intersections formed by the object line.
    ''' </summary>
    Public Shared Function IsSectRectBreakCount(pt1 As PointDouble, pt2 As PointDouble, section As UnionBlock) As Integer
        Dim sectioninfos() As PointDouble = Nothing
        Dim breackCount As Integer = 0
        ComponentMath.GetUnionOrderPS(section, sectioninfos)
        If sectioninfos Is Nothing OrElse sectioninfos.Length = 0 Then Return breackCount
        If ComponentMath.IsSamePoint(sectioninfos(0), sectioninfos(sectioninfos.Length - 1)) = False Then
            ReDim Preserve sectioninfos(sectioninfos.Length)
            sectioninfos(sectioninfos.Length - 1) = sectioninfos(0)
        End If
        For ii As Integer = 0 To sectioninfos.Length - 2
            If ComponentMath.IsSamePoint(sectioninfos(ii), sectioninfos(ii + 1)) Then Continue For
            '判断截面的两线段和pt1,pt2构成的直线是否相交
            If ComponentMath.IsSectSectBreak(pt1, pt2, sectioninfos(ii), sectioninfos(ii + 1)) Then
                breackCount += 1
            End If
        Next
        Return breackCount
    End Function
    ''' <summary>
    ''' Delete the line, delete those who are covered.
    ''' </summary>
    Public Shared Function DeleteLineByOver(graphyQuadTree As QuadTreeClass) As QuadTreeClass
        Dim GraphyDict As Dictionary(Of Integer, GraphicsBlock) = graphyQuadTree.GetAllGraphy()
        If GraphyDict Is Nothing OrElse GraphyDict.Count = 0 Then Return graphyQuadTree
        Dim i As Integer = 0

        While i <= GraphyDict.Count - 1
            Dim sing As KeyValuePair(Of Integer, GraphicsBlock) = GraphyDict.ElementAt(i)
            Dim key As Integer = sing.Key
            Dim obj As GraphicsBlock = sing.Value
            Dim idList As List(Of Integer) = graphyQuadTree.GetIdListByMBR(obj.DblMbr)
            If idList Is Nothing OrElse idList.Count = 0 Then
                i += 1
                Continue While
            End If

            idList = idList.Distinct.ToList
            For ii As Integer = idList.Count - 1 To 0 Step -1
                Dim sid As Integer = idList(ii)
                If sid = key Then
                    Continue For
                End If
                Dim objJoin As GraphicsBlock = graphyQuadTree.GetGraphyById(sid)
                If objJoin Is Nothing OrElse CADComponentMath.IsOverLineGraphy(objJoin, obj, 5) = False Then Continue For

                ' If the neighbour is longer, the current object is deleted and the loop restarts
                ' at the same position without advancing i. Otherwise, including equal lengths,
                ' the neighbour is deleted and the scan goes on.
                If objJoin.CalcLen > obj.CalcLen Then
                    graphyQuadTree.DeleteObj(key)
                    Continue While
                Else
                    graphyQuadTree.DeleteObj(sid)
                End If
            Next
            i += 1
        End While
        Return graphyQuadTree
    End Function
    ''' <summary>
    '''Determine if two MBR have coincidence.
    ''' </summary>
    Public Shared Function IsMbrOver(mbr1 As MBRDoubleVar, mbr2 As MBRDoubleVar) As Boolean
        If Not ((mbr1.XMin < mbr2.XMax + 1) AndAlso (mbr1.XMax > mbr2.XMin - 1)) Then Return False
        If (mbr1.YMin < mbr2.YMax + 1) AndAlso (mbr1.YMax > mbr2.YMin - 1) Then Return True
        Return False
    End Function
    ''' <summary>
    '''All graphics elements in the section map are divided into the columns of the group to determine whether they are on the same column.
    ''' </summary>
    Public Shared Function IsColumnOver(mbr1 As MBRDoubleVar, mbr2 As MBRDoubleVar) As Boolean
        If mbr1.XMax < (mbr2.XMax + 10) AndAlso mbr1.XMax > (mbr2.XMin - 10) Then Return True
        If (mbr1.XMin < mbr2.XMax + 10) AndAlso (mbr1.XMin > mbr2.XMin - 10) Then Return True
        If (mbr2.XMax < mbr1.XMax + 10) AndAlso (mbr2.XMin > mbr1.XMin - 10) Then Return True
        If ((mbr1.XMin + mbr1.XMax) / 2 > (mbr2.XMin - 10) AndAlso (mbr1.XMin + mbr1.XMax) / 2 < (mbr2.XMax + 10)) Then Return True
        Return False
    End Function
    ''' <summary>
    '''All graphics elements in the section map are divided into groups to determine whether they are on the same line.
    ''' </summary>
    Public Shared Function IsRowOver(mbr1 As MBRDoubleVar, mbr2 As MBRDoubleVar) As Boolean
        If mbr1.YMax < (mbr2.YMax + 30) AndAlso mbr1.YMax > (mbr2.YMin - 30) Then Return True
        If (mbr1.YMin < mbr2.YMax + 10) AndAlso (mbr1.YMin > mbr2.YMin - 10) Then Return True
        If (mbr2.YMax < mbr1.YMax + 10) AndAlso (mbr2.YMin > mbr1.YMin - 10) Then Return True
        If ((mbr1.YMin + mbr1.YMax) / 2 > (mbr2.YMin - 10) AndAlso (mbr1.YMin + mbr1.YMax) / 2 < (mbr2.YMax + 10)) Then Return True
        Return False
    End Function
    ''' <summary>
    '''Combine the adjacent two objects to form a broken line object.
    ''' </summary>
    ''' <param name="quadTree">quadTree</param>
    Public Sub BreakLineByIntersect(quadTree As QuadTreeClass)
        Dim list As List(Of Integer) = quadTree.GetAllGraphy.Keys.ToList
        Dim nkeyObjDict As Dictionary(Of Integer, GraphicsBlock) = quadTree.GetAllGraphy
        Dim j As Integer = 0
        While j <= nkeyObjDict.Count - 1
            Dim sing As KeyValuePair(Of Integer, GraphicsBlock) = nkeyObjDict.ElementAt(j)
            Dim key As Integer = sing.Key
            Dim lineObj As GraphicsBlock = quadTree.GetGraphyById(key)
            If lineObj Is Nothing Then
                j += 1
                Continue While
            End If
            Dim baseSection = GetGraphyMBR(lineObj)
            Dim lineidList As List(Of Integer) = quadTree.GetIdListByMBR(baseSection)
            If lineidList Is Nothing OrElse lineidList.Count = 0 Then
                j += 1
                Continue While
            End If

            lineidList = lineidList.Distinct.ToList
            Dim isFind As Boolean = False
            For Each sid As Integer In lineidList
                If sid = key Then Continue For
                Dim obj As GraphicsBlock = quadTree.GetGraphyById(sid)
                If obj Is Nothing Then Continue For
                ' Neighbours that do not intersect, or whose crossing point IsPtDblNothing reports
                ' as empty, are passed over.
                If LayerObjectClass.IsIntersection(lineObj, obj) = False Then Continue For
                Dim bpt As PointDouble = LayerObjectClass.GetTowGraphyPt(lineObj, obj)
                If ComponentMath.IsPtDblNothing(bpt) Then Continue For
                ' Because of OrElse, the neighbour is split only when the current object was not.
                If AddPipeDatas(quadTree, key, bpt) OrElse
                    AddPipeDatas(quadTree, sid, bpt) Then

                    isFind = True
                    Exit For

                End If

            Next
            If isFind Then Continue While
            j += 1
        End While
    End Sub
    ''' <summary>
    ''' Combine the adjacent two objects to Form a broken line object.
    ''' </summary>
    Private Shared Function AddPipeDatas(quadTree As QuadTreeClass, id1 As Integer, pt As PointDouble) As Boolean

        Dim obj1 = quadTree.GetGraphyById(id1)
        Dim bptcp As PointDouble
        Dim eptcp As PointDouble
        If CADComponentMath.IsOnLineEndPoint(pt, obj1, 2) = False Then
            obj1.GetBegEndPoint(bptcp, eptcp)
            Dim spObj = LayerObjectClass.ConstructGraphy(bptcp, pt)
            Dim epObj = LayerObjectClass.ConstructGraphy(pt, eptcp)
            quadTree.DeleteObj(id1)
            quadTree.InsertObj(spObj)
            quadTree.InsertObj(epObj)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    '''Connect the beginning and ending coordinate points of the two points with the smallest object line intersection (connected), the radius of the two arcs can be greater than 0.
    ''' </summary>
    Public Shared Sub ConstructMaxArcOb(quadTree As QuadTreeClass)
        Dim GraphyDict As Dictionary(Of Integer, GraphicsBlock) = quadTree.GetAllGraphy()
        Dim i As Integer = 0
        While (i <= GraphyDict.Count - 1)
            Dim sing As KeyValuePair(Of Integer, GraphicsBlock) = GraphyDict.ElementAt(i)
            Dim key As Integer = sing.Key
            Dim obj As GraphicsBlock = quadTree.GetGraphyById(key)
            If obj Is Nothing Then
                i += 1
                Continue While
            End If
            Dim newMbr As MBRDoubleVar = GetGraphyMBR(obj)
            Dim idList As List(Of Integer) = quadTree.GetIdListByMBR(newMbr)
            If idList Is Nothing OrElse idList.Count = 0 Then
                i += 1
                Continue While
            End If
            idList = idList.Distinct.ToList
            Dim isFind As Boolean = False
            For Each sid As Integer In idList
                If sid = key Then Continue For
                Dim objJoin = quadTree.GetGraphyById(sid)
                If objJoin Is Nothing Then Continue For
                Dim newObj As GraphicsBlock = ConnectJoinLines(obj, objJoin)
                If newObj Is Nothing Then Continue For
                ' The merged arc is written into the dictionary under the current key, only the
                ' neighbour is removed from the tree, and the same position is then visited again.
                GraphyDict(key) = newObj
                quadTree.DeleteObj(sid)
                isFind = True
                Exit For
            Next
            If isFind Then
                Continue While
            End If
            i += 1
        End While
        For i1 = GraphyDict.Count - 1 To 0 Step -1
            Dim sing As KeyValuePair(Of Integer, GraphicsBlock) = GraphyDict.ElementAt(i1)
            Dim key As Integer = sing.Key
            Dim obj As GraphicsBlock = quadTree.GetGraphyById(key)
            If obj Is Nothing Then
                Continue For
            End If
            Dim radius As Double = ComponentMath.GetRadiusByMbr(obj.DblMbr)
            Dim arcObj As ArcBlock = CType(obj, ArcBlock)
            Dim sAng As Double = 360 - arcObj.EndAng
            Dim eAng As Double = 360 - arcObj.StartAng
            If CADComponentMath.IsSameAngle(sAng, 360, 1) Then
                Continue For
            Else
                quadTree.DeleteObj(key)
            End If
        Next
    End Sub

    ''' <summary>
    '''Connect the beginning and end coordinate points of the smallest object line Intersection (connected) two points, two arc line radius difference value can be set.
    ''' </summary>
    Public Shared Function ConstructMaxArcObj(arc1 As ArcBlock, arc2 As ArcBlock, Optional wcR As Double = 1, Optional wcValue As Double = 1) As Object
        Dim r1 As Double = ComponentMath.GetRadiusByMbr(arc1.DblMbr)
        Dim r2 As Double = ComponentMath.GetRadiusByMbr(arc2.DblMbr)
        Dim pt1 As PointDouble = ComponentMath.GetOriginPtByMbr(arc1.DblMbr)
        Dim pt2 As PointDouble = ComponentMath.GetOriginPtByMbr(arc2.DblMbr)

        If Math.Abs(r1 - r2) > wcR OrElse ComponentMath.IsSamePoint(pt1, pt2, wcValue) = False Then Return Nothing
        Dim sang As Double = 360 - arc1.EndAng
        Dim eang As Double = 360 - arc1.StartAng

        Dim sang1 As Double = 360 - arc2.EndAng
        Dim eang1 As Double = 360 - arc2.StartAng

        Dim angList As New List(Of Double) From {sang, eang, sang1, eang1}
        angList.Sort()

        Return LayerObjectClass.ConstructGraphy(pt1, r1, angList.First, angList.Last)
    End Function
    ''' <summary>
    ''' 根据对象返回合并后矩形的区域信息
    ''' </summary>
    ''' <param name="obj1">GraphicsBlock对象</param>
    Public Shared Function GetUnionBlockByMbr(ByVal obj1 As GraphicsBlock) As GraphicsBlock
        Dim mbr As MBRDoubleVar = OverlayClass.GetMbrByAreaObj(obj1)
        Return GetUnionGraphyByMbr(mbr)
    End Function

#Region "Arc Data Processing"
    ''' <summary>
    ''' 分割弧形
    ''' </summary>
    Public Shared Function CutArcByOnPoint(arc As ArcBlock, pt As PointDouble) As List(Of ArcBlock)
        Dim origPt As PointDouble = ComponentMath.GetOriginPtByMbr(arc.DblMbr)
        Dim R As Double = ComponentMath.GetRadiusByMbr(arc.DblMbr)
        Dim sAng1 As Double = 360 - arc.EndAng
        Dim eAng1 As Double = 360 - arc.StartAng
        Dim lAng As Double = ComponentMath.GetLineAngle(pt, origPt)
        Dim arc1 As ArcBlock
        If sAng1 > lAng Then
            arc1 = LayerObjectClass.ConstructGraphy1(origPt, R, lAng, sAng1)
        Else
            arc1 = LayerObjectClass.ConstructGraphy1(origPt, R, sAng1, lAng)
        End If
        Dim arc2 As ArcBlock
        If eAng1 > lAng Then
            arc2 = LayerObjectClass.ConstructGraphy1(origPt, R, lAng, eAng1)
        Else
            arc2 = LayerObjectClass.ConstructGraphy1(origPt, R, eAng1, lAng)
        End If
        Return {arc1, arc2}.ToList
    End Function
    ''' <summary>
    ''' 分割弧形
    ''' </summary>
    Public Shared Function CutArcByCount(area As GraphicsBlock, Optional count As Integer = 2) As List(Of ArcBlock)
        Dim arclist As New List(Of ArcBlock)
        If TypeOf area Is ArcBlock Then

            If TypeOf area Is ArcBlock Then
                Dim sbgraphy As ArcBlock = CType(area, ArcBlock)
                Dim Radius As Double = ComponentMath.GetRadiusByMbr(sbgraphy.DblMbr)
                Dim pt As PointDouble = ComponentMath.GetOriginPtByMbr(sbgraphy.DblMbr)
                Dim arcang As Double = ComponentMath.GetArcAngle(sbgraphy.StartAng, sbgraphy.EndAng) / count
                For k As Integer = 0 To count - 1
                    Dim sang As Double = -(sbgraphy.StartAng + (k + 1) * arcang)
                    Dim eang As Double = -(sbgraphy.StartAng + k * arcang)

                    Dim arc As GraphicsBlock = LayerObjectClass.ConstructGraphy1(pt, Radius, sang + 360, eang + 360)
                    arclist.Add(arc)
                Next
            End If
        End If

        Return arclist
    End Function
    ''' <summary>
    ''' 获取弧形上离点最近的点
    ''' </summary>
    Public Shared Function ProjectPointToArc(ByVal pt As PointDouble, ac As ArcBlock) As PointDouble
        Dim Rg As Double = ComponentMath.GetRadiusByMbr(ac.DblMbr)
        Dim rgptcp As PointDouble = ComponentMath.GetOriginPtByMbr(ac.DblMbr)
        Dim Rsa As Double = 360 - ac.EndAng
        Dim Rea As Double = 360 - ac.StartAng
        If ComponentMath.IsSamePoint(rgptcp, pt) Then
            Dim sPt As New PointDouble
            ac.GetBegEndPoint(sPt, New PointDouble)
            Return sPt
        End If
        Dim ppt As New PointDouble
        Dim ldist As Double = -1


        ' The pt–center line is lengthened by 100000 with GetExtendLineArc before it is
        ' intersected with the arc; of the candidates on the arc, the one closest to pt wins.
        Dim lin As GraphicsBlock = LayerObjectClass.GetExtendLineArc(LayerObjectClass.ConstructGraphy(pt, rgptcp), 100000)
        Dim pts As List(Of PointDouble) = GetTowObjsIntersectPts(lin, ac)
        If pts IsNot Nothing Then
            For Each ptcp As PointDouble In pts
                If ComponentMath.IsOnArc(ptcp, ac) Then
                    If ldist < 0 Then
                        ppt = ptcp
                        ldist = ComponentMath.CalcDistance(ppt, pt)
                    Else
                        If ComponentMath.CalcDistance(ptcp, pt) < ldist Then
                            ppt = ptcp
                            ldist = ComponentMath.CalcDistance(ppt, pt)
                        End If

                    End If
                End If
            Next
        End If
        Return ppt
    End Function

#End Region
    ''' <summary>
    '''Determines whether there is a line-line at equal distances and is properly connected. Returns true if connected.
    ''' </summary>
    Public Shared Function LinesInterAndSameDistance(lineObj1 As GraphicsBlock, lineObj2 As GraphicsBlock, LineList As List(Of GraphicsBlock)) As Boolean
        For i As Integer = 0 To LineList.Count - 1
            Dim singObj As GraphicsBlock = LineList(i)
            '判断该元素和两个元素都相交
            If LayerObjectClass.IsIntersection(singObj, lineObj1) AndAlso LayerObjectClass.IsIntersection(singObj, lineObj2) Then
                '判断lineobj1和lineobj2之间的距离与singObj的长度是否相等
                '获取lineobj1  和lineobj2之间的距离

                Dim Distance As Double = ComponentMath.GetTwoObjDist(lineObj1, lineObj2)

                '判断singObj和Distance之间是否相等   悬挑到边时  长度不一致，导致无法识别
                If Math.Abs(singObj.CalcLen() - Distance) > 5 Then
                    Continue For
                End If
                Return True
            End If

        Next
        Return False
    End Function
    ''' <summary>
    '''Pass in a list of point data. Find the coordinates of the point with the largest distance and return it.
    ''' </summary>
    Public Shared Function GetMaxLen2PointByPs(ps() As PointDouble) As PointDouble()
        If ps Is Nothing OrElse ps.Length = 1 Then
            Return Nothing
        End If

        Dim psList As New List(Of PointDouble())
        For j As Integer = 0 To ps.Length - 1
            For j1 As Integer = j + 1 To ps.Length - 1
                Dim v(1) As PointDouble
                v(0) = ps(j)
                v(1) = ps(j1)
                psList.Add(v)
            Next
        Next
        If psList.Count = 0 Then
            Return Nothing
        End If
        Dim minLen As Double = 0
        Dim minDis As Integer = 0
        For j As Integer = 0 To psList.Count - 1
            Dim dis As Double = ComponentMath.CalcDistance(psList(j)(0), psList(j)(1))
            If dis > minLen Then
                minLen = dis
                minDis = j
            End If
        Next
        Return psList(minDis)
    End Function

    ''' <summary>
    '''Pass in a list of point data. Find the coordinates of the a closest points and return it.
    ''' </summary>
    Public Shared Function GetMinLen2PointByPs(ps() As PointDouble) As Double
        If ps Is Nothing OrElse ps.Length = 1 Then
            Return Double.MaxValue
        End If

        Dim psList As New List(Of PointDouble())
        For j As Integer = 0 To ps.Length - 1
            For j1 As Integer = j + 1 To ps.Length - 1
                Dim v(1) As PointDouble
                v(0) = ps(j)
                v(1) = ps(j1)
                psList.Add(v)
            Next
        Next
        If psList.Count = 0 Then
            Return 0
        End If
        Dim minLen As Double = Double.MaxValue
        Dim minDis As Integer = 0
        For j As Integer = 0 To psList.Count - 1
            Dim dis As Double = ComponentMath.CalcDistance(psList(j)(0), psList(j)(1))
            If dis < minLen Then
                minLen = dis
                minDis = j
            End If
        Next
        Return minLen
    End Function

    ''' <summary>
    '''Determine the maximum extension length of the current arc according to the incoming variable.
    ''' </summary>
    Public Shared Function GetArcBlockReasonableExtendLen(GraphyObj As GraphicsBlock, tempV As Double) As Double
        Dim haliang As Double = 0
        If TypeOf (GraphyObj) Is ArcBlock Then

            If tempV >= 0.5 Then Return haliang
            Dim radius As Double = ComponentMath.GetRadiusByMbr(GraphyObj.DblMbr)
            Dim circumference As Double = 2 * Math.PI * radius
            Dim hudu As Double = CType(GraphyObj, ArcBlock).StartAng
            Dim eshu As Double = CType(GraphyObj, ArcBlock).EndAng
            Dim ArcAng As Double = ComponentMath.GetArcAngle(hudu, eshu)
            Dim reasonableLen As Double = ArcAng * 1.0 / 360 * circumference

            If circumference > reasonableLen Then
                haliang = (circumference - reasonableLen) * tempV
            End If

        End If

        Return haliang
    End Function

    ''' <summary>
    ''' Determine the left and right point information of the current line.
    ''' </summary>
    Public Shared Sub GetLocationLeftAndRight(bpt As PointDouble, ept As PointDouble, ByRef LeftCurve As PointDouble, ByRef RightCurve As PointDouble)
        If Math.Abs(bpt.Y - ept.Y) > 1 Then
            If Math.Round(bpt.Y, 5) + 0.00001 < Math.Round(ept.Y, 5) Then
                RightCurve = ept
                LeftCurve = bpt
            Else
                RightCurve = bpt
                LeftCurve = ept
            End If
        Else
            If Math.Abs(bpt.Y - ept.Y) <= 1 AndAlso Math.Abs(bpt.Y - ept.Y) >= 0 Then
                If Math.Round(bpt.X, 5) + 0.00001 < Math.Round(ept.X, 5) Then
                    RightCurve = ept
                    LeftCurve = bpt
                Else
                    RightCurve = bpt
                    LeftCurve = ept
                End If
            Else
                ' This branch is reached only when the Y difference is NaN.
                RightCurve = ept
                LeftCurve = bpt
            End If
        End If
    End Sub

    ''' <summary>
    '''MBR returns the closest distance, parameter MBR passed in MBR value.
    ''' </summary>
    Public Shared Function GetMinLenpsToMBR(ps() As PointDouble, mbr As MBRVar) As Double

        Dim minLength As Double = 0
        If ps Is Nothing OrElse ps.Length = 0 Then Return minLength
        If ps.Length = 1 Then
            minLength = ComponentMath.PtToMbrMinlen(ps(0), mbr)
            Return minLength
        Else
            Dim minLen As Double = ComponentMath.GetLineToMbrMinLength(ps(0), ps(1), mbr)
            For i As Integer = 1 To ps.Length - 2
                Dim dis = ComponentMath.GetLineToMbrMinLength(ps(i), ps(i + 1), mbr)
                If dis < minLen Then minLen = dis
            Next
            minLength = minLen
            Return minLength
        End If
    End Function

    ''' <summary>
    '''Get the minimum distance between two graphic elements.
    ''' </summary>
    Public Shared Function GraphyToGraphyMinDistance(ByVal Obj1 As GraphicsBlock, obj2 As GraphicsBlock) As Double
        Dim minLen As Double = Double.MaxValue
        '判断几个类型，点点，点线，点圆弧，线线，线圆弧，圆弧圆弧，判断后分别处理
        '都是点，都是线，都是圆弧，点线，点圆弧，线圆弧

        If TypeOf Obj1 Is PolyLineBlock OrElse TypeOf Obj1 Is ArcBlock Then
            If TypeOf obj2 Is UnionBlock Then
                For Each onesec As GraphicsBlock In CType(obj2, UnionBlock).data
                    Dim dis1 = ComponentMath.CalcTwoCurveNearestDistance(Obj1, onesec)
                    If dis1 < minLen Then
                        minLen = dis1
                    End If
                Next
            ElseIf TypeOf obj2 Is PolyLineBlock OrElse TypeOf obj2 Is ArcBlock Then
                Dim dis = ComponentMath.CalcTwoCurveNearestDistance(Obj1, obj2)
                If dis < minLen Then
                    minLen = dis
                End If
            ElseIf TypeOf obj2 Is EllipseBlock Then
                Dim spt As PointDouble
                Dim ept As PointDouble
                Obj1.GetBegEndPoint(spt, ept)
                minLen = Math.Min(minLen, CADComponentMath.GetPtToObjMinLen(spt, obj2))
                minLen = Math.Min(minLen, CADComponentMath.GetPtToObjMinLen(ept, obj2))
            End If
        ElseIf TypeOf Obj1 Is UnionBlock Then
            If TypeOf obj2 Is UnionBlock Then

                For Each other As GraphicsBlock In CType(obj2, UnionBlock).data

                    For Each onesec As GraphicsBlock In CType(Obj1, UnionBlock).data
                        Dim dis1 = ComponentMath.CalcTwoCurveNearestDistance(onesec, other)
                        If dis1 < minLen Then
                            minLen = dis1
                        End If
                    Next
                Next
            ElseIf TypeOf obj2 Is PolyLineBlock OrElse TypeOf obj2 Is ArcBlock Then
                For Each onesec As GraphicsBlock In CType(Obj1, UnionBlock).data
                    Dim dis1 = ComponentMath.CalcTwoCurveNearestDistance(onesec, obj2)
                    If dis1 < minLen Then
                        minLen = dis1
                    End If
                Next

            ElseIf TypeOf obj2 Is EllipseBlock Then

                For Each onesec As GraphicsBlock In CType(Obj1, UnionBlock).data

                    Dim spt As PointDouble
                    Dim ept As PointDouble
                    onesec.GetBegEndPoint(spt, ept)
                    minLen = Math.Min(minLen, CADComponentMath.GetPtToObjMinLen(spt, obj2))
                    minLen = Math.Min(minLen, CADComponentMath.GetPtToObjMinLen(ept, obj2))
                Next

            End If
        ElseIf TypeOf Obj1 Is EllipseBlock AndAlso TypeOf obj2 Is EllipseBlock Then     '两圆形无法相交，能到这个函数，就是可以判断最短距离

            ' Two ellipses are measured as circles: |center distance − R1 − R2|. Example: centers
            ' 10 apart with radii 3 and 4 give 3.
            Dim origPt1 As PointDouble = ComponentMath.GetOriginPtByMbr(Obj1.DblMbr)
            Dim origPt2 As PointDouble = ComponentMath.GetOriginPtByMbr(obj2.DblMbr)
            Dim dis As Double = ComponentMath.CalcDistance(origPt1, origPt2)
            Dim R1 As Double = ComponentMath.GetRadiusByMbr(Obj1.DblMbr)
            Dim R2 As Double = ComponentMath.GetRadiusByMbr(obj2.DblMbr)
            minLen = Math.Abs(dis - R1 - R2)
        ElseIf TypeOf Obj1 Is EllipseBlock Then
            ' An ellipse against any other block swaps the arguments. This cannot recurse forever
            ' because the ellipse–ellipse case is handled just above.
            minLen = GraphyToGraphyMinDistance(obj2, Obj1)
        End If
        Return minLen

    End Function
    ''' <summary>
    ''' 将重叠区合并
    ''' </summary>
    Public Shared Sub UionObjToUnion(Obj As GraphicsBlock, ByRef reObj As GraphicsBlock)
        If Obj Is Nothing Then Return
        If Not TypeOf (Obj) Is UnionBlock Then
            reObj = Obj
            Return
        End If
        Dim uni As UnionBlock = New UnionBlock
        Dim pts() As PointDouble = Nothing
        Dim lastObj As GraphicsBlock = Nothing
        Dim headObj As GraphicsBlock = Nothing

        Dim preJHObj As GraphicsBlock = Nothing
        Dim preJHObj1 As GraphicsBlock = Nothing

        Dim tempArcObj As GraphicsBlock = Nothing
        Dim ptArrayer As New PointDouble
        Dim ptArreyr1 As New PointDouble

        ' data is 1-based, so the run starts with the first child and the loop starts from the
        ' second.
        tempArcObj = CType(Obj, UnionBlock).data(1)
        Dim j As Integer = 0

        Dim maxLen As Integer = CType(Obj, UnionBlock).data.Count
        For j = 2 To maxLen
            Dim curObj As GraphicsBlock = CType(Obj, UnionBlock).data(j)
            '先判断前一个图元是否与当前图元存在交点
            Dim uniObj As GraphicsBlock = Nothing
            Dim jiaodianpt As New PointDouble
            Dim spt As New PointDouble
            Dim ept As New PointDouble
            Dim spt1 As New PointDouble
            Dim ept1 As New PointDouble
            tempArcObj.GetBegEndPoint(spt, ept)
            curObj.GetBegEndPoint(spt1, ept1)
            If ComponentMath.IsSamePoint(spt, spt1) Or ComponentMath.IsSamePoint(spt, ept1) Then
                jiaodianpt = spt
            ElseIf ComponentMath.IsSamePoint(ept, spt1) Or ComponentMath.IsSamePoint(ept, ept1) Then
                jiaodianpt = ept
            Else
                ' A default PointDouble marks that no endpoint is shared, and IsPtDblNothing then
                ' skips the merge attempt.
                jiaodianpt = New PointDouble
            End If
            If ComponentMath.IsPtDblNothing(jiaodianpt) = False AndAlso UnionTowObj(tempArcObj, curObj, jiaodianpt, uniObj) Then
                tempArcObj = uniObj
            Else
                ' preJHObj is set only at the first write-out, so it is the block whose copy sits
                ' at uni.data(1).
                If preJHObj Is Nothing Then
                    preJHObj = tempArcObj
                End If
                'tempArcObj 是最后一个元素添加到uni中
                If TypeOf tempArcObj Is PolyLineBlock Then
                    tempArcObj.GetBegEndPoint(ptArrayer, ptArreyr1)
                    uni.data.Add(LayerObjectClass.ConstructGraphy(ptArrayer, ptArreyr1))
                Else
                    Dim centerpt As PointDouble = ComponentMath.GetOriginPtByMbr(tempArcObj.DblMbr)
                    Dim R As Double = ComponentMath.GetRadiusByMbr(tempArcObj.DblMbr)
                    Dim begAng As Double = 360 - CType(tempArcObj, ArcBlock).EndAng
                    Dim eAng As Double = 360 - CType(tempArcObj, ArcBlock).StartAng
                    uni.data.Add(LayerObjectClass.ConstructGraphy(centerpt, R, begAng, eAng))
                End If
                tempArcObj = curObj
            End If
        Next
        ' No write-out happened, so every child merged into one run, which becomes the only child.
        If preJHObj Is Nothing Then
            If TypeOf tempArcObj Is PolyLineBlock Then
                tempArcObj.GetBegEndPoint(ptArrayer, ptArreyr1)
                uni.data.Add(LayerObjectClass.ConstructGraphy(ptArrayer, ptArreyr1))
            Else
                Dim centerpt As PointDouble = ComponentMath.GetOriginPtByMbr(tempArcObj.DblMbr)
                Dim R As Double = ComponentMath.GetRadiusByMbr(tempArcObj.DblMbr)
                Dim begAng As Double = 360 - CType(tempArcObj, ArcBlock).EndAng
                Dim eAng As Double = 360 - CType(tempArcObj, ArcBlock).StartAng
                uni.data.Add(LayerObjectClass.ConstructGraphy(centerpt, R, begAng, eAng))
            End If
        Else
            '判断tempArcObj和preJHObj合并成一个对象
            Dim ptCp1 As PointDouble = New PointDouble
            Dim ptcp2 As PointDouble = New PointDouble
            tempArcObj.GetBegEndPoint(ptCp1, ptcp2)
            Dim bptcp As New PointDouble
            Dim eptcp As New PointDouble
            preJHObj.GetBegEndPoint(bptcp, eptcp)
            Dim jiaodianpt As PointDouble = Nothing
            ' The shared point is ptCp1 if it touches either end of the head; otherwise ptcp2 is
            ' assumed.
            If ComponentMath.IsSamePoint(ptCp1, bptcp) Or ComponentMath.IsSamePoint(ptCp1, eptcp) Then
                jiaodianpt = ptCp1
            Else
                jiaodianpt = ptcp2
            End If
            Dim tempObj As GraphicsBlock = Nothing

            If UnionTowObj(tempArcObj, preJHObj, jiaodianpt, tempObj) Then
                tempArcObj = tempObj
                If TypeOf tempArcObj Is PolyLineBlock Then
                    tempArcObj.GetBegEndPoint(ptCp1, ptcp2)
                    uni.data.Add(LayerObjectClass.ConstructGraphy(ptCp1, ptcp2))
                Else
                    Dim centerpt As PointDouble = ComponentMath.GetOriginPtByMbr(tempArcObj.DblMbr)
                    Dim R As Double = ComponentMath.GetRadiusByMbr(tempArcObj.DblMbr)
                    Dim begAng As Double = 360 - CType(tempArcObj, ArcBlock).EndAng
                    Dim eAng As Double = 360 - CType(tempArcObj, ArcBlock).StartAng
                    uni.data.Add(LayerObjectClass.ConstructGraphy(centerpt, R, begAng, eAng))
                End If
                ' The merged block already contains the head, so after the merged block is
                ' appended the head's separate copy at index 1 is removed.
                uni.data.Remove(1)
            Else
                If TypeOf tempArcObj Is PolyLineBlock Then
                    tempArcObj.GetBegEndPoint(ptCp1, ptcp2)
                    uni.data.Add(LayerObjectClass.ConstructGraphy(ptCp1, ptcp2))
                Else
                    Dim centerpt As PointDouble = ComponentMath.GetOriginPtByMbr(tempArcObj.DblMbr)
                    Dim R As Double = ComponentMath.GetRadiusByMbr(tempArcObj.DblMbr)
                    Dim begAng As Double = 360 - CType(tempArcObj, ArcBlock).EndAng
                    Dim eAng As Double = 360 - CType(tempArcObj, ArcBlock).StartAng
                    uni.data.Add(LayerObjectClass.ConstructGraphy(centerpt, R, begAng, eAng))
                End If
            End If
        End If
        '生成一个mbr
        uni.DblMbr = Obj.DblMbr
        reObj = uni
    End Sub
    ''' <summary>
    ''' Combine two graphic elements.
    ''' </summary>
    Public Shared Function UnionTowObj(Obj1 As GraphicsBlock, Obj2 As GraphicsBlock, cpt As PointDouble, ByRef UnionObj As GraphicsBlock) As Boolean
        If TypeOf (Obj1) Is ArcBlock AndAlso TypeOf (Obj2) Is ArcBlock Then '两个元素都是圆弧，
            Dim origPt1 As PointDouble = ComponentMath.GetOriginPtByMbr(Obj1.DblMbr)
            Dim R1 As Double = ComponentMath.GetRadiusByMbr(Obj1.DblMbr)
            Dim sAng1 As Double = 360 - CType(Obj1, ArcBlock).EndAng
            Dim eAng1 As Double = 360 - CType(Obj1, ArcBlock).StartAng
            Dim origPt2 As PointDouble = ComponentMath.GetOriginPtByMbr(Obj2.DblMbr)
            Dim R2 As Double = ComponentMath.GetRadiusByMbr(Obj2.DblMbr)
            Dim sAng2 As Double = 360 - CType(Obj2, ArcBlock).EndAng
            Dim eAng2 As Double = 360 - CType(Obj2, ArcBlock).StartAng
            ' The same fixed 0..90 range is passed for both arcs, so the arcs' own spans take no
            ' part in this comparison.
            If ComponentMath.IsSameArc(origPt1, R1, 0, 90, origPt2, R2, 0, 90) Then '是同一个圆弧
                ' Angles match within 0.1 degrees, also across the 0/360 seam: 359.95 against 0
                ' differs by 359.95, and |359.95 − 360| = 0.05 passes. When both ends meet, the
                ' result is a full circle.
                If (Math.Abs(sAng1 - eAng2) < 0.1 OrElse Math.Abs(Math.Abs(sAng1 - eAng2) - 360) < 0.1) AndAlso
                    (Math.Abs(eAng1 - sAng2) < 0.1 OrElse Math.Abs(Math.Abs(eAng1 - sAng2) - 360) < 0.1) Then
                    UnionObj = LayerObjectClass.ConstructGraphy(origPt1, R1, 0, 360)
                    Return True
                Else
                    ' When only one pair of ends meets, the endpoint positions are also compared
                    ' and the arc spans the outer angles. Example: 0..90 and 90..180 meet at eAng1
                    ' = sAng2 = 90 and give 0..180.
                    If Math.Abs(sAng1 - eAng2) < 0.1 OrElse Math.Abs(Math.Abs(sAng1 - eAng2) - 360) < 0.1 Then
                        Dim pt1 As PointDouble = ComponentMath.GetExtendPt(origPt1, sAng1, R1)
                        Dim pt2 As PointDouble = ComponentMath.GetExtendPt(origPt2, eAng2, R2)
                        If ComponentMath.IsSamePoint(pt1, pt2) Then
                            UnionObj = LayerObjectClass.ConstructGraphy(origPt1, R1, sAng2, eAng1)
                            Return True
                        Else
                            Return False
                        End If
                    ElseIf Math.Abs(eAng1 - sAng2) < 0.1 OrElse Math.Abs(Math.Abs(eAng1 - sAng2) - 360) < 0.1 Then
                        Dim pt1 As PointDouble = ComponentMath.GetExtendPt(origPt1, eAng1, R1)
                        Dim pt2 As PointDouble = ComponentMath.GetExtendPt(origPt2, sAng2, R2)
                        If ComponentMath.IsSamePoint(pt1, pt2) Then
                            UnionObj = LayerObjectClass.ConstructGraphy(origPt1, R1, sAng1, eAng2)
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                End If
            Else
                Return False
            End If
        ElseIf TypeOf Obj1 Is PolyLineBlock AndAlso TypeOf Obj2 Is PolyLineBlock Then
            Dim bptcp1 As New PointDouble
            Dim eptcp1 As New PointDouble
            Obj1.GetBegEndPoint(bptcp1, eptcp1)
            Dim bptcp2 As New PointDouble
            Dim eptcp2 As New PointDouble
            Obj2.GetBegEndPoint(bptcp2, eptcp2)
            Dim jdJaObj1 As Double = 0
            Dim jdjaptcp1 As New PointDouble
            Dim jdjaptcp2 As New PointDouble
            ' Each line's far end is the endpoint that is not cpt; if cpt does not match the begin
            ' point, the begin point is taken as the far end.
            If ComponentMath.IsSamePoint(bptcp1, cpt) Then
                jdJaObj1 = ComponentMath.GetLineAngle(eptcp1, cpt)
                jdjaptcp1 = eptcp1
            Else
                jdJaObj1 = ComponentMath.GetLineAngle(bptcp1, cpt)
                jdjaptcp1 = bptcp1
            End If
            Dim jdJaObj2 As Double = 0

            If ComponentMath.IsSamePoint(bptcp2, cpt) Then
                jdJaObj2 = ComponentMath.GetLineAngle(eptcp2, cpt)
                jdjaptcp2 = eptcp2
            Else
                jdJaObj2 = ComponentMath.GetLineAngle(bptcp2, cpt)
                jdjaptcp2 = bptcp2
            End If
            ' The two angles from GetLineAngle of each far end and cpt are rounded to whole
            ' degrees before LayerObjectClass.IsSameAngle and IsSameAngle1 compare them. The
            ' joined line runs between the two far ends.
            jdJaObj1 = CInt(jdJaObj1)
            jdJaObj2 = CInt(jdJaObj2)
            If LayerObjectClass.IsSameAngle(jdJaObj1, jdJaObj2) AndAlso LayerObjectClass.IsSameAngle1(jdJaObj1, jdJaObj2) = False Then

                UnionObj = LayerObjectClass.ConstructGraphy(jdjaptcp1, jdjaptcp2)
                Return True
            End If
            Return False
        Else
            Return False
        End If
        Return False
    End Function
    ''' <summary>
    '''Determine if it is the same graphic object and return it.
    ''' </summary>
    Public Shared Function IsSameGraphy(obj As UnionBlock, obj1 As UnionBlock, ByRef angle As Double, ByRef insertpt As PointDouble) As Boolean
        If obj.data.Count <> obj1.data.Count Then Return False
        Dim objpolylnecount As Integer = 0
        Dim objarccount As Integer = 0
        Dim objpolylnecount1 As Integer = 0
        Dim objarccount1 As Integer = 0


        For i As Integer = 1 To obj.data.Count
            If TypeOf obj.data(i) Is PolyLineBlock Then
                objpolylnecount += 1
            Else
                objarccount += 1

            End If
        Next
        For i As Integer = 1 To obj1.data.Count
            If TypeOf obj1.data(i) Is PolyLineBlock Then
                objpolylnecount1 += 1
            Else
                objarccount1 += 1
            End If
        Next
        If (objpolylnecount <> objpolylnecount1) Or (objarccount <> objarccount1) Then Return False

        '判断是否是相同的构件
        '先排序，排序后判断每根线段的长度及角度
        Dim pts() As PointDouble = Nothing
        Dim pts1() As PointDouble = Nothing

        ComponentMath.GetUnionOrderPS(obj, pts)
        ComponentMath.GetUnionOrderPS(obj1, pts1)

        If pts Is Nothing OrElse pts.Length < 2 Then Return False
        If pts1 Is Nothing OrElse pts1.Length < 2 Then Return False
        If pts.Length <> pts1.Length Then Return False
        ' When GetPtsDirect returns False, the point order is reversed in place by swapping from
        ' both ends, so both outlines run the same way before their edges are compared.
        If MathClass.GetPtsDirect(pts) = False Then
            For i As Integer = 0 To pts.Length \ 2 - 1
                Dim tpts As PointDouble = pts(i)
                pts(i) = pts(pts.Length - 1 - i)
                pts(pts.Length - 1 - i) = tpts
            Next
        End If
        If MathClass.GetPtsDirect(pts1) = False Then
            For i As Integer = 0 To pts1.Length \ 2 - 1
                Dim tpts As PointDouble = pts1(i)
                pts1(i) = pts1(pts1.Length - 1 - i)
                pts1(pts1.Length - 1 - i) = tpts
            Next
        End If
        ' When the outline is closed, the repeated last point is dropped by copying into a shorter
        ' array, so the modulo indexing below wraps correctly.
        Dim pts2() As PointDouble = Nothing '新数组ptsRec
        If ComponentMath.IsSamePoint(pts(0), pts(pts.Length - 1)) Then
            pts2 = pts
            ReDim pts(pts2.Length - 2)
            For i As Integer = 0 To pts2.Length - 2
                pts(i) = pts2(i)
            Next
        End If
        If ComponentMath.IsSamePoint(pts1(0), pts1(pts1.Length - 1)) Then
            pts2 = pts1
            ReDim pts1(pts2.Length - 2)
            For i As Integer = 0 To pts2.Length - 2
                pts1(i) = pts2(i)
            Next
        End If
        If pts.Length <> pts1.Length Then Return False
        Dim oDis As Double = ComponentMath.CalcDistance(pts(1), pts(0))
        Dim oAng As Double
        Dim oDis1 As Double
        Dim oAng1 As Double
        oAng = ComponentMath.GetLineAngle(pts(1), pts(0))
        Dim x As Integer = 0
        Dim y As Integer = 0
        For i As Integer = 0 To pts1.Length - 1
            x = (i + 1) Mod pts1.Length
            oDis1 = ComponentMath.CalcDistance(pts1(i), pts1(x))
            If Math.Abs(oDis1 - oDis) < 2 Then
                Dim index As Integer = x
                Dim deltaAng As Double
                Dim isSame As Boolean = True
                oAng1 = ComponentMath.GetLineAngle(pts1(x), pts1(i))
                deltaAng = (oAng - oAng1)
                ' Example: edge angles 20 in obj and 50 in obj1 give −30, stored as 330.
                If deltaAng < 0 Then
                    deltaAng += 360
                End If
                Dim rotpt As PointDouble = pts1(i)
                ' insertpt is pts(0) minus obj1's matched start point after that point is rotated
                ' by deltaAng about (0,0).
                ComponentMath.RotatePoint(rotpt, deltaAng, New PointDouble(0, 0))
                insertpt.X = pts(0).X - rotpt.X
                insertpt.Y = pts(0).Y - rotpt.Y
                For j As Integer = 1 To pts.Length - 2

                    oDis = ComponentMath.CalcDistance(pts(j), pts(j + 1))
                    oAng = ComponentMath.GetLineAngle(pts(j + 1), pts(j))

                    ' Edge j of obj is compared with the obj1 edge that starts index + j − 1
                    ' positions around the ring; with j = 1 that is the edge right after the
                    ' matched one.
                    x = (index + j - 1) Mod pts.Length
                    y = (x + 1) Mod pts.Length
                    oDis1 = ComponentMath.CalcDistance(pts1(x), pts1(y))
                    oAng1 = ComponentMath.GetLineAngle(pts1(y), pts1(x))
                    If Math.Abs(oDis1 - oDis) < 2 Then
                        If IsSameAng(deltaAng, oAng - oAng1) Then
                            Continue For
                        Else
                            isSame = False
                            ' oDis and oAng were overwritten by later edges, so they are reset to
                            ' obj's first edge before the next candidate is tried.
                            oDis = ComponentMath.CalcDistance(pts(1), pts(0))
                            oAng = ComponentMath.GetLineAngle(pts(1), pts(0))
                            Exit For
                        End If
                    Else
                        isSame = False
                        oDis = ComponentMath.CalcDistance(pts(1), pts(0))
                        oAng = ComponentMath.GetLineAngle(pts(1), pts(0))
                        Exit For
                    End If
                Next
                If isSame Then
                    angle = deltaAng
                    Return True
                End If
            End If
        Next
        Return False
    End Function
    ''' <summary>
    '''Determine whether two angles are the same; returns True if they are.
    ''' </summary>
    Public Shared Function IsSameAng(ang As Double, ang1 As Double) As Boolean
        If ang < 0 Then ang = ang + 360
        If ang1 < 0 Then ang1 = ang1 + 360
        If Math.Abs(ang - ang1) Mod 360 < 1 OrElse Math.Abs(360 - Math.Abs(ang - ang1) Mod 360) < 1 Then

            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    '''Determine if it is the same graphic object and return it.
    ''' </summary>
    Public Shared Function IsSameGraphyBlock(Defaultobj As UnionBlock, SrcObj As UnionBlock, DefualInsertPt As PointDouble, ByRef angle As Double, ByRef insertpt As PointDouble) As Boolean
        If Defaultobj.data.Count <> SrcObj.data.Count Then Return False
        Dim objpolylnecount As Integer = 0
        Dim objarccount As Integer = 0
        Dim objpolylnecount1 As Integer = 0
        Dim objarccount1 As Integer = 0


        For i As Integer = 1 To Defaultobj.data.Count
            If TypeOf Defaultobj.data(i) Is PolyLineBlock Then
                objpolylnecount += 1
            Else
                objarccount += 1

            End If
        Next
        For i As Integer = 1 To SrcObj.data.Count
            If TypeOf SrcObj.data(i) Is PolyLineBlock Then
                objpolylnecount1 += 1
            Else
                objarccount1 += 1
            End If
        Next
        If (objpolylnecount <> objpolylnecount1) Or (objarccount <> objarccount1) Then Return False

        '判断是否是相同的构件
        Dim defaultPts() As PointDouble = Nothing
        Dim srcPtsRec() As PointDouble = Nothing

        GraphyTransOrderPs(Defaultobj, defaultPts)
        GraphyTransOrderPs(SrcObj, srcPtsRec)

        If defaultPts Is Nothing OrElse defaultPts.Length < 2 Then Return False
        If srcPtsRec Is Nothing OrElse srcPtsRec.Length < 2 Then Return False
        If defaultPts.Length <> srcPtsRec.Length Then Return False
        ' GraphyTransOrderPs closes each outline by repeating its first point, so n + 1 points
        ' describe n edges and each array holds one entry per edge.
        Dim objpts(defaultPts.Length - 2) As GraphyInfo
        Dim srcpts(srcPtsRec.Length - 2) As GraphyInfo
        If MathClass.GetPtsDirect(defaultPts) = False Then
            ' In the reverse direction, entries from index 1 are filled using the point before
            ' each vertex, and entry 0 wraps round to the second-to-last point, the last distinct
            ' one.
            For k As Integer = 2 To defaultPts.Length - 1
                objpts(k - 1).Len = ComponentMath.CalcDistance(defaultPts(k), defaultPts(k - 1))
                objpts(k - 1).Ang = ComponentMath.GetTowLinesAngle(defaultPts(k), defaultPts(k - 2), defaultPts(k - 1))
                objpts(k - 1).pt1 = defaultPts(k)
                objpts(k - 1).pt2 = defaultPts(k - 1)
            Next
            objpts(0).Len = ComponentMath.CalcDistance(defaultPts(1), defaultPts(0))
            objpts(0).Ang = ComponentMath.GetTowLinesAngle(defaultPts(1), defaultPts(defaultPts.Length - 2), defaultPts(0))
            objpts(0).pt1 = defaultPts(1)
            objpts(0).pt2 = defaultPts(0)
        Else
            For k As Integer = 0 To defaultPts.Length - 3
                objpts(k).Len = ComponentMath.CalcDistance(defaultPts(k), defaultPts(k + 1))
                objpts(k).Ang = ComponentMath.GetTowLinesAngle(defaultPts(k), defaultPts(k + 2), defaultPts(k + 1))
                objpts(k).pt1 = defaultPts(k)
                objpts(k).pt2 = defaultPts(k + 1)
            Next
            ' The last entry wraps round, using point 1 as the neighbour after the closing point,
            ' which equals point 0.
            objpts(objpts.Length - 1).Len = ComponentMath.CalcDistance(defaultPts(defaultPts.Length - 2), defaultPts(defaultPts.Length - 1))
            objpts(objpts.Length - 1).Ang = ComponentMath.GetTowLinesAngle(defaultPts(defaultPts.Length - 2), defaultPts(1), defaultPts(defaultPts.Length - 1))
            objpts(objpts.Length - 1).pt1 = defaultPts(defaultPts.Length - 2)
            objpts(objpts.Length - 1).pt2 = defaultPts(defaultPts.Length - 1)

        End If
        If MathClass.GetPtsDirect(srcPtsRec) = False Then
            For k As Integer = 2 To srcPtsRec.Length - 1
                srcpts(k - 1).Len = ComponentMath.CalcDistance(srcPtsRec(k), srcPtsRec(k - 1))
                srcpts(k - 1).Ang = ComponentMath.GetTowLinesAngle(srcPtsRec(k), srcPtsRec(k - 2), srcPtsRec(k - 1))
                srcpts(k - 1).pt1 = srcPtsRec(k)
                srcpts(k - 1).pt2 = srcPtsRec(k - 1)
            Next
            srcpts(0).Len = ComponentMath.CalcDistance(srcPtsRec(1), srcPtsRec(0))
            srcpts(0).Ang = ComponentMath.GetTowLinesAngle(srcPtsRec(1), srcPtsRec(srcPtsRec.Length - 2), srcPtsRec(0))
            srcpts(0).pt1 = srcPtsRec(1)
            srcpts(0).pt2 = srcPtsRec(0)
        Else
            For k As Integer = 0 To srcPtsRec.Length - 3
                srcpts(k).Len = ComponentMath.CalcDistance(srcPtsRec(k), srcPtsRec(k + 1))
                srcpts(k).Ang = ComponentMath.GetTowLinesAngle(srcPtsRec(k), srcPtsRec(k + 2), srcPtsRec(k + 1))
                srcpts(k).pt1 = srcPtsRec(k)
                srcpts(k).pt2 = srcPtsRec(k + 1)
            Next
            srcpts(srcpts.Length - 1).Len = ComponentMath.CalcDistance(srcPtsRec(srcPtsRec.Length - 2), srcPtsRec(srcPtsRec.Length - 1))
            srcpts(srcpts.Length - 1).Ang = ComponentMath.GetTowLinesAngle(srcPtsRec(srcPtsRec.Length - 2), srcPtsRec(1), srcPtsRec(srcPtsRec.Length - 1))
            srcpts(srcpts.Length - 1).pt1 = srcPtsRec(srcPtsRec.Length - 2)
            srcpts(srcpts.Length - 1).pt2 = srcPtsRec(srcPtsRec.Length - 1)

        End If

        Dim parasec As Double = 25
        For i As Integer = 0 To objpts.Length - 1
            ' parasec 25 is the length tolerance. The wrap-around loop checks the entries before i
            ' against the tail of SrcObj's list, and ii reaching its bound means every entry
            ' matched.
            If Math.Abs(objpts(i).Len - srcpts(0).Len) <= parasec AndAlso IsSameAngle1(objpts(i).Ang, srcpts(0).Ang) Then
                Dim ii As Integer = 0
                For ii = i To objpts.Length - 1
                    If Math.Abs(objpts(ii).Len - srcpts(ii - i).Len) <= parasec AndAlso IsSameAngle1(objpts(ii).Ang, srcpts(ii - i).Ang) Then
                        Continue For
                    Else
                        Exit For
                    End If
                Next
                If ii = objpts.Length Then
                    For ii = 0 To i - 1
                        If Math.Abs(objpts(ii).Len - srcpts(srcpts.Length - i + ii).Len) <= parasec AndAlso IsSameAngle1(objpts(ii).Ang, srcpts(srcpts.Length - i + ii).Ang) Then
                            Continue For
                        Else
                            Exit For
                        End If
                    Next
                    If ii = i Then
                        '找到一个点，两条线相交，如果相交，以这点画线，然后找到这条线
                        Dim crvptcp As PointDouble = ComponentMath.GetTowLineIntersecPt(objpts(i).pt1, objpts(i).pt2, srcpts(0).pt1, srcpts(0).pt2)
                        ' If the two matched edges have no intersection point, the rotation is 0
                        ' when their directions agree per ComponentMath.IsSameAngle1 and 180
                        ' otherwise, and the insertion point is SrcObj's box center.
                        If ComponentMath.IsPtDblNothing(crvptcp) Then
                            '两根线平行，则Defaultobj的角度就是旋转角度
                            Dim xuanzhuanang As Double = ComponentMath.GetLineAngle(objpts(i).pt1, objpts(i).pt2)
                            Dim xuanzhuanang1 As Double = ComponentMath.GetLineAngle(srcpts(0).pt1, srcpts(0).pt2)
                            If ComponentMath.IsSameAngle1(xuanzhuanang, xuanzhuanang1) Then
                                angle = 0
                            Else
                                angle = 180
                            End If
                            insertpt = New PointDouble((SrcObj.DblMbr.XMin + SrcObj.DblMbr.XMax) / 2, (SrcObj.DblMbr.YMin + SrcObj.DblMbr.YMax) / 2)
                            Return True
                        Else
                            '存在交点，已交点得到夹角，经过插入点经过SRCOBJ的元素的起点获取角度
                            crvptcp = objpts(i).pt1
                            ' The matched Defaultobj edge's first point is the pivot. The SrcObj
                            ' edge's end is moved by the distance between the two first points
                            ' along their GetLineAngle, and the angle is measured at the pivot
                            ' between the Defaultobj edge's end and that moved point.
                            Dim ldist As Double = ComponentMath.CalcDistance(objpts(i).pt1, srcpts(0).pt1)
                            Dim LAng As Double = ComponentMath.GetLineAngle(objpts(i).pt1, srcpts(0).pt1)
                            Dim tempsrcPt As PointDouble = ComponentMath.GetExtendPt(srcpts(0).pt2, LAng, ldist)
                            Dim wcPt As PointDouble = objpts(i).pt2
                            Dim tempinsertpt1 As PointDouble = tempsrcPt
                            angle = ComponentMath.GetTowLinesAngle(wcPt, tempinsertpt1, crvptcp)

                            wcPt = objpts(i).pt1
                            tempinsertpt1 = srcpts(0).pt1
                            ldist = ComponentMath.CalcDistance(wcPt, tempinsertpt1)
                            LAng = ComponentMath.GetLineAngle(tempinsertpt1, wcPt)
                            ' The insertion point starts at Defaultobj's box center and is moved
                            ' by the same distance, with GetLineAngle taken from SrcObj's point to
                            ' Defaultobj's. It is then rotated about SrcObj's first point, and the
                            ' returned angle is 360 minus the measured one.
                            Dim insetpt As New PointDouble((Defaultobj.DblMbr.XMax + Defaultobj.DblMbr.XMin) / 2, (Defaultobj.DblMbr.YMax + Defaultobj.DblMbr.YMin) / 2)

                            insetpt = ComponentMath.GetExtendPt(insetpt, LAng, ldist)
                            ComponentMath.RotatePoint(insetpt, angle, tempinsertpt1)
                            insertpt = insetpt
                            angle = 360 - angle
                            Return True
                        End If

                    Else
                        Continue For
                    End If

                Else
                    Continue For
                End If
            Else
                Continue For
            End If
        Next
        Return False
    End Function
    ''' <summary>
    '''Determine whether two angles are the same; returns True if they are.
    ''' </summary>
    Public Shared Function IsSameAngle1(Angle1 As Double, Angle2 As Double) As Boolean
        If Angle1 < 0 Then
            Angle1 = 360 + Angle1
        End If
        If Angle2 < 0 Then
            Angle2 = 360 + Angle2
        End If
        If Angle1 > 360 Then Angle1 = Angle1 - 360
        If Angle2 > 360 Then Angle2 = Angle2 - 360
        If Math.Abs(Angle1 - Angle2) < 2 Or Math.Abs(Angle1 - Angle2) > 358 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    '''Gets the graphical element of the ordered sequence.
    ''' </summary>
    Public Shared Sub GraphyTransOrderPs(areaObj As GraphicsBlock, ByRef ps() As PointDouble)
        ps = Nothing
        If areaObj Is Nothing Then Return

        If TypeOf areaObj Is UnionBlock Then
            UnionTransOrderPs(areaObj, ps)
        ElseIf TypeOf areaObj Is PolyLineBlock Then
            ps = CType(areaObj, PolyLineBlock).ps
            Dim pt As New PointDouble
            ComponentMath.GetLineLineIntOutPt(ps(0), 10, ps(2), 10, ps(1), pt)
            ' If LayerObjectClass.IsVisible accepts the test point from GetLineLineIntOutPt, the
            ' order is reversed while keeping the first point: [A, B, C] becomes [A, C, B, A].
            ' Otherwise the ring is closed as [A, B, C, A].
            If LayerObjectClass.IsVisible(areaObj, pt) Then
                Dim newps() As PointDouble = New PointDouble(ps.Length) {}
                newps(0) = ps(0)
                For i As Integer = 1 To ps.Length - 1
                    newps(i) = ps(ps.Length - i)
                Next
                newps(newps.Length - 1) = newps(0)
                ps = newps
            Else
                ' ReDim Preserve allocates a new array, so the polyline's own ps array is not
                ' lengthened.
                ReDim Preserve ps(ps.Length)
                ps(ps.Length - 1) = ps(0)
            End If
        Else
            Return
        End If
    End Sub
    ''' <summary>
    '''Get graphics and Object sequence according to the point sequence.
    ''' </summary>
    Public Shared Sub UnionTransOrderPs(Union As UnionBlock, ByRef ps() As PointDouble)
        ps = Nothing
        If Union Is Nothing OrElse Union.data.Count = 0 Then Return
        Dim graphy As GraphicsBlock = Nothing
        Dim sPt As New PointDouble
        Dim ePt As New PointDouble
        Dim sOtherPt As New PointDouble
        Dim eOtherPt As New PointDouble
        Dim centerPt As New PointDouble
        CType(Union.data(1), GraphicsBlock).GetBegEndPoint(sPt, ePt)
        CType(Union.data(2), GraphicsBlock).GetBegEndPoint(sOtherPt, eOtherPt)
        ' If child 1's begin point touches child 2, that point starts the chain; otherwise child
        ' 1's end point is assumed to.
        If ComponentMath.IsSamePoint(sPt, sOtherPt) Or ComponentMath.IsSamePoint(sPt, eOtherPt) Then
            centerPt = sPt
        Else
            centerPt = ePt
        End If

        ReDim ps(0)
        ps(0) = centerPt
        For i As Integer = 2 To Union.data.Count
            graphy = Union.data(i)

            graphy.GetBegEndPoint(sPt, ePt)

            If ComponentMath.IsSamePoint(sPt, centerPt) Then
                centerPt = ePt
            Else
                centerPt = sPt
            End If
            ReDim Preserve ps(ps.Length)
            ps(ps.Length - 1) = centerPt
        Next

        Dim OctPt As PointDouble
        ComponentMath.GetLineLineIntOutPt(ps(0), 10, ps(2), 10, ps(1), OctPt)

        If LayerObjectClass.IsVisible(Union, OctPt) Then
            Dim newps(ps.Length) As PointDouble
            newps(0) = ps(0)
            For i As Integer = 1 To ps.Length - 1
                newps(i) = ps(ps.Length - i)
            Next
            newps(newps.Length - 1) = newps(0)
            ps = newps
        Else
            ReDim Preserve ps(ps.Length)
            ps(ps.Length - 1) = ps(0)
        End If
    End Sub

    ''' <summary>
    '''Switching graphics block coordinates according to angles.
    ''' </summary>
    Public Shared Function GetJXObj(ByRef obj As GraphicsBlock, ByVal jxangle As Double) As GraphicsBlock
        Dim origPt As PointDouble = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
        Dim Jxobj As GraphicsBlock = Nothing
        Dim EBcp As PointDouble = ComponentMath.GetExtendPt(origPt, jxangle, 100)
        If TypeOf obj Is PolyLineBlock Then
            Dim ps() As PointDouble = CType(CType(obj, PolyLineBlock).ps.Clone(), PointDouble())
            For ii As Integer = 0 To ps.Length - 1

                ps(ii) = ComponentMath.GetJXPt(origPt, EBcp, ps(ii))
            Next
            Jxobj = LayerObjectClass.ConstructGraphy(ps)

        ElseIf TypeOf obj Is UnionBlock Then

            Dim col As New Collection
            Dim singp() As PolyLineBlock = New PolyLineBlock(CType(obj, UnionBlock).data.Count - 1) {}

            For i As Integer = 1 To CType(obj, UnionBlock).data.Count
                Dim singobj As GraphicsBlock = CType(obj, UnionBlock).data(i)
                Dim bptcp As New PointDouble
                Dim eptcp As New PointDouble
                singobj.GetBegEndPoint(bptcp, eptcp)

                bptcp = ComponentMath.GetJXPt(origPt, EBcp, bptcp)
                eptcp = ComponentMath.GetJXPt(origPt, EBcp, eptcp)

                singp(i - 1) = LayerObjectClass.ConstructGraphy(bptcp, eptcp)
            Next

            Jxobj = LayerObjectClass.ConstructGraphy(singp, Nothing)
        End If

        Return Jxobj
    End Function
End Class
