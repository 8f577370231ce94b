' Turns drawing entities into CxLine and CxArc segments and recognizes door and window shapes
' among them. GetLineAndArc flattens lines, arcs, polylines and exploded block references into two
' lists, tagging each piece with its host entity id and layer. The door builders pull from a
' shared line list the lines whose ends lie within 30 units of an arc endpoint. The window
' builders group lines by parallelism and spacing and look for three or more stacked lines.
' Matched lines are removed from the ByRef list and rejected ones are added back, so after each
' call the caller holds the leftover lines.
Imports BelneVia.Geometry
Imports CxFmCommon.BaseDefinition
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxMath.GeometryMath
Imports BelneVia
Imports BelneVia.Sort
Imports BelneVia.Sort.OrderClass
Imports MxDrawXLib.MxDraw.Entity
Imports RaldaZa.MxBase

Namespace CxFmLib
''' <summary>
'''   构建多段线
''' </summary>

Public Class CxMcdCreate

    ''' <summary>
    '''   根据直线创建窗
    ''' </summary>
    ''' <param name="listLe">InPut  段线列表</param>
    ''' <returns></returns>
    ''' <remarks>生成窗,并设置宽度</remarks>
    Public Shared Function CreateCxWindow(listLe As List(Of CxLine), ByVal isRecoWidthDirection As Boolean) As CxWindow
        '生成窗,并设置宽度
        Dim w As New CxWindow
        ' The width direction comes from the second line of the first group of at least three
        ' parallel lines; the flag only decides whether that search runs.
        If isRecoWidthDirection Then w.StartLine = GetCxWindowAngle(listLe)

        w.AddCurve(listLe)
        ' A window is only returned when StartLine has a value once the curves are added, so a
        ' caller gets Nothing when no direction line was found.
        If w.StartLine Is Nothing Then
            Return Nothing
        End If
        Return w
    End Function


    ''' <summary>
    '''   设置门
    ''' </summary>
    ''' <param name="arc">InPut</param>
    ''' <param name="listLe">InPut</param>
    ''' <param name="isRecoWidthDirection">InPut   是否采用原来的方向作为宽度方向</param><returns></returns>
    ''' <remarks>例 单门 arc线1;1 数化层线2;  </remarks>
    Public Shared Function CreateCxDoor(arc As CxArc, listLe As List(Of CxLine), ByVal isRecoWidthDirection As Boolean) As CxDoor
        ''设置门. 例 单门 arc线1;1,数化层线2  

        Dim d As New CxDoor
        ' StartLine is set only when the flag is True; otherwise it is left to whatever CxDoor
        ' does by default.
        If isRecoWidthDirection Then
            d.StartLine = GetDoorAngle(arc, listLe)
        End If

        d.ListCurve.Add(arc)
        d.ListCurve.AddRange(listLe)
        ' GetCenterLine runs last because it works on the curves just added to ListCurve.
        d.GetCenterLine()
        Return d
    End Function
    ''' <summary>
    '''   设置模糊门
    ''' </summary>
    ''' <param name="arc">inPut  模糊门4段线 1)开取弧线    2)2条门边线</param>
    ''' <param name="listLe">OutPut  </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CreateFuzzyCxDoor(arc As CxArc, ByRef listLe As List(Of CxLine)) As CxDoor
        ' Lines touching the arc start are taken out of listLe first; if they do not form a door
        ' they are put back before the arc end is tried, so no line is lost between the two
        ' attempts.
        Dim tmpListLe = GetSamePtLine(arc.GetStartPoint, listLe)
        Dim isSucc As Boolean = False
        If tmpListLe.Count > 0 Then
            isSucc = IsFuzzyCxDoor(arc, tmpListLe)
        End If

        If isSucc = False Then
            listLe.AddRange(tmpListLe) '加回
            ' When nothing touches the arc end, the returned list is empty and IsFuzzyCxDoor
            ' rejects it, since no line reaches the 100 length limit.
            tmpListLe = GetSamePtLine(arc.GetEndPoint, listLe)
            isSucc = IsFuzzyCxDoor(arc, tmpListLe)
        End If


        If isSucc = False Then
            listLe.AddRange(tmpListLe) '加回
            Return Nothing
        End If

        Dim d As New CxDoor
        d.StartLine = GetDoorAngle(arc, tmpListLe)
        d.ListCurve.Add(arc)
        d.ListCurve.AddRange(tmpListLe)
        d.GetCenterLine()

        Return d
    End Function

    ''' <summary>
    ''' Checks that the longest line of at least 100 units has the arc's far endpoint lying beside
    ''' it, not beyond either end.
    ''' </summary>
    Private Shared Function IsFuzzyCxDoor(ByVal arc As CxArc, ByRef List As List(Of CxLine)) As Boolean
        Dim index As Integer = -1
        Dim maxDist As Double = 0
        For i = 0 To List.Count - 1
            Dim d = List(i).Distance
            If d < 100 Then
                '说明不是门边线
                Continue For
            End If

            If d > maxDist Then
                index = i
                maxDist = d
            End If
        Next
        If index = -1 Then
            Return False
        End If

        Dim tmpLine = List(index)
        Dim tmpPoint As MxDrawXLib.MxDrawPoint = Nothing
        ' Picks the arc endpoint that is farther from the line's end point, which is the end away
        ' from the hinge. For example, with distances 800 and 5, the first endpoint is chosen.
        If tmpLine.EndPt.DistanceTo(arc.GetStartPoint) > tmpLine.EndPt.DistanceTo(arc.GetEndPoint) Then
            tmpPoint = arc.GetStartPoint
        Else
            tmpPoint = arc.GetEndPoint
        End If

        '判断 tmpPoint  是否处于最后门边线
        Dim tmpAngle = GetTwoLineRotateAngle(tmpLine.StartPt, tmpLine.EndPt, tmpPoint)

        ' The rotate angle is measured from each end of the line in turn; the point is rejected
        ' only if both angles exceed 91 degrees, meaning it lies past both ends.
        If tmpAngle > 91 Then
            tmpAngle = GetTwoLineRotateAngle(tmpLine.EndPt, tmpLine.StartPt, tmpPoint)
            If tmpAngle > 91 Then
                Return False
            End If
        End If

        Dim doorAngle = GetLineAngle(tmpLine.StartPt, tmpPoint)


        If IsTwoAngleVerticle(doorAngle, tmpLine.Angle, 0.5) Then

            Return True
        End If


        Return True
    End Function


    ''' <summary>
    '''   设置门
    ''' </summary>
    ''' <param name="arc">InPut</param>
    ''' <param name="listLe">InPut</param><returns></returns>
    ''' <remarks>例 单门 arc线1;1 数化层线2;  </remarks>
    Public Shared Function CreatePrecisionCxDoor(arc As CxArc, ByRef listLe As List(Of CxLine)) As CxDoor
        ' The arc start is tried first. GetOherBoltLineByArcPt restores listLe itself on failure,
        ' so the end point sees the full list again.
        Dim tmpListLe = GetOherBoltLineByArcPt(arc.GetStartPoint, listLe)
        If tmpListLe Is Nothing Then tmpListLe = GetOherBoltLineByArcPt(arc.GetEndPoint, listLe)
        If tmpListLe Is Nothing Then
            Return Nothing
        Else
            Dim d As New CxDoor
            d.StartLine = GetDoorAngle(arc, tmpListLe)
            d.ListCurve.Add(arc)
            d.ListCurve.AddRange(tmpListLe)
            d.GetCenterLine()
            Return d
        End If
    End Function

    ''' <summary>
    ''' Accepts only exactly two perpendicular lines meeting at pt, one at least three times the
    ''' length of the other, then gathers every line connected to the longer one and needs a
    ''' matching parallel line of equal length among them.
    ''' </summary>
    Private Shared Function GetOherBoltLineByArcPt(ByVal pt As MxDrawXLib.MxDrawPoint, ByRef listLe As List(Of CxLine)) As List(Of CxLine)
        Dim list = GetSamePtLine(pt, listLe)
        If list.Count <> 2 Then
            listLe.AddRange(list)
            Return Nothing
        End If

        If IsTwoAngleVerticle(list(0).Angle, list(1).Angle, 0.5) = False Then
            listLe.AddRange(list)
            Return Nothing
        End If

        Dim DoorLine As CxLine = Nothing
        Dim l1 = list(0).distance
        Dim l2 = list(1).distance

        ' The longer line is taken as the door line. For example, 900 against 250 gives a ratio of
        ' 3.6 and is kept, while 600 against 250 gives 2.4 and the lines are returned to listLe.
        If l1 > l2 Then
            If l1 / l2 < 3 Then
                listLe.AddRange(list)
                Return Nothing
            End If
            DoorLine = list(0)
        Else
            If l2 / l1 < 3 Then
                listLe.AddRange(list)
                Return Nothing
            End If
            DoorLine = list(1)
        End If


        Dim ptList As New List(Of MxDrawXLib.MxDrawPoint)
        ptList.Add(DoorLine.StartPt)
        ptList.Add(DoorLine.EndPt)

        ' A breadth-first walk: each popped point pulls out every remaining line with an end
        ' within 30 units of it and queues both of that line's ends, so whole connected chains are
        ' moved out of listLe into list.
        Do While ptList.Count > 0
            Dim pt1 = ptList(0)
            ptList.RemoveAt(0)
            Dim samePtLines = GetSamePtLine(pt1, listLe)
            If samePtLines.Count = 0 Then
                Continue Do
            End If
            For Each LeTmp In samePtLines
                ptList.Add(LeTmp.StartPt)
                ptList.Add(LeTmp.EndPt)
                list.Add(LeTmp)
            Next
        Loop
        If list.Count < 3 Then
            listLe.AddRange(list)
            Return Nothing
        End If


        ' The door line is taken out so it cannot match itself in the search for a parallel or
        ' reversed line whose length differs by less than 1.
        list.Remove(DoorLine)
        For Each it In list
            If IsSameOrInverseAngle(DoorLine.Angle, it.Angle, 1) Then
                If Math.Abs(DoorLine.distance - it.distance) < 1 Then
                    ' The door line is appended and the method returns at once, so the For Each
                    ' never continues over the changed list.
                    list.Add(DoorLine)
                    Return list
                End If
            End If
        Next
        ' On failure every collected line, door line included, goes back to listLe.
        listLe.AddRange(list)
        listLe.Add(DoorLine)
        Return Nothing

    End Function


    ''' <summary>
    '''   设置窗2
    ''' </summary>
    ''' <param name="listLe">InPut   一部分段线的列表</param>
    ''' <param name="inMaxDist">扫描连续最大距离</param>
    ''' <param name="inMinDist">扫描连续最小距离</param>
    ''' <remarks>Output  没有被使用的段线列表</remarks>
    Public Shared Function CreatePrecisionCxWindow(ByRef listLe As List(Of CxLine), Optional ByVal inMaxDist As Double = 200, Optional ByVal inMinDist As Double = 20) As CxWindow

        ' listLe is cleared and then refilled group by group, so every line of the input ends up
        ' back in it except those used by a found window.
        Dim cxWindows As New List(Of CxWindow)
        Dim ccList As Collection = GetGroupByParallel(listLe)

        listLe.Clear()

        For Each list As List(Of CxLine) In ccList
            ' After the first window is found, every later group is passed straight back, so at
            ' most one window is built per call.
            If list.Count < 3 OrElse cxWindows.Count > 0 Then
                listLe.AddRange(list)
                Continue For
            End If

            OrderListParallelCxLine(list)
            Dim ccList2 As Collection = GetGroupByDist(list, inMaxDist, inMinDist)
            For Each list1 As List(Of CxLine) In ccList2
                ' The precision search only accepts a spacing group of exactly four lines; the
                ' fuzzy version accepts three or more.
                If list1.Count <> 4 OrElse cxWindows.Count > 0 Then
                    listLe.AddRange(list1)
                    Continue For
                End If

                Dim res = GetPrecisionWindowLine(list1)
                If res Is Nothing Then
                    listLe.AddRange(list1)
                    Continue For
                End If
                Dim w = CreateCxWindow(res, True)
                ' list1 now holds only the lines GetPrecisionWindowLine did not return, so the
                ' window's own lines are the ones left out of listLe.
                listLe.AddRange(list1)
                cxWindows.Add(w)
            Next

        Next
        If cxWindows.Count > 0 Then Return cxWindows(0)
        Return Nothing


    End Function

    ''' <summary>
    ''' Works like CreatePrecisionCxWindow but accepts spacing groups of three or more lines and
    ''' matches them without comparing lengths.
    ''' </summary>
    Public Shared Function CreateFuzzyCxWindow(ByRef listLe As List(Of CxLine), Optional ByVal inMaxDist As Double = 200, Optional ByVal inMinDist As Double = 20) As CxWindow

        Dim cxWindows As New List(Of CxWindow)
        Dim ccList As Collection = GetGroupByParallel(listLe)

        listLe.Clear()

        For Each list As List(Of CxLine) In ccList
            If list.Count < 3 OrElse cxWindows.Count > 0 Then
                listLe.AddRange(list)
                Continue For
            End If

            OrderListParallelCxLine(list)
            Dim ccList2 As Collection = GetGroupByDist(list, inMaxDist, inMinDist)
            For Each list1 As List(Of CxLine) In ccList2
                If list1.Count < 3 OrElse cxWindows.Count > 0 Then
                    listLe.AddRange(list1)
                    Continue For
                End If
                Dim res = GetFuzzyWindowLine(list1)
                If res Is Nothing Then
                    listLe.AddRange(list1)
                    Continue For
                End If
                Dim w = CreateCxWindow(res, True)
                listLe.AddRange(list1)
                cxWindows.Add(w)
            Next

        Next
        If cxWindows.Count > 0 Then Return cxWindows(0)
        Return Nothing


    End Function

    ''' <summary>
    ''' Each pass removes the first line as a seed, so i stays 0 and the list shrinks until empty.
    ''' Other lines join the seed when the seed's midpoint projects onto them. For example, four
    ''' aligned parallel lines of length 1000 spaced 50 apart give a group of four from the first
    ''' seed.
    ''' </summary>
    Private Shared Function GetFuzzyWindowLine(ByRef list As List(Of CxLine)) As List(Of CxLine)
        Dim i = 0
        Dim li = New List(Of CxLine)
        Do While i < list.Count
            Dim line = list(i)
            list.RemoveAt(i)
            Dim res = New List(Of CxLine)
            res.Add(line)
            Dim pt = GetCenterPoint(line.StartPt, line.EndPt)
            Dim j = 0
            While (j < list.Count)
                Dim line1 = list(j)
                If Not IsPointProjectOnSegment(pt, line1.StartPt, line1.EndPt) Then
                    j += 1
                    Continue While
                End If

                res.Add(line1)
                list.RemoveAt(j)

            End While

            If res.Count >= 3 Then
                ' Earlier failed seeds and their partners are put back so the ByRef list keeps
                ' every line not returned.
                list.AddRange(li)
                Return res
            End If
            li.AddRange(res)

        Loop
        list.AddRange(li)
        Return Nothing
    End Function

    ''' <summary>
    ''' Same seed and projection scan as GetFuzzyWindowLine, but a line joins only if its length is
    ''' within 2 units of the seed's. For example, 1000 and 1001.5 match, while 1000 and 1003 do
    ''' not.
    ''' </summary>
    Private Shared Function GetPrecisionWindowLine(ByRef list As List(Of CxLine)) As List(Of CxLine)
        Dim i = 0
        Dim li = New List(Of CxLine)
        Do While i < list.Count
            Dim line = list(i)
            list.RemoveAt(i)
            Dim res = New List(Of CxLine)
            res.Add(line)
            Dim pt = GetCenterPoint(line.StartPt, line.EndPt)
            Dim j = 0
            While (j < list.Count)
                Dim line1 = list(j)
                If Math.Abs(line.Distance - line1.Distance) < 2 Then
                    If Not IsPointProjectOnSegment(pt, line1.StartPt, line1.EndPt) Then
                        j += 1
                        Continue While
                    End If
                    res.Add(line1)
                    list.RemoveAt(j)
                Else
                    j += 1
                End If

            End While

            If res.Count >= 3 Then
                list.AddRange(li)
                Return res
            End If
            li.AddRange(res)

        Loop
        list.AddRange(li)
        Return Nothing
    End Function

    '''获得相な.  宽度直
    Private Shared Function GetCxWindowAngle(ByVal listLe As List(Of CxLine)) As CxLine
        ' The spacing range here is fixed at 200 and 10, not the caller's window limits.
        Dim ccList As Collection = GetGroupByParallel(listLe)
        For Each list As List(Of CxLine) In ccList
            If list.Count < 3 Then Continue For

            Dim ccList2 As Collection = GetGroupByDist(list, 200, 10)
            For Each list1 As List(Of CxLine) In ccList2
                If list1.Count < 3 Then Continue For
                Return New CxLine(list1(1).StartPt, list1(1).EndPt)
            Next
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Returns the line that gives the door's width direction. Working on a copy keeps the removals
    ''' made by GetSamePtLine from changing the caller's list.
    ''' </summary>
    Private Shared Function GetDoorAngle(arc As CxArc, ByVal pListLe As List(Of CxLine)) As CxLine
        Dim listLe = pListLe.ToList
        Dim listLe1 = GetSamePtLine(arc.GetStartPoint, listLe)
        Dim listLe2 = GetSamePtLine(arc.GetEndPoint, listLe)
        listLe1.AddRange(listLe2)
        If listLe1.Count = 0 Then Return Nothing

        Dim index As Integer
        Dim d As Double = Double.MinValue
        ' The longest line touching either arc endpoint is taken as the leaf line.
        For i = 0 To listLe1.Count - 1
            Dim d1 = listLe1(i).distance
            If d1 > d Then
                d = d1
                index = i
            End If
        Next

        Dim TmpLine = listLe1(index)
        ' Because the lines touching the arc were removed from the copy, this looks for a separate
        ' line parallel to the leaf within 0.001 and of nearly the same length, as on a
        ' double-lined leaf.
        Dim li = From o In listLe Where IsParallel(TmpLine.StartPt, TmpLine.EndPt, o.StartPt, o.EndPt, 0.001, False) AndAlso
                 Math.Abs(TmpLine.Distance - o.Distance) < 2
                 Select o
        Dim listSameLine = li.ToList
        If listSameLine.Count > 0 Then

            ' Here the direction runs from the arc centre to the foot of the perpendicular on the
            ' leaf line, and a 100-unit line is built from the leaf start in that direction.
            Dim pt1 As MxDrawXLib.MxDrawPoint = GetPedalPoint(arc.Center, TmpLine.StartPt, TmpLine.EndPt)
            Dim tmpAngle = GetLineRadian(arc.Center, pt1)

            Dim pt2 As MxDrawXLib.MxDrawPoint = GetExtendPoint(TmpLine.StartPt, tmpAngle, 100)
            Return New CxLine(TmpLine.StartPt, pt2)
        End If
        Dim tmpPoint As MxDrawXLib.MxDrawPoint = Nothing
        ' Otherwise the arc endpoint farther from the leaf's end point is used, as in
        ' IsFuzzyCxDoor.
        If TmpLine.EndPt.DistanceTo(arc.GetStartPoint) > TmpLine.EndPt.DistanceTo(arc.GetEndPoint) Then
            tmpPoint = arc.GetStartPoint
        Else
            tmpPoint = arc.GetEndPoint
        End If

        If IsTwoLineVerticle(TmpLine.StartPt, TmpLine.EndPt, TmpLine.StartPt, tmpPoint) Then Return New CxLine(TmpLine.StartPt, tmpPoint)

        Dim pt3 As MxDrawXLib.MxDrawPoint = GetPedalPoint(tmpPoint, TmpLine.StartPt, TmpLine.EndPt)
        ' When the foot of the perpendicular lies within 50 units of the leaf start, the line
        ' starts at that foot, so the result stays square to the leaf.
        If TmpLine.StartPt.DistanceTo(pt3) < 50 Then Return New CxLine(pt3, tmpPoint)

        Return New CxLine(TmpLine.StartPt, tmpPoint)

    End Function

    ''' <summary>
    '''   取得相同pt的list
    ''' </summary>
    ''' <param name="pt">In  被检测pt</param>
    ''' <param name="listLe">In   段线列表</param><returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetSamePtLine(ByVal pt As MxDrawXLib.MxDrawPoint, ByRef listLe As List(Of CxLine)) As List(Of CxLine)
        ' Every line with an endpoint within 30 units of pt is moved out of listLe into the
        ' result; a start match is added through Reverse and an end match as it is.
        Dim listl As New List(Of CxLine)
        Dim i As Integer = 0
        Do While i < listLe.Count
            If pt.DistanceTo(listLe.Item(i).StartPt) < 30 Then
                listl.Add(listLe.Item(i).Reverse)
            ElseIf pt.DistanceTo(listLe.Item(i).EndPt) < 30 Then
                listl.Add(listLe.Item(i))
            Else
                i = i + 1
                Continue Do
            End If
            ' i is not advanced after a removal because the next line shifts into position i.
            listLe.RemoveAt(i)
        Loop

        Return listl

    End Function

    Public Shared Sub GetLineAndArc(listEntiy As List(Of MxDrawXLib.MxDrawEntity), ByRef listArc As List(Of CxArc), listLine As List(Of CxLine))
        '数化线子元素
        ''创建数化段 
        If listEntiy.Count = 0 Then Return

        ' Each entity is dispatched with its own ObjectID and layer, so all pieces that come from
        ' it share that id and layer.
        Dim layer = listEntiy(0).Layer
        For Each en In listEntiy
            GetLineAndArc(en, listArc, listLine, en.ObjectID, en.Layer)
        Next

    End Sub


    Private Shared Sub GetLineAndArc(pEntity As MxDrawXLib.MxDrawEntity, ByRef listArc As List(Of CxArc), listLine As List(Of CxLine), hostId As Long, layer As String)
        If TypeOf pEntity Is MxDrawXLib.MxDrawLine Then
            Dim tmpLine = New CxLine(TryCast(pEntity, MxDrawXLib.MxDrawLine))
            tmpLine.Reference = hostId
            tmpLine.SetLayer(layer)
            listLine.Add(tmpLine)
        ElseIf TypeOf pEntity Is MxDrawXLib.MxDrawArc Then
            Dim tmpArc = New CxArc(TryCast(pEntity, MxDrawXLib.MxDrawArc))
            tmpArc.Reference = hostId
            tmpArc.SetLayer(layer)
            listArc.Add(tmpArc)
        ElseIf TypeOf pEntity Is MxDrawXLib.MxDrawPolyline Then
            Dim tmpPolyLine = TryCast(pEntity, MxDrawXLib.MxDrawPolyline)
            ' Collinear vertices are merged with a tolerance of 1 first. Polylines that vanish,
            ' have no vertices or are shorter than 15 units produce no lines.
            tmpPolyLine = PolylineUtil.MergeColinearPoint(tmpPolyLine, 1)

            If tmpPolyLine Is Nothing OrElse tmpPolyLine.NumVerts = 0 OrElse tmpPolyLine.GetLength2 < 15 Then Return

            Dim listLineL = PolylineUtil.ToLines(tmpPolyLine)

            For Each lin In listLineL
                Dim tmpLine = New CxLine(lin)
                tmpLine.Reference = hostId
                tmpLine.SetLayer(layer)
                listLine.Add(tmpLine)
            Next

        ElseIf TypeOf pEntity Is MxDrawXLib.MxDrawBlockReference Then
            Dim bl = TryCast(pEntity, MxDrawXLib.MxDrawBlockReference)
            ' Exploded sub-entities are handled recursively with the top-level host id and layer,
            ' not their own, so nested blocks unfold fully. Each exploded piece is erased once its
            ' lines or arcs have been taken.
            Dim resBuf = bl.Explode
            For i = 0 To resBuf.Count - 1
                Dim en As MxDrawXLib.MxDrawEntity = resBuf.AtObject(i)
                '将该元素保存起来.
                GetLineAndArc(en, listArc, listLine, hostId, layer)
                '将其删除
                en.Erase()
            Next
        Else
        End If

    End Sub


End Class
End Namespace
