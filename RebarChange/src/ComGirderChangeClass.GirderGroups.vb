' Groups girders that run along the same lines, straight or as parallel arcs, into group records,
' merges their edge segments, and then attaches, filters and orders the supports under a group
' before splitting it into spans. AddGirderGroupData repeatedly takes the first remaining girder
' as a seed and pulls in every matching girder, removing each from the input list. For straight
' groups it hands the edges to GirderLineConnect; for arc groups it merges them with
' ConnectJoinGirderArc and builds a centre arc itself. GirderRecognitionRule then runs on a filled
' group in a fixed order: gather supports, drop overlapping ones with DeleteSupport, sort them
' with OrderSupport, get spans, and store leftover girders in noSizeLineCol or ArcNoSizeCol.
' AccordAngleRange, LineLineAngle and ConnectJoinGirder are helpers over pairs or lists of drawn
' segments.
Imports CadLib
Imports GraphicsMathLib

Partial Public Class ComGirderChangeClass

    ''' <summary>
    ''' Consumes the girders list: it loops until every girder has been removed, either as a seed or
    ''' as a match. A single GirderGroupDataClass is created before the loop, so every group found
    ''' lands in that one record. Only that record is appended to GirderDataList, after the loop
    ''' ends.
    ''' </summary>
    Private Sub AddGirderGroupData(ByVal GirderDataList As List(Of GirderGroupDataClass), ByVal girders As List(Of Girder))
        '-----------------------------------------------------
        '获取支座下梁根数据
        '-----------------------------------------------------
        Dim GirderData As GirderGroupDataClass = New GirderGroupDataClass
        '梁排序
        OrderGirder(girders)

        '-----------------------------------------------------------------------------
        While girders.Count >= 1
            ' The first girder left after OrderGirder becomes the seed of the next group, so the
            ' sort order decides which girder each group is matched against.
            Dim line0 As Girder = girders(0)
            Dim GirderText As TextObjectBlock = line0.lbz.comtext.textObj
            Dim GirderTextPt As PointDouble = New PointDouble(GirderText.X, GirderText.Y)
            Dim girderline00 As GraphicsBlock
            Dim girderline01 As GraphicsBlock
            Dim GirderLineList0 As List(Of GraphicsBlock) = New List(Of GraphicsBlock)
            Dim GirderLineList1 As List(Of GraphicsBlock) = New List(Of GraphicsBlock)
            '创建第一组梁
            If line0.mainGirder = True Then
                ' GirderList receives only main girders, while GirderGroupList receives every
                ' girder of the group.
                GirderData.GirderList.Add(line0)
            End If
            GirderData.GirderGroupList.Add(line0)

            Dim GirderShape0 As PublicClass.GirderLineShape
            Dim GirderArcShape0 As PublicClass.GirderArcShape
            ' Flattens side 0 into plain graphics blocks. Any shape that is not a GirderLineShape
            ' is cast as a GirderArcShape.
            For i As Integer = 0 To line0.llist0.Count - 1
                If TypeOf line0.llist0(i) Is PublicClass.GirderLineShape Then
                    GirderShape0 = line0.llist0(i)
                    GirderLineList0.Add(GirderShape0.lineObj)
                Else
                    GirderArcShape0 = line0.llist0(i)
                    GirderLineList0.Add(GirderArcShape0.arcobj)
                End If
            Next

            Dim GirderShape1 As PublicClass.GirderLineShape
            Dim GirderArcShape1 As PublicClass.GirderArcShape
            For i As Integer = 0 To line0.llist1.Count - 1
                If TypeOf line0.llist1(i) Is PublicClass.GirderLineShape Then
                    GirderShape1 = line0.llist1(i)
                    GirderLineList1.Add(GirderShape1.lineObj)
                Else
                    GirderArcShape1 = line0.llist1(i)
                    GirderLineList1.Add(GirderArcShape1.arcobj)
                End If

            Next
            '第一条线
            girderline00 = GirderLineList0(0)
            ' The first segment of each side is the reference that both matching branches below
            ' compare against, even after the edge lists grow.
            girderline01 = GirderLineList1(0)
            Dim girderline00pt0 As PointDouble
            Dim girderline00pt1 As PointDouble
            Dim girderline01pt0 As PointDouble
            Dim girderline01pt1 As PointDouble
            ' For an arc seed these endpoints stay unset here; the arc branch fills them later
            ' from each gathered segment.
            If line0.isArcGirder = False Then
                girderline00.GetBegEndPoint(girderline00pt0, girderline00pt1)
                girderline01.GetBegEndPoint(girderline01pt0, girderline01pt1)
            End If
            ' The seed is removed before scanning so it cannot match itself.
            girders.RemoveAt(0)

            '遍历其他梁，生成第二组梁，如果有多的梁加入到第一组
            If line0.isArcGirder = False Then
                ' Walks backwards so that RemoveAt(i) does not shift the girders that are still to
                ' be visited.
                For i As Integer = girders.Count - 1 To 0 Step -1
                    Dim GirderObj As Girder = girders(i)
                    If GirderObj.isArcGirder = True Then
                        Continue For
                    End If
                    ' Only the first shape of each side is tested. The cast assumes straight
                    ' shapes, which holds because arc girders were skipped just above.
                    Dim GirderShape00 As PublicClass.GirderLineShape = GirderObj.llist0(0)
                    Dim GirderShape01 As PublicClass.GirderLineShape = GirderObj.llist1(0)

                    ' A candidate joins when its side 0 lies on the seed's side-0 line and its
                    ' side 1 on the seed's side-1 line.
                    If CADComponentMath.IsOnTheSameLine(girderline00pt0, girderline00pt1, GirderShape00.Pt1, GirderShape00.pt2, 2, 15) = True _
                    AndAlso CADComponentMath.IsOnTheSameLine(girderline01pt0, girderline01pt1, GirderShape01.Pt1, GirderShape01.pt2, 2, 15) = True Then
                        '判断梁是否主梁，是主梁数据添加到第一组，不是主梁添到第二组
                        If GirderObj.mainGirder = True Then
                            GirderData.GirderList.Add(GirderObj)
                        End If
                        GirderData.GirderGroupList.Add(GirderObj)
                        For Each GirderShapeObj In GirderObj.llist0
                            GirderLineList0.Add(CType(GirderShapeObj, PublicClass.GirderLineShape).lineObj)
                        Next
                        For Each GirderShapeObj In GirderObj.llist1
                            GirderLineList1.Add(CType(GirderShapeObj, PublicClass.GirderLineShape).lineObj)
                        Next
                        girders.RemoveAt(i)
                    ElseIf CADComponentMath.IsOnTheSameLine(girderline01pt0, girderline01pt1, GirderShape00.Pt1, GirderShape00.pt2, 2, 15) = True _
                    AndAlso CADComponentMath.IsOnTheSameLine(girderline00pt0, girderline00pt1, GirderShape01.Pt1, GirderShape01.pt2, 2, 15) = True Then
                        '判断梁是否主梁，是主梁数据添加到第一组，不是主梁添到第二组
                        If GirderObj.mainGirder = True Then
                            GirderData.GirderList.Add(GirderObj)
                        End If
                        GirderData.GirderGroupList.Add(GirderObj)
                        ' This is the reversed case, where the candidate's side 0 lies on the
                        ' seed's side 1. Its segments go into the opposite lists, so each list
                        ' keeps holding a single physical edge.
                        For Each GirderShapeObj In GirderObj.llist0
                            GirderLineList1.Add(CType(GirderShapeObj, PublicClass.GirderLineShape).lineObj)
                        Next
                        For Each GirderShapeObj In GirderObj.llist1
                            GirderLineList0.Add(CType(GirderShapeObj, PublicClass.GirderLineShape).lineObj)
                        Next
                        girders.RemoveAt(i)
                    End If
                Next
            Else
                ' Uses an index loop instead of For Each because a match restarts the scan from 0.
                Dim girderindex As Integer = 0

                While girderindex <= girders.Count - 1
                    Dim GirderObj1 As Girder = girders(girderindex)
                    ' Straight girders are left in the list for a later seed.
                    If GirderObj1.isArcGirder = False Then
                        girderindex += 1
                        Continue While
                    End If
                    ' GirderLineList0 can grow inside this For Each. The GoTo right after each
                    ' addition leaves the loop before the enumerator moves over the changed list.
                    For Each grap In GirderLineList0

                        ' Reuses the seed's endpoint variables to hold the ends of each gathered
                        ' side-0 segment in turn.
                        grap.GetBegEndPoint(girderline00pt0, girderline00pt1)
                        Dim GirderArcShape12 As PublicClass.GirderArcShape = GirderObj1.llist0(0)
                        Dim GirderArcShape13 As PublicClass.GirderArcShape = GirderObj1.llist1(0)
                        Dim GirderArcShape12pt As PointDouble
                        Dim GirderArcShape13pt As PointDouble
                        ' Both points come from the candidate's first side-0 arc: its begin and
                        ' end points.
                        GirderArcShape12.arcobj.GetBegEndPoint(GirderArcShape12pt, GirderArcShape13pt)
                        '靠近
                        If ComponentMath.CalcDistance(girderline00pt0, GirderArcShape12pt) <= Me.size + 5 _
                        OrElse ComponentMath.CalcDistance(girderline00pt1, GirderArcShape12pt) <= Me.size + 5 _
                        OrElse ComponentMath.CalcDistance(girderline00pt0, GirderArcShape13pt) <= Me.size + 5 _
                        OrElse ComponentMath.CalcDistance(girderline00pt1, GirderArcShape13pt) <= Me.size + 5 Then
                            '加入一组中
                            If ComponentMath.IsArcParallel(girderline00, GirderArcShape12.arcobj) = True _
                            AndAlso ComponentMath.IsArcParallel(girderline01, GirderArcShape13.arcobj) Then
                                ' The proximity test above uses the growing edge list, but the
                                ' parallel test still uses the seed's first arcs. Side order is
                                ' checked in both pairings, as in the straight case.
                                If GirderObj1.mainGirder = True Then
                                    GirderData.GirderList.Add(GirderObj1)
                                End If
                                GirderData.GirderGroupList.Add(GirderObj1)
                                For Each GirderShapeObj In GirderObj1.llist0
                                    GirderLineList0.Add(CType(GirderShapeObj, PublicClass.GirderArcShape).arcobj)
                                Next
                                For Each GirderShapeObj In GirderObj1.llist1
                                    GirderLineList1.Add(CType(GirderShapeObj, PublicClass.GirderArcShape).arcobj)
                                Next
                                girders.RemoveAt(girderindex)
                                ' After a match the group has grown, so girders that were skipped
                                ' before may now be close enough. The scan restarts from the first
                                ' girder.
                                girderindex = 0
                                GoTo GOTO20
                            ElseIf ComponentMath.IsArcParallel(girderline01, GirderArcShape12.arcobj) = True _
                            AndAlso ComponentMath.IsArcParallel(girderline00, GirderArcShape13.arcobj) = True Then
                                If GirderObj1.mainGirder = True Then
                                    GirderData.GirderList.Add(GirderObj1)
                                End If
                                GirderData.GirderGroupList.Add(GirderObj1)
                                For Each GirderShapeObj In GirderObj1.llist0
                                    GirderLineList1.Add(CType(GirderShapeObj, PublicClass.GirderArcShape).arcobj)
                                Next
                                For Each GirderShapeObj In GirderObj1.llist1
                                    GirderLineList0.Add(CType(GirderShapeObj, PublicClass.GirderArcShape).arcobj)
                                Next
                                girders.RemoveAt(girderindex)
                                girderindex = 0
                                GoTo GOTO20
                            End If

                        End If
                    Next
                    ' No gathered segment matched, so move on. The label after this increment lets
                    ' a matched girder skip it.
                    girderindex += 1
GOTO20:
                End While
            End If

            If line0.isArcGirder = False Then
                ' Straight groups are joined and given their line groups by GirderLineConnect.
                GirderLineConnect(GirderData, GirderLineList0, GirderLineList1)
            Else
                '连接梁，一组为一条数据
                ConnectJoinGirderArc(GirderLineList0, GirderLineList1)
                ' After ConnectJoinGirderArc, each side list holds a single arc. Those two arcs
                ' form the line group, and a centre arc is built between them.
                Dim LineGroup As LineGroupClass = New LineGroupClass
                LineGroup.GirderLine1 = GirderLineList0(0)
                LineGroup.GirderLine2 = GirderLineList1(0)
                Dim arcblock0 As ArcBlock = CType(GirderLineList0(0), ArcBlock)
                Dim arcblock1 As ArcBlock = CType(GirderLineList1(0), ArcBlock)
                Dim originpt0 As PointDouble = ComponentMath.GetOriginPtByMbr(arcblock0.DblMbr)
                Dim radius0 = ComponentMath.GetRadiusByMbr(arcblock0.DblMbr)
                Dim originpt1 As PointDouble = ComponentMath.GetOriginPtByMbr(arcblock1.DblMbr)
                Dim radius1 = ComponentMath.GetRadiusByMbr(arcblock1.DblMbr)
                Dim girderarc As PublicClass.GirderArcShape = New PublicClass.GirderArcShape
                girderarc.OriginPt = originpt0
                ' The centre radius is the mean of the two edge radii; for example, 1000 and 1200
                ' give 1100. The origin is taken from the side-0 arc only.
                girderarc.Radius = (radius0 + radius1) / 2
                Dim agglist As List(Of Double) = New List(Of Double) From {arcblock0.StartAng, arcblock0.EndAng, arcblock1.StartAng, arcblock1.EndAng}
                agglist.Sort()
                ' The span runs from the smallest to the largest of the four angles and is then
                ' mirrored. For example, angles 30, 90, 35 and 85 sort to 30…90, which gives a
                ' start of 270 and an end of 330.
                Dim startang1 As Double = 360 - agglist(agglist.Count - 1)
                Dim endAng1 As Double = 360 - agglist(0)
                Dim aRCCenterLine As GraphicsBlock = LayerObjectClass.ConstructGraphy1(girderarc.OriginPt, girderarc.Radius, startang1, endAng1)
                LineGroup.CenterLine1 = aRCCenterLine
                GirderData.LineGroupList.Add(LineGroup)
            End If

        End While

        ' The one shared record is added once, even when the loop built several groups.
        GirderDataList.Add(GirderData)

    End Sub

    ''' <summary>
    ''' Returns True when two segments are close to a straight continuation of each other: their
    ''' folded angle must be above 134 and below 181.
    ''' </summary>
    Private Function AccordAngleRange(ByVal line1 As CadLib.GraphicsBlock, ByVal line2 As CadLib.GraphicsBlock) As Boolean
        Dim line1pt0 As PointDouble
        Dim line1pt1 As PointDouble
        ' A polyline contributes its first two vertices and an arc contributes its chord ends.
        ' Both go through the same GetLocationLeftAndRight call. Any other element kind leaves the
        ' points at their default values.
        If TypeOf (line1) Is PolyLineBlock Then
            Dim polylineblock1 As PolyLineBlock = CType(line1, PolyLineBlock)
            CADCommGraphyClass.GetLocationLeftAndRight(polylineblock1.ps(0), polylineblock1.ps(1), line1pt0, line1pt1)
        ElseIf TypeOf (line1) Is ArcBlock Then
            Dim arcblock1 As ArcBlock = CType(line1, ArcBlock)
            arcblock1.GetBegEndPoint(line1pt0, line1pt1)
            CADCommGraphyClass.GetLocationLeftAndRight(line1pt0, line1pt1, line1pt0, line1pt1)
        End If
        Dim line2pt0 As PointDouble
        Dim line2pt1 As PointDouble
        If TypeOf (line2) Is PolyLineBlock Then
            Dim polylineblock2 As PolyLineBlock = CType(line2, PolyLineBlock)
            CADCommGraphyClass.GetLocationLeftAndRight(polylineblock2.ps(0), polylineblock2.ps(1), line2pt0, line2pt1)
        ElseIf TypeOf (line2) Is ArcBlock Then
            Dim arcblock2 As ArcBlock = CType(line2, ArcBlock)
            arcblock2.GetBegEndPoint(line2pt0, line2pt1)
            CADCommGraphyClass.GetLocationLeftAndRight(line2pt0, line2pt1, line2pt0, line2pt1)
        End If


        Dim lineangle As Double = LineLineAngle(line1pt0, line1pt1, line2pt0, line2pt1)
        ' Angles above 181 are folded back, so 200 becomes 160 and is accepted, while 350 becomes
        ' 10 and is rejected.
        If lineangle > 181 Then
            lineangle = Math.Abs(360 - lineangle)
        End If
        ' Exactly 181 fails both tests and returns False, as does 134.
        If lineangle > 134 AndAlso lineangle < 181 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Measures the turn between two lines at the point where they intersect, as a value in the
    ''' range 0 to below 360.
    ''' </summary>
    Private Function LineLineAngle(ByVal pt0 As PointDouble, ByVal pt1 As PointDouble, ByVal linept0 As PointDouble, ByVal linept1 As PointDouble) As Double
        Dim pt As PointDouble = ComponentMath.GetTowLineIntersecPt(pt0, pt1, linept0, linept1)

        Dim ptA As PointDouble
        Dim ptB As PointDouble
        Dim DisSpaC As Double = 0
        Dim DisSpaC1 As Double = 0
        ' 起点距离交点最远的点
        DisSpaC = ComponentMath.CalcDistance(pt0, pt)
        DisSpaC1 = ComponentMath.CalcDistance(pt1, pt)
        ' On each line, the endpoint farther from the intersection is used, so each angle
        ' describes the direction of that line away from the crossing.
        If DisSpaC > DisSpaC1 Then
            ptA = pt0
        Else
            ptA = pt1
        End If

        '获取上引线 结尾距离交点最远的点
        DisSpaC = ComponentMath.CalcDistance(linept0, pt)
        DisSpaC1 = ComponentMath.CalcDistance(linept1, pt)
        If DisSpaC > DisSpaC1 Then
            '距离更远
            ptB = linept0
        Else
            ptB = linept1
        End If
        Dim ptAangle = ComponentMath.GetLineAngle(ptA, pt)
        Dim ptBangle = ComponentMath.GetLineAngle(ptB, pt)
        Dim angle As Double = 0
        ' Negative differences are wrapped up by 360. For example, a direction of 350 for A and 20
        ' for B gives -330, which is returned as 30.
        angle = ptBangle - ptAangle
        If angle < 0 Then
            Return angle + 360
        Else
            Return angle
        End If
    End Function

    ''' <summary>
    ''' The element kind is taken from list(0) alone, so list must not be empty, and all of its
    ''' elements are assumed to be of the same kind.
    ''' </summary>
    Private Sub ConnectJoinGirder(ByRef list As List(Of GraphicsBlock), ByRef templist As List(Of GraphicsBlock))
        If TypeOf list(0) Is CadLib.PolyLineBlock Then
            ConnectJoinGirderLine(list, templist)
        Else
            ConnectJoinGirderArc(list, templist)
        End If
    End Sub

    ''' <summary>
    ''' Joins adjacent segments end to end after sorting each list. If both lists are empty, neither
    ''' list is changed.
    ''' </summary>
    Private Sub ConnectJoinGirderLine(ByRef list As List(Of GraphicsBlock), ByRef templist As List(Of GraphicsBlock))
        If list.Count = 0 AndAlso templist.Count = 0 Then
            Exit Sub
        End If
        ' Both lists are sorted first so that touching segments sit next to each other.
        OrderClass.LineSort(list)
        OrderClass.LineSort(templist)
        Dim count As Integer = 0
        ' The index advances only when a pair does not touch. A merged segment is therefore tested
        ' again against its new neighbour.
        While count < list.Count - 1
            Dim girderline As GraphicsBlock = list(count)
            Dim nextgirderline As GraphicsBlock = list(count + 1)
            Dim girderlinept0 As PointDouble, girderlinept1 As PointDouble
            Dim nextgirderlinept0 As PointDouble, nextgirderlinept1 As PointDouble
            girderline.GetBegEndPoint(girderlinept0, girderlinept1)
            nextgirderline.GetBegEndPoint(nextgirderlinept0, nextgirderlinept1)
            Dim assingPtList(3) As PointDouble
            assingPtList(0) = (girderlinept0)
            assingPtList(1) = (girderlinept1)
            assingPtList(2) = (nextgirderlinept0)
            assingPtList(3) = (nextgirderlinept1)
            ' The four endpoints of the pair are put in order, so the middle two are the ends
            ' where the segments meet, if they meet at all.
            OrderClass.PtOrder(assingPtList, 2)


            ' For ordered points (0,0), (10,0), (10,0) and (25,0), the middle pair matches. The
            ' two segments are replaced by a single segment from (0,0) to (25,0).
            If ComponentMath.IsSamePoint(assingPtList(1), assingPtList(2)) = True Then

                list.RemoveAt(count)
                list(count) = (LayerObjectClass.ConstructGraphy(assingPtList(0), assingPtList(assingPtList.Length - 1)))


            Else
                ' A gap between the pair ends the chain here, so both segments are kept.
                count += 1
            End If


        End While


        ' templist goes through the same joining pass independently.
        count = 0

        Dim girderline1 As GraphicsBlock
        Dim nextgirderline1 As GraphicsBlock
        Dim girderlinept10 As PointDouble, girderlinept11 As PointDouble
        Dim nextgirderlinept10 As PointDouble, nextgirderlinept11 As PointDouble
        While count < templist.Count - 1
            girderline1 = templist(count)
            nextgirderline1 = templist(count + 1)
            girderline1.GetBegEndPoint(girderlinept10, girderlinept11)
            nextgirderline1.GetBegEndPoint(nextgirderlinept10, nextgirderlinept11)
            Dim assingPtList1(3) As PointDouble
            assingPtList1(0) = (girderlinept10)
            assingPtList1(1) = (girderlinept11)
            assingPtList1(2) = (nextgirderlinept10)
            assingPtList1(3) = (nextgirderlinept11)
            OrderClass.PtOrder(assingPtList1, 2)


            If ComponentMath.IsSamePoint(assingPtList1(1), assingPtList1(2)) = True Then

                templist.RemoveAt(count)
                templist(count) = (LayerObjectClass.ConstructGraphy(assingPtList1(0), assingPtList1(assingPtList1.Length - 1)))


            Else
                count += 1

            End If
        End While
    End Sub

    ''' <summary>
    ''' Returns at once if either list is empty. Each remaining loop pass removes one arc, either by
    ''' dropping a contained arc or by merging a pair, so each list ends with a single arc.
    ''' </summary>
    Private Sub ConnectJoinGirderArc(ByRef list As List(Of GraphicsBlock), ByRef templist As List(Of GraphicsBlock))
        If list.Count = 0 OrElse templist.Count = 0 Then
            Exit Sub
        End If
        OrderClass.LineSort(list)
        OrderClass.LineSort(templist)
        Dim count As Integer = 0

        While count <= list.Count - 2
            Dim girderArc As ArcBlock = CType(list(count), ArcBlock)
            Dim nextGirderArc As ArcBlock = CType(list(count + 1), ArcBlock)

            Dim originpt0 As PointDouble = ComponentMath.GetOriginPtByMbr(girderArc.DblMbr)
            Dim radius0 As Double = ComponentMath.GetRadiusByMbr(girderArc.DblMbr)
            Dim originpt1 As PointDouble = ComponentMath.GetOriginPtByMbr(nextGirderArc.DblMbr)
            Dim radius1 As Double = ComponentMath.GetRadiusByMbr(nextGirderArc.DblMbr)
            '判断是否一个包含在一个内或者有交点
            If ComponentMath.IsArcFullContainArc(originpt0, radius0, girderArc.StartAng, girderArc.EndAng, originpt1, radius1, nextGirderArc.StartAng, nextGirderArc.EndAng) = True _
            OrElse ComponentMath.IsArcFullContainArc(originpt1, radius1, nextGirderArc.StartAng, nextGirderArc.EndAng, originpt0, radius0, girderArc.StartAng, girderArc.EndAng) = True Then
                ' When one arc contains the other, the longer arc by CalcLen is kept. The count
                ' does not move, so the survivor is compared with its next neighbour.
                If girderArc.CalcLen > nextGirderArc.CalcLen Then
                    list.RemoveAt(count + 1)
                Else
                    list.RemoveAt(count)
                End If

            Else

                Dim arcShape As PublicClass.GirderArcShape = New PublicClass.GirderArcShape

                arcShape = New PublicClass.GirderArcShape
                ' In list the merged arc keeps the first arc's origin and radius, whereas templist
                ' below uses the mean radius.
                arcShape.OriginPt = originpt0
                arcShape.Radius = radius0
                Dim agglist As List(Of Double) = New List(Of Double) From {girderArc.StartAng, girderArc.EndAng, nextGirderArc.StartAng, nextGirderArc.EndAng}
                agglist.Sort()
                ' The merged arc spans from the smallest to the largest of the four angles,
                ' mirrored as 360 minus each. For example, 10, 40, 40 and 70 give 290 to 350.
                Dim startang1 As Double = 360 - agglist(agglist.Count - 1)
                Dim endAng1 As Double = 360 - agglist(0)
                ' RemoveAt followed by assigning at the same index replaces the two arcs with the
                ' merged one.
                list.RemoveAt(count)
                list(count) = LayerObjectClass.ConstructGraphy1(arcShape.OriginPt, arcShape.Radius, startang1, endAng1)
            End If

        End While
        count = 0
        While count <= templist.Count - 2
            Dim girderArc As ArcBlock = CType(templist(count), ArcBlock)
            Dim nextGirderArc As ArcBlock = CType(templist(count + 1), ArcBlock)

            Dim originpt0 As PointDouble = ComponentMath.GetOriginPtByMbr(girderArc.DblMbr)
            Dim radius0 As Double = ComponentMath.GetRadiusByMbr(girderArc.DblMbr)
            Dim originpt1 As PointDouble = ComponentMath.GetOriginPtByMbr(nextGirderArc.DblMbr)
            Dim radius1 As Double = ComponentMath.GetRadiusByMbr(nextGirderArc.DblMbr)
            '判断是否一个包含在一个内或者有交点
            If ComponentMath.IsArcFullContainArc(originpt0, radius0, girderArc.StartAng, girderArc.EndAng, originpt1, radius1, nextGirderArc.StartAng, nextGirderArc.EndAng) = True _
            OrElse ComponentMath.IsArcFullContainArc(originpt1, radius1, nextGirderArc.StartAng, nextGirderArc.EndAng, originpt0, radius0, girderArc.StartAng, girderArc.EndAng) = True Then
                If girderArc.CalcLen > nextGirderArc.CalcLen Then
                    templist.RemoveAt(count + 1)

                Else
                    templist.RemoveAt(count)

                End If
            Else
                Dim arcShape As PublicClass.GirderArcShape = New PublicClass.GirderArcShape

                arcShape = New PublicClass.GirderArcShape
                arcShape.OriginPt = originpt0
                ' Here the radius is the mean of the pair's radii, for example 500 and 520 give
                ' 510, while the origin still comes from the first arc.
                arcShape.Radius = (radius0 + radius1) / 2
                Dim agglist As List(Of Double) = New List(Of Double) From {girderArc.StartAng, girderArc.EndAng, nextGirderArc.StartAng, nextGirderArc.EndAng}
                agglist.Sort()
                Dim startang1 As Double = 360 - agglist(agglist.Count - 1)
                Dim endAng1 As Double = 360 - agglist(0)
                templist.RemoveAt(count)
                templist(count) = LayerObjectClass.ConstructGraphy1(arcShape.OriginPt, arcShape.Radius, startang1, endAng1)
            End If
        End While

    End Sub

    ''' <summary>
    ''' Sorts by position first. A type pass then moves supports of type 0 ahead of all others and
    ''' supports of type 1 or 2 ahead of those above 2. Among types above 2, a later support moves
    ''' ahead when it is taller than the one now at position i.
    ''' </summary>
    Private Sub OrderSupport(ByRef supportList As List(Of SupportClass))
        ' First pass: swaps pairs whenever OrderClass.ComparePt reports that position i should
        ' follow position i1.
        For i As Integer = 0 To supportList.Count - 2

            For i1 As Integer = i + 1 To supportList.Count - 1
                Dim compasuppordata1 As SupportClass = supportList(i)
                Dim compasuppordata2 As SupportClass = supportList(i1)
                If OrderClass.ComparePt(compasuppordata1.pt, compasuppordata2.pt) = True Then
                    Dim SuppporData As SupportClass = supportList(i)
                    supportList(i) = supportList(i1)
                    supportList(i1) = SuppporData
                End If
            Next
        Next
        ' Second pass: the type ranking works by swapping positions i and i1 directly, so supports
        ' of equal rank can lose the order from the first pass.
        For i As Integer = 0 To supportList.Count - 1
            For i1 As Integer = i + 1 To supportList.Count - 1
                Dim firstsupport As SupportClass = supportList(i)
                Dim nextsupport As SupportClass = supportList(i1)
                If nextsupport.TypeID = 0 AndAlso firstsupport.TypeID > 0 Then
                    Dim SuppporData As SupportClass = supportList(i)
                    supportList(i) = supportList(i1)
                    supportList(i1) = SuppporData
                ElseIf (nextsupport.TypeID = 1 OrElse nextsupport.TypeID = 2) AndAlso firstsupport.TypeID > 2 Then
                    Dim SuppporData As SupportClass = supportList(i)
                    supportList(i) = supportList(i1)
                    supportList(i1) = SuppporData
                ElseIf nextsupport.TypeID > 2 AndAlso firstsupport.TypeID > 2 Then
                    If nextsupport.Height > firstsupport.Height Then
                        Dim SuppporData As SupportClass = supportList(i)
                        supportList(i) = supportList(i1)
                        supportList(i1) = SuppporData
                    End If
                End If
            Next

        Next
    End Sub

    ''' <summary>
    ''' Fills GirderData with its supports and spans and returns True only when GetSingleGirderData
    ''' or GetMoreGirderData succeeds. A group with no main girder goes through the support steps
    ''' and then returns False.
    ''' </summary>
    Private Function GirderRecognitionRule(ByVal GirderData As GirderGroupDataClass, ByVal SupportGrapsList As List(Of SupportClass), ByVal type As Integer) As Boolean
        '第一步将支座下梁分2个组
        '先拿到支座再拿到梁，为多的梁按一跨处理
        '梁的排序
        Dim OrigirderList As List(Of Girder) = GirderData.GirderList
        '梁排序
        OrderGirder(GirderData.GirderList)
        ' These supports are appended to any that GirderData.SupportList already holds. The
        ' overlap removal and the sort below then run on the combined list.
        Dim InterSupport As List(Of SupportClass) = GetGirderSupports(GirderData, SupportGrapsList, type)

        GirderData.SupportList.AddRange(InterSupport)
        '第二布删除复合的支座
        DeleteSupport(GirderData.SupportList)
        '支座排序
        OrderSupport(GirderData.SupportList)
        '-----------------------------------------------------
        '获取单支座及1个支座以上的梁数据
        Dim NewGirderList As List(Of Girder) = New List(Of Girder)
        '获取根据支座正梁数据
        '在特定的支座中获取其下的正梁
        NewGirderList = GetGirderSpanList(GirderData)

        ' Sorting and filtering run only when spans were found, which avoids calling them on an
        ' empty list.
        If NewGirderList.Count > 0 Then
            OrderGirder(NewGirderList)
            DeleteGirderByNonProject(GirderData, NewGirderList)
        End If
        '添加水洗梁
        If type = 1 Then
            ' For type 1, the span girders are copied before GetSingleGirderData or
            ' GetMoreGirderData runs on them.
            AddRuleGirder(GirderData, NewGirderList)
        End If

        ' The branch depends on the number of main girders: one main girder uses the single-girder
        ' rule, and more than one uses the multi-girder rule.
        If GirderData.GirderList.Count = 1 Then

            Dim girder As Girder = GirderData.GirderList(0)
            If GetSingleGirderData(GirderData, NewGirderList, girder, type) = True Then
                If NewGirderList.Count > 0 Then
                    For Each NewGirderObj In NewGirderList
                        ' Girders missing either side have no edge to record, so they are skipped.
                        If NewGirderObj.llist0.Count = 0 OrElse NewGirderObj.llist1.Count = 0 Then
                            Continue For
                        End If

                        If NewGirderObj.isArcGirder = False Then
                            '添加不匹配的
                            NewGirderObj.lbz = New Lbz
                            ' A leftover straight girder is stored with a fresh Lbz in place of
                            ' its old one.
                            Me.noSizeLineCol.Add(NewGirderObj)
                        Else
                            ' A leftover arc girder is converted to an ArcGirder before it is
                            ' stored.
                            Dim ArcNoSizeGirder = GetArcGirder(NewGirderObj)
                            Me.ArcNoSizeCol.Add(ArcNoSizeGirder)
                        End If
                    Next
                End If
                Return True
            Else
                '删除
                For i = GirderData.SupportList.Count - 1 To 0 Step -1
                    Dim supportdata As SupportClass = GirderData.SupportList(i)
                    ' On failure, only supports of type 0, 1 or 2 stay in the group; every higher
                    ' type is removed.
                    If supportdata.TypeID = 0 OrElse supportdata.TypeID = 1 Then
                        Continue For
                    ElseIf supportdata.TypeID = 2 Then
                        Continue For
                    Else
                        GirderData.SupportList.RemoveAt(i)
                    End If
                Next
            End If
        ElseIf GirderData.GirderList.Count > 1 Then


            ' With several main girders but no spans, the function returns without trimming the
            ' supports.
            If NewGirderList.Count = 0 Then
                Return False
            End If
            If GetMoreGirderData(GirderData, NewGirderList, type) = True Then
                If NewGirderList.Count > 0 Then
                    For Each NewGirderObj In NewGirderList
                        If NewGirderObj.llist0.Count = 0 OrElse NewGirderObj.llist1.Count = 0 Then
                            Continue For
                        End If
                        '将无法匹配的梁保存下来
                        If NewGirderObj.isArcGirder = False Then
                            '添加不匹配的
                            NewGirderObj.lbz = New Lbz
                            Me.noSizeLineCol.Add(NewGirderObj)
                        Else
                            Dim ArcNoSizeGirder = GetArcGirder(NewGirderObj)
                            Me.ArcNoSizeCol.Add(ArcNoSizeGirder)
                        End If
                    Next
                End If
                Return True
            Else
                '中断删除两边支座
                For i = GirderData.SupportList.Count - 1 To 0 Step -1
                    Dim supportdata As SupportClass = GirderData.SupportList(i)
                    If supportdata.TypeID = 0 OrElse supportdata.TypeID = 1 Then
                        Continue For
                    ElseIf supportdata.TypeID = 2 Then
                        Continue For
                    Else
                        GirderData.SupportList.RemoveAt(i)
                    End If
                Next
            End If


        End If

        ' This is reached after a failed rule, which has already trimmed the supports, or when
        ' GirderList is empty.
        Return False
    End Function

    ''' <summary>
    ''' Replaces newgirder.lbz with a new Lbz and shares that same object with the result. Only the
    ''' first arc of each side is carried over.
    ''' </summary>
    Private Shared Function GetArcGirder(ByVal newgirder As Girder) As ArcGirder
        Dim ArcNoSizeGirder As ArcGirder = New ArcGirder
        newgirder.lbz = New Lbz
        ArcNoSizeGirder.arcCenterObj = newgirder.CenterLine
        ArcNoSizeGirder.arcObj1 = newgirder.llist0(0)
        ArcNoSizeGirder.arcObj2 = newgirder.llist1(0)
        ArcNoSizeGirder.bn = newgirder.bn
        ArcNoSizeGirder.lbz = newgirder.lbz
        ArcNoSizeGirder.mainGirder = newgirder.mainGirder
        ' The angles are mirrored and swapped. For example, startang 30 and endAng 90 become
        ' startang 270 and endAng 330.
        ArcNoSizeGirder.endAng = 360 - newgirder.startang
        ArcNoSizeGirder.startang = 360 - newgirder.endAng
        ArcNoSizeGirder.radius = newgirder.radius
        ArcNoSizeGirder.originpt = newgirder.originpt

        Return ArcNoSizeGirder
    End Function

    ''' <summary>
    ''' Adds a new Girder for each span girder to RuleOneGirderSpandataList, with every listed field
    ''' assigned from the original girder.
    ''' </summary>
    Private Shared Sub AddRuleGirder(ByRef GirderData As GirderGroupDataClass, ByVal newGirderList As List(Of Girder))
        For Each girder In newGirderList
            Dim newgirder As Girder = New Girder
            newgirder.lbz = girder.lbz
            newgirder.id = girder.id
            newgirder.FoldGirder = girder.FoldGirder
            newgirder.bn = girder.bn
            newgirder.CenterLine = girder.CenterLine
            newgirder.isArcGirder = girder.isArcGirder
            newgirder.IsCantilever = girder.IsCantilever
            newgirder.llist0 = girder.llist0
            newgirder.llist1 = girder.llist1
            newgirder.mainGirder = girder.mainGirder
            newgirder.originpt = girder.originpt
            newgirder.radius = girder.radius
            newgirder.SpanDataList = girder.SpanDataList
            newgirder.SupportList = girder.SupportList
            newgirder.startang = girder.startang
            newgirder.endAng = girder.endAng
            GirderData.RuleOneGirderSpandataList.Add(newgirder)

        Next
    End Sub
    '删除复合支座（用于生成一组里多支座的情况）
    Private Sub DeleteSupport(ByRef interSupportList As List(Of SupportClass))

        ' Walks the supports from the end. Each support is compared with every other support, and
        ' when the two overlap, the one whose type is above 2 is removed in favour of a type 0, 1
        ' or 2 support.
        For i As Integer = interSupportList.Count - 1 To 0 Step -1
            '第一个进行遍历
            Dim supportData1 As SupportClass = interSupportList(i)
            For l As Integer = 0 To interSupportList.Count - 1
                If l = i Then
                    Continue For
                End If
                Dim supportData2 As SupportClass = interSupportList(l)
                ' Pairs that are both of type 2 or lower, or both above 2, are left alone even
                ' when they intersect.
                If CADCommGraphyClass.TowGrapsIsIntersect(supportData1.SupportGrap, supportData2.SupportGrap) Then
                    If (supportData1.TypeID = 2 OrElse supportData1.TypeID = 1 OrElse supportData1.TypeID = 0) AndAlso supportData2.TypeID > 2 Then
                        ' Exit For stops the inner loop right after a removal, so it never
                        ' continues with indexes shifted by RemoveAt.
                        interSupportList.RemoveAt(l)
                        Exit For
                    ElseIf (supportData2.TypeID = 2 OrElse supportData2.TypeID = 1 OrElse supportData2.TypeID = 0) AndAlso supportData1.TypeID > 2 Then
                        interSupportList.RemoveAt(i)
                        Exit For
                    End If
                End If
            Next
        Next
    End Sub
End Class
