' Sorts girders and girder edge lines into those that belong to the strip between two boundary
' polylines (line1 and line2) and those that do not. A candidate is accepted when it runs along a
' boundary, crosses a boundary at an allowed angle, or reaches an intermediate support. Most
' methods move accepted items from an input list into an output list, walking backwards so
' removals do not skip entries. GetGirderLine also deletes accepted lines from the shared
' LineQuadTree so they cannot be found again. The distance tests use the class fields size,
' minWidth and maxWidth. Several methods cast both boundaries to PolyLineBlock and use only their
' first two vertices.
Imports System.Drawing
Imports CadLib
Imports GraphicsMathLib
Imports PublicClass
Imports RebarChange.BorderClass
Imports RebarChange.CADCommGraphyClass
Imports RebarChange.CADComponentMath
Imports RebarChange.CADComponentStringMath


Partial Public Class ComGirderChangeClass

    ''' <summary>
    ''' 根据名称来获取梁，一般获取big和small梁
    ''' </summary>
    ''' <param name="girderList"></param>
    ''' <param name="line1"></param>
    ''' <param name="line2"></param>
    ''' <param name="newGirders"></param>
    ''' <param name="interSupportList">支座集合</param>
    Private Sub GetGirderByNameGirder(girderList As List(Of Girder), line1 As GraphicsBlock, line2 As GraphicsBlock,
                                      newGirders As List(Of Girder), interSupportList As List(Of SupportClass))
        ' An empty candidate list leaves newGirders unchanged.
        If girderList.Count = 0 Then
            Return
        End If
        '需要对上下边线排序，之所要排序，是因为结构线有可能是斜的，判断钢筋是否在下结构线上是从钢筋的下点卡
        Dim pt1, pt2 As PointDouble
        ' line1 and line2 must be PolyLineBlock objects with at least two vertices, or the casts
        ' and ps(1) fail; any later vertices are ignored.
        GetLocationLeftAndRight(CType(line1, PolyLineBlock).ps(0), CType(line1, PolyLineBlock).ps(1), pt1, pt2)
        Dim pt3, pt4 As PointDouble
        GetLocationLeftAndRight(CType(line2, PolyLineBlock).ps(0), CType(line2, PolyLineBlock).ps(1), pt3, pt4)
        ' Only line1's direction is measured, so every parallel test in the loop compares against
        ' line1 alone.
        Dim dblLineAngle As Double = ComponentMath.GetLineAngle(pt1, pt2)

        ' The loop runs backwards so that RemoveAt(i) does not shift girders that have not been
        ' visited yet.
        For i As Integer = girderList.Count - 1 To 0 Step -1
            Dim girder As Girder = girderList(i)
            Dim girderLine1 As GirderLineShape = New GirderLineShape
            Dim girderLine2 As GirderLineShape = New GirderLineShape
            Dim gLine1, gLine2 As GraphicsBlock
            gLine1 = Nothing
            gLine2 = Nothing
            Dim girderAngle As Double
            Dim pt5, pt6, pt7, pt8 As New PointDouble
            ' Only the first shape in llist0 and llist1 is examined; later segments of a
            ' multi-segment edge play no part in the decision.
            If TypeOf (girder.llist0(0)) Is GirderLineShape Then
                girderLine1 = CType(girder.llist0(0), GirderLineShape)
                girderLine2 = CType(girder.llist1(0), GirderLineShape)
                gLine1 = girderLine1.lineObj
                gLine2 = girderLine2.lineObj
                girderAngle = girderLine1.Angle
            ElseIf TypeOf (girder.llist0(0)) Is GirderArcShape Then
                ' An arc edge is replaced by the straight chord between its end points, and the
                ' chord's angle stands in for the girder angle.
                gLine1 = CType(girder.llist0(0), GirderArcShape).arcobj
                gLine2 = CType(girder.llist1(0), GirderArcShape).arcobj
                gLine1.GetBegEndPoint(pt5, pt6)
                gLine2.GetBegEndPoint(pt7, pt8)
                girderLine1.Pt1 = pt5
                girderLine1.pt2 = pt6

                girderLine2.Pt1 = pt7
                girderLine2.pt2 = pt8
                gLine1 = LayerObjectClass.ConstructGraphy(pt5, pt6)
                gLine2 = LayerObjectClass.ConstructGraphy(pt7, pt8)
                Dim angle As Double = ComponentMath.GetLineAngle(pt5, pt6)
                girderAngle = angle
            End If
            ' IsSameAngle is given a tolerance of 2, so slightly skewed girders still count as
            ' parallel to the boundary.
            Dim isAngleParal As Boolean = IsSameAngle(dblLineAngle, girderAngle, 2)

            '两根大梁边线必须同时满足不相交，并且在同一侧的条件才放入到候选钢筋中
            If (isAngleParal AndAlso SectionStagger(line1, line2, gLine1, gLine2)) OrElse '大梁与边线同方向时，必须同时满足不相交，并且在同一侧的条件才放入到候选钢筋中
                    Not (Not AccordAngleRange(line1, gLine1) AndAlso Not AccordAngleRange(line1, gLine2) AndAlso
                     Not AccordAngleRange(line2, gLine1)) OrElse
                    AccordAngleRange(line2, gLine2) Then  '边线有可能和梁相交，在边线上布领导线的情况下
                '满足其中一条边在列间支座内，不满足另外一条柱在列间支座内，暂时满足这种情况，
                '大梁与边线同方向时，钢筋被支座有部分包含时，不算是同一侧
                If Not (Not GetGirderLineByConnectingDistance(girderLine1.Pt1, girderLine1.pt2, pt1, pt2) AndAlso
                        Not GetGirderLineByConnectingDistance(girderLine1.Pt1, girderLine1.pt2, pt3, pt4) AndAlso
                        Not GetGirderLineByConnectingDistance(girderLine2.Pt1, girderLine2.pt2, pt1, pt2)) OrElse
                        GetGirderLineByConnectingDistance(girderLine2.Pt1, girderLine2.pt2, pt3, pt4) Then
                    newGirders.Add(girder)  '放入到候选的钢筋中
                    girderList.RemoveAt(i)  '从集合中删除
                ElseIf GetGirderLineByInterSupport(interSupportList, girderLine1.lineObj) OrElse GetGirderLineByInterSupport(interSupportList, girderLine2.lineObj) Then
                    newGirders.Add(girder)  '放入到候选的钢筋中
                    girderList.RemoveAt(i)  '从集合中删除
                Else
                    Continue For
                End If
            Else
                Continue For
            End If
        Next
    End Sub
    ''' <summary>
    ''' 获取组合钢筋的数据
    ''' </summary>
    ''' <param name="line1"></param>
    ''' <param name="line2"></param>
    ''' <param name="girder"></param>
    ''' <param name="girderGroups"></param>
    ''' <param name="newGirders"></param>
    Private Sub GetGirderGroupData(line1 As GraphicsBlock, line2 As GraphicsBlock, girder As Girder,
                                   girderGroups As List(Of List(Of GirderLineShape)), newGirders As List(Of Girder))
        Dim pt1, pt2, pt3, pt4 As PointDouble
        line1.GetBegEndPoint(pt1, pt2)
        line2.GetBegEndPoint(pt3, pt4)
        Dim lineAngle As Double = ComponentMath.GetLineAngle(pt1, pt2)
        ' The middle line between the two boundaries is used for comparison with the middle line
        ' of each candidate pair.
        Dim centerLine As PolyLineBlock = CADCommGraphyClass.GetCenterLine(pt1, pt2, pt3, pt4)
        ' lineLen is the gap between the boundaries, and it is the target width for pairs that are
        ' not parallel to the boundary.
        Dim lineLen As Double = ComponentMath.GetTwoObjDist(line1, line2)
        For Each girderGroup As List(Of GirderLineShape) In girderGroups
            ' One new non-main girder is built per group, but it is added only if a pair of edges
            ' is chosen from that group.
            Dim newGirder As New Girder
            newGirder.lbz = girder.lbz
            newGirder.mainGirder = False    '由边线生成的非正规钢筋，设置成小梁
            Dim minDist As Double = Double.MaxValue '判断梁的所在位置是否相同
            Dim minLenDev As Double = Double.MaxValue
            Dim minIndex1 As Integer = 0
            Dim minIndex2 As Integer = 0

            ' Every unordered pair is visited once with i > j. For a group of three lines the
            ' order is (2,1), (2,0), (1,0).
            For i As Integer = girderGroup.Count - 1 To 0 Step -1

                Dim joinGirderLine1 As GirderLineShape = girderGroup(i)

                For j As Integer = i - 1 To 0 Step -1
                    Dim joinGirderLine2 As GirderLineShape = girderGroup(j)
                    Dim centerLine2 As PolyLineBlock = CADCommGraphyClass.GetCenterLine(joinGirderLine1.Pt1, joinGirderLine1.pt2, joinGirderLine2.Pt1, joinGirderLine2.pt2)
                    '判断两个线段中心的距离是否满足，不在梁间距留头范围类，不做处理
                    Dim twoObjDist As Double = ComponentMath.GetTwoObjDist(joinGirderLine1.lineObj, joinGirderLine2.lineObj)
                    ' Spacing must lie between minWidth - 2 and maxWidth + 2. With minWidth 200
                    ' and maxWidth 600, 198 to 602 passes and 197 is skipped.
                    If twoObjDist > maxWidth + 2 OrElse twoObjDist < minWidth - 2 Then
                        Continue For
                    End If

                    ' A parallel straight pair is ranked by how close its middle line is to the
                    ' boundaries' middle line. Any other pair is ranked by how well its spacing
                    ' matches the boundary gap.
                    If TypeOf (line1) Is PolyLineBlock AndAlso TypeOf (joinGirderLine1.lineObj) Is PolyLineBlock AndAlso
                        IsSameAngle(lineAngle, joinGirderLine1.Angle, 2) Then    '判断当前小梁与边线的平行情况
                        Dim centerAngleDev As Double = ComponentMath.GetTwoObjDist(centerLine, centerLine2)
                        '满足两个梁都在边线之间，并且不相同的情况下
                        Dim secStaggerResult As Boolean = SectionStagger(line1, line2, joinGirderLine1.lineObj, joinGirderLine2.lineObj)
                        ' A parallel pair whose edges are not staggered against the boundaries is
                        ' rejected, however close its centre is.
                        If Not secStaggerResult Then
                            Continue For
                        End If
                        ' Because the comparison is strict, the first pair visited keeps a tie on
                        ' centre distance.
                        If centerAngleDev < minDist Then
                            minDist = centerAngleDev    '赋值最小所在位置
                        Else
                            Continue For
                        End If
                    Else
                        '判断长度的偏差
                        Dim lenDev = Math.Abs(lineLen - twoObjDist)
                        ' Because this comparison uses <=, a later pair, which has lower indices,
                        ' takes over a tie on spacing error.
                        If lenDev <= minLenDev Then
                            minLenDev = Math.Abs(lineLen - twoObjDist)  '赋值最小的长度偏差
                        Else
                            Continue For
                        End If
                    End If

                    ' minDist and minLenDev are tracked separately, but both branches write the
                    ' same indices, so the last pair that improves either measure is the one kept.
                    minIndex1 = i
                    minIndex2 = j
                Next
            Next

            ' A chosen pair always has i >= 1 because j < i, so minIndex1 = 0 means that no pair
            ' passed.
            If minIndex1 <> 0 Then
                Dim joinGirderLine1 As GirderLineShape = girderGroup(minIndex1)
                Dim joinGirderLine2 As GirderLineShape = girderGroup(minIndex2)
                newGirder.llist0.Add(joinGirderLine1)
                newGirder.llist1.Add(joinGirderLine2)
                ' minIndex1 is larger than minIndex2, so removing it first leaves minIndex2
                ' pointing at the right line. The chosen lines cannot be paired again.
                girderGroup.RemoveAt(minIndex1) '一次将所有的抓取完，各个小梁不能重复存在
                girderGroup.RemoveAt(minIndex2)
                newGirders.Add(newGirder)
            End If
        Next
        ' Groups emptied by pairing are dropped afterwards, in a separate backward loop, because
        ' girderGroups cannot change inside its For Each. Groups with a single leftover line
        ' remain.
        For i As Integer = girderGroups.Count - 1 To 0 Step -1

            Dim girderGroup As List(Of GirderLineShape) = girderGroups(i)
            If girderGroup.Count <= 0 Then
                girderGroups.RemoveAt(i)
            End If
        Next
    End Sub
    ''' <summary>
    ''' 获取得到梁所在的梁线
    ''' </summary>
    ''' <param name="lineShapeList"></param>
    ''' <param name="line1"></param>
    ''' <param name="line2"></param>
    ''' <param name="girderLines">得到的梁线数据</param>
    ''' <param name="interSupportList">与线相连的支座集合</param>
    Private Sub GetGirderLine(ByRef lineShapeList As List(Of List(Of GirderLineShape)), line1 As GraphicsBlock,
                              line2 As GraphicsBlock, ByRef girderLines As List(Of GirderLineShape),
                              interSupportList As List(Of SupportClass))

        '需要对上下边线排序，之所要排序，是因为结构线有可能是斜的，判断钢筋是否在下结构线上是从钢筋的下点卡
        Dim pt1, pt2 As PointDouble
        ' As elsewhere, both boundaries must be PolyLineBlock objects, and only their first two
        ' vertices are ordered and used.
        GetLocationLeftAndRight(CType(line1, PolyLineBlock).ps(0), CType(line1, PolyLineBlock).ps(1), pt1, pt2)
        Dim pt3, pt4 As PointDouble
        GetLocationLeftAndRight(CType(line2, PolyLineBlock).ps(0), CType(line2, PolyLineBlock).ps(1), pt3, pt4)
        Dim dblLineAngle As Double = ComponentMath.GetLineAngle(pt1, pt2)

        Dim addIdList As New List(Of Integer)
        ' The search box extends each boundary's extent by size + 10. That is slightly wider than
        ' the size + 5 accepted by GetGirderLineByConnectingDistance, so near lines fall inside
        ' it.
        addIdList.AddRange(LineQuadTree.GetIdListByMBR(ExtenMBR(line1.DblMbr, size + 10)))
        addIdList.AddRange(LineQuadTree.GetIdListByMBR(ExtenMBR(line2.DblMbr, size + 10)))
        For Each interSupport As SupportClass In interSupportList
            ' Lines near intermediate supports are also collected, using a fixed margin of 200
            ' around each support's extent.
            addIdList.AddRange(LineQuadTree.GetIdListByMBR(ExtenMBR(interSupport.SupportGrap.DblMbr, 200)))
        Next
        If addIdList Is Nothing OrElse addIdList.Count = 0 Then
            Exit Sub
        End If
        '去除重复的集合
        addIdList = addIdList.Distinct.ToList
        For i As Integer = addIdList.Count - 1 To 0 Step -1
            Dim girderLineId As Integer = addIdList(i)
            Dim girderLine As GraphicsBlock = LineQuadTree.GetGraphyById(girderLineId)
            ' An id whose graphic is no longer in the tree is skipped.
            If girderLine Is Nothing Then
                Continue For
            End If
            Dim girderPt1, girderPt2 As PointDouble
            girderLine.GetBegEndPoint(girderPt1, girderPt2)
            Dim girderAngle As Double = ComponentMath.GetLineAngle(girderPt1, girderPt2)
            ' A line parallel to the boundary is accepted when it lies within size + 5 of either
            ' boundary segment or touches a support.
            If IsSameAngle(dblLineAngle, girderAngle, 2) Then
                '满足其中一条边在列间支座内，不满足另外一条柱在列间支座内，暂时满足这种情况，
                If GetGirderLineByConnectingDistance(girderPt1, girderPt2, pt1, pt2) OrElse
                    GetGirderLineByConnectingDistance(girderPt1, girderPt2, pt3, pt4) OrElse
                    GetGirderLineByInterSupport(interSupportList, girderLine) Then
                    Dim girderLineShape = GetGirderLineShape(girderLine)
                    girderLines.Add(girderLineShape)
                    ' An accepted line is removed from LineQuadTree so that later searches cannot
                    ' return it again.
                    LineQuadTree.DeleteObj(girderLineId)
                Else
                    Continue For
                End If
            ElseIf GetGirderLineByConnectingDistance(girderPt1, girderPt2, pt1, pt2) OrElse
                        GetGirderLineByConnectingDistance(girderPt1, girderPt2, pt3, pt4) OrElse
                        GetGirderLineByInterSupport(interSupportList, girderLine) Then
                If AccordAngleRange(line1, girderLine) OrElse AccordAngleRange(line2, girderLine) Then
                    Dim girderLineShape = GetGirderLineShape(girderLine)
                    girderLines.Add(girderLineShape)
                    LineQuadTree.DeleteObj(girderLineId)
                Else
                    Continue For
                End If
            Else
                Continue For '上面都不满足时，做下一个判断
            End If
        Next
    End Sub
    ''' <summary>
    ''' 判断穿过了梁中心线，主要是判断是否是基础梁的钢筋
    ''' </summary>
    ''' <param name="line1"></param>
    ''' <param name="line2"></param>
    ''' <returns></returns>
    Private Function InterPtOnCenterLine(line1 As GraphicsBlock, line2 As GraphicsBlock) As Boolean
        Dim girderPt1, girderPt2 As PointDouble
        ' line2 is treated as the finite girder segment, while line1 is the line that gets
        ' extended across it.
        line2.GetBegEndPoint(girderPt1, girderPt2)
        Dim pt3, pt4 As PointDouble
        line1.GetBegEndPoint(pt3, pt4)
        Dim girderLine As GraphicsBlock = LayerObjectClass.ConstructGraphy(girderPt1, girderPt2)
        Dim girderLine1 As GraphicsBlock = LayerObjectClass.ConstructGraphy(pt3, pt4)
        ' line1 is extended by 100000 so that it reaches the girder segment wherever that lies in
        ' the drawing.
        Dim girderLine2 As GraphicsBlock = LayerObjectClass.GetExtendLineArc(line1, 100000)
        Dim intersectPtList As List(Of PointDouble) = GetPtByIntersect(girderLine2, girderLine) '取与梁直接相交的

        If intersectPtList IsNot Nothing AndAlso intersectPtList.Count > 0 Then
            ' Only the first intersection point is checked.
            Dim intersectPt As PointDouble = intersectPtList(0)
            If ComponentMath.IsOnSect(intersectPt, girderPt1, girderPt2) Then
                Dim len1 As Double = ComponentMath.CalcDistance(girderPt1, intersectPt)
                Dim len2 As Double = ComponentMath.CalcDistance(girderPt2, intersectPt)
                '相交的位置如果距离端头足够远，视为相交
                If len1 > girderLine.CalcLen / 4 AndAlso len2 > girderLine.CalcLen / 4 Then
                    Return True
                End If
            End If
            Return False
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' 获取梁的外框和中心线
    ''' </summary>
    ''' <param name="girder"></param>
    ''' <param name="centerLine">中心线</param>
    ''' <param name="line1"></param>
    ''' <param name="line2"></param>
    Private Sub GetGirderGrap(girder As Girder, ByRef centerLine As GraphicsBlock, ByRef line1 As GraphicsBlock, ByRef line2 As GraphicsBlock)
        ' A straight girder gets its edges and centre line by rebuilding them from its edge
        ' shapes; an arc girder uses its stored arcs and geometry.
        If Not girder.isArcGirder Then
            '如果是直线的梁
            Dim topLineList As New List(Of GraphicsBlock)
            Dim downLineList As New List(Of GraphicsBlock)
            ' The edges are rebuilt as new straight graphics from each shape's Pt1 and pt2, so the
            ' merging below leaves the girder's own shapes unchanged.
            For i As Integer = girder.llist0.Count - 1 To 0 Step -1
                Dim girderLine As GirderLineShape = girder.llist0(i)
                Dim lineObj As GraphicsBlock = LayerObjectClass.ConstructGraphy(girderLine.Pt1, girderLine.pt2)
                topLineList.Add(lineObj)
            Next
            For i As Integer = girder.llist1.Count - 1 To 0 Step -1
                Dim girderLine As GirderLineShape = girder.llist1(i)
                Dim lineObj As GraphicsBlock = LayerObjectClass.ConstructGraphy(girderLine.Pt1, girderLine.pt2)
                downLineList.Add(lineObj)
            Next
            '连线梁
            LianTongGirder2(topLineList)
            LianTongGirder2(downLineList)
            ConnectJoinGirderLine(topLineList, downLineList)
            line1 = topLineList(0)
            line2 = downLineList(0)

            Dim girderPt1, girderPt2 As PointDouble
            line1.GetBegEndPoint(girderPt1, girderPt2)
            Dim girderPt3, girderPt4 As PointDouble
            line2.GetBegEndPoint(girderPt3, girderPt4)
            ' PtOrder puts each edge's end points into a consistent order before the centre line
            ' is derived.
            OrderClass.PtOrder(girderPt1, girderPt2)
            OrderClass.PtOrder(girderPt3, girderPt4)
            Dim girdePts(3) As PointDouble
            girdePts(0) = girderPt1
            girdePts(1) = girderPt2
            girdePts(2) = girderPt3
            girdePts(3) = girderPt4
            ' lineLen is the distance from the first point of edge 1 to the point that
            ' NormalLineInterSect returns for it on edge 2, which is the girder width for parallel
            ' edges.
            Dim lineLen As Double = ComponentMath.CalcDistance(ComponentMath.NormalLineInterSect(girdePts(0), girdePts(2), girdePts(3)), girdePts(0))
            ' Both edges are passed to MoveByCross with half the width, and a point on the other
            ' edge marks the side. CInt rounds to the nearest even number, so a width of 301 gives
            ' 150.5, which becomes 150.
            ComponentMath.MoveByCross(girdePts(0), girdePts(1), CInt(lineLen / 2), girdePts(2))
            ComponentMath.MoveByCross(girdePts(2), girdePts(3), CInt(lineLen / 2), girdePts(0))
            ' After the four points are ordered, points 0 and 3 give the ends of the centre line.
            OrderClass.PtOrder(girdePts, 2)
            centerLine = LayerObjectClass.ConstructGraphy(girdePts(0), girdePts(3))
        Else
            '如果是弧形的梁
            line1 = CType(girder.llist0(0), GirderArcShape).arcobj
            line2 = CType(girder.llist1(0), GirderArcShape).arcobj
            ' The arc centre line is rebuilt from the stored centre, radius and start and end
            ' angles rather than from the edge arcs.
            centerLine = LayerObjectClass.ConstructGraphy1(girder.originpt, girder.radius, girder.startang, girder.endAng)
        End If
    End Sub
    ''' <summary>
    ''' 获取弧形的梁
    ''' </summary>
    ''' <param name="arcGirderList"></param>
    ''' <param name="line1"></param>
    ''' <param name="line2"></param>
    ''' <param name="girderArcList"></param>
    ''' <param name="interSupportList"></param>
    Private Sub GetArcGirderLine(ByRef arcGirderList As List(Of ArcGirder), line1 As GraphicsBlock,
                                 line2 As GraphicsBlock, ByRef girderArcList As List(Of ArcGirder),
                                 interSupportList As List(Of SupportClass))


        Dim pt1, pt2 As PointDouble
        ' Both boundaries must be PolyLineBlock objects, since their first two vertices are cast
        ' and ordered.
        GetLocationLeftAndRight(CType(line1, PolyLineBlock).ps(0), CType(line1, PolyLineBlock).ps(1), pt1, pt2)
        Dim pt3, pt4 As PointDouble
        GetLocationLeftAndRight(CType(line2, PolyLineBlock).ps(0), CType(line2, PolyLineBlock).ps(1), pt3, pt4)


        ' The loop runs backwards, and arcGirderList.Remove deletes the first entry equal to the
        ' current girder, which is normally the entry at i.
        For i As Integer = arcGirderList.Count - 1 To 0 Step -1
            Dim arcGirder As ArcGirder = arcGirderList(i)
            Dim girderArcObj1 As ArcBlock = arcGirder.arcObj1.arcobj
            Dim girderArcObj2 As ArcBlock = arcGirder.arcObj2.arcobj
            Dim girderPt1, girderPt2, girderPt3, girderPt4 As PointDouble

            girderArcObj1.GetBegEndPoint(girderPt1, girderPt2)
            girderArcObj2.GetBegEndPoint(girderPt3, girderPt4)

            Dim girderLine1 As New GirderLineShape
            girderLine1.Pt1 = girderPt1
            girderLine1.pt2 = girderPt2
            Dim girderLine2 As New GirderLineShape
            girderLine2.Pt1 = girderPt3
            girderLine2.pt2 = girderPt4

            Dim girderObjLine1 As GraphicsBlock = LayerObjectClass.ConstructGraphy(girderPt1, girderPt2)
            Dim girderObjLine2 As GraphicsBlock = LayerObjectClass.ConstructGraphy(girderPt3, girderPt4)

            ' Both parts must hold. At least one arc must pass AccordAngleRange against a
            ' boundary, and at least one arc chord must lie within size + 5 of a boundary segment,
            ' or the support check must pass.
            If (AccordAngleRange(line1, girderArcObj1) OrElse AccordAngleRange(line1, girderArcObj2) OrElse AccordAngleRange(line2, girderArcObj1) OrElse AccordAngleRange(line2, girderArcObj2)) _
                AndAlso (GetGirderLineByConnectingDistance(girderLine1.Pt1, girderLine1.pt2, pt1, pt2) OrElse
                        GetGirderLineByConnectingDistance(girderLine1.Pt1, girderLine1.pt2, pt3, pt4) OrElse
                        GetGirderLineByConnectingDistance(girderLine2.Pt1, girderLine2.pt2, pt1, pt2) OrElse
                        GetGirderLineByConnectingDistance(girderLine2.Pt1, girderLine2.pt2, pt3, pt4) OrElse
                        GetGirderLineByInterSupport(interSupportList, girderLine2.lineObj)) Then
                girderArcList.Add(arcGirder)
                arcGirderList.Remove(arcGirder)
            Else
                Continue For
            End If
        Next
    End Sub
    ''' <summary>
    ''' 获取梁线与要布置线的连通情况
    ''' </summary>
    ''' <param name="pt3"></param>
    ''' <param name="pt4"></param>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    Private Function GetGirderLineByConnectingDistance(pt3 As PointDouble, pt4 As PointDouble, pt1 As PointDouble, pt2 As PointDouble) As Boolean
        ' The shortest distance between the two segments is compared with size + 5. With size 20
        ' the limit is 25, so 24.9 passes and 25.1 fails.
        Dim dist As Double = ComponentMath.GetSectToSectMinLen(pt3, pt4, pt1, pt2)
        If dist <= size + 5 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' 判断两条线是否错开
    ''' </summary>
    ''' <param name="line1"></param>
    ''' <param name="line2"></param>
    ''' <param name="girderline1"></param>
    ''' <param name="girderline2"></param>
    ''' <returns></returns>
    Private Function SectionStagger(line1 As GraphicsBlock, line2 As GraphicsBlock, girderline1 As GraphicsBlock, girderline2 As GraphicsBlock) As Boolean

        Dim polyLinePt1, polyLinePt2, polyLinePt3, polyLinePt4 As PointDouble
        ' The stagger test works only on straight polylines; any other boundary type returns
        ' False.
        If TypeOf (line1) Is PolyLineBlock AndAlso TypeOf (line2) Is PolyLineBlock Then
            GetLocationLeftAndRight(CType(line1, PolyLineBlock).ps(0), CType(line1, PolyLineBlock).ps(1), polyLinePt1, polyLinePt2)
            GetLocationLeftAndRight(CType(line2, PolyLineBlock).ps(0), CType(line2, PolyLineBlock).ps(1), polyLinePt3, polyLinePt4)
        Else
            Return False
        End If
        ' Each boundary end point is projected onto the other boundary line, giving two connecting
        ' segments across the strip.
        Dim pt1 As PointDouble = ComponentMath.NormalLineInterSect(polyLinePt2, polyLinePt3, polyLinePt4)
        Dim pt2 As PointDouble = ComponentMath.NormalLineInterSect(polyLinePt1, polyLinePt3, polyLinePt4)

        Dim girderline1Pt1, girderline1Pt2, girderline2Pt1, girderline2Pt2 As PointDouble
        ' Both girder edges must also be PolyLineBlock objects, and they get connecting segments
        ' built in the same way.
        If TypeOf (girderline1) Is PolyLineBlock AndAlso TypeOf (girderline2) Is PolyLineBlock Then
            GetLocationLeftAndRight(CType(girderline1, PolyLineBlock).ps(0), CType(girderline1, PolyLineBlock).ps(1), girderline1Pt1, girderline1Pt2)
            GetLocationLeftAndRight(CType(girderline2, PolyLineBlock).ps(0), CType(girderline2, PolyLineBlock).ps(1), girderline2Pt1, girderline2Pt2)
        Else
            Return False
        End If
        Dim pt3 As PointDouble = ComponentMath.NormalLineInterSect(girderline1Pt2, girderline2Pt1, girderline2Pt2)
        Dim pt4 As PointDouble = ComponentMath.NormalLineInterSect(girderline1Pt1, girderline2Pt1, girderline2Pt2)
        ' The result is False only when all four pairings of a boundary connecting segment with a
        ' girder connecting segment fail LineProjectionlineNoParall; one passing pairing returns
        ' True.
        If Not LineProjectionlineNoParall(polyLinePt2, pt1, girderline1Pt2, pt3) AndAlso
          Not LineProjectionlineNoParall(polyLinePt2, pt1, girderline1Pt1, pt4) AndAlso
            Not LineProjectionlineNoParall(polyLinePt1, pt2, girderline1Pt1, pt4) AndAlso
            Not LineProjectionlineNoParall(polyLinePt1, pt2, girderline1Pt2, pt3) Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' 从集合中找到一个最大夹角的梁，作为最终的梁
    ''' </summary>
    ''' <param name="girders"></param>
    ''' <param name="line1"></param>
    ''' <param name="line2"></param>
    ''' <param name="GirderGorps"></param>
    Private Sub GetMaxAngleGirder(girders As List(Of Girder), line1 As GraphicsBlock, line2 As GraphicsBlock, GirderGorps As List(Of Girder))
        ' With no candidates there is nothing to choose, and girders is left unchanged.
        If GirderGorps.Count = 0 Then
            Return
        End If
        '需要对上下边线排序，之所要排序，是因为结构线有可能是斜的，判断钢筋是否在下结构线上是从钢筋的下点卡
        Dim pt11, pt12 As PointDouble
        GetLocationLeftAndRight(CType(line1, PolyLineBlock).ps(0), CType(line1, PolyLineBlock).ps(1), pt11, pt12)
        Dim pt13, pt14 As PointDouble
        GetLocationLeftAndRight(CType(line2, PolyLineBlock).ps(0), CType(line2, PolyLineBlock).ps(1), pt13, pt14)
        ' The reference angle comes from line1's ordered end points only.
        Dim girderLineAngle As Double = ComponentMath.GetLineAngle(pt11, pt12)

        ' With several candidates, exactly one is chosen per call and moved into girders.
        If GirderGorps.Count > 1 Then
            '获取最大的角度
            Dim maxAngle As Double = Double.MinValue
            Dim maxIndex As Integer = -1
            Dim minLineLen As Double = Double.MaxValue
            For i As Integer = GirderGorps.Count - 1 To 0 Step -1
                Dim girder As Girder = GirderGorps(i)
                Dim pt1, pt2, pt3, pt4 As PointDouble
                Dim girderLine1, girderLine2 As GraphicsBlock

                If TypeOf (girder.llist0(0)) Is GirderLineShape Then
                    Dim girderLineShape1 As GirderLineShape = girder.llist0(0)
                    Dim girderLineShape2 As GirderLineShape = girder.llist1(0)
                    girderLineShape1.lineObj.GetBegEndPoint(pt1, pt2)
                    girderLineShape2.lineObj.GetBegEndPoint(pt3, pt4)
                    girderLine1 = girderLineShape1.lineObj
                    girderLine2 = girderLineShape2.lineObj
                ElseIf TypeOf (girder.llist0(0)) Is GirderArcShape Then
                    Dim girderArcShape1 As GirderArcShape = girder.llist0(0)
                    Dim girderArcShape2 As GirderArcShape = girder.llist1(0)
                    girderArcShape1.arcobj.GetBegEndPoint(pt1, pt2)
                    girderArcShape2.arcobj.GetBegEndPoint(pt3, pt4)
                    girderLine1 = LayerObjectClass.ConstructGraphy(pt1, pt2)
                    girderLine2 = LayerObjectClass.ConstructGraphy(pt3, pt4)
                End If
                Dim girderLineAngle1 As Double = ComponentMath.GetLineAngle(pt1, pt2)
                Dim girderAngle1 As Double = 0
                Dim girderAngle2 As Double = 0

                '判断梁线是否与边线同角度
                If IsSameAngle(girderLineAngle1, girderLineAngle, 2) Then
                    girderAngle1 = 360
                    girderAngle2 = 360
                Else
                    girderAngle1 = LineLineAngle(pt11, pt12, pt1, pt2)
                    ' Edge angles within 2 of 0, 180 or 360 are treated as parallel and set to
                    ' 360. For example, 179 becomes 360, while 90 stays 90.
                    If girderAngle1 <= 2 OrElse Math.Abs(girderAngle1 - 180) <= 2 OrElse girderAngle1 >= 358 Then
                        girderAngle1 = 360
                    End If
                    girderAngle2 = LineLineAngle(pt11, pt12, pt3, pt4)
                    If girderAngle2 <= 2 OrElse Math.Abs(girderAngle2 - 180) <= 2 OrElse girderAngle2 >= 358 Then
                        girderAngle2 = 360
                    End If
                End If
                ' minLen, the smaller of the two edge measures against line1, breaks ties between
                ' candidates with the same angle.
                Dim minLen = Math.Min(CADComponentMath.GetTwoLineLength(line1, girderLine1), CADComponentMath.GetTwoLineLength(line1, girderLine2))

                '然后找到最大的角度
                If girderAngle1 >= maxAngle AndAlso girderAngle1 >= girderAngle2 Then
                    If IsSameAngle(girderAngle1, maxAngle, 2) Then
                        If minLen < minLineLen Then
                            maxAngle = girderAngle1
                            maxIndex = i
                            minLineLen = minLen
                        End If
                    Else
                        maxAngle = girderAngle1
                        maxIndex = i
                        minLineLen = minLen
                    End If

                ElseIf girderAngle2 >= maxAngle AndAlso girderAngle2 >= girderAngle1 Then
                    If IsSameAngle(girderAngle2, maxAngle, 2) Then
                        If minLen < minLineLen Then
                            maxAngle = girderAngle2
                            maxIndex = i
                            minLineLen = minLen
                        End If
                    Else
                        maxAngle = girderAngle2
                        maxIndex = i
                        minLineLen = minLen
                    End If
                Else
                    Continue For
                End If
            Next
            '取得到的梁最大角度，放入到集合中
            If maxIndex <> -1 Then
                Dim findGirder As Girder = GirderGorps(maxIndex)
                girders.Add(findGirder)
                GirderGorps.RemoveAt(maxIndex)
            End If
        ElseIf GirderGorps.Count = 1 Then
            girders.AddRange(GirderGorps)
            GirderGorps.Clear()
        End If
    End Sub

    ''' <summary>
    ''' 添加大的梁线到原来的梁线中
    ''' </summary>
    ''' <param name="lineShapeList"></param>
    ''' <param name="girderLists"></param>
    ''' <param name="arcGirderList"></param>
    ''' <param name="leftGirders"></param>
    Private Sub AddNonUserGirderLine(lineShapeList As List(Of List(Of GirderLineShape)), girderLists As List(Of List(Of Girder)),
                                     arcGirderList As List(Of ArcGirder), leftGirders As List(Of Girder))
        ' An empty leftGirders leaves all three target collections unchanged.
        If leftGirders.Count = 0 Then
            Return
        End If

        For Each girder As Girder In leftGirders
            ' Main girders are placed into girder groups in girderLists. Other girders are broken
            ' back into loose edge lines or ArcGirder records.
            If girder.mainGirder Then '主梁的处理，得到的梁放入到语句选择中
                Dim isCurrentGirderFind As Boolean = False   '获取到的梁线是否已经放入到了大梁线集合的判断
                ' 如果没有判断到，则放入到正常的大梁语句集合中
                If TypeOf (girder.llist0(0)) Is GirderLineShape Then
                    Dim girderLine0 As GirderLineShape = girder.llist0(0)

                    For i As Integer = 0 To girderLists.Count - 1
                        Dim joinGirderList As List(Of Girder) = girderLists(i)
                        If joinGirderList.Count = 0 Then
                            Continue For
                        End If
                        ' Empty groups and groups led by an arc edge are skipped, and the Continue
                        ' For also stops the last-index test below from running for them.
                        If Not TypeOf (joinGirderList(0).llist0(0)) Is GirderLineShape Then
                            Continue For
                        End If
                        Dim girderLine As GirderLineShape = joinGirderList(0).llist0(0)
                        Dim girderAngle As Double = girderLine.Angle

                        '需要判断板筋与此梁组的关系，是不是同角度的梁，而且是相连的
                        If IsSameAngle(girderAngle, girderLine0.Angle, 2) Then
                            ' The group is re-sorted in place after each addition, so the value
                            ' returned by OrderGirderByKS is not needed.
                            joinGirderList.Add(girder)
                            OrderGirderByKS(joinGirderList)
                            isCurrentGirderFind = True
                            Exit For
                        ElseIf i = girderLists.Count - 1 Then
                            girderLists.Add(New List(Of Girder) From {girder})
                            isCurrentGirderFind = True
                            Exit For
                        End If
                    Next
                Else
                    '弧形梁的情况下
                    For i As Integer = 0 To girderLists.Count - 1
                        '处理弧形的梁
                        Dim joinGirderList As List(Of Girder) = girderLists(i)
                        If joinGirderList.Count = 0 Then
                            Continue For
                        End If
                        If Not joinGirderList(0).isArcGirder Then
                            Continue For
                        End If
                        joinGirderList.Add(girder)
                        isCurrentGirderFind = True
                        Exit For
                    Next
                End If

                ' This fallback creates a new group when girderLists is empty, or when the last
                ' group was skipped and no match was found.
                If Not isCurrentGirderFind Then
                    girderLists.Add(New List(Of Girder) From {girder})
                End If
            Else
                ' A non-main straight girder's two edge lists are handed back to lineShapeList as
                ' loose lines.
                If TypeOf (girder.llist0(0)) Is PublicClass.GirderLineShape Then
                    AddNonUserLine(girder.llist0, lineShapeList)
                    AddNonUserLine(girder.llist1, lineShapeList)
                Else
                    ' A non-main arc girder is rebuilt as an ArcGirder, copying its two edge arcs,
                    ' centre line and arc geometry.
                    Dim arcGirder As New ArcGirder
                    arcGirder.arcCenterObj = girder.CenterLine
                    arcGirder.arcObj1 = girder.llist0(0)
                    arcGirder.arcObj2 = girder.llist1(0)
                    arcGirder.bn = girder.bn
                    arcGirder.mainGirder = girder.mainGirder
                    arcGirder.endAng = girder.endAng
                    arcGirder.startang = girder.startang
                    arcGirder.radius = girder.radius
                    arcGirder.originpt = girder.originpt
                    arcGirderList.Add(arcGirder)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' 根据KS钢筋线排序，后续可能还需要增加后缀的情况
    ''' </summary>
    ''' <param name="girderlist"></param>
    ''' <returns></returns>
    Private Function OrderGirderByKS(girderlist As List(Of Girder)) As List(Of Girder)
        '判断哪些需要排序，哪些不需要排序，只需要判断排序的顺序
        For i As Integer = 0 To girderlist.Count - 1
            Dim girder1 As Girder = girderlist(i)
            Dim num1 As Integer = 0
            ' The sort key is lbz.num, lowered by 1 if SpansStr contains A, or otherwise by 2 if
            ' it contains B, ignoring case. For example, num 5 with "3A" gives 4, and "AB" counts
            ' as A. lbz must not be Nothing.
            num1 = girder1.lbz.num
            If girder1.lbz.SpansStr IsNot Nothing AndAlso girder1.lbz.SpansStr.ToUpper.Contains("A") Then
                num1 = num1 - 1
            ElseIf girder1.lbz.SpansStr IsNot Nothing AndAlso girder1.lbz.SpansStr.ToUpper.Contains("B") Then
                num1 = num1 - 2
            End If
            ' This is an exchange sort. After the inner loop, position i holds the largest key
            ' from i onward, so the list ends in descending order. Keys [2, 4, 3] become [4, 2, 3]
            ' and then [4, 3, 2]. Equal keys are never swapped.
            For j As Integer = i + 1 To girderlist.Count - 1
                Dim girder2 As Girder = girderlist(j)
                Dim num2 As Integer = 0
                num2 = girder2.lbz.num
                If girder2.lbz.SpansStr IsNot Nothing AndAlso girder2.lbz.SpansStr.ToUpper.Contains("A") Then
                    num2 = num2 - 1
                ElseIf girder2.lbz.SpansStr IsNot Nothing AndAlso girder2.lbz.SpansStr.ToUpper.Contains("B") Then
                    num2 = num2 - 2
                End If
                ' num1 holds the key of the girder now at position i and is refreshed after a
                ' swap. Each later key is compared with that key.
                If num2 > num1 Then
                    Dim temp As Girder = girderlist(i)
                    girderlist(i) = girderlist(j)
                    girderlist(j) = temp
                    num1 = num2
                End If
            Next
        Next
        ' The same list instance is returned, already sorted in place.
        Return girderlist
    End Function
End Class
