' Builds girder geometry from drawing elements: it joins collinear straight girder edge lines,
' orders girders by midpoint, pairs arcs into arc girders with a measured width, and attaches
' dimension labels to those arc girders. GetArcGirder passes the shared arcShapes list to
' GetArcLastCol, which calls GetArcWidth for each candidate pair and removes paired arcs from that
' list. ArcGirderSelectLbz_x moves arc girders that a label reaches into arcLastcol, while
' ArcGirderSelectArcLastCol gives default names to the arc girders it is handed and adds them to
' ArcNoSizeCol. LbzAnalysis and GraphicsLbZAdd sort raw elements into lbzlineList and lbzArcList,
' and send text to NameIsTrue.
Imports CadLib
Imports CadLib.CADOper
Imports GraphicsMathLib

Partial Public Class ComGirderChangeClass
    ''' <summary>
    ''' Closes small gaps between neighbouring parallel girder lines by moving their facing ends to
    ''' a common midpoint. Only pt1 and pt2 are changed; lineObj keeps its old geometry. Empty lists
    ''' and single-entry lists are left untouched.
    ''' </summary>
    Private Sub LianTongGirder(ByRef list0 As ArrayList)
        If list0 Is Nothing Then Return
        If list0.Count <= 1 Then Return
        ' Only adjacent entries are compared, so the sort decides which lines can be joined.
        OrderClass.GirderLineSort(list0)
        Dim arr(3) As PointDouble
        For i As Integer = 0 To list0.Count - 2
            ' Pairs where either entry is not a line shape are skipped, and so is a pair whose
            ' next entry is Nothing.
            If TypeOf list0(i) Is PublicClass.GirderLineShape = False OrElse list0(i + 1) Is Nothing OrElse TypeOf list0(i + 1) Is PublicClass.GirderLineShape = False Then Continue For
            Dim line0 As PublicClass.GirderLineShape = list0(i)
            Dim line1 As PublicClass.GirderLineShape = list0(i + 1)
            ' Lines whose angles differ beyond a tolerance of 2 are not joined.
            If CADComponentMath.IsSameAngle(line0.Angle, line1.Angle, 2) = False Then Continue For
            arr(0) = line0.pt1
            arr(1) = line0.pt2
            arr(2) = line1.pt1
            arr(3) = line1.pt2
            ' After ordering, arr(0) and arr(3) are used as the outer ends and arr(1) and arr(2)
            ' as the facing inner ends.
            OrderClass.PtOrder2(arr, 2)
            ' The gap may be up to the size field plus 5. For example, with size 20 and inner ends
            ' (100,0) and (120,0), the distance 20 is within 25, so both lines end at (110,0).
            If ComponentMath.CalcDistance(arr(1), arr(2)) <= size + 5 Then
                Dim tmpPt As New PointDouble((arr(1).X + arr(2).X) * 0.5, (arr(1).Y + arr(2).Y) * 0.5)
                line0.pt1 = arr(0)
                line0.pt2 = tmpPt
                line1.pt1 = tmpPt
                line1.pt2 = arr(3)
                ' The edited shapes are stored back at both positions, so line1 can then be
                ' compared with the entry after it.
                list0(i) = line0
                list0(i + 1) = line1
            End If
        Next
    End Sub
    ''' <summary>
    ''' 联通梁的框线
    ''' </summary>
    ''' <param name="list"></param>
    ''' <param name="templist"></param>
    ''' <remarks></remarks>
    Private Sub ConnectJoinGirderLine(ByRef list As ArrayList, ByRef templist As ArrayList)
        ' If both lists are empty, neither list is merged.
        If list.Count = 0 AndAlso templist.Count = 0 Then Return
        ' Each list is sorted and merged on its own, so a line in list is never joined to a line
        ' in templist.
        OrderClass.GirderLineSort(list)
        OrderClass.GirderLineSort(templist)
        Dim i = 0
        ' After a merge i is not advanced, so the merged line can absorb the next one. For
        ' example, (0,0)-(10,0), (10,0)-(20,0) and (20,0)-(30,0) end up as one line (0,0)-(30,0).
        While i < list.Count - 1
            If TypeOf (list(i)) Is PublicClass.GirderLineShape = False OrElse TypeOf (list(i + 1)) Is PublicClass.GirderLineShape = False Then
                i = i + 1
                Continue While
            End If
            Dim line1 As PublicClass.GirderLineShape = list(i)
            Dim line2 As PublicClass.GirderLineShape = list(i + 1)
            If CADComponentMath.IsSameAngle(line1.Angle, line2.Angle, 2) = False Then
                i = i + 1
                Continue While
            End If
            Dim arr() As PointDouble = {line1.pt1, line1.pt2, line2.pt1, line2.pt2}
            OrderClass.PtOrder(arr, 2)
            ' The lines are merged only when the two inner ends coincide. A gap means the lines
            ' may belong to different girders.
            If ComponentMath.IsSamePoint(arr(1), arr(2)) Then
                ' The earlier line is removed, so the later line moves to index i and is rewritten
                ' to span the two outer ends, with a new line graphic.
                list.RemoveAt(i)
                line2.pt1 = arr(LBound(arr))
                line2.pt2 = arr(UBound(arr))
                line2.lineObj = LayerObjectClass.ConstructGraphy(arr(0), arr(UBound(arr)))
                list(i) = line2
            Else
                i = i + 1
            End If
        End While
        ' The same merge rule is applied to templist.
        i = 0
        While i < templist.Count - 1
            If TypeOf (templist(i)) Is PublicClass.GirderLineShape = False OrElse TypeOf (templist(i + 1)) Is PublicClass.GirderLineShape = False Then
                i = i + 1
                Continue While
            End If
            Dim line1 As PublicClass.GirderLineShape = templist(i)
            Dim line2 As PublicClass.GirderLineShape = templist(i + 1)
            If CADComponentMath.IsSameAngle(line1.Angle, line2.Angle, 2) = False Then
                i = i + 1
                Continue While
            End If
            '判断此两个线是否联通（也有可能这两条线是不同的梁的线，这样这两条线之间会间隔文本或非梁的线
            '如果联通，则将两条线合为一条线
            Dim arr() As PointDouble = {line1.pt1, line1.pt2, line2.pt1, line2.pt2}
            OrderClass.PtOrder(arr, 2)
            If ComponentMath.IsSamePoint(arr(1), arr(2)) Then
                templist.RemoveAt(i)
                line2.pt1 = arr(LBound(arr))
                line2.pt2 = arr(UBound(arr))
                line2.lineObj = LayerObjectClass.ConstructGraphy(arr(0), arr(UBound(arr)))
                templist(i) = line2
            Else
                i = i + 1
            End If
        End While
    End Sub
    ''' <summary>
    ''' 梁体排序
    ''' </summary>
    ''' <param name="girderList"></param>
    ''' <remarks></remarks>
    Private Sub OrderGirder(ByRef girderList As List(Of Girder))
        ' Sorts girders by the midpoint of the first shape in each girder's llist0. Every girder
        ' must have at least one shape there, and any shape that is not a line is treated as an
        ' arc.
        Dim pointTypes() As PointType = Nothing
        For Each gir As Girder In girderList
            Dim midPt As PointDouble
            If TypeOf gir.llist0(0) Is PublicClass.GirderLineShape Then
                Dim obj As PublicClass.GirderLineShape = gir.llist0(0)
                midPt = CADComponentMath.GetCenterPtByLine(obj.pt1, obj.pt2)
            Else
                Dim obj As PublicClass.GirderArcShape = gir.llist0(0)
                Dim objarc As ArcBlock = obj.arcobj
                Dim pt1 As New PointDouble
                Dim pt2 As New PointDouble
                ' For an arc, the midpoint is taken from the chord between its begin and end
                ' points, not from a point on the curve.
                objarc.GetBegEndPoint(pt1, pt2)
                midPt = CADComponentMath.GetCenterPtByLine(pt1, pt2)
            End If
            Dim pt As New PointType
            pt.X = midPt.X
            pt.Y = midPt.Y
            ' The girder is carried in Tag, so sorting the points also sorts the girders.
            pt.Tag = gir
            If pointTypes Is Nothing Then
                ReDim pointTypes(0)
                pointTypes(0) = pt
            Else
                ' The array grows by one slot for each girder, keeping the same order as
                ' girderList.
                ReDim Preserve pointTypes(pointTypes.Length)
                pointTypes(pointTypes.Length - 1) = pt
            End If
        Next
        If pointTypes Is Nothing Then Exit Sub
        ' The sorted points are written back, so girderList keeps its size and only its order
        ' changes.
        OrderClass.PtOrder(pointTypes)
        For i = 0 To pointTypes.Length - 1
            girderList(i) = pointTypes(i).Tag
        Next
    End Sub
    ''' <summary>
    ''' 获取圆弧状梁
    ''' </summary>
    ''' <param name="arccol"></param>
    ''' <remarks></remarks>
    Private Sub GetArcGirder(ByRef arccol As List(Of ArcGirder))
        ' Uses the shared arcShapes, minWidth and maxWidth fields, so paired arcs are removed from
        ' arcShapes itself.
        GetArcLastCol(arcShapes, arccol, minWidth, maxWidth)
    End Sub
    ''' <summary>
    ''' 取弧线列表中的弧梁信息
    ''' </summary>
    ''' <param name="col"></param>
    ''' <param name="arccol"></param>
    ''' <remarks></remarks>
    Private Sub GetArcLastCol(ByRef col As List(Of PublicClass.GirderArcShape), ByRef arccol As List(Of ArcGirder), ByVal minWidthWucha As Integer, ByVal maxWidthWucha As Integer)
        Dim arcshape As PublicClass.GirderArcShape = Nothing
        Dim arcObjShape As PublicClass.GirderArcShape = Nothing
        Dim ishave As Boolean = False
        Dim i As Integer = 0
        Dim pt1 As New PointDouble
        Dim pt2 As New PointDouble
        Dim pt1_0 As New PointDouble
        Dim pt2_0 As New PointDouble
        ' Each arc is paired with at most one later arc. After a pair is found, i is not advanced
        ' because removal shifts the next arc into slot i.
        While i <= col.Count - 1
            arcObjShape = col(i)
            arcObjShape.arcobj.GetBegEndPoint(pt1_0, pt2_0)
            Dim arcATmp As PointDouble = arcObjShape.OriginPt
            Dim arcARadis As Double = arcObjShape.Radius
            ' Full circles from each arc's centre and radius are used to test how the two centres
            ' lie relative to each other.
            Dim arcAObj0 As GraphicsBlock = LayerObjectClass.ConstructGraphy(arcATmp, arcARadis)
            ishave = False
            Dim ii As Integer = i + 1
            Dim arcBTmp As PointDouble
            Dim arcBRadis As Double
            While ii <= col.Count - 1
                arcshape = col(ii)
                arcshape.arcobj.GetBegEndPoint(pt1, pt2)
                arcBTmp = arcshape.OriginPt
                arcBRadis = arcshape.Radius
                Dim arcBObj0 As GraphicsBlock = LayerObjectClass.ConstructGraphy(arcBTmp, arcBRadis)
                Dim tmpLineObj As GraphicsBlock = LayerObjectClass.ConstructGraphy(arcATmp, arcBTmp)
                ' If the line between the two centres crosses either circle, the pair is skipped.
                ' Only arcs with nearly shared centres, such as concentric edges, go on.
                If LayerObjectClass.IsIntersection(tmpLineObj, arcAObj0) OrElse LayerObjectClass.IsIntersection(tmpLineObj, arcBObj0) Then
                    ii = ii + 1
                    Continue While
                End If
                Dim arcA_R As Integer = 0
                Dim arcB_R As Integer = 0
                Dim arcOriginPt As New PointDouble
                ' Both orders are tried. The centre used is the one belonging to the second
                ' argument of the successful call, because GetArcWidth measures from that arc's
                ' centre.
                If GetArcWidth(arcObjShape, arcshape, arcA_R, arcB_R) = True Then
                    arcOriginPt = arcBTmp
                ElseIf GetArcWidth(arcshape, arcObjShape, arcA_R, arcB_R) = True Then
                    arcOriginPt = arcATmp
                End If
                ' If neither order succeeds, both radii stay 0, the width is 0, and the pair is
                ' skipped.
                Dim width As Integer = Math.Abs(arcA_R - arcB_R)
                If width > 0 Then
                    ' In effect, a width from minWidthWucha - 1 to maxWidthWucha + 1 is accepted.
                    ' For example, with limits 200 and 600, radii 5000 and 5300 give width 300, so
                    ' an arc girder of radius 5150 is built.
                    If (width <= (maxWidthWucha + 1) OrElse width <= (maxWidthWucha - 1)) AndAlso (width >= (minWidthWucha + 1) OrElse width >= (minWidthWucha - 1)) Then
                        Dim tmparcShape As New PublicClass.GirderArcShape
                        With tmparcShape
                            .OriginPt = arcOriginPt
                            .Radius = (arcA_R + arcB_R) / 2
                        End With
                        Dim angleList As New List(Of Double)
                        angleList.Add(arcObjShape.StartAngle)
                        angleList.Add(arcObjShape.EndAngle)
                        angleList.Add(arcshape.StartAngle)
                        angleList.Add(arcshape.EndAngle)
                        ' The girder spans from the smallest to the largest of the four angles,
                        ' with no handling of spans that pass 360.
                        angleList.Sort()
                        ishave = True
                        Dim arcgir As New ArcGirder()
                        arcgir.originpt = tmparcShape.OriginPt
                        arcgir.startang = angleList(0)
                        arcgir.radius = tmparcShape.Radius
                        arcgir.endAng = angleList(angleList.Count - 1)
                        arcgir.lbz = New Lbz
                        arcgir.lbz.width = width
                        arcgir.lbz.higth = 10
                        arcgir.arcCenterObj = LayerObjectClass.ConstructGraphy1(tmparcShape.OriginPt, tmparcShape.Radius, angleList(0), angleList(angleList.Count - 1))
                        arcgir.arcObj1 = arcObjShape
                        arcgir.arcObj2 = arcshape
                        arccol.Add(arcgir)
                        ' The higher index ii is removed first, so index i still points at the
                        ' first arc of the pair.
                        col.RemoveAt(ii)
                        col.RemoveAt(i)
                    End If
                End If
                If ishave = True Then Exit While
                ii = ii + 1
            End While

            If ishave = True Then
            Else
                i = i + 1
            End If
        End While
    End Sub
    '获取两个弧之前投影的弧
    Public Function ArcProjectionArc(ByVal arc0 As PublicClass.GirderArcShape, ByVal arc1 As PublicClass.GirderArcShape, ByRef arc2 As PublicClass.GirderArcShape) As Boolean
        ' The two arcs must share a centre. IsArcAtArc is given arc0's centre and radius for both
        ' spans, so only the angular ranges are compared.
        If ComponentMath.IsSamePoint(arc0.OriginPt, arc1.OriginPt) = False Then Return False
        If ComponentMath.IsArcAtArc(arc0.OriginPt, arc0.Radius, arc0.StartAngle, arc0.EndAngle, arc0.OriginPt, arc0.Radius, arc1.StartAngle, arc1.EndAngle) = False Then
            Return False
        End If
        arc2 = New PublicClass.GirderArcShape
        arc2.OriginPt = arc0.OriginPt
        ' The result lies midway between the two radii, with angles filled in by GetMaxARC from
        ' both spans.
        arc2.Radius = (arc0.Radius + arc1.Radius) / 2
        CADComponentMath.GetMaxARC(arc0.StartAngle, arc0.EndAngle, arc1.StartAngle, arc1.EndAngle, arc2.StartAngle, arc2.EndAngle)
        Return True
    End Function
    ''' <summary>
    ''' Runs the same centre and angular test without building the result arc.
    ''' </summary>
    Public Function ArcProjectionArc(ByVal arc0 As PublicClass.GirderArcShape, ByVal arc1 As PublicClass.GirderArcShape) As Boolean
        If ComponentMath.IsSamePoint(arc0.OriginPt, arc1.OriginPt) = False Then Return False
        If ComponentMath.IsArcAtArc(arc0.OriginPt, arc0.Radius, arc0.StartAngle, arc0.EndAngle, arc0.OriginPt, arc0.Radius, arc1.StartAngle, arc1.EndAngle) = False Then
            Return False
        End If
        Return True
    End Function
    '计算弧形梁两圆弧的宽度
    Private Function GetArcWidth(ByVal arc0 As PublicClass.GirderArcShape, ByVal arc1 As PublicClass.GirderArcShape, ByRef r1 As Integer, ByRef r2 As Integer) As Boolean
        ' ObjB places arc1's angular span on arc0's circle, so ObjC is the angular overlap
        ' measured along arc0.
        Dim ObjA As GraphicsBlock = LayerObjectClass.ConstructGraphy1(arc0.OriginPt, arc0.Radius, arc0.StartAngle, arc0.EndAngle)
        Dim ObjB As GraphicsBlock = LayerObjectClass.ConstructGraphy1(arc0.OriginPt, arc0.Radius, arc1.StartAngle, arc1.EndAngle)
        Dim ObjC As GraphicsBlock = LayerObjectClass.GetCrossPartObj(ObjA, ObjB)
        ' The pair is rejected if the overlap is shorter than a third of both arc lengths. For
        ' example, with arcs of length 900 and 600, an overlap of 150 fails both limits (300 and
        ' 200) and is rejected.
        If ObjC Is Nothing OrElse (ObjC.CalcLen < arc0.arcobj.CalcLen / 3 AndAlso ObjC.CalcLen < arc1.arcobj.CalcLen / 3) Then Return False
        Dim arcAPt1 As New PointDouble
        Dim arcAPt2 As New PointDouble
        arc1.arcobj.GetBegEndPoint(arcAPt1, arcAPt2)
        Dim arcAOrigin As PointDouble = arc1.OriginPt
        ' Rays 100000 long are drawn from arc1's centre through each of its endpoints, to find
        ' where they cross arc0.
        Dim extendPt1 As PointDouble = ComponentMath.GetExtendPt(arcAOrigin, arcAPt1, 100000)
        Dim extendPt2 As PointDouble = ComponentMath.GetExtendPt(arcAOrigin, arcAPt2, 100000)
        Dim line0XObj As GraphicsBlock = LayerObjectClass.ConstructGraphy(arcAOrigin, extendPt1)
        Dim line1XObj As GraphicsBlock = LayerObjectClass.ConstructGraphy(arcAOrigin, extendPt2)
        If (LayerObjectClass.IsIntersection(line0XObj, arc0.arcobj)) Then
            Dim arcPts() As PointDouble = Nothing
            Dim objarc As CadLib.ArcBlock = arc0.arcobj
            ' Angles are converted as 360 minus the stored end and start angles, the same
            ' conversion GraphicsLbZAdd uses.
            Dim Ang0 As Double = 360 - objarc.EndAng
            Dim ang1 As Double = 360 - objarc.StartAng
            Dim objarcpt0 As New PointDouble
            Dim objarcpt1 As New PointDouble
            objarc.GetBegEndPoint(objarcpt0, objarcpt1)

            ComponentMath.GetArcLineIntersectPt(extendPt1, arcAOrigin, arc0.OriginPt, arc0.Radius, Ang0, ang1, arcPts)
            If arcPts Is Nothing OrElse arcPts.Length = 0 Then Return False
            Dim rtnPt As New PointDouble
            For i As Integer = 0 To arcPts.Length - 1
                ' A crossing point is kept if it lies on arc0 within tolerance 3, or within 2 of
                ' either of arc0's endpoints. The first such point wins.
                If (ComponentMath.IsINArc(arcPts(i), arc0.OriginPt, arc0.Radius, Ang0, ang1, 3) = False) AndAlso (CADComponentMath.IsSamePoint(arcPts(i), objarcpt0, 2) = False AndAlso CADComponentMath.IsSamePoint(arcPts(i), objarcpt1, 2) = False) Then Continue For
                rtnPt = arcPts(i)
                Exit For
            Next
            ' If the point still equals a freshly constructed PointDouble, no crossing was
            ' accepted.
            If rtnPt.Equals(New PointDouble) Then Return False
            ' r1 is the distance from arc1's centre out to arc0, and r2 is arc1's own radius. Both
            ' are stored as Integers, so the width the caller gets is in whole units.
            r1 = ComponentMath.CalcDistance(rtnPt, arcAOrigin)
            r2 = ComponentMath.CalcDistance(arcAPt1, arcAOrigin)
            Return True
        ElseIf (LayerObjectClass.IsIntersection(line1XObj, arc0.arcobj)) Then
            Dim arcPts() As PointDouble = Nothing
            Dim objarcpt0 As New PointDouble
            Dim objarcpt1 As New PointDouble
            arc0.arcobj.GetBegEndPoint(objarcpt0, objarcpt1)
            Dim Ang0 As Double = 360 - arc0.arcobj.EndAng
            Dim ang1 As Double = 360 - arc0.arcobj.StartAng
            ComponentMath.GetArcLineIntersectPt(extendPt2, arcAOrigin, arc0.OriginPt, arc0.Radius, Ang0, ang1, arcPts)
            If arcPts Is Nothing OrElse arcPts.Length = 0 Then Return False
            Dim rtnPt As New PointDouble
            For i As Integer = 0 To arcPts.Length - 1
                If (ComponentMath.IsINArc(arcPts(i), arc0.OriginPt, arc0.Radius, Ang0, ang1, 3) = False) AndAlso (CADComponentMath.IsSamePoint(arcPts(i), objarcpt0, 2) = False AndAlso CADComponentMath.IsSamePoint(arcPts(i), objarcpt1, 2) = False) Then Continue For
                rtnPt = arcPts(i)
                Exit For
            Next
            If rtnPt.Equals(New PointDouble) Then Return False
            r1 = ComponentMath.CalcDistance(rtnPt, arcAOrigin)
            r2 = ComponentMath.CalcDistance(arcAPt2, arcAOrigin)
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' 圆弧未标注出现的截面线
    ''' </summary>
    ''' <param name="arccol"></param>
    ''' <remarks></remarks>
    Private Sub ArcGirderSelectArcLastCol(ByRef arccol As List(Of ArcGirder))
        If arccol.Count = 0 Then Return
        For i = 0 To arccol.Count - 1
            Dim arcItem As ArcGirder = arccol(i)
            ' Every arc girder passed in gets a generated name made of a prefix and its width. The
            ' prefix is "T" when cptclass_name is "T" and "b" otherwise, so a width of 300 gives
            ' "b300".
            If cptclass_name = "T" Then
                arcItem.lbz.NonName = True
                arcItem.lbz.higth = 10
                arcItem.lbz.name = "T" & arcItem.lbz.width & ""
                arcItem.lbz.classname = cptclass_name
            Else
                arcItem.lbz.NonName = True
                arcItem.lbz.higth = 10
                arcItem.lbz.name = "b" & arcItem.lbz.width & ""
                arcItem.lbz.classname = cptclass_name
            End If
            ' The girders are added to ArcNoSizeCol but are not removed from arccol.
            ArcNoSizeCol.Add(arcItem)
        Next
    End Sub
    ''' <summary>
    ''' 将圆弧梁进行标注
    ''' </summary>
    ''' <param name="textcol"></param>
    ''' <param name="arccol"></param>
    ''' <remarks></remarks>
    Private Sub ArcGirderSelectLbz_x(ByRef textcol As List(Of Lbz), ByRef arccol As List(Of ArcGirder))
        If arccol.Count = 0 Then Return
        Dim ishave As Boolean = False
        Dim mindistance As Double
        Dim i = 0
        While i <= textcol.Count - 1
            Dim curLbz As Lbz = textcol(i)
            ' Only the last line in the label's LineList is used to find which arc the label
            ' points at.
            Dim linlist0 As GraphicsBlock = curLbz.LineList(curLbz.LineList.Count - 1)
            Dim pt1 As New PointDouble
            Dim pt2 As New PointDouble
            linlist0.GetBegEndPoint(pt1, pt2)
            ' Both ends are pushed 60 units outward along the line. pt2 is extended from the
            ' already moved pt1.
            pt1 = GraphicsMathLib.ComponentMath.GetExtendPt(pt2, pt1, 60)
            pt2 = GraphicsMathLib.ComponentMath.GetExtendPt(pt1, pt2, 60)
            ishave = False
            Dim ii = 0
            While ii <= arccol.Count - 1
                Dim arcObj As ArcGirder = arccol(ii)
                Dim tmpmindisA As Double = Math.Abs(GraphicsMathLib.ComponentMath.CalcDistance(pt1, arcObj.originpt) - arcObj.radius)
                Dim tmpmindisB As Double = Math.Abs(GraphicsMathLib.ComponentMath.CalcDistance(pt2, arcObj.originpt) - arcObj.radius)
                ' The end closer to the arc's circle is tested, and it must fall within the arc's
                ' span with tolerance 5. Each label attaches to the first arc in list order that
                ' passes, not to the nearest arc.
                If tmpmindisA < tmpmindisB Then
                    If CADComponentMath.PtIsOnThenArc(arcObj.originpt, arcObj.radius, arcObj.startang, arcObj.endAng, pt1, 5) = False Then
                        ii = ii + 1
                        Continue While
                    End If
                    mindistance = tmpmindisA
                Else
                    If CADComponentMath.PtIsOnThenArc(arcObj.originpt, arcObj.radius, arcObj.startang, arcObj.endAng, pt2, 5) = False Then
                        ii = ii + 1
                        Continue While
                    End If
                    mindistance = tmpmindisB
                End If

                ' The label is accepted if its end is closer to the circle than the arc's measured
                ' width. For example, with width 300, an end 120 off the circle qualifies.
                If mindistance < arcObj.lbz.width Then
                    ' A full label replaces the arc's lbz and sets bn to True.
                    If curLbz.isOnlyName = False Then
                        arcObj.lbz = curLbz
                        arcObj.bn = True
                        arcObj.mainGirder = True
                        arcLastcol.Add(arcObj)
                        arccol.RemoveAt(ii)
                        ishave = True
                    Else
                        '仅仅只有说明
                        If curLbz.widths IsNot Nothing Then
                            ' For a name-only label, the first listed width within 2 of the
                            ' measured width is chosen. For example, with measured width 300 and
                            ' widths {250, 301}, 301 is used. higths must have at least as many
                            ' entries as widths.
                            For m = 0 To curLbz.widths.Length - 1
                                If Math.Abs(curLbz.widths(m) - arcObj.lbz.width) < 2 Then
                                    curLbz.width = curLbz.widths(m)
                                    curLbz.higth = curLbz.higths(m)

                                    arcObj.lbz = curLbz
                                    arcObj.bn = True
                                    arcObj.mainGirder = True
                                    arcLastcol.Add(arcObj)
                                    arccol.RemoveAt(ii)
                                    ishave = True
                                    Exit For
                                End If
                            Next
                            ' If no listed width matches, the first width and height are used and
                            ' bn is False.
                            If ishave = False Then
                                curLbz.width = curLbz.widths(0)
                                curLbz.higth = curLbz.higths(0)

                                arcObj.lbz = curLbz
                                arcObj.bn = False
                                arcObj.mainGirder = True
                                arcLastcol.Add(arcObj)
                                arccol.RemoveAt(ii)
                                ishave = True
                            End If
                        Else
                            ' Without a widths list, the arc's measured width and a height of 10
                            ' are used, and bn is False.
                            curLbz.width = arcObj.lbz.width
                            curLbz.higth = 10

                            arcObj.lbz = curLbz
                            arcObj.bn = False
                            arcObj.mainGirder = True
                            arcLastcol.Add(arcObj)
                            arccol.RemoveAt(ii)
                            ishave = True
                        End If

                    End If

                End If
                If ishave = True Then Exit While
                ii = ii + 1
            End While
            ' A matched label is removed and i stays the same. An unmatched label is kept and the
            ' loop moves on.
            If ishave = True Then
                textcol.RemoveAt(i)
            Else
                i = i + 1
            End If
        End While
    End Sub
    ''' <summary>
    ''' Sorts a graphic into lbzlineList or lbzArcList. Union blocks are opened recursively, and
    ''' other graphic types are ignored.
    ''' </summary>
    Private Sub GraphicsLbZAdd(ByVal obj As GraphicsBlock)
        Dim shape As PublicClass.GirderLineShape
        If TypeOf obj Is PolyLineBlock Then
            shape = New PublicClass.GirderLineShape
            ' Only the first two vertices of a polyline are used as the line's ends.
            shape.pt1 = CType(obj, PolyLineBlock).ps(0)
            shape.pt2 = CType(obj, PolyLineBlock).ps(1)
            shape.Angle = ComponentMath.GetLineAngle(shape.pt1, shape.pt2)
            shape.lineObj = obj
            lbzlineList.Add(shape)
        ElseIf TypeOf obj Is ArcBlock Then
            Dim arcshp As New PublicClass.GirderArcShape
            ' The arc's centre and radius are derived from its bounding rectangle, and its angles
            ' use the 360-minus conversion.
            arcshp.OriginPt = ComponentMath.GetOriginPtByMbr(obj.DblMbr)
            arcshp.Radius = ComponentMath.GetRadiusByMbr(obj.DblMbr)
            arcshp.StartAngle = 360 - CType(obj, ArcBlock).EndAng
            arcshp.EndAngle = 360 - CType(obj, ArcBlock).StartAng
            arcshp.arcobj = obj
            lbzArcList.Add(arcshp)
        ElseIf TypeOf obj Is UnionBlock Then
            ' Union members are indexed from 1 to Count.
            For g As Integer = 1 To CType(obj, UnionBlock).data.Count
                GraphicsLbZAdd(CType(obj, UnionBlock).data(g))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Text goes to NameIsTrue as a ComText, and everything else goes to GraphicsLbZAdd.
    ''' </summary>
    Private Sub LbzAnalysis(ByVal ele As GraphicsBlock)
        Dim obj As GraphicsBlock = ele
        If TypeOf (obj) Is TextObjectBlock = False Then
            GraphicsLbZAdd(obj)
        Else
            Dim com As TextObjectBlock = CType(obj, TextObjectBlock)
            Dim textinfo As New ComText
            Dim Pt1 As New PointDouble(com.X, com.Y)
            textinfo.fid = 1
            textinfo.str = com.TextStr
            textinfo.angle = com.Angle
            textinfo.MBR = com.MBR
            ' Both the text's middle point and its insertion point are recorded.
            textinfo.mbrpt = CADCommTextClass.GetTextMidPt(com)
            textinfo.pt = New PointDouble(CType(obj, TextObjectBlock).X, CType(obj, TextObjectBlock).Y)
            textinfo.textObj = obj
            NameIsTrue(textinfo)
        End If
    End Sub
End Class
