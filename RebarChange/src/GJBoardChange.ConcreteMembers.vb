' Finds the concrete members (shear walls, core walls and independent walls) that a board's
' connecting line pt1–pt2 runs into, then measures how far the board reaches toward them on each
' side. GetZZ queries the shared quad tree in BoardQuadData around the board line and keeps
' members whose outline crosses a widened copy of pt1–pt2. It prunes overlapping duplicates
' through DeleZZByInter and stores the member nearest each end in the BoardInfoClass passed by
' reference. GetBZFWByBase, which reads the BeamList and CoreWallList that GetZZ fills, and
' GetBZFWByBoard each cast a line perpendicular to pt1–pt2 through a measuring point. Both only
' ever lower bzfwLen1 and bzfwLen2, keeping the shortest positive distance on each side that
' GetDirection reports.
Imports System.Math
Imports Autodesk.Revit.DB
Imports BaseObject
Imports CADGeometry

Imports Autodesk.Revit.DB.Structure
Imports CadLib
Imports GraphicsMathLib
Imports RvtGraphicsLib
Partial Public Class GJBoardChange
#Region "查找轮廓"
#Region "砼墙"

    ''' <summary>
    ''' 获取砼构件
    ''' </summary>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    ''' <returns></returns>
    Private Function GetZZ(pt1 As PointDouble, pt2 As PointDouble, baseProfleList As List(Of BaseProfle), ByRef info As BoardInfoClass, zzType As Integer) As Integer
        ' zzNum counts every member whose outline crosses the test segment, before any pruning,
        ' and is the function's return value, so it can exceed the two members that end up stored.
        Dim zzNum As Integer = 0
        ' leftMinLen and rightMinLen start at Double.MaxValue so the first measured distance
        ' always wins; they are only consulted in the single-candidate branch.
        Dim leftMinLen As Double = Double.MaxValue
        Dim rightMinLen As Double = Double.MaxValue
        '左侧，右侧查找到的砼集合，用于连接线与砼是否100%永相交
        Dim leftProfleZZ As BaseProfle = Nothing
        Dim rightProfleZZ As BaseProfle = Nothing
        Dim pLeft As New PointDouble
        Dim pRight As New PointDouble
        Dim leftRightLine As PolyLineBlock
        Dim width As Double = 0


        '在连接线上下偏距一定距离构建一个搜索区
        Dim tempzzList As New List(Of BaseProfle)
        ' The search window is the board line's bounding rectangle grown by 500 through ExtenMBR,
        ' so members just beyond the line's ends still come back from the quad tree.
        Dim mbr As MBRDoubleVar = info.boardLine.DblMbr
        mbr = CADCommGraphyClass.ExtenMBR(mbr, 500)
        Dim idList As List(Of Integer) = BoardQuadData.quadTreeZz.GetIdListByMBR(mbr)
        If idList Is Nothing OrElse idList.Count = 0 Then Return 0
        ' Distinct keeps a repeated id from being counted twice in zzNum and added twice to
        ' tempzzList.
        idList = idList.Distinct.ToList
        For Each id In idList
            Dim zz As BaseProfle = Nothing
            ' Ids with no entry in zzObjs are skipped.
            If BoardQuadData.zzObjs.TryGetValue(id, zz) = False Then Continue For
            ' zzType 1 excludes independent walls; any other value keeps every member kind.
            If zzType = 1 Then
                If TypeOf zz Is IndependentProfle Then Continue For
            End If

            Dim zzGraphy As CadLib.GraphicsBlock = Nothing
            zzGraphy = zz.Profle
            If zzGraphy Is Nothing Then Continue For
            ' Width is read per member, so the test segment is rebuilt for each candidate.
            width = zz.width
            ' pRight and pLeft push the two ends of pt1–pt2 outward by half the member's width
            ' plus 50, so a line that ends inside a wall still reaches across it; for example, a
            ' width of 200 extends each end by 150.
            pRight = GraphicsMathLib.ComponentMath.GetExtendPt(pt1, pt2, width / 2 + 50)
            pLeft = GraphicsMathLib.ComponentMath.GetExtendPt(pt2, pt1, width / 2 + 50)
            leftRightLine = GraphicsMathLib.LayerObjectClass.ConstructGraphy(pLeft, pRight)
            ' This is a coarse rejection against the whole outline; the branches below then apply
            ' a stricter test for each shape kind.
            If Not GraphicsMathLib.LayerObjectClass.IsIntersection(leftRightLine, zzGraphy) Then Continue For
            ' For arc members, the centre and radius are recovered from the bounding rectangle,
            ' and the angles are passed as 360 − EndAng and 360 − StartAng, so start and end
            ' change places.
            If TypeOf zzGraphy Is ArcBlock Then
                Dim pts() As PointDouble = Nothing
                Dim pc As PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(zzGraphy.DblMbr)
                Dim r As Double = GraphicsMathLib.ComponentMath.GetRadiusByMbr(zzGraphy.DblMbr)
                Dim ea As Double = 360 - CType(zzGraphy, ArcBlock).EndAng
                Dim sa As Double = 360 - CType(zzGraphy, ArcBlock).StartAng
                GraphicsMathLib.ComponentMath.GetArcLineIntersectPt(pLeft, pRight, pc, r, ea, sa, pts)
                If pts Is Nothing OrElse pts.Length = 0 Then Continue For
                For m As Integer = 0 To pts.Length - 1

                    ' An intersection counts only if IsINArc, with a tolerance of 3, places it on
                    ' the drawn part of the arc. One such point is enough, and Exit For keeps the
                    ' member from being added twice.
                    If GraphicsMathLib.ComponentMath.IsINArc(pts(m), pc, r, ea, sa, 3) Then
                        zzNum += 1
                        tempzzList.Add(zz)
                        Exit For
                    End If
                Next
            ElseIf TypeOf zzGraphy Is PolyLineBlock Then
                Dim leftPt As New PointDouble
                Dim rightPt As New PointDouble
                ' Only the first two vertices of the polyline are used, ordered by
                ' GetLocationLeftAndRight, so a polyline member is treated as one straight
                ' segment.
                GetLocationLeftAndRight(CType(zzGraphy, PolyLineBlock).ps(0), CType(zzGraphy, PolyLineBlock).ps(1), leftPt, rightPt)
                If GraphicsMathLib.ComponentMath.IsSectSectBreak(pLeft, pRight, leftPt, rightPt) Then
                    zzNum += 1
                    tempzzList.Add(zz)

                End If
            ElseIf TypeOf zzGraphy Is UnionBlock Then
                ' Union members are tested against the unextended pt1–pt2 line rather than
                ' pLeft–pRight.
                If CADCommGraphyClass.TowGrapsIsIntersect(GraphicsMathLib.LayerObjectClass.ConstructGraphy(pt1, pt2), zzGraphy) = False Then Continue For
                zzNum += 1
                tempzzList.Add(zz)
            End If
        Next
        ' With exactly one candidate, it becomes the left or the right member depending on which
        ' end of the board line lies nearer to it.
        If tempzzList.Count = 1 Then
            For i As Integer = 0 To tempzzList.Count - 1
                Dim obj As CadLib.GraphicsBlock = Nothing
                Dim zzType2 As Integer = 0
                If TypeOf tempzzList(i) Is BeamProfle Then
                    zzType2 = 1
                    obj = CType(tempzzList(i), BeamProfle).Profle
                ElseIf TypeOf tempzzList(i) Is CoreWallProfle Then
                    zzType2 = 2
                    obj = CType(tempzzList(i), CoreWallProfle).Profle
                ElseIf TypeOf tempzzList(i) Is IndependentProfle Then
                    zzType2 = 3
                    obj = CType(tempzzList(i), IndependentProfle).Profle
                End If
                Dim bp1 As CadLib.PointDouble
                Dim bp2 As CadLib.PointDouble
                Dim lenLeft As Double
                Dim lenRight As Double

                ' For a line or arc, the distance is taken to the line through its begin and end
                ' points, each pushed out by 100; for a union, it is the minimum distance to the
                ' outline.
                If TypeOf obj Is CadLib.PolyLineBlock OrElse TypeOf obj Is CadLib.ArcBlock Then
                    bp1 = New CadLib.PointDouble
                    bp2 = New CadLib.PointDouble
                    obj.GetBegEndPoint(bp1, bp2)
                    bp1 = GraphicsMathLib.ComponentMath.GetExtendPt(bp2, bp1, 100)
                    bp2 = GraphicsMathLib.ComponentMath.GetExtendPt(bp1, bp2, 100)
                    lenLeft = GraphicsMathLib.ComponentMath.GetPtToLine(bp1, bp2, pt1)
                    lenRight = GraphicsMathLib.ComponentMath.GetPtToLine(bp1, bp2, pt2)
                ElseIf TypeOf obj Is CadLib.UnionBlock Then
                    lenLeft = CADComponentMath.GetPtToObjMinLen(pt1, obj)
                    lenRight = CADComponentMath.GetPtToObjMinLen(pt2, obj)

                End If
                ' Ties go to the left. For example, lenLeft 30 and lenRight 2000 store the member
                ' as leftProfleZZ and leave rightProfleZZ Nothing, so at most one side is filled
                ' in this branch.
                If lenLeft <= lenRight Then
                    If lenLeft < leftMinLen Then
                        If zzType2 = 1 Then '剪力墙
                            leftProfleZZ = New BeamProfle()
                        ElseIf zzType2 = 2 Then
                            leftProfleZZ = New CoreWallProfle()
                        ElseIf zzType2 = 3 Then '独立墙
                            leftProfleZZ = New IndependentProfle()
                        End If
                        leftMinLen = lenLeft
                        ' leftProfleZZ ends up referring to the candidate from tempzzList itself,
                        ' not to the instance created just above.
                        leftProfleZZ = tempzzList(i)
                    End If

                Else
                    If lenRight < rightMinLen Then
                        If zzType2 = 1 Then '剪力墙
                            rightProfleZZ = New BeamProfle()
                        ElseIf zzType2 = 2 Then
                            rightProfleZZ = New CoreWallProfle()
                        ElseIf zzType2 = 3 Then '独立墙
                            rightProfleZZ = New IndependentProfle()
                        End If
                        rightMinLen = lenRight
                        rightProfleZZ = tempzzList(i)
                    End If

                End If

            Next
        ElseIf tempzzList.Count > 1 Then '连接线与砼永相交或者连接线是真砼上面的一个小短线的情况
            '给砼分类，分为砼墙，暗梁和暗柱，独立砼暗桩
            '存在砼墙分隔的情况
            DeleZZByInter(tempzzList)
            '结果只可能是一个砼，或者是多个
            Dim obj1 As CadLib.GraphicsBlock = Nothing
            Dim zzType1 As Integer = 0
            ' With two or more candidates, after pruning, the member nearest pt1 becomes the left
            ' one and is removed. The member nearest pt2 among the rest then becomes the right
            ' one, so one member never fills both sides.
            Dim leftList1 As New Dictionary(Of BaseProfle, Double)
            Dim rightList1 As New Dictionary(Of BaseProfle, Double)

            Dim leftMinlen1 As Double = Double.MaxValue
            Dim leftResult As Integer = -1
            ' Distances follow the single-candidate rules: the extended begin–end line for lines
            ' and arcs, and the minimum outline distance for unions.
            For j As Integer = 0 To tempzzList.Count - 1
                obj1 = tempzzList(j).Profle
                Dim bp3 As CadLib.PointDouble
                Dim bp4 As CadLib.PointDouble
                Dim lenStoreLeft1 As Double
                If TypeOf obj1 Is CadLib.PolyLineBlock OrElse TypeOf obj1 Is CadLib.ArcBlock Then
                    bp3 = New CadLib.PointDouble
                    bp4 = New CadLib.PointDouble
                    obj1.GetBegEndPoint(bp3, bp4)
                    bp3 = GraphicsMathLib.ComponentMath.GetExtendPt(bp4, bp3, 100)
                    bp4 = GraphicsMathLib.ComponentMath.GetExtendPt(bp3, bp4, 100)
                    lenStoreLeft1 = GraphicsMathLib.ComponentMath.GetPtToLine(bp3, bp4, pt1)
                ElseIf TypeOf obj1 Is CadLib.UnionBlock Then
                    lenStoreLeft1 = CADComponentMath.GetPtToObjMinLen(pt1, obj1)
                End If
                If lenStoreLeft1 < leftMinlen1 Then
                    leftMinlen1 = lenStoreLeft1
                    leftResult = j
                End If

            Next
            If leftResult <> -1 Then
                Dim pro As BaseProfle = tempzzList(leftResult)
                leftList1.Add(pro, leftMinlen1)
                ' Removing the left winner before the second scan keeps it out of the right-hand
                ' search. If pruning left only one member, the right scan finds nothing and
                ' rightProfleZZ stays Nothing.
                tempzzList.RemoveAt(leftResult)

            End If
            ' This reuses the function-level rightMinLen (names are case-insensitive) as the
            ' running minimum for pt2.
            rightMinlen = Double.MaxValue
            Dim rightResult As Integer = -1
            For j As Integer = 0 To tempzzList.Count - 1
                obj1 = tempzzList(j).Profle
                Dim bp3 As CadLib.PointDouble
                Dim bp4 As CadLib.PointDouble
                Dim lenStoreRight As Double
                If TypeOf obj1 Is CadLib.PolyLineBlock OrElse TypeOf obj1 Is CadLib.ArcBlock Then
                    bp3 = New CadLib.PointDouble
                    bp4 = New CadLib.PointDouble
                    obj1.GetBegEndPoint(bp3, bp4)
                    bp3 = GraphicsMathLib.ComponentMath.GetExtendPt(bp4, bp3, 100)
                    bp4 = GraphicsMathLib.ComponentMath.GetExtendPt(bp3, bp4, 100)
                    lenStoreRight = GraphicsMathLib.ComponentMath.GetPtToLine(bp3, bp4, pt2)
                ElseIf TypeOf obj1 Is CadLib.UnionBlock Then
                    lenStoreRight = CADComponentMath.GetPtToObjMinLen(pt2, obj1)
                End If
                If lenStoreRight < rightMinlen Then
                    rightMinlen = lenStoreRight
                    rightResult = j
                End If
            Next
            If rightResult <> -1 Then
                Dim pro As BaseProfle = tempzzList(rightResult)
                rightList1.Add(pro, rightMinlen)
            End If
            ' Each dictionary holds at most one entry, so taking the minimum value simply returns
            ' that entry's member.
            If leftList1.Count > 0 Then
                Dim minLeftLen1 As Double = leftList1.Values.Min()
                leftProfleZZ = leftList1.FirstOrDefault(Function(kvp) kvp.Value = minLeftLen1).Key
            End If
            If rightList1.Count > 0 Then
                Dim minLeftLen1 As Double = rightList1.Values.Min()
                rightProfleZZ = rightList1.FirstOrDefault(Function(kvp) kvp.Value = minLeftLen1).Key
            End If
        End If
        ' Chosen members are appended to the type-specific lists of info, which GetBZFWByBase
        ' reads. They are also recorded as leftZZProfle or RightZZProfle, which is set even for a
        ' subtype none of the three lists accepts.
        If leftProfleZZ IsNot Nothing Then
            If TypeOf leftProfleZZ Is CoreWallProfle Then
                info.CoreWallList.Add(CType(leftProfleZZ, CoreWallProfle))
            ElseIf TypeOf leftProfleZZ Is BeamProfle Then
                info.BeamList.Add(CType(leftProfleZZ, BeamProfle))
            ElseIf TypeOf leftProfleZZ Is IndependentProfle Then
                info.IndependentList.Add(CType(leftProfleZZ, IndependentProfle))
            End If
            info.leftZZProfle = leftProfleZZ
        End If
        If rightProfleZZ IsNot Nothing Then
            If TypeOf rightProfleZZ Is CoreWallProfle Then
                info.CoreWallList.Add(CType(rightProfleZZ, CoreWallProfle))
            ElseIf TypeOf rightProfleZZ Is BeamProfle Then
                info.BeamList.Add(CType(rightProfleZZ, BeamProfle))
            ElseIf TypeOf rightProfleZZ Is IndependentProfle Then
                info.IndependentList.Add(CType(rightProfleZZ, IndependentProfle))
            End If
            info.RightZZProfle = rightProfleZZ
        End If
        Return zzNum
    End Function
    ''' <summary>
    ''' 剔除非真实砼构件
    ''' </summary>
    ''' <param name="zzList"></param>
    Private Sub DeleZZByInter(ByRef zzList As List(Of BaseProfle))
        ' Repeatedly finds the first overlapping pair (i, j), removes the smaller member and
        ' restarts from the beginning. It stops when a full pass finds no overlap; each restart
        ' removes one element, so the loop ends.
        Dim i As Integer = 0
        While i <= zzList.Count - 1
            Dim mainZZ As BaseProfle = zzList(i)
            Dim mainArea As GraphicsBlock = Nothing
            If TypeOf mainZZ.Profle Is PolyLineBlock Then
                ' A polyline main member is widened into a band of half its width on each side by
                ' ConstructArea, so it can be compared with the sub member's band.
                ConstructArea(mainZZ.Profle, mainZZ.width / 2, mainArea)
            End If
            Dim tag As Boolean = False
            Dim j As Integer
            For j = i + 1 To zzList.Count - 1
                Dim subZZ As BaseProfle = zzList(j)
                ' Overlap rules by shape: two polylines must be parallel and their bands must
                ' overlap; two arcs overlap when one contains the other; two unions overlap when
                ' their outlines intersect. Mixed kinds are never compared.
                If TypeOf subZZ.Profle Is PolyLineBlock AndAlso TypeOf mainZZ.Profle Is PolyLineBlock Then
                    If Not GraphicsMathLib.LayerObjectClass.IsParallelObj(subZZ.Profle, mainZZ.Profle) Then Continue For
                    Dim subArea As GraphicsBlock = Nothing
                    ConstructArea(subZZ.Profle, subZZ.width / 2, subArea)
                    If Not GraphicsMathLib.OverlayClass.IsOverGraphy(mainArea, subArea) Then Continue For
                ElseIf TypeOf mainZZ.Profle Is ArcBlock AndAlso TypeOf subZZ.Profle Is ArcBlock Then
                    If Not GraphicsMathLib.LayerObjectClass.LineArecObjsContain(mainZZ.Profle, subZZ.Profle) AndAlso Not GraphicsMathLib.LayerObjectClass.LineArecObjsContain(subZZ.Profle, mainZZ.Profle) Then Continue For
                ElseIf TypeOf mainZZ.Profle Is UnionBlock AndAlso TypeOf subZZ.Profle Is UnionBlock Then
                    If Not CADCommGraphyClass.TowGrapsIsIntersect(mainZZ.Profle, subZZ.Profle) Then Continue For
                Else
                    Continue For

                End If

                tag = True

                ' Lines and arcs are compared by length, and unions by area. The larger survives,
                ' and on a tie the member at i is removed; for example, overlapping parallel walls
                ' of length 3000 and 1200 keep the 3000 one.
                If Not TypeOf mainZZ.Profle Is UnionBlock AndAlso Not TypeOf subZZ.Profle Is UnionBlock Then
                    If mainZZ.Profle.CalcLen > subZZ.Profle.CalcLen Then
                        zzList.RemoveAt(j)
                    Else
                        zzList.RemoveAt(i)

                    End If
                Else
                    If mainZZ.Profle.CalcArea > subZZ.Profle.CalcArea Then
                        zzList.RemoveAt(j)
                    Else
                        zzList.RemoveAt(i)

                    End If
                End If
                If tag Then Exit For
            Next
            ' After a removal the indices have shifted, so the scan restarts at 0; otherwise i
            ' moves on to the next member.
            If tag Then
                i = 0
            Else
                j = 0
                If tag Then
                    i = 0
                Else
                    i += 1
                End If

            End If

        End While
    End Sub
    ''' <summary>
    ''' 求取板伸入砼的长度（通过砼构件）
    ''' </summary>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    ''' <param name="baseProfleList"></param>
    Private Sub GetBZFWByBase(pt1 As PointDouble, pt2 As PointDouble, baseProfleList As List(Of BaseProfle), ByRef info As BoardInfoClass)
        ' mbr becomes the union of the bounding rectangles of all stored beam and core wall
        ' members, with the first non-null rectangle seeding it.
        Dim mbr As MBRDoubleVar = Nothing
        For Each beam In info.BeamList
            If beam.Profle Is Nothing Then Continue For
            Dim b As MBRDoubleVar
            b = beam.Profle.DblMbr
            If mbr Is Nothing Then mbr = b
            mbr = CADCommGraphyClass.GetMaxMbr(mbr, b)
        Next
        For Each core In info.CoreWallList
            If core.Profle Is Nothing Then Continue For
            Dim c As MBRDoubleVar
            c = core.Profle.DblMbr
            If mbr Is Nothing Then mbr = c
            mbr = CADCommGraphyClass.GetMaxMbr(mbr, c)
        Next

        ' Adding 90 and wrapping into [0, 360) gives the two directions perpendicular to the board
        ' line; for example, a line angle of 300 gives 390, which wraps to 30.
        Dim angleStore As Double = GraphicsMathLib.ComponentMath.GetLineAngle(pt1, pt2)
        Dim angleReverStore As Double = GraphicsMathLib.ComponentMath.GetLineAngle(pt2, pt1)
        Dim angleStore90 As Double = angleStore + 90
        Dim angleReverStore90 As Double = angleReverStore + 90
        If angleStore90 >= 360 Then angleStore90 -= 360
        If angleReverStore90 >= 360 Then angleReverStore90 -= 360
        ' pm, the measuring point, defaults to the midpoint of the board line.
        Dim pm As PointDouble = GraphicsMathLib.ComponentMath.GetLineArcMiddlePoint(info.boardLine)
        Dim extenPt11 As New PointDouble
        Dim extenPt12 As New PointDouble
        ' With at least one wall member, a perpendicular is built through pm, reaching the board
        ' line's length plus 500 to each side. Its rectangle is folded into mbr, so the quad tree
        ' search covers members the perpendicular can hit.
        If info.BeamList.Count + info.CoreWallList.Count >= 1 Then
            Dim tmps1 As GraphicsBlock() = Nothing
            ' The first board whose overlap with the board line is at least a third of that
            ' board's MBR width or height sets the measuring point. The width and height are cut
            ' to Integer.
            Dim boardFound As Boolean = False
            For Each b In info.BoardList
                GraphicsMathLib.OverlayClass.GetOverObj1Graphy(PubModule.CadObj, info.boardLine, b.Profle, tmps1)
                If tmps1 IsNot Nothing Then
                    Dim len1 As Double = tmps1(0).CalcLen()
                    Dim x As Integer = Math.Abs(b.Profle.MBR.XMax - b.Profle.MBR.XMin)
                    Dim y As Integer = Math.Abs(b.Profle.MBR.YMax - b.Profle.MBR.YMin)
                    If len1 >= x / 3 OrElse len1 >= y / 3 Then
                        boardFound = True
                        Exit For
                    End If
                End If
            Next
            ' If no board qualifies, pm stays at the board line's midpoint even though tmps1 may
            ' still hold the last board's overlap.
            If boardFound AndAlso tmps1 IsNot Nothing Then pm = GraphicsMathLib.ComponentMath.GetLineArcMiddlePoint(tmps1(0))
            extenPt11 = GraphicsMathLib.ComponentMath.GetExtendPt(pm, angleReverStore90, info.boardLine.CalcLen + 500)
            extenPt12 = GraphicsMathLib.ComponentMath.GetExtendPt(pm, angleStore90, info.boardLine.CalcLen + 500)
            Dim ld As MBRDoubleVar = GraphicsMathLib.LayerObjectClass.ConstructGraphy(extenPt11, extenPt12).DblMbr
            If mbr Is Nothing Then mbr = ld
            mbr = CADCommGraphyClass.GetMaxMbr(mbr, ld)
        End If
        Dim idList As List(Of Integer) = BoardQuadData.quadTreeZz.GetIdListByMBR(mbr)
        If idList Is Nothing OrElse idList.Count = 0 Then Return
        idList = idList.Distinct.ToList
        For Each id In idList
            Dim zz As BaseProfle = Nothing
            If BoardQuadData.zzObjs.TryGetValue(id, zz) = False Then Continue For
            Dim zzGraphy As CadLib.GraphicsBlock = zz.Profle
            If zzGraphy Is Nothing Then Continue For
            Dim retPT As New PointDouble
            ' With two or more wall members, each candidate's crossing with the perpendicular is
            ' measured from pm, giving the board's reach toward each side.
            If info.BeamList.Count + info.CoreWallList.Count > 1 Then '有两道及两道以上的砼墙
                If TypeOf zzGraphy Is CadLib.ArcBlock Then
                    Dim pts() As PointDouble = Nothing
                    Dim pc As PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(zzGraphy.DblMbr)
                    Dim r As Double = GraphicsMathLib.ComponentMath.GetRadiusByMbr(zzGraphy.DblMbr)
                    Dim ea As Double = 360 - CType(zzGraphy, ArcBlock).EndAng
                    Dim sa As Double = 360 - CType(zzGraphy, ArcBlock).StartAng
                    GraphicsMathLib.ComponentMath.GetArcLineIntersectPt(extenPt11, extenPt12, pc, r, ea, sa, pts)
                    If pts Is Nothing OrElse pts.Length = 0 Then Continue For
                    Dim tag As Boolean = False
                    For m As Integer = 0 To pts.Length - 1
                        retPT = pts(m)
                        ' retPT becomes the first intersection on the drawn arc; a member whose
                        ' intersections all fall outside the arc is skipped.
                        If GraphicsMathLib.ComponentMath.IsINArc(retPT, pc, r, ea, sa, 3) Then
                            tag = True
                            Exit For
                        End If
                    Next
                    If tag = False Then Continue For

                ElseIf TypeOf zzGraphy Is PolyLineBlock Then
                    Dim leftPt As New PointDouble
                    Dim rightPt As New PointDouble
                    GetLocationLeftAndRight(CType(zzGraphy, PolyLineBlock).ps(0), CType(zzGraphy, PolyLineBlock).ps(1), leftPt, rightPt)
                    ' The polyline's first segment is lengthened by 200 at both ends, and the
                    ' crossing with the perpendicular must lie on that lengthened segment.
                    leftPt = GraphicsMathLib.ComponentMath.GetExtendPt(rightPt, leftPt, 200)
                    rightPt = GraphicsMathLib.ComponentMath.GetExtendPt(leftPt, rightPt, 200)
                    retPT = GraphicsMathLib.ComponentMath.GetTowLineIntersecPt(leftPt, rightPt, extenPt11, extenPt12)
                    If GraphicsMathLib.ComponentMath.IsOnSect(retPT, leftPt, rightPt) = False Then Continue For
                Else
                    Continue For
                End If
                ' GetDirection classifies retPT against pt1→pt2. A result of 1 feeds bzfwLen1, −1
                ' feeds bzfwLen2, and any other result is ignored.
                Dim dir As Integer = GetDirection(pt1, pt2, retPT)
                If dir = 1 Then
                    Dim zfwLen As Double = GraphicsMathLib.ComponentMath.CalcDistance(retPT, pm)
                    ' Distances of 0.01 or less are ignored, so a crossing at pm itself never sets
                    ' a length; only a shorter value replaces the stored one.
                    If zfwLen > 0.01 AndAlso zfwLen < info.bzfwLen1 Then
                        info.bzfwLen1 = zfwLen
                    End If
                End If

                If dir = -1 Then
                    Dim zfwLen As Double = GraphicsMathLib.ComponentMath.CalcDistance(retPT, pm)
                    If zfwLen > 0.01 AndAlso zfwLen < info.bzfwLen2 Then
                        info.bzfwLen2 = zfwLen
                    End If
                End If
            Else  '有一道或零道砼墙
                ' With one or zero wall members, candidates already in BeamList are skipped,
                ' matched by Id when the stored Id is non-zero and otherwise by a non-empty MxId.
                ' With no wall members at all, both searches below find nothing and every
                ' candidate is skipped.
                Dim leftifcontain = False
                For Each kv In info.BeamList
                    If kv.Id <> 0 Then
                        If zz.Id = kv.Id Then
                            leftifcontain = True
                            Exit For
                        End If
                    Else
                        If Not String.IsNullOrEmpty(kv.MxId) Then
                            If zz.MxId = kv.MxId Then
                                leftifcontain = True
                                Exit For
                            End If
                        End If

                    End If


                Next
                If leftifcontain Then Continue For

                Dim IsFindBase As Boolean = False
                Dim neededBase As GraphicsBlock = Nothing
                For Each kv As BeamProfle In info.BeamList
                    If kv.Profle Is Nothing Then Continue For

                    ' GetProfle relates the candidate to a stored wall member and fills retPT. The
                    ' first beam that succeeds wins, and core walls are tried only if no beam
                    ' does.
                    IsFindBase = GetProfle(zzGraphy, kv.Profle, retPT)
                    neededBase = kv.Profle
                    If IsFindBase = True Then Exit For
                Next
                If IsFindBase = False Then
                    For Each kv As CoreWallProfle In info.CoreWallList
                        If kv.Profle Is Nothing Then Continue For

                        IsFindBase = GetProfle(zzGraphy, kv.Profle, retPT)
                        neededBase = kv.Profle
                        If IsFindBase = True Then Exit For
                    Next
                End If

                If IsFindBase = False Then Continue For

                '----------------------------------------------------

                Dim corePt1 As New PointDouble
                Dim corePt2 As New PointDouble
                ' baseFindPt is where the board line meets the matched wall member, so in this
                ' branch the reach is measured from that wall rather than from pm.
                info.boardLine.GetBegEndPoint(corePt1, corePt2)
                Dim baseFindPt As New PointDouble
                If TypeOf neededBase Is CadLib.ArcBlock Then
                    Dim pts() As PointDouble = Nothing
                    Dim pc As PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(neededBase.DblMbr)
                    Dim r As Double = GraphicsMathLib.ComponentMath.GetRadiusByMbr(neededBase.DblMbr)
                    Dim ea As Double = 360 - CType(neededBase, ArcBlock).EndAng
                    Dim sa As Double = 360 - CType(neededBase, ArcBlock).StartAng
                    GraphicsMathLib.ComponentMath.GetArcLineIntersectPt(corePt1, corePt2, pc, r, ea, sa, pts)
                    If pts Is Nothing OrElse pts.Length = 0 Then Continue For
                    ' If no intersection passes IsINArc, baseFindPt is left at the last
                    ' intersection in pts.
                    For m As Integer = 0 To pts.Length - 1
                        baseFindPt = pts(m)
                        If GraphicsMathLib.ComponentMath.IsINArc(baseFindPt, pc, r, ea, sa, 3) Then
                            Exit For
                        End If
                    Next
                Else
                    Dim atatrt As New PointDouble
                    Dim benfPt As New PointDouble
                    neededBase.GetBegEndPoint(atatrt, benfPt)
                    ' For a non-arc member, the line through its begin and end points is
                    ' intersected with the line through the board line's begin and end points.
                    baseFindPt = GraphicsMathLib.ComponentMath.GetTowLineIntersecPt(atatrt, benfPt, corePt1, corePt2)
                End If
                ' The same side test and 0.01 threshold apply, with the distance now taken from
                ' retPT to baseFindPt.
                Dim dir As Integer = GetDirection(pt1, pt2, retPT)
                If dir = 1 Then
                    Dim zfwLen As Double = GraphicsMathLib.ComponentMath.CalcDistance(retPT, baseFindPt)
                    If zfwLen > 0.01 AndAlso zfwLen < info.bzfwLen1 Then
                        info.bzfwLen1 = zfwLen
                    End If
                End If
                If dir = -1 Then
                    Dim zfwLen As Double = GraphicsMathLib.ComponentMath.CalcDistance(retPT, baseFindPt)
                    If zfwLen > 0.01 AndAlso zfwLen < info.bzfwLen2 Then
                        info.bzfwLen2 = zfwLen
                    End If
                End If

            End If

        Next


    End Sub
    ''' <summary>
    ''' 求取板伸入砼的长度（通过板）
    ''' </summary>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    Private Sub GetBZFWByBoard(pt1 As PointDouble, pt2 As PointDouble, ByRef info As BoardInfoClass)
        ' With no boards, the method returns at once and leaves bzfwLen1 and bzfwLen2 unchanged.
        If info.BoardList.Count = 0 Then Return
        Dim angleStore As Double = GraphicsMathLib.ComponentMath.GetLineAngle(pt1, pt2)
        Dim angleReverStore As Double = GraphicsMathLib.ComponentMath.GetLineAngle(pt2, pt1)
        Dim angleStore90 As Double = angleStore + 90
        Dim angleReverStore90 As Double = angleReverStore + 90
        If angleStore90 >= 360 Then angleStore90 -= 360
        If angleReverStore90 >= 360 Then angleReverStore90 -= 360
        Dim pm As PointDouble = GraphicsMathLib.ComponentMath.GetLineArcMiddlePoint(info.boardLine)
        Dim tmps As GraphicsBlock() = Nothing
        Dim pts0() As PointDouble = Nothing
        ' The ordered outline points of all boards are concatenated and turned into one graphic,
        ' nUR, so the reach is measured against the boards' combined boundary.
        For Each b As BoardProfle In info.BoardList
            Dim ur() As PointDouble = Nothing
            Dim urObj As UnionBlock = b.Profle
            GraphicsMathLib.ComponentMath.GetUnionOrderPS(urObj, ur)
            If ur Is Nothing Then Continue For
            For Each pt As PointDouble In ur
                If pts0 Is Nothing Then
                    ReDim pts0(0)
                Else
                    ' The array grows by one element per point; for example, two boards of 4
                    ' points each leave pts0 holding 8 points in board order.
                    ReDim Preserve pts0(pts0.Length)
                End If
                pts0(pts0.Length - 1) = pt
            Next
        Next
        ' If no board yielded outline points, there is nothing to measure.
        If pts0 Is Nothing Then Return
        Dim nUR As GraphicsBlock = GraphicsMathLib.LayerObjectClass.ConstructGraphy1(pts0)
        ' pm moves to the midpoint of the first piece where the board line overlaps nUR; with no
        ' overlap, it stays at the board line's midpoint.
        GraphicsMathLib.OverlayClass.GetOverObj1Graphy(PubModule.CadObj, info.boardLine, nUR, tmps)
        If tmps IsNot Nothing Then
            pm = GraphicsMathLib.ComponentMath.GetLineArcMiddlePoint(tmps(0))
        End If
        ' The perpendicular through pm is extended 10000000000 each way, so it reaches every
        ' outline piece of nUR it points toward, however far away.
        Dim extenPt11 As PointDouble = GraphicsMathLib.ComponentMath.GetExtendPt(pm, angleReverStore90, 10000000000)
        Dim extenPt12 As PointDouble = GraphicsMathLib.ComponentMath.GetExtendPt(pm, angleStore90, 10000000000)
        ' nUR is cast to UnionBlock here, and each of its pieces is tested separately.
        For Each grh As CadLib.GraphicsBlock In CType(nUR, UnionBlock).data
            Dim retPT As New PointDouble
            If TypeOf grh Is CadLib.PolyLineBlock Then
                Dim atatrt As New PointDouble
                Dim benfPt As New PointDouble

                grh.GetBegEndPoint(atatrt, benfPt)
                retPT = GraphicsMathLib.ComponentMath.GetTowLineIntersecPt(extenPt11, extenPt12, atatrt, benfPt)
                ' A polyline piece counts only if the crossing lies within its begin–end segment.
                If GraphicsMathLib.ComponentMath.IsOnSect(retPT, atatrt, benfPt) = False Then Continue For
            ElseIf TypeOf grh Is CadLib.ArcBlock Then

                Dim pts() As PointDouble = Nothing
                Dim pc As PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(grh.DblMbr)
                Dim r As Double = GraphicsMathLib.ComponentMath.GetRadiusByMbr(grh.DblMbr)
                Dim ea As Double = 360 - CType(grh, ArcBlock).EndAng
                Dim sa As Double = 360 - CType(grh, ArcBlock).StartAng
                GraphicsMathLib.ComponentMath.GetArcLineIntersectPt(extenPt11, extenPt12, pc, r, ea, sa, pts)
                If pts Is Nothing OrElse pts.Length = 0 Then Continue For
                For m As Integer = 0 To pts.Length - 1
                    ' The first intersection on the drawn arc is taken; if there is none, retPT
                    ' keeps its initial value.
                    If GraphicsMathLib.ComponentMath.IsINArc(pts(m), pc, r, ea, sa, 3) Then
                        retPT = pts(m)
                        Exit For
                    End If
                Next
            End If
            ' A retPT still equal to a fresh PointDouble means no crossing was recorded for this
            ' piece.
            If retPT.Equals(New PointDouble) Then Continue For
            Dim dir As Integer = GetDirection(pt1, pt2, retPT)


            ' As in GetBZFWByBase, side 1 lowers bzfwLen1 and side −1 lowers bzfwLen2, ignoring
            ' distances of 0.01 or less; here the distance runs from pm to the boards' outline.
            If dir = 1 Then
                Dim zfwLen As Double = GraphicsMathLib.ComponentMath.CalcDistance(retPT, pm)
                If zfwLen > 0.01 AndAlso zfwLen < info.bzfwLen1 Then
                    info.bzfwLen1 = zfwLen
                End If
            End If

            If dir = -1 Then
                Dim zfwLen As Double = GraphicsMathLib.ComponentMath.CalcDistance(retPT, pm)
                If zfwLen > 0.01 AndAlso zfwLen < info.bzfwLen2 Then
                    info.bzfwLen2 = zfwLen
                End If
            End If
        Next
    End Sub
#End Region
#End Region
End Class
