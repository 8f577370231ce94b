' Works out a board's reference line (info.boardLine), its type and the text labels near it,
' filling the BoardInfoClass passed by reference. MJAndDjLengthen stretches the line to the
' farthest pair of crossings with beams, core walls or board outlines. PreliminaryJudgment and
' JudgeType set bjType and bjName from a pen code or from short hook lines, with a mode or UI
' fallback. GetBoardRebarBZ reads indexed texts near the line. GetBoard collects the board
' profiles the line crosses or lies in. The methods share BoardQuadData, and they depend on each
' other's results: MJAndDjLengthen reads bjType and BoardList, and GetBoardRebarBZ skips size
' values for MJ and DJ types.
Imports System.Text.RegularExpressions
Imports CadLib
Imports GraphicsMathLib.ComponentMath
Imports GraphicsMathLib.LayerObjectClass
Imports RebarChange.CADCommMdClass
Imports RebarChange.ConstDefine
Imports RebarChange.CADCommGraphyClass
Imports RebarChange.CADCommTextClass

Partial Public Class GJBoardChange
    ''' <summary>
    ''' Acts only on DJ and MJ boards. It gathers every point where a very long line through the
    ''' board line meets the supports, then replaces the board line with the segment between the two
    ''' points farthest apart. Supports are the beams and core walls when there are at least two of
    ''' them combined; otherwise they are the members of each board outline in BoardList.
    ''' </summary>
    Private Sub MJAndDjLengthen(ByRef info As BoardInfoClass)
        If info.bjType = GJBoardProperty.BJ_DJ Or info.bjType = GJBoardProperty.BJ_MJ Then
            Dim ptList As New List(Of PointDouble)
            ' The two end points are pushed 100000 drawing units outward so the test line reaches
            ' supports well beyond the drawn board line.
            Dim extendPt1 As PointDouble = GetExtendPt(info.boardLine.ps(1), info.boardLine.ps(0), 100000)
            Dim extendPt2 As PointDouble = GetExtendPt(info.boardLine.ps(0), info.boardLine.ps(1), 100000)
            Dim xLineAngle As Double = GraphicsMathLib.ComponentMath.GetLineAngle(extendPt1, extendPt2)
            Dim xLine As PolyLineBlock = ConstructGraphy(extendPt1, extendPt2)
            If info.BeamList.Count + info.CoreWallList.Count >= 2 Then
                For Each beam As BeamProfle In info.BeamList
                    Dim beamObj As GraphicsBlock = beam.Profle
                    ' IsIntersection is a cheap pre-filter, so the intersection points are
                    ' computed only for profiles that actually touch the long line.
                    If IsIntersection(beamObj, xLine) = False Then
                        Continue For
                    End If
                    If TypeOf (beamObj) Is PolyLineBlock Then
                        Dim begpt As PointDouble
                        Dim endpt As PointDouble
                        Dim polyObj As PolyLineBlock = beamObj
                        polyObj.GetBegEndPoint(begpt, endpt)
                        ' A polyline profile contributes at most one point. That point is kept
                        ' only if IsOnSect places it between the polyline's begin and end points.
                        Dim curPt As PointDouble = GetTowGraphyPt(xLine, beamObj)
                        If IsOnSect(curPt, begpt, endpt) = True Then
                            ptList.Add(curPt)
                        End If
                    ElseIf TypeOf (beamObj) Is ArcBlock Then
                        Dim curArc As ArcBlock = beamObj
                        Dim curArcPts() As PointDouble = Nothing
                        Dim curCenterpt As PointDouble = GetOriginPtByMbr(beam.Profle.DblMbr)
                        Dim curRadius As Double = GetRadiusByMbr(beam.Profle.DblMbr)
                        ' Arc angles are mirrored as 360 minus the stored angle and passed in end,
                        ' start order. For example, StartAng 30 and EndAng 120 become 330 and 240,
                        ' and they are passed as 240, 330.
                        Dim curEnd As Double = 360 - curArc.EndAng
                        Dim curStart As Double = 360 - curArc.StartAng
                        GetArcLineIntersectPt(extendPt1, extendPt2, curCenterpt, curRadius, curEnd, curStart, curArcPts)
                        ' No crossing leaves curArcPts as Nothing, so the profile is skipped
                        ' rather than indexed.
                        If curArcPts Is Nothing Then
                            Continue For
                        End If
                        For i As Integer = 0 To curArcPts.Length - 1
                            ' Each candidate is re-checked against the arc span with tolerance 3,
                            ' so a crossing of the full circle outside the drawn arc is dropped.
                            If IsINArc(curArcPts(i), curCenterpt, curRadius, curEnd, curStart, 3) = True Then
                                ptList.Add(curArcPts(i))
                            End If
                        Next
                    End If
                Next

                ' Core walls go through the same polyline and arc tests as beams, and their points
                ' are added to the same list.
                For Each coreWall As CoreWallProfle In info.CoreWallList
                    Dim beamObj As GraphicsBlock = coreWall.Profle
                    If IsIntersection(beamObj, xLine) = False Then
                        Continue For
                    End If
                    If TypeOf (beamObj) Is PolyLineBlock Then
                        Dim begpt As PointDouble
                        Dim endpt As PointDouble
                        Dim polyObj As PolyLineBlock = beamObj
                        polyObj.GetBegEndPoint(begpt, endpt)
                        Dim curPt As PointDouble = GetTowGraphyPt(xLine, beamObj)
                        If IsOnSect(curPt, begpt, endpt) = True Then
                            ptList.Add(curPt)
                        End If
                    ElseIf TypeOf (beamObj) Is ArcBlock Then
                        Dim curArc As ArcBlock = beamObj
                        Dim curArcPts() As PointDouble = Nothing
                        Dim curCenterpt As PointDouble = GetOriginPtByMbr(coreWall.Profle.DblMbr)
                        Dim curRadius As Double = GetRadiusByMbr(coreWall.Profle.DblMbr)
                        Dim curEnd As Double = 360 - curArc.EndAng
                        Dim curStart As Double = 360 - curArc.StartAng
                        GetArcLineIntersectPt(extendPt1, extendPt2, curCenterpt, curRadius, curEnd, curStart, curArcPts)
                        If curArcPts Is Nothing Then
                            Continue For
                        End If
                        For i As Integer = 0 To curArcPts.Length - 1
                            If IsINArc(curArcPts(i), curCenterpt, curRadius, curEnd, curStart, 3) = True Then
                                ptList.Add(curArcPts(i))
                            End If
                        Next
                    End If
                Next
            ElseIf info.BoardList.Count > 0 Then
                ' Reached when there are fewer than two beams and walls combined. Each board
                ' profile is cast to UnionBlock, so a profile of another type raises an
                ' InvalidCastException here.
                For i As Integer = 0 To info.BoardList.Count - 1
                    Dim jmBoard As BoardProfle = info.BoardList(i)
                    For Each boardObj As Object In CType(jmBoard.Profle, UnionBlock).data
                        If IsIntersection(boardObj, xLine) = False Then
                            Continue For
                        End If
                        If TypeOf (boardObj) Is PolyLineBlock Then
                            Dim begpt As PointDouble
                            Dim endpt As PointDouble
                            Dim polyObj As PolyLineBlock = boardObj
                            polyObj.GetBegEndPoint(begpt, endpt)
                            Dim curPt As PointDouble = GetTowGraphyPt(xLine, boardObj)
                            If IsOnSect(curPt, begpt, endpt) = True Then
                                ptList.Add(curPt)
                            End If
                        ElseIf TypeOf (boardObj) Is ArcBlock Then
                            Dim curArc As ArcBlock = boardObj
                            Dim curArcPts() As PointDouble = Nothing
                            ' boardObj is typed Object, so DblMbr is resolved at run time.
                            Dim curCenterpt As PointDouble = GetOriginPtByMbr(boardObj.DblMbr)
                            Dim curRadius As Double = GetRadiusByMbr(boardObj.DblMbr)
                            Dim curEnd As Double = 360 - curArc.EndAng
                            Dim curStart As Double = 360 - curArc.StartAng
                            GetArcLineIntersectPt(extendPt1, extendPt2, curCenterpt, curRadius, curEnd, curStart, curArcPts)
                            If curArcPts Is Nothing Then
                                Continue For
                            End If
                            For j As Integer = 0 To curArcPts.Length - 1
                                If IsINArc(curArcPts(j), curCenterpt, curRadius, curEnd, curStart, 3) = True Then
                                    ptList.Add(curArcPts(j))
                                End If
                            Next
                        End If
                    Next
                Next
            End If

            ' With no crossings the board line is left as it was.
            If ptList.Count = 0 Then Exit Sub
            Dim maxDis As Double = Double.MinValue
            Dim maxPt1 As New PointDouble, maxPt2 As New PointDouble
            ' Every ordered pair is compared, so each pair is seen twice. Strict ">" keeps the
            ' first pair found at the maximum. For example, points at x = 0, 3000 and 6000 on a
            ' horizontal line give the pair 0 and 6000, a line of length 6000. With a single point
            ' no pair is compared. If all points coincide, the pair is still assigned with
            ' distance 0.
            For i As Integer = 0 To ptList.Count - 1
                For j As Integer = 0 To ptList.Count - 1
                    If i = j Then Continue For
                    Dim tmpDis = CalcDistance(ptList(i), ptList(j))
                    If tmpDis > maxDis Then
                        maxDis = tmpDis
                        maxPt1 = ptList(i)
                        maxPt2 = ptList(j)
                    End If
                Next
            Next
            If maxPt1.Equals(Nothing) = False AndAlso maxPt2.Equals(Nothing) = False Then
                ' A new graphic replaces info.boardLine, so later reads of the board line see the
                ' lengthened segment.
                info.boardLine = ConstructGraphy(maxPt1, maxPt2)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets type and name from the polyline's pen code alone. Codes 11 and 22 each map to one fixed
    ''' pair, and any other code leaves info unchanged.
    ''' </summary>
    Private Sub PreliminaryJudgment(ByRef hookLines As List(Of GraphicsBlock), ByRef obj As PolyLineBlock, ByRef info As BoardInfoClass)
        If obj.PenCode = 11 Then
            info.bjType = GJBoardProperty.BJ_MJ
            info.bjName = GJBoardProperty.BJ_FJ
        ElseIf obj.PenCode = 22 Then
            info.bjType = GJBoardProperty.BJ_TC
            info.bjName = GJBoardProperty.BJ_YZJ
        End If

    End Sub
    ''' <summary>
    ''' Sets type and name from a hook line. A hook must be no longer than 450, cross the board
    ''' line, and have one end on the board line's left or right end point. The side of its other
    ''' end, from GetDirection relative to the left-to-right line, picks DJ for -1 and MJ for 1. The
    ''' first such hook decides and is removed from the caller's list.
    ''' </summary>
    Private Sub JudgeType(ByRef hookLines As List(Of GraphicsBlock), ByRef info As BoardInfoClass)
        Dim leftPt, rightPt As PointDouble
        GetLocationLeftAndRight(info.boardLine.ps(0), info.boardLine.ps(1), leftPt, rightPt)
        '双向
        info.bjName = ""
        For j As Integer = 0 To hookLines.Count - 1
            Dim obj As GraphicsBlock = hookLines.Item(j)
            Dim stPt As PointDouble, edPt As PointDouble
            obj.GetBegEndPoint(stPt, edPt)
            Dim objDis As Double = CalcDistance(stPt, edPt)
            ' Longer lines are not treated as hooks; only segments up to 450 units end to end are
            ' considered.
            If objDis > 450 Then Continue For
            Dim objAngle = GraphicsMathLib.ComponentMath.GetLineAngle(stPt, edPt)
            If IsIntersection(info.boardLine, obj) = True Then
                If IsSamePoint(leftPt, stPt) = True OrElse IsSamePoint(rightPt, stPt) = True Then
                    Dim curDirection = GetDirection(leftPt, rightPt, edPt)
                    ' Removal happens only when a direction was found, and the loop exits right
                    ' after, so the index shift never affects later iterations. Any other
                    ' direction value, such as 0, keeps the hook and the search goes on.
                    If curDirection = -1 OrElse curDirection = 1 Then hookLines.RemoveAt(j)
                    If curDirection = -1 Then
                        info.bjType = GJBoardProperty.BJ_DJ
                        info.bjName = GJBoardProperty.BJ_DJMBLP
                        Exit For
                    ElseIf curDirection = 1 Then
                        info.bjType = GJBoardProperty.BJ_MJ
                        info.bjName = GJBoardProperty.BJ_FJ
                        Exit For
                    End If
                ElseIf IsSamePoint(leftPt, edPt) = True OrElse IsSamePoint(rightPt, edPt) = True Then
                    Dim curDirection = GetDirection(leftPt, rightPt, stPt)
                    If curDirection = -1 OrElse curDirection = 1 Then hookLines.RemoveAt(j)
                    If curDirection = -1 Then
                        info.bjType = GJBoardProperty.BJ_DJ
                        info.bjName = GJBoardProperty.BJ_DJMBLP
                        Exit For
                    ElseIf curDirection = 1 Then
                        info.bjType = GJBoardProperty.BJ_MJ
                        info.bjName = GJBoardProperty.BJ_FJ
                        Exit For
                    End If
                End If
            End If
        Next
        ' With no deciding hook, the strengthenPlan recognition mode always gives DJ. Otherwise
        ' the XML_FH entry of dicUIInfo chooses: "左" (left) gives DJ, and any other value gives
        ' MJ.
        If String.IsNullOrEmpty(info.bjName) = True Then
            If recognitionType = RecognitionType.strengthenPlan Then '当为方案版时
                info.bjType = GJBoardProperty.BJ_DJ
                info.bjName = GJBoardProperty.BJ_DJMBLP
            Else
                If dicUIInfo(XML_FH) = "左" Then
                    info.bjType = GJBoardProperty.BJ_DJ
                    info.bjName = GJBoardProperty.BJ_DJMBLP
                Else
                    info.bjType = GJBoardProperty.BJ_MJ
                    info.bjName = GJBoardProperty.BJ_FJ
                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' Scans texts indexed in quadTreeBz within 500 of the board line's bounding box, keeping only
    ''' texts whose angle matches pt1 to pt2. Numeric texts without "@" become the size in bjSize,
    ''' but only for types other than MJ and DJ. Texts containing "#" become NumberText. Other texts
    ''' give the label code in bjBz or are collected in NonTextObjs. For MJ and DJ boards a numeric
    ''' text falls to the label branch, where the IsNumeric check keeps it out of NonTextObjs.
    ''' </summary>
    Private Sub GetBoardRebarBZ(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal pBoardParam As BoardParam, ByRef info As BoardInfoClass)
        Dim recBoardAngle As Double = GraphicsMathLib.ComponentMath.GetLineAngle(pt1, pt2)
        ' Running minimum distances. bjsizeDis covers sizes whose foot point lies nearer pt1 (and
        ' every size in normal mode), bjbzDis1 covers sizes nearer pt2, and bjbzDis covers label
        ' codes.
        Dim bjsizeDis As Double = Double.MaxValue
        Dim bjbzDis As Double = Double.MaxValue
        Dim bjsizeDis1 As Double = Double.MaxValue
        Dim bjbzDis1 As Double = Double.MaxValue
        Dim extendRec As MBRDoubleVar = info.boardLine.DblMbr
        extendRec = CADCommGraphyClass.ExtenMBR(extendRec, 500)
        Dim textStrIDList As List(Of Integer) = BoardQuadData.quadTreeBz.GetIdListByMBR(extendRec)
        If textStrIDList Is Nothing OrElse textStrIDList.Count = 0 Then Exit Sub
        ' Duplicate ids are removed so each text is weighed once.
        textStrIDList = textStrIDList.Distinct.ToList
        For Each id As Integer In textStrIDList
            Dim oneTestData As TextData = Nothing
            If BoardQuadData.bzObjs.TryGetValue(id, oneTestData) = False Then
                Continue For
            End If

            Dim textObj As TextObjectBlock
            textObj = oneTestData.textObj
            ' Distances are measured from both the insertion point and the text's mid point. A
            ' text passes if either one is within 500 of the line.
            Dim testikpt1 As New PointDouble(textObj.X, textObj.Y)

            If GraphicsMathLib.ComponentMath.IsSameAngle(recBoardAngle, textObj.Angle) = False Then
                Continue For
            End If

            If IsNumeric(textObj.TextStr) = True AndAlso textObj.TextStr.Contains("@") = False AndAlso info.bjType <> GJBoardProperty.BJ_MJ AndAlso info.bjType <> GJBoardProperty.BJ_DJ Then
                Dim valueStr As String = Regex.Replace(textObj.TextStr, ConstDefine.ConstDefine.REGULAR_GETNUM, "")
                ' Values below 100 are ignored. For example, "80" is skipped and "150" is kept.
                If CDbl(valueStr) < 100 Then
                    Continue For
                End If
                Dim oneTextPt As PointDouble = GetTextMidPt(textObj)
                Dim tntersectPt As PointDouble = NormalLineInterSect(testikpt1, pt1, pt2)
                Dim intersectDist As Double = CalcDistance(tntersectPt, testikpt1)

                Dim tntersectPt1 As PointDouble = NormalLineInterSect(oneTextPt, pt1, pt2)
                Dim intersectDist1 As Double = CalcDistance(tntersectPt1, oneTextPt)
                If intersectDist > 500 AndAlso intersectDist1 > 500 Then
                    Continue For
                End If

                ' At least one of the two perpendicular foot points must pass IsBreakLine against
                ' pt1 to pt2.
                If IsBreakLine(pt1, pt2, tntersectPt) = False AndAlso IsBreakLine(pt1, pt2, tntersectPt1) = False Then
                    Continue For
                End If
                ' Normal mode keeps the single nearest size text, using the smaller of its two
                ' distances. For example, with distances 120 and 80 and a best so far of 200, the
                ' second branch wins and the best becomes 80.
                If info.bjTCType = GJBoardProperty.BJ_NORMAL Then
                    If intersectDist < bjsizeDis AndAlso intersectDist < intersectDist1 Then
                        info.bjSize = valueStr
                        info.textObj = oneTestData
                        bjsizeDis = intersectDist
                    ElseIf intersectDist1 < bjsizeDis Then
                        info.bjSize = valueStr
                        info.textObj = oneTestData
                        bjsizeDis = intersectDist1
                    End If
                ElseIf info.bjTCType = GJBoardProperty.BJ_ADDSUBSECT Then
                    If Not info.textObj Is Nothing Then
                        Dim basePt As PointDouble = GetTextMidPt(info.textObj.textObj)
                        Dim changePt As PointDouble = GetTextMidPt(textObj)
                        Dim teXtObject As GraphicsBlock = ConstructGraphy(basePt, changePt)
                        If IsIntersection(teXtObject, info.boardLine) = True Then
                            ' A foot point nearer pt2 than pt1 puts the text in the pt2 half,
                            ' tracked by bjbzDis1.
                            If CalcDistance(pt1, tntersectPt) > CalcDistance(pt2, tntersectPt) Then
                                If intersectDist < bjbzDis1 AndAlso intersectDist < intersectDist1 Then
                                    info.bjSize = valueStr
                                    info.textObj = oneTestData
                                    bjbzDis1 = intersectDist
                                ElseIf intersectDist1 < bjbzDis1 Then
                                    info.bjSize = valueStr
                                    info.textObj = oneTestData
                                    bjbzDis1 = intersectDist1
                                End If
                            Else
                                If intersectDist < bjsizeDis AndAlso intersectDist < intersectDist1 Then
                                    info.bjSize = valueStr
                                    info.textObj = oneTestData
                                    bjsizeDis = intersectDist
                                ElseIf intersectDist1 < bjsizeDis Then
                                    info.bjSize = valueStr
                                    info.textObj = oneTestData
                                    bjsizeDis = intersectDist1
                                End If
                            End If

                            ' A replacement made here skips the comma joining below.
                            Continue For
                        End If
                    End If
                    ' Texts on the same side are joined into a comma list in line order. A value
                    ' in the pt2 half is appended and a value in the pt1 half is prepended. For
                    ' example, an existing "200" plus "150" nearer pt2 gives "200,150", and nearer
                    ' pt1 gives "150,200".
                    If CalcDistance(pt1, tntersectPt) > CalcDistance(pt2, tntersectPt) Then
                        If intersectDist < bjbzDis1 AndAlso intersectDist < intersectDist1 Then
                            If String.IsNullOrEmpty(info.bjSize) Then
                                info.bjSize = valueStr
                            Else
                                info.bjSize = info.bjSize & "," & valueStr
                            End If
                            info.textObj = oneTestData
                            bjbzDis1 = intersectDist
                        ElseIf intersectDist1 < bjbzDis1 Then
                            If String.IsNullOrEmpty(info.bjSize) Then
                                info.bjSize = valueStr
                            Else
                                info.bjSize = info.bjSize & "," & valueStr
                            End If
                            info.textObj = oneTestData
                            bjbzDis1 = intersectDist1
                        End If
                    Else
                        If intersectDist < bjsizeDis AndAlso intersectDist < intersectDist1 Then
                            If String.IsNullOrEmpty(info.bjSize) Then
                                info.bjSize = valueStr
                            Else
                                info.bjSize = valueStr & "," & info.bjSize
                            End If
                            info.textObj = oneTestData
                            bjsizeDis = intersectDist
                        ElseIf intersectDist1 < bjsizeDis Then
                            If String.IsNullOrEmpty(info.bjSize) Then
                                info.bjSize = valueStr
                            Else
                                info.bjSize = valueStr & "," & info.bjSize
                            End If
                            info.textObj = oneTestData
                            bjsizeDis = intersectDist1
                        End If
                    End If

                End If
            ElseIf textObj.TextStr.Contains("#") = True Then  '加
                ' For "#" texts the line is lengthened 300 at each end, so numbers just past an
                ' end still project onto it.
                Dim newstPt1 As PointDouble = GetExtendPt(pt1, pt2, 300)
                Dim newEndPt1 As PointDouble = GetExtendPt(pt2, pt1, 300)
                Dim addNum As PointDouble = NormalLineInterSect(testikpt1, newEndPt1, newstPt1)
                Dim addNumDis As Double = CalcDistance(addNum, testikpt1)
                ' A second probe lies half the text's MBR XMax along the text angle from its
                ' insertion point. It is measured straight to the foot point, not perpendicular to
                ' the line.
                Dim extendAddNum As PointDouble = GetExtendPt(testikpt1, textObj.Angle, textObj.MBR.XMax / 2)
                Dim extendDist As Double = CalcDistance(addNum, extendAddNum)
                If addNumDis > 500 AndAlso extendDist > 500 Then
                    Continue For
                End If
                If IsBreakLine(newEndPt1, newstPt1, addNum) = False Then
                    Continue For
                End If
                ' No distance ranking is used, so the last qualifying "#" text in the scan wins.
                info.NumberText = textObj
            Else
                '除了加数和数值 其他都取编号
                Dim oneTextPt As PointDouble = GetTextMidPt(textObj)
                Dim tntersectPt As PointDouble = NormalLineInterSect(testikpt1, pt1, pt2)
                Dim intersectDist As Double = CalcDistance(tntersectPt, testikpt1)

                Dim tntersectPt1 As PointDouble = NormalLineInterSect(oneTextPt, pt1, pt2)
                Dim intersectDist1 As Double = CalcDistance(tntersectPt1, oneTextPt)
                If intersectDist > 500 AndAlso intersectDist1 > 500 Then
                    Continue For
                End If

                If IsBreakLine(pt1, pt2, tntersectPt) = False AndAlso IsBreakLine(pt1, pt2, tntersectPt1) = False Then
                    Continue For
                End If

                ' The text is uppercased and the REGULAR_KHTEXT matches are removed. "/" becomes a
                ' lowercase "k" after uppercasing, so regularBGJ sees a lowercase k.
                Dim bzStr As String = textObj.TextStr.ToUpper
                bzStr = Regex.Replace(bzStr, ConstDefine.ConstDefine.REGULAR_KHTEXT, "")
                If bzStr.Contains("/") Then
                    '替换/为k
                    bzStr = bzStr.Replace("/", "k")
                End If
                ' The nearest matching text wins, and only the matched substring is stored in
                ' bjBz, not the whole text.
                Dim bzMacth As Boolean = regularBGJ.IsMatch(bzStr)
                If bzMacth = True Then
                    If intersectDist < bjbzDis AndAlso intersectDist < intersectDist1 Then
                        Dim matchstr As Match = regularBGJ.Match(bzStr)
                        Dim valueStr As String = matchstr.Value
                        info.bjBz = valueStr
                        bjbzDis = intersectDist
                    ElseIf intersectDist1 < bjbzDis Then
                        Dim matchstr As Match = regularBGJ.Match(bzStr)
                        Dim valueStr As String = matchstr.Value
                        info.bjBz = valueStr
                        bjbzDis = intersectDist1
                    End If
                ElseIf textObj.TextStr.Contains(ConstDefine.ConstDefine.ORIGINMARK) = False AndAlso IsNumeric(textObj.TextStr) = False Then
                    info.NonTextObjs.Add(textObj)
                End If
            End If
        Next

    End Sub


    ''' <summary>
    ''' Finds board profiles in quadTreeBoard whose bounding boxes meet the board line's box grown
    ''' by 10, and adds them to info.BoardList. NonSupport picks between a fixed 250 extension of
    ''' the line and an extension sized from the first support's width. It returns True only in the
    ''' first mode, when some board meets the extended segment at two or more points; the NonSupport
    ''' mode always returns False. info.JMBoardList is replaced on every call.
    ''' </summary>
    Private Function GetBoard(ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal pBoardParam As BoardParam, ByRef info As BoardInfoClass, ByVal NonSupport As Boolean) As Boolean
        Dim recBoardAngle As Double = GraphicsMathLib.ComponentMath.GetLineAngle(pt1, pt2)
        Dim extendPt1 As New PointDouble
        Dim extendPt2 As New PointDouble

        Dim istate As Boolean = False
        ' A BoardProfle whose Profle is Nothing marks "no fallback yet". The first board with any
        ' crossing is stored here.
        Dim maxInterSectBoard As New BoardProfle
        Dim boarIDlist As List(Of BoardProfle) = New List(Of BoardProfle)
        If NonSupport = False Then
            extendPt2 = GetExtendPt(pt1, pt2, 250)
            extendPt1 = GetExtendPt(pt2, pt1, 250)
            Dim extendRec As MBRDoubleVar = info.boardLine.DblMbr
            extendRec = CADCommGraphyClass.ExtenMBR(extendRec, 10)
            Dim boardIDs As List(Of Integer) = BoardQuadData.quadTreeBoard.GetIdListByMBR(extendRec)
            If boardIDs Is Nothing OrElse boardIDs.Count = 0 Then
                Return False
            End If
            boardIDs = boardIDs.Distinct.ToList
            For Each id As Integer In boardIDs
                Dim oneBoard As BoardProfle = Nothing
                If BoardQuadData.boardObjs.TryGetValue(id, oneBoard) = False Then
                    Continue For
                End If
                Dim pModel As GraphicsBlock = oneBoard.Profle

                Dim intersectnum As Integer = CADCommGraphyClass.IsSectRectBreakCount(extendPt1, extendPt2, pModel)                           '判断矩形和实体的交点个数
                If intersectnum > 0 AndAlso maxInterSectBoard.Profle Is Nothing Then
                    maxInterSectBoard = oneBoard
                End If
                If intersectnum >= 2 Then                                                               '判断两上端点是否在梁体内部
                    info.BoardList.Add(oneBoard)
                    istate = True
                ElseIf GraphicsMathLib.ComponentMath.IsFullContain(pModel, info.boardLine) = True Then
                    Dim pt_1 = GetPtToObjMinLen(pt1, pModel)
                    Dim pt_2 = GetPtToObjMinLen(pt2, pModel)
                    Dim startpt As PointDouble
                    If pt_1 < pt_2 Then
                        startpt = pt1
                    Else
                        startpt = pt2
                    End If
                    info.pt = startpt
                    info.BoardList.Add(oneBoard)
                End If

            Next
        Else
            ' Without beams or walls nothing is searched. The extension is the width of the first
            ' beam, or of the first core wall when there are no beams, plus 50. For example, width
            ' 200 extends each end by 250 and grows each outline by 100.
            If info.BeamList.Count + info.CoreWallList.Count = 0 Then Return istate
            Dim ExtenDis As Double = 0
            If info.BeamList.Count > 0 Then
                ExtenDis = info.BeamList(0).width
            ElseIf info.CoreWallList.Count > 0 Then
                ExtenDis = info.CoreWallList(0).width
            End If
            extendPt2 = GetExtendPt(pt1, pt2, ExtenDis + 50)
            extendPt1 = GetExtendPt(pt2, pt1, ExtenDis + 50)
            Dim extendRec As MBRDoubleVar = info.boardLine.DblMbr
            extendRec = CADCommGraphyClass.ExtenMBR(extendRec, 10)
            Dim boardIDs As List(Of Integer) = BoardQuadData.quadTreeBoard.GetIdListByMBR(extendRec)
            If boardIDs Is Nothing OrElse boardIDs.Count = 0 Then
                Return False
            End If
            boardIDs = boardIDs.Distinct.ToList
            For Each id As Integer In boardIDs
                Dim oneBoard As BoardProfle = Nothing
                If BoardQuadData.boardObjs.TryGetValue(id, oneBoard) = False Then
                    Continue For
                End If
                Dim pModel As GraphicsBlock = oneBoard.Profle
                Dim newModel As GraphicsBlock = Nothing
                GetExtenGraphy(pModel, ExtenDis / 2, newModel, False)
                ' An outline grown by half the support width that wholly contains the line is
                ' accepted outright.
                If GraphicsMathLib.ComponentMath.IsFullContain(newModel, info.boardLine) = True Then
                    info.BoardList.Add(oneBoard)
                    boarIDlist.Add(oneBoard)
                    Continue For
                End If
                ' With two or more supports, two crossings put a board in both lists. A single
                ' crossing puts it only in JMBoardList and makes it a fallback candidate.
                If info.BeamList.Count + info.CoreWallList.Count >= 2 Then
                    Dim intersectnum As Integer = CADCommGraphyClass.IsSectRectBreakCount(extendPt1, extendPt2, pModel)          '判断两上端点是否在梁体内部
                    If intersectnum >= 2 Then
                        info.BoardList.Add(oneBoard)
                        boarIDlist.Add(oneBoard)
                    ElseIf intersectnum >= 1 Then
                        If maxInterSectBoard.Profle Is Nothing Then
                            maxInterSectBoard = oneBoard
                        End If
                        boarIDlist.Add(oneBoard)
                    End If
                ElseIf info.BeamList.Count + info.CoreWallList.Count = 1 Then '一个梁或核心墙
                    Dim intersectnum As Integer = CADCommGraphyClass.IsSectRectBreakCount(extendPt1, extendPt2, pModel)          '判断两上端点是否在梁体内部
                    If intersectnum >= 1 Then
                        info.BoardList.Add(oneBoard)
                        boarIDlist.Add(oneBoard)
                    End If
                End If

            Next

        End If
        ' The fallback applies to both modes, and only when BoardList is still empty, counting
        ' entries already there before the call.
        If info.BoardList.Count = 0 AndAlso maxInterSectBoard.Profle IsNot Nothing Then
            info.BoardList.Add(maxInterSectBoard)
        End If
        ' In the first mode boarIDlist is never filled, so JMBoardList ends up empty.
        info.JMBoardList = boarIDlist
        Return istate
    End Function

End Class
