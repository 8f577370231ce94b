' Part of GJBoardChange that classifies board rebar lines against the board outlines, cable-cuts
' those lines to the outline, merges collinear rebar segments, and derives span sizes for sump-pit
' and column-cap edges. RebarTypeByBoard measures how far each end of a board line lies from the
' outline, using GetPtToBoardLen. From those distances it writes bjType, bjName, bjTCType and
' Direction. GetTypeByPtToBEdgesLen and GetJMSize branch on bjName and bjTCType, so they give the
' intended result only once those fields are set. The class fields hookLines, recognitionType and
' isRebarChange are read here and are shared with the rest of the class.
Imports CadLib
Imports GraphicsMathLib.ComponentMath
Imports GraphicsMathLib.LayerObjectClass
Imports GraphicsMathLib.OverlayClass
Imports CADAppHelp
Imports CADGUIControl
Imports CADShapeControl
Imports CADShapeControl.CADShapeEntity
Imports CADShapeControl.CADShapeEntity.ArchitecturalDrawing
Imports CADShapeControl.CADShapeEntity.ComponentDrawing
Imports CADShapeControl.CADShapeEntity.Electrical
Imports CxFmCommon.Constants
Imports GJComponent.BasicConst
Imports GJComponent.BasicDataStruct
Imports GJComponent.BasicDataStruct.QuickSelectData
Imports GJComponent.BasicDataStruct.ST.给排水
Imports GJComponent.BasicDataStruct.ST.给排水.ComplexReinforcementType
Imports GJComponent.BasicDataStruct.ST.给排水.NonCircularComponents
Imports GJComponent.BasicDataStruct.ST.结构.细部节点
Imports GJComponent.BasicDataStruct.ST.结构.配筋修改.顶板配筋修改

Partial Public Class GJBoardChange

    ''' <summary>
    ''' 依据板边和板轮廓长度，判断板边类型
    ''' </summary>
    ''' <param name="dicUIInfo">划线参数</param>
    ''' <param name="info">板信息类</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetTypeByPtToBEdgesLen(ByVal dicUIInfo As Dictionary(Of String, String), ByRef info As BoardInfoClass) As Boolean
        ' Because AndAlso binds tighter than OrElse, the method returns True at once in two cases:
        ' the size is already filled, or a plain or sloped board has an empty Layout.
        If Not String.IsNullOrEmpty(info.bjSize) OrElse (info.bjName = ComponentTypeEnum.普通板.ToString() OrElse info.bjName = ComponentTypeEnum.斜板.ToString()) AndAlso info.Layout = "" Then Return True
        Dim pt1 As New PointDouble, pt2 As New PointDouble
        ' pt1 and pt2 are the left and right ends of the board line, taken from its first two
        ' points; pt1 is later matched to pt3 and pt2 to pt4.
        GetLocationLeftAndRight(info.boardLine.ps(0), info.boardLine.ps(1), pt1, pt2)
        Dim ls As PointDouble() = Nothing
        ' The ordered outline points of every board profile are chained into one array, which
        ' grows by one slot per point, to build a single combined outline.
        For Each board As BoardProfle In info.BoardList
            Dim tmpLs As PointDouble() = Nothing
            GetUnionOrderPS(DirectCast(board.Profle, UnionBlock), tmpLs)
            If tmpLs Is Nothing Then Continue For
            For Each itemPt In tmpLs
                If ls Is Nothing Then ReDim ls(0) Else ReDim Preserve ls(ls.Length)
                ls(ls.Length - 1) = itemPt
            Next
        Next
        Dim UnionLine As GraphicsBlock = ConstructGraphy1(ls)
        ' The 150 extension is also the search radius used below, so only outline crossings within
        ' 150 of an end can be taken.
        Dim boardExtendLine As GraphicsBlock = GetExtendLineArc(info.boardLine, 150) '因为自然间墙垂直于板，所以延长不能超过墙厚度，避免误识别成侧墙
        Dim ptCol As List(Of PointDouble) = CADCommGraphyClass.GetTowObjsIntersectPts(boardExtendLine, UnionLine)
        ' If there is no crossing at all, plain and sloped boards are rejected with False, while
        ' every other kind is kept unchanged with True.
        If ptCol Is Nothing OrElse ptCol.Count = 0 Then
            If info.bjName = ComponentTypeEnum.普通板.ToString() OrElse info.bjName = ComponentTypeEnum.斜板.ToString() Then
                Return False
            Else
                Return True
            End If
        End If
        Dim pt3 As PointDouble = New PointDouble
        Dim minDis As Double = Double.MaxValue
        ' pt3 is the crossing nearest pt1, limited to 150. Because the test is >=, a tie goes to
        ' the later point. For example, with pt1 at (0,0) and crossings at (100,0) and (400,0),
        ' pt3 becomes (100,0), and the 400 crossing is ignored. If no crossing qualifies, pt3
        ' stays equal to a new PointDouble, and the code below uses that as "not found".
        For Each pt1Item In ptCol
            Dim len As Double = CalcDistance(pt1, pt1Item)
            If len > 150 Then Continue For
            If minDis >= len Then
                minDis = len
                pt3 = pt1Item
            End If
        Next

        ' pt4 is found the same way as pt3, but measured from the right end pt2.
        Dim pt4 As PointDouble = New PointDouble
        minDis = Double.MaxValue
        For Each pt2Item In ptCol
            Dim len As Double = CalcDistance(pt2, pt2Item)
            If len > 150 Then Continue For
            If minDis >= len Then
                minDis = len
                pt4 = pt2Item
            End If
        Next
        ' A plain or sloped board must reach the outline at both ends; if either end has no
        ' crossing, it is rejected.
        If info.bjName = ComponentTypeEnum.普通板.ToString() OrElse info.bjName = ComponentTypeEnum.斜板.ToString() Then
            If pt3.Equals(New PointDouble) OrElse pt4.Equals(New PointDouble) Then Return False
        End If
        ' When both ends reach the outline, the type is judged again, and the board line is cut
        ' back so it runs exactly from one outline crossing to the other.
        If Not pt3.Equals(New PointDouble) AndAlso Not pt4.Equals(New PointDouble) Then
            JudgeType(hookLines, info)
            pt1 = pt3
            pt2 = pt4
            info.boardLine = ConstructGraphy(pt1, pt2)
        Else
            ' When only one end (or neither) reaches the outline, only sump pits and column caps
            ' are sized against a nearby beam or core wall; other kinds simply snap whichever end
            ' was found.
            If info.bjName = ComponentTypeEnum.集水坑.ToString() OrElse
             info.bjName = ComponentTypeEnum.柱帽.ToString() Then
                If info.BeamList.Count + info.CoreWallList.Count > 0 Then
                    Dim tmpLen As Double = 0
                    Dim boundPt As New PointDouble
                    Dim tmpMinLen As Double = Double.MaxValue
                    Dim pt As PointDouble
                    ' pt is the end that did reach the outline, and the left end is preferred; the
                    ' member search below measures from it.
                    If Not pt3.Equals(New PointDouble) Then
                        pt = pt3
                    ElseIf Not pt4.Equals(New PointDouble) Then
                        pt = pt4
                    End If
                    ' Beams and core walls share one running minimum, so boundPt lands on the
                    ' member closest to pt that the board line reaches, and a tie goes to the later
                    ' member. The board line is extended by half the member width so it can reach
                    ' the member outline.
                    For Each beamItem In info.BeamList
                        Dim len As Double = GetPtToObjMinLen(pt, beamItem.Profle)
                        If len > tmpMinLen Then Continue For
                        Dim ptCol1 As List(Of PointDouble) = CADCommGraphyClass.GetTowObjsIntersectPts(GetExtendLineArc(info.boardLine, beamItem.width / 2), beamItem.Profle)
                        If ptCol1 Is Nothing OrElse ptCol1.Count = 0 Then Continue For
                        boundPt = ptCol1.First
                        tmpMinLen = len
                    Next
                    For Each coreWallItem In info.CoreWallList
                        Dim len As Double = GetPtToObjMinLen(pt, coreWallItem.Profle)
                        If len > tmpMinLen Then Continue For
                        Dim ptCol1 As List(Of PointDouble) = CADCommGraphyClass.GetTowObjsIntersectPts(GetExtendLineArc(info.boardLine, coreWallItem.width / 2), coreWallItem.Profle)
                        If ptCol1 Is Nothing OrElse ptCol1.Count = 0 Then Continue For
                        boundPt = ptCol1.First
                        tmpMinLen = len
                    Next
                    ' With no member reached there is nothing to measure to, so the edge is left
                    ' as when no member is listed.
                    If boundPt.Equals(New PointDouble) Then Return True
                    ' For a 扣边梁 type, bjSize is a "left,right" pair. The side that was snapped
                    ' gets its distance to boundPt, and the other side keeps its part of the UI
                    ' setting.
                    If info.bjTCType = ComponentTypeEnum.扣边梁.ToString() Then
                        If Not pt3.Equals(New PointDouble) Then
                            pt1 = pt3
                            info.boardLine = ConstructGraphy(pt1, pt2)
                            Dim LenL As Double = CalcDistance(pt1, boundPt)
                            If info.bjName = ComponentTypeEnum.集水坑.ToString Then
                                ' Example: if pt1 is 600 from boundPt and the UI value is
                                ' "300,450", bjSize becomes "600,450". Sump pits read
                                ' mp_RebarSize2; column caps read mp_ExtendRebarRow.
                                info.bjSize = LenL & "," & dicUIInfo(mp_RebarSize2).Split(","c)(1)
                            Else
                                info.bjSize = LenL & "," & dicUIInfo(mp_ExtendRebarRow).Split(","c)(1)
                            End If
                        ElseIf Not pt4.Equals(New PointDouble) Then
                            pt2 = pt4
                            info.boardLine = ConstructGraphy(pt1, pt2)
                            ' This is the mirror case: the right end is snapped, so the UI's first
                            ' value is kept and the measured length becomes the second.
                            Dim LenR As Double = CalcDistance(pt2, boundPt)
                            If info.bjName = ComponentTypeEnum.集水坑.ToString Then
                                info.bjSize = dicUIInfo(mp_RebarSize2).Split(","c)(0) & "," & LenR
                            Else
                                info.bjSize = dicUIInfo(mp_ExtendRebarRow).Split(","c)(0) & "," & LenR
                            End If
                        End If
                    Else
                        ' For other bjTCType values, bjSize is a single length. It is set only
                        ' when the snapped end matches the end that PointInBeam reports as lying
                        ' in a beam; otherwise bjSize and the board line are left unchanged.
                        Dim myBJOverType As String = Nothing
                        Dim myBJIndex As Integer = PointInBeam(info, myBJOverType)
                        If Not pt3.Equals(New PointDouble) AndAlso myBJOverType = BoardPointType.BegPoint Then
                            pt1 = pt3
                            info.boardLine = ConstructGraphy(pt1, pt2)
                            Dim LenL As Double = CalcDistance(pt1, boundPt)
                            info.bjSize = LenL
                        ElseIf Not pt4.Equals(New PointDouble) AndAlso myBJOverType = BoardPointType.EndPoint Then
                            pt2 = pt4
                            info.boardLine = ConstructGraphy(pt1, pt2)
                            Dim LenR As Double = CalcDistance(pt2, boundPt)
                            info.bjSize = LenR
                        End If
                    End If

                End If
            Else
                ' For kinds other than sump pit or column cap, only the board line is moved to the
                ' end that was found, and the size is not touched.
                If Not pt3.Equals(New PointDouble) Then
                    pt1 = pt3
                    info.boardLine = ConstructGraphy(pt1, pt2)
                ElseIf Not pt4.Equals(New PointDouble) Then
                    pt2 = pt4
                    info.boardLine = ConstructGraphy(pt1, pt2)
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' 连接板筋线
    ''' </summary>
    ''' <param name="LineCol"></param>
    ''' <remarks></remarks>
    Private Sub ConnectBoardRebarLine(ByRef LineCol As List(Of GraphicsBlock))
        ' The lines are loaded into the shared UnionGraphyClass quadtree. Each outer pass removes
        ' a seed line from both the dictionary and the tree, so the loop shrinks on every pass.
        UnionGraphyClass.Init(Nothing, LineCol)
        Dim dicGrapgy As Dictionary(Of Integer, GraphicsBlock) = UnionGraphyClass.graphyQuadTree.GetAllGraphy()
        ' LineCol is emptied here and rebuilt only from the merged groups, so the caller's list is
        ' replaced in place.
        LineCol.Clear()
        Do While dicGrapgy.Count > 0
            Dim graphyTempList As New List(Of GraphicsBlock)
            'get first Line
            Dim item1 As KeyValuePair(Of Integer, GraphicsBlock) = dicGrapgy.ElementAt(0)
            Dim firstLineID As Integer = item1.Key
            Dim firstLine As GraphicsBlock = item1.Value
            If dicGrapgy.ContainsKey(firstLineID) Then
                dicGrapgy.Remove(firstLineID)
            End If
            graphyTempList.Add(firstLine)
            UnionGraphyClass.graphyQuadTree.DeleteObj(firstLineID)
            ' Starting from the seed line, end-to-end joining gathers connected lines into the
            ' group, which is then sorted before the collinear merge below.
            UnionGraphyClass.UnionGraphyByEndToEnd(graphyTempList)
            OrderClass.GraphicsSort(graphyTempList)
            Dim iLine1 As Integer = 0
            Do While iLine1 <= graphyTempList.Count - 1
                Dim Line1 As GraphicsBlock = graphyTempList(iLine1)
                Dim pt1Line1 As New PointDouble, pt2Line1 As New PointDouble
                Line1.GetBegEndPoint(pt1Line1, pt2Line1)
                Dim LineLen As Double = CalcDistance(pt1Line1, pt2Line1)
                ' Only polylines at least 1500 long act as the base for merging; shorter lines and
                ' arcs pass through unchanged.
                If TypeOf Line1 Is PolyLineBlock AndAlso LineLen >= 1500 Then
                    Dim iLine2 As Integer = iLine1 + 1
                    Do While iLine2 <= graphyTempList.Count - 1
                        If iLine1 = iLine2 OrElse TryCast(graphyTempList(iLine2), PolyLineBlock) Is Nothing Then
                            iLine2 += 1
                            Continue Do
                        End If
                        Dim Line2 As GraphicsBlock = graphyTempList(iLine2)
                        Dim pt1Line2 As New PointDouble, pt2Line2 As New PointDouble
                        Line2.GetBegEndPoint(pt1Line2, pt2Line2)
                        Dim Line2Len As Double = CalcDistance(pt1Line2, pt2Line2)
                        ' A candidate is skipped if it is too long for the current recognitionType
                        ' (over 10000 for 板编号, over 3000 for 板筋). It is also skipped if it does
                        ' not intersect the base or is not collinear within the tolerances passed.
                        If (recognitionType = "板编号" AndAlso Line2Len > 10000) OrElse
                            (recognitionType = "板筋" AndAlso Line2Len > 3000) OrElse
                            Not IsIntersection(Line1, Line2) OrElse
                            Not CADComponentMath.IsOnTheSameLine(pt1Line1, pt2Line1, pt1Line2, pt2Line2, 1, 3) Then
                            iLine2 += 1
                            Continue Do
                        Else
                            Dim pts(3) As PointDouble
                            pts(0) = pt1Line1
                            pts(1) = pt2Line1
                            pts(2) = pt1Line2
                            pts(3) = pt2Line2
                            ' Once the four end points are ordered, the two segments merge only if
                            ' the two inner points coincide within 2. For example, (0,0)-(2000,0)
                            ' and (2000,0)-(4000,0) become (0,0)-(4000,0).
                            OrderClass.PtOrder(pts, 2)
                            If IsSamePoint(pts(1), pts(2), 2) Then
                                pt1Line1 = pts(0)
                                pt2Line1 = pts(3)
                                graphyTempList(iLine1) = ConstructGraphy(pts(0), pts(3))
                                Line1 = graphyTempList(iLine1)
                                ' After the removal the next candidate shifts into iLine2, so the
                                ' index is not advanced. The merged base can then absorb further
                                ' pieces in the same pass.
                                graphyTempList.RemoveAt(iLine2)
                            Else
                                iLine2 += 1
                            End If
                        End If
                    Loop
                End If
                iLine1 += 1
            Loop
            ' Each processed group is appended as it is finished, so LineCol ends up grouped by
            ' connected chain.
            LineCol.AddRange(graphyTempList)
        Loop
    End Sub

    ''' <summary>
    ''' 板筋信息中获取集水坑跨度
    ''' </summary>
    ''' <param name="infoList"></param>
    ''' <remarks></remarks>
    Private Sub GetJMSize(ByVal infoList As List(Of BoardInfoClass))
        ' Spans are recomputed only in rebar-change mode; otherwise every info keeps its current
        ' bjSize.
        If Not isRebarChange Then
            Return
        End If
        For Each info In infoList
            Dim tmpBoardLine As PolyLineBlock = info.boardLine
            Dim tmpLeftPt As New PointDouble
            Dim tmpRightPt As New PointDouble
            ' The board line's ends are tested for containment in the JM board profiles to find
            ' which board lies on each side.
            GetLocationLeftAndRight(info.boardLine.ps(0), info.boardLine.ps(1), tmpLeftPt, tmpRightPt)
            Dim tmpLen As Double = Double.MinValue
            Dim maxBoardIndex As Integer = -1
            Dim leftSize As Integer = 0
            Dim rightSize As Integer = 0
            Dim tmpList As New List(Of Integer)
            If info.bjName = ComponentTypeEnum.集水坑.ToString() Then
                If info.bjTCType = ComponentTypeEnum.扣边梁.ToString() Then
                    '对于不同分板处理，筋线连接后，具有两个钢筋，且钢筋是连续的，及板边对应两个板信息
                    For i As Integer = 0 To info.JMBoardList.Count - 1
                        Dim bd As BoardProfle = info.JMBoardList(i)
                        ' Because of the ElseIf, a profile that contains the left end is not also
                        ' checked for the right end. When several profiles match the same side,
                        ' the last one wins, and a side with no match keeps size 0.
                        If IsPointInGraphy(bd.Profle, tmpLeftPt) Then
                            leftSize = bd.BoardRebarSize
                        ElseIf IsPointInGraphy(bd.Profle, tmpRightPt) Then
                            rightSize = bd.BoardRebarSize
                        End If
                    Next
                    If info.bjName = ComponentTypeEnum.集水坑.ToString() Then
                        ' For a sump pit, both sides take the larger rebar size. For example, left
                        ' 120 and right 150 give "150,150".
                        Dim addValue As Integer = IIf(leftSize > rightSize, leftSize, rightSize)
                        info.bjSize = addValue.ToString & "," & addValue.ToString
                    End If
                ElseIf info.bjTCType = ComponentTypeEnum.非扣边梁.ToString() Then
                    For i As Integer = 0 To info.JMBoardList.Count - 1
                        Dim bd As BoardProfle = info.JMBoardList(i)
                        If (IsPointInGraphy(bd.Profle, tmpLeftPt) OrElse IsPointInGraphy(bd.Profle, tmpRightPt)) Then
                            maxBoardIndex = i
                        End If
                    Next
                    ' If neither end lies in any JM board, this info is skipped, and its bjSize is
                    ' left as it was.
                    If maxBoardIndex = -1 Then Continue For
                    Dim maxSize As Integer = info.JMBoardList(maxBoardIndex).BoardRebarSize
                    info.bjSize = maxSize
                End If
            ElseIf info.bjName = ComponentTypeEnum.柱帽.ToString() Then
                If info.bjTCType = ComponentTypeEnum.扣边梁.ToString() Then
                    For i As Integer = 0 To info.JMBoardList.Count - 1
                        Dim bd As BoardProfle = info.JMBoardList(i)
                        If IsPointInGraphy(bd.Profle, tmpLeftPt) Then
                            leftSize = bd.BoardRebarSize
                        ElseIf IsPointInGraphy(bd.Profle, tmpRightPt) Then
                            rightSize = bd.BoardRebarSize
                        End If
                    Next
                    If info.bjName = ComponentTypeEnum.柱帽.ToString() Then
                        ' Unlike the sump pit, a column cap keeps each side's own size. For
                        ' example, left 120 and right 150 give "120,150", and a side with no board
                        ' gives 0.
                        info.bjSize = leftSize.ToString & "," & rightSize.ToString
                    End If
                ElseIf info.bjTCType = ComponentTypeEnum.非扣边梁.ToString() Then
                    For i As Integer = 0 To info.JMBoardList.Count - 1
                        Dim bd As BoardProfle = info.JMBoardList(i)
                        ' For 非扣边梁 types, the last JM board containing either end supplies a
                        ' single size.
                        If (IsPointInGraphy(bd.Profle, tmpLeftPt) OrElse IsPointInGraphy(bd.Profle, tmpRightPt)) Then
                            maxBoardIndex = i
                        End If
                    Next
                    If maxBoardIndex = -1 Then Continue For
                    Dim maxSize As Integer = info.JMBoardList(maxBoardIndex).BoardRebarSize
                    info.bjSize = maxSize
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' 依据板侧边求板筋的位置
    ''' </summary>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    ''' <param name="info"></param>
    ''' <remarks></remarks>
    Private Sub RebarTypeByBoard(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByRef info As BoardInfoClass)
        'construct board bound by boardProfle
        Dim boardListTmp As PointDouble() = Nothing
        ' This builds the same combined outline as in GetTypeByPtToBEdgesLen. If no profile yields
        ' points, the info is left unclassified.
        For Each board As BoardProfle In info.BoardList
            Dim tmpLs As PointDouble() = Nothing
            GetUnionOrderPS(DirectCast(board.Profle, UnionBlock), tmpLs)
            If tmpLs Is Nothing Then Continue For
            For Each itemPt In tmpLs
                If boardListTmp Is Nothing Then ReDim boardListTmp(0) Else ReDim Preserve boardListTmp(boardListTmp.Length)
                boardListTmp(boardListTmp.Length - 1) = itemPt
            Next
        Next
        If boardListTmp Is Nothing Then Return
        Dim UnionLine As GraphicsBlock = ConstructGraphy1(boardListTmp)
        ' The number of board-line crossings with the outline decides the branch: exactly one
        ' crossing means the line leaves the outline at one place and is treated as a sump-pit
        ' edge.
        Dim ptCol2 As List(Of PointDouble) = CADCommGraphyClass.GetTowObjsIntersectPts(info.boardLine, UnionLine)
        Dim leftLen As Double = 0
        Dim rightlen As Double = 0
        GetPtToBoardLen(pt1, pt2, UnionLine, info, leftLen, rightlen)
        ' With one crossing, the sides are judged by 150. Both sides at least 150 gives 扣边梁. Only
        ' the right side at least 150 gives 左侧自动扣减. Any other case gives 右侧自动扣减.
        If ptCol2.Count = 1 Then
            info.bjType = ComponentTypeEnum.扣边板.ToString()
            info.bjName = ComponentTypeEnum.集水坑.ToString()
            If leftLen >= 150 AndAlso rightlen >= 150 Then
                info.bjTCType = ComponentTypeEnum.扣边梁.ToString()
            ElseIf rightlen >= 150 Then
                info.Direction = ComponentDirEnum.左侧自动扣减.ToString()
                info.bjTCType = ComponentTypeEnum.非扣边梁.ToString()
            Else
                info.Direction = ComponentDirEnum.右侧自动扣减.ToString()
                info.bjTCType = ComponentTypeEnum.非扣边梁.ToString()
            End If
        ElseIf info.bjName <> ComponentTypeEnum.斜板.ToString() Then
            ' A side with no measured hit stays Double.MaxValue. So one missing side plus a short
            ' other side (for example, left MaxValue and right 100) fails the first two tests. It
            ' then reaches the one-sided branch as if left were at least 150.
            If (leftLen = Double.MaxValue AndAlso rightlen = Double.MaxValue) OrElse (leftLen <= 150 AndAlso rightlen <= 150) Then
                JudgeType(hookLines, info)
            ElseIf leftLen >= 150 AndAlso rightlen >= 150 Then
                info.bjType = ComponentTypeEnum.搭边板.ToString()
                info.bjName = ComponentTypeEnum.柱帽.ToString
                info.bjTCType = ComponentTypeEnum.扣边梁.ToString()
            Else
                ' Here the direction mapping is the reverse of the single-crossing branch: a long
                ' left side gives 右侧自动扣减. Example: left 200 and right 80 give 右侧自动扣减 with 非扣边梁.
                If leftLen >= 150 OrElse rightlen >= 150 Then
                    info.bjType = ComponentTypeEnum.搭边板.ToString()
                    info.bjName = ComponentTypeEnum.柱帽.ToString
                    If leftLen >= 150 Then
                        info.Direction = ComponentDirEnum.右侧自动扣减.ToString()
                    Else
                        info.Direction = ComponentDirEnum.左侧自动扣减.ToString()
                    End If
                    info.bjTCType = ComponentTypeEnum.非扣边梁.ToString()
                End If
            End If
        End If
    End Sub

    Private Sub GetPtToBoardLen(pt1 As PointDouble, pt2 As PointDouble,
                               Union As GraphicsBlock, info As BoardInfoClass,
                               ByRef leftLen As Double, ByRef rightlen As Double)
        Dim PT1_Left As PointDouble = pt1
        Dim PT1_Right As PointDouble = pt2
        ' Both results start at Double.MaxValue, and a side keeps that value when no outline
        ' member yields a hit, which callers treat as "no edge found".
        leftLen = Double.MaxValue
        rightlen = Double.MaxValue
        For Each graphyItem As GraphicsBlock In DirectCast(Union, UnionBlock).data
            Dim pt As New PointDouble
            ' Only outline members that touch the board line are measured; each one contributes at
            ' most one hit point.
            If Not CADCommGraphyClass.TowGrapsIsIntersect(graphyItem, info.boardLine) Then Continue For
            If TypeOf (graphyItem) Is PolyLineBlock Then
                Dim beg As New PointDouble
                Dim ends As New PointDouble
                graphyItem.GetBegEndPoint(beg, ends)
                ' The board line is extended infinitely through pt1 and pt2, but the hit counts
                ' only if it falls on the outline segment itself.
                pt = GetTowLineIntersecPt(PT1_Left, PT1_Right, beg, ends)
                If Not (IsOnSect(pt, beg, ends)) Then Continue For
            ElseIf TypeOf (graphyItem) Is ArcBlock Then
                Dim pts() As PointDouble = Nothing
                Dim originPt As PointDouble = GetOriginPtByMbr(graphyItem.DblMbr)
                Dim Radius As Double = GetRadiusByMbr(graphyItem.DblMbr)
                ' The arc's angles are turned into 360 minus each value, with start and end
                ' swapped, before the arc-line test. The arc's center and radius are taken from
                ' its bounding rectangle.
                Dim StartAng As Double = 360 - DirectCast(graphyItem, ArcBlock).EndAng
                Dim EndAng As Double = 360 - DirectCast(graphyItem, ArcBlock).StartAng
                GetArcLineIntersectPt(PT1_Left, PT1_Right, originPt, Radius, StartAng, EndAng, pts)
                If pts Is Nothing OrElse pts.Length = 0 Then Continue For
                For i As Integer = 0 To pts.Length - 1
                    ' The first intersection that lies within the arc's sweep, with tolerance 3,
                    ' is used, and any second one is ignored.
                    If Not IsINArc(pts(i), originPt, Radius, StartAng, EndAng, 3) Then Continue For
                    pt = pts(i)
                    Exit For
                Next
            End If
            ' A hit equal to a new PointDouble is treated as no hit, the same sentinel that
            ' GetTypeByPtToBEdgesLen uses.
            If pt.Equals(New PointDouble) Then Continue For
            ' Each side keeps the smallest distance over all hits. For example, hits at 90 and 300
            ' from pt1 leave leftLen at 90.
            If leftLen > CalcDistance(pt1, pt) Then leftLen = CalcDistance(pt1, pt)
            If rightlen > CalcDistance(pt2, pt) Then rightlen = CalcDistance(pt2, pt)
        Next

    End Sub
End Class
