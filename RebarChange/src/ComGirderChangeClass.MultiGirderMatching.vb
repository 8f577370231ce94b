' Prunes candidate girders and groups span segments under named girders. DeleteGirderByNonProject
' keeps a candidate only if one of its straight segments matches a segment of a grouped girder.
' LianTongGirder, LianTongGirder2 and GirderLineConnect join neighbouring girder edge lines and
' pair the two edge lists into LineGroupClass entries on GirderData. GetMoreGirderData works out
' the required span count from each label, tries to attach span pieces from newGirderList to every
' main girder, and writes the groups back only when every remaining girder was matched or type is
' 4. DeleteGirderNameObj removes the labelled entry before AddGirder inserts its matched spans.
Imports CADWork.CWEvents.Common
Imports CADWork.GUI.Controls
Imports CADWork.GUI.TControls
Imports CADWork.GUI.TForms
Imports CADWork.MIDASWork.Midas.BeriCurveGirder.Tools
Imports CADWork.MIDASWork.Midas.CurveGirder.Tools
Imports CxFmCommon.Common.CxSource.Common.Class
Imports CxFmCommon.CxGlobals
Imports MxDrawXLib
Imports CadLib
Imports GraphicsMathLib

Imports RebarChange.GenerateClass
Imports RebarChange.PublicClass
Imports RebarChange.RenderClass

Imports xDrawX

Partial Public Class ComGirderChangeClass

    ''' <summary>
    ''' 筛选出不在规则范围内的主梁
    ''' </summary>
    Private Sub DeleteGirderByNonProject(ByVal GirderData As GirderGroupDataClass, ByVal newGirderList As List(Of Girder))
        ' The loop runs backwards so that RemoveAt(i) at the end does not shift girders that are
        ' still to be visited. Arc girders are kept without any test.
        For i As Integer = newGirderList.Count - 1 To 0 Step -1
            Dim g As Girder = newGirderList(i)
            If g.isArcGirder Then
                Continue For
            End If
            ' IsHas turns True once one straight segment of g is accepted against any straight
            ' segment of any girder in GirderData.GirderGroupList.
            Dim IsHas As Boolean = False
            ' Segments in g.llist0 are tested first. g.llist1 is tested only when llist0 gave no
            ' match.
            For Each gshape As GirderShape In g.llist0
                Dim beg0, end0 As PointDouble
                If TypeOf gshape Is GirderLineShape Then
                    CType(gshape, GirderLineShape).lineObj.GetBegEndPoint(beg0, end0)
                ElseIf TypeOf gshape Is GirderArcShape Then
                    ' Arc shapes are skipped on both sides, so only pairs of straight segments are
                    ' compared.
                    Continue For
                End If
                For Each g1 As Girder In GirderData.GirderGroupList
                    For Each gshape1 As GirderShape In g1.llist0
                        Dim beg1, end1 As PointDouble

                        If TypeOf gshape1 Is GirderLineShape Then
                            CType(gshape1, GirderLineShape).lineObj.GetBegEndPoint(beg1, end1)
                        ElseIf TypeOf gshape1 Is GirderArcShape Then
                            Continue For
                        End If
                        ' A match sets the flag, but the remaining segments of this list are still
                        ' tested. The loops stop only at the IsHas checks that follow.
                        If CADComponentMath.LineProjetAndParallHalf(beg0, end0, beg1, end1, 2) Then
                            IsHas = True
                        End If
                    Next
                    If IsHas Then
                        Exit For
                    End If
                    For Each gshape1 As GirderShape In g1.llist1
                        Dim beg1, end1 As PointDouble
                        If TypeOf gshape1 Is GirderLineShape Then
                            CType(gshape1, GirderLineShape).lineObj.GetBegEndPoint(beg1, end1)
                        ElseIf TypeOf gshape1 Is GirderArcShape Then
                            Continue For
                        End If
                        If CADComponentMath.LineProjetAndParallHalf(beg0, end0, beg1, end1, 2) Then
                            IsHas = True
                        End If
                    Next
                    If IsHas Then
                        Exit For
                    End If
                Next
                If IsHas Then
                    Exit For
                End If
            Next
            ' This second pass repeats the same search with the segments of g.llist1.
            If Not IsHas Then
                For Each gshape As GirderShape In g.llist1
                    Dim beg0, end0 As PointDouble
                    If TypeOf gshape Is GirderLineShape Then
                        CType(gshape, GirderLineShape).lineObj.GetBegEndPoint(beg0, end0)
                    ElseIf TypeOf gshape Is GirderArcShape Then
                        Continue For
                    End If
                    For Each g1 As Girder In GirderData.GirderGroupList
                        For Each gshape1 As GirderShape In g1.llist0
                            Dim beg1, end1 As PointDouble
                            If TypeOf gshape1 Is GirderLineShape Then
                                CType(gshape1, GirderLineShape).lineObj.GetBegEndPoint(beg1, end1)
                            ElseIf TypeOf gshape1 Is GirderArcShape Then
                                Continue For
                            End If
                            If CADComponentMath.LineProjetAndParallHalf(beg0, end0, beg1, end1, 2) Then
                                IsHas = True
                            End If
                        Next
                        If IsHas Then
                            Exit For
                        End If
                        For Each gshape1 As GirderShape In g1.llist1
                            Dim beg1, end1 As PointDouble
                            If TypeOf gshape1 Is GirderLineShape Then
                                CType(gshape1, GirderLineShape).lineObj.GetBegEndPoint(beg1, end1)
                            ElseIf TypeOf gshape1 Is GirderArcShape Then
                                Continue For
                            End If
                            If CADComponentMath.LineProjetAndParallHalf(beg0, end0, beg1, end1, 2) Then
                                IsHas = True
                            End If
                        Next
                        If IsHas Then
                            Exit For
                        End If
                    Next
                    If IsHas Then
                        Exit For
                    End If
                Next
            End If
            ' A girder is dropped when none of its straight segments matched. Because arcs are
            ' skipped, a girder made only of arc shapes in a non-arc girder is also dropped.
            If Not IsHas Then
                newGirderList.RemoveAt(i)
            End If
        Next
    End Sub
#Region "钢梁"

    ''' <summary>
    ''' Joins neighbouring edge lines whose facing ends lie close together, making them meet at the
    ''' midpoint of the gap. The list is edited in place; nothing happens for Nothing or fewer than
    ''' two items.
    ''' </summary>
    Private Sub LianTongGirder(ByRef list0 As List(Of GraphicsBlock))
        If list0 Is Nothing OrElse list0.Count <= 1 Then
            Exit Sub
        End If
        ' The list is sorted first so that lines meeting end to end sit next to each other in the
        ' list.
        OrderClass.LineSort(list0)

        Dim ptArray(3) As PointDouble
        For i As Integer = 0 To list0.Count - 2
            Dim obj0 As GraphicsBlock = list0(i)
            Dim obj1 As GraphicsBlock = list0(i + 1)
            Dim b0, e0 As PointDouble
            obj0.GetBegEndPoint(b0, e0)
            Dim b1, e1 As PointDouble
            obj1.GetBegEndPoint(b1, e1)
            ptArray(0) = b0
            ptArray(1) = e0
            ptArray(2) = b1
            ptArray(3) = e1
            ' After PtOrder2, the code treats ptArray(0) and ptArray(3) as the outer ends of the
            ' pair and ptArray(1) and ptArray(2) as the facing ends.
            OrderClass.PtOrder2(ptArray, 2)
            ' The gap is bridged only when the facing ends are within the class field size plus 5.
            ' For example, with ends (100,0) and (104,0) and size 0, the gap is 4, the new joint
            ' is (102,0), and the lines become ptArray(0)→(102,0) and (102,0)→ptArray(3).
            If ComponentMath.CalcDistance(ptArray(1), ptArray(2)) <= size + 5 Then
                Dim pt0 As New PointDouble((ptArray(1).X + ptArray(2).X) * 0.5, (ptArray(1).Y + ptArray(2).Y) * 0.5)
                ' Both entries are replaced by new blocks, so the next iteration pairs the rebuilt
                ' list(i + 1) with the following line.
                list0(i) = LayerObjectClass.ConstructGraphy(ptArray(0), pt0)
                list0(i + 1) = LayerObjectClass.ConstructGraphy(pt0, ptArray(3))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same joining as LianTongGirder, but for pairs of PolyLineBlock items only. There is no
    ''' distance limit, so every such adjacent pair is forced to meet at its midpoint.
    ''' </summary>
    Private Sub LianTongGirder2(ByRef list0 As List(Of GraphicsBlock))
        If list0 Is Nothing OrElse list0.Count <= 1 Then
            Exit Sub
        End If
        OrderClass.LineSort(list0)

        Dim ptArray(3) As PointDouble
        For i As Integer = 0 To list0.Count - 2
            Dim obj0 As GraphicsBlock = list0(i)
            ' The type check reads whatever is stored at the index now, including a block that
            ' replaced the original in the previous iteration.
            If TypeOf obj0 IsNot PolyLineBlock Then
                Continue For
            End If
            Dim obj1 As GraphicsBlock = list0(i + 1)
            If TypeOf obj1 IsNot PolyLineBlock Then
                Continue For
            End If
            Dim b0, e0 As PointDouble
            obj0.GetBegEndPoint(b0, e0)
            Dim b1, e1 As PointDouble
            obj1.GetBegEndPoint(b1, e1)
            ptArray(0) = b0
            ptArray(1) = e0
            ptArray(2) = b1
            ptArray(3) = e1
            OrderClass.PtOrder2(ptArray, 2)
            ' No gap test is made here. The callers pass only lines already matched to one
            ' opposite edge line.
            Dim pt0 As New PointDouble((ptArray(1).X + ptArray(2).X) * 0.5, (ptArray(1).Y + ptArray(2).Y) * 0.5)
            list0(i) = LayerObjectClass.ConstructGraphy(ptArray(0), pt0)
            list0(i + 1) = LayerObjectClass.ConstructGraphy(pt0, ptArray(3))
        Next
    End Sub
    ''' <summary>
    ''' Joins each edge list, then pairs lines from the two edges into GirderData.LineGroupList.
    ''' When the counts differ, each line of the shorter list collects its matching lines from the
    ''' longer list.
    ''' </summary>
    Private Sub GirderLineConnect(ByRef GirderData As GirderGroupDataClass, _
    ByVal girderLineList1 As List(Of GraphicsBlock), ByVal girderLineList2 As List(Of GraphicsBlock))
        LianTongGirder(girderLineList1)
        LianTongGirder(girderLineList2)
        ConnectJoinGirderLine(girderLineList1, girderLineList2)
        ' The counts are compared after both joining steps and ConnectJoinGirderLine, so they
        ' reflect the merged lines.
        If girderLineList1.Count = girderLineList2.Count Then
            ' With equal counts, lines are paired purely by index. This relies on the sort order
            ' applied in LianTongGirder.
            For j As Integer = 0 To girderLineList1.Count - 1
                Dim linegroup As New LineGroupClass
                linegroup.GirderLine1 = girderLineList1(j)
                linegroup.GirderLine2 = girderLineList2(j)
                GirderData.LineGroupList.Add(linegroup)
            Next
        ElseIf girderLineList1.Count < girderLineList2.Count Then
            Dim girderLineList0a As New List(Of GraphicsBlock)
            Dim girderLineList0b As New List(Of GraphicsBlock)
            For j As Integer = 0 To girderLineList1.Count - 1
                Dim linej As GraphicsBlock = girderLineList1(j)
                Dim beg0, end0 As PointDouble
                linej.GetBegEndPoint(beg0, end0)
                Dim girderLineList0c As New List(Of GraphicsBlock)
                ' The longer list is scanned from the end, so girderLineList0c holds the matches
                ' in reverse index order.
                For k As Integer = girderLineList2.Count - 1 To 0 Step -1
                    Dim linek As GraphicsBlock = girderLineList2(k)
                    Dim beg1, end1 As PointDouble
                    linek.GetBegEndPoint(beg1, end1)
                    If CADComponentMath.LineProjetAndParallHalf(beg0, end0, beg1, end1, 2) Then
                        girderLineList0c.Add(linek)
                    End If
                Next
                If girderLineList0c.Count > 0 Then
                    ' The matched pieces are joined at their midpoints and passed to
                    ' ConnectJoinGirderLine with an empty second list, before the first of them is
                    ' used as the partner.
                    LianTongGirder2(girderLineList0c)
                    Dim girderLineList1a As New List(Of GraphicsBlock)
                    ConnectJoinGirderLine(girderLineList0c, girderLineList1a)
                    Dim linegroup As New LineGroupClass
                    linegroup.GirderLine1 = linej
                    ' Only the first collected line becomes GirderLine2. A line of the shorter
                    ' list with no match gets no group at all.
                    linegroup.GirderLine2 = girderLineList0c(0)
                    GirderData.LineGroupList.Add(linegroup)
                    girderLineList0a.Add(linej)
                    girderLineList0b.AddRange(girderLineList0c)
                End If
            Next
            If girderLineList0a.Count > 0 Then
                girderLineList1 = girderLineList0a
            End If
            If girderLineList0b.Count > 0 Then
                girderLineList2 = girderLineList0b
            End If
        ElseIf girderLineList2.Count < girderLineList1.Count Then
            Dim girderLineList0a As New List(Of GraphicsBlock)
            Dim girderLineList0b As New List(Of GraphicsBlock)
            ' Mirror of the branch above with the lists swapped. Here GirderLine1 holds the line
            ' from girderLineList2, and GirderLine2 holds the match from girderLineList1.
            For j As Integer = 0 To girderLineList2.Count - 1
                Dim linej As GraphicsBlock = girderLineList2(j)
                Dim beg0, end0 As PointDouble
                linej.GetBegEndPoint(beg0, end0)
                Dim girderLineList0c As New List(Of GraphicsBlock)
                For k As Integer = girderLineList1.Count - 1 To 0 Step -1
                    Dim linek As GraphicsBlock = girderLineList1(k)
                    Dim beg1, end1 As PointDouble
                    linek.GetBegEndPoint(beg1, end1)
                    If CADComponentMath.LineProjetAndParallHalf(beg0, end0, beg1, end1, 2) Then
                        girderLineList0c.Add(linek)
                    End If
                Next
                If girderLineList0c.Count > 0 Then
                    LianTongGirder2(girderLineList0c)
                    Dim girderLineList1a As New List(Of GraphicsBlock)
                    ConnectJoinGirderLine(girderLineList0c, girderLineList1a)
                    Dim linegroup As New LineGroupClass
                    linegroup.GirderLine1 = linej
                    linegroup.GirderLine2 = girderLineList0c(0)
                    GirderData.LineGroupList.Add(linegroup)
                    girderLineList0a.Add(linej)
                    girderLineList0b.AddRange(girderLineList0c)
                End If
            Next
            If girderLineList0a.Count > 0 Then
                girderLineList2 = girderLineList0a
            End If
            If girderLineList0b.Count > 0 Then
                girderLineList1 = girderLineList0b
            End If
        End If
    End Sub
#End Region

#Region "单主梁"
    ''' <summary>
    ''' Attaches span pieces from newGirderList to each main girder and commits the groups to
    ''' GirderData. It returns False without committing when the pieces are too few (type &lt; 4) or
    ''' when some main girder stays unmatched. Type 4 accepts every group regardless of its span
    ''' count.
    ''' </summary>
    Private Function GetMoreGirderData(ByVal GirderData As GirderGroupDataClass, _
           ByRef newGirderList As List(Of Girder), ByVal type As Integer) As Boolean
        '得到 主梁总数
        Dim girdersum As Integer = 0
        ' The required span count is the label num, minus 1 if SpansStr contains S, otherwise
        ' minus 2 if it contains M (case-insensitive; S wins when both appear). For example, num 5
        ' with "3S" gives 4, and with "2M" gives 3.
        For i As Integer = GirderData.GirderList.Count - 1 To 0 Step -1
            Dim g As Girder
            g = GirderData.GirderList(i)
            Dim num As Integer = 0
            num = g.lbz.num
            If g.lbz.SpansStr IsNot Nothing AndAlso g.lbz.SpansStr.ToUpper.Contains("S") Then
                num -= 1
            ElseIf g.lbz.SpansStr IsNot Nothing AndAlso g.lbz.SpansStr.ToUpper.Contains("M") Then
                num -= 2
            End If
            girdersum = girdersum + num
        Next
        '合并折角梁
        JudgeFoldBeam(newGirderList)
        ' Whatever JudgeFoldBeam has done to newGirderList stays in place even when this early
        ' False is returned.
        If type < 4 AndAlso newGirderList.Count < girdersum Then
            Return False
        End If
        '得到主梁
        Dim girderList0 As New List(Of Girder)
        GetMainGirder(GirderData, newGirderList, girderList0)

        Dim gLbzList As New List(Of GirderGroupDataClass)
        ' Backward loop, so that RemoveAt(i) for accepted girders leaves unvisited indices intact.
        For i As Integer = girderList0.Count - 1 To 0 Step -1
            Dim g As Girder
            g = girderList0(i)
            Dim num As Integer = 0
            num = g.lbz.num
            If g.lbz.SpansStr IsNot Nothing AndAlso g.lbz.SpansStr.ToUpper.Contains("S") Then
                num -= 1
            ElseIf g.lbz.SpansStr IsNot Nothing AndAlso g.lbz.SpansStr.ToUpper.Contains("M") Then
                num -= 2
            End If
            ' A girder needing 0 or 1 extra span is handled alone. It is confirmed directly when
            ' SupportIsInter returns 2 or more and the label has neither S nor M; otherwise it
            ' goes through the cantilever analysis.
            If num = 1 OrElse num = 0 Then
                Dim grder As Girder = Nothing
                grder = g
                If grder Is Nothing Then
                    Continue For
                End If
                Dim girderData1 As New GirderGroupDataClass
                girderData1.GirderList.Add(grder)
                girderData1.SupportList.AddRange(grder.SupportList)
                Dim index As Integer = SupportIsInter(grder.SupportList, grder.SupportList.Count)
                If g.lbz.SpansStr IsNot Nothing AndAlso index >= 2 AndAlso Not g.lbz.SpansStr.ToUpper.Contains("S") AndAlso Not g.lbz.SpansStr.ToUpper.Contains("M") Then
                    girderData1.ConfirmGirder = True
                Else
                    '分析悬挑主梁
                    girderData1 = GetCantileverGirder(grder, newGirderList, girderData1)
                End If
                ' Accepted groups leave girderList0, so the second pass below only sees girders
                ' still unresolved.
                If girderData1.ConfirmGirder OrElse type = 4 Then
                    gLbzList.Add(girderData1)
                    girderList0.RemoveAt(i)
                Else
                    ' When a group is rejected, the span pieces found by the cantilever analysis
                    ' are returned to the pool for the second pass.
                    newGirderList.AddRange(girderData1.GirderSpanDataList)
                End If
            Else
                ' Labels marked 重复处理 with more than one span are accepted as they are, with no
                ' span pieces attached. Any other multi-span girder waits for the second pass.
                If g.lbz.name.ToUpper.Contains("重复处理") Then
                    Dim grder As Girder = Nothing
                    grder = g
                    If grder Is Nothing Then
                        Continue For
                    End If
                    Dim gNew As New Girder
                    gNew.lbz = grder.lbz
                    gNew.bn = grder.bn
                    Dim girderData1 As New GirderGroupDataClass
                    girderData1.GirderList.Add(grder)
                    girderData1.SupportList.AddRange(grder.SupportList)
                    gLbzList.Add(girderData1)
                    girderList0.RemoveAt(i)
                Else
                    Continue For
                End If
            End If
        Next

        ' Both lists are re-sorted before the span search, because pieces may have been appended
        ' out of order above.
        OrderGirder(newGirderList)
        OrderGirder(girderList0)

        '通过剩下的主梁寻找是否还有合适的
        Dim girderListall As New List(Of GirderGroupDataClass)
        For i As Integer = 0 To girderList0.Count - 1
            Dim g As Girder = girderList0(i)
            If Not g.lbz.name.ToUpper.Contains("重复处理") Then
                Dim num As Integer = 0
                num = g.lbz.num
                If g.lbz.SpansStr IsNot Nothing AndAlso g.lbz.SpansStr.ToUpper.Contains("S") Then
                    num -= 1
                ElseIf g.lbz.SpansStr IsNot Nothing AndAlso g.lbz.SpansStr.ToUpper.Contains("M") Then
                    num -= 2
                End If
                Dim grder As Girder = Nothing
                grder = g
                If grder Is Nothing Then
                    Continue For
                End If
                Dim support As New List(Of SupportClass)
                support.AddRange(grder.SupportList)
                Dim girderSpanDataList0 As New List(Of Girder)
                Dim index As Integer = 0
                ' First attempt: collect pieces that share supports with this girder. index
                ' reports how many were found, and the result succeeds when it equals num.
                GetGirderByCommonSupport(newGirderList, index, num, girderSpanDataList0, support, True, True)
                If index = num OrElse type = 4 Then
                    Dim girderData1 As New GirderGroupDataClass
                    girderData1.GirderList.Add(grder)
                    girderData1.GirderSpanDataList.AddRange(girderSpanDataList0)
                    girderData1.SupportList.AddRange(grder.SupportList)
                    For Each grder1 As Girder In girderSpanDataList0
                        girderData1.SupportList.AddRange(grder1.SupportList)
                    Next
                    ' Confirmation needs an exact count and a label without S or M. Otherwise the
                    ' cantilever analysis decides.
                    If index = num AndAlso g.lbz.SpansStr IsNot Nothing AndAlso Not g.lbz.SpansStr.ToUpper.Contains("S") AndAlso Not g.lbz.SpansStr.ToUpper.Contains("M") Then
                        girderData1.ConfirmGirder = True
                    Else
                        '分析悬挑主梁
                        girderData1 = GetCantileverGirder(grder, newGirderList, girderData1)
                    End If
                    If girderData1.ConfirmGirder Then
                        girderListall.Add(girderData1)
                    Else
                        ' On rejection, the pieces go back to the pool and are re-sorted before a
                        ' second search is made.
                        If girderData1.GirderSpanDataList.Count > 0 Then
                            newGirderList.AddRange(girderData1.GirderSpanDataList)
                            OrderGirder(newGirderList)
                        End If
                        ' Adding the S/M adjustment back restores num to the raw label count, so
                        ' the retry looks for the full number of spans.
                        If g.lbz.SpansStr IsNot Nothing AndAlso g.lbz.SpansStr.ToUpper.Contains("S") Then
                            num += 1
                        ElseIf g.lbz.SpansStr IsNot Nothing AndAlso g.lbz.SpansStr.ToUpper.Contains("M") Then
                            num += 2
                        End If
                        Dim index1 As Integer = 0
                        support.Clear()
                        support.AddRange(grder.SupportList)
                        girderSpanDataList0.Clear()
                        ' Retry with the last flag set to False. The group is accepted only when
                        ' the exact count is found again, or when type is 4.
                        GetGirderByCommonSupport(newGirderList, index1, num, girderSpanDataList0, support, True, False)
                        Dim girderData2 As New GirderGroupDataClass
                        girderData2.GirderList.Add(grder)
                        girderData2.GirderSpanDataList.AddRange(girderSpanDataList0)
                        girderData2.SupportList.AddRange(grder.SupportList)
                        For Each grder1 As Girder In girderSpanDataList0
                            girderData2.SupportList.AddRange(grder1.SupportList)
                        Next
                        If index1 = num OrElse type = 4 Then
                            girderListall.Add(girderData2)
                        Else
                            If girderData2.GirderSpanDataList.Count > 0 Then
                                newGirderList.AddRange(girderData2.GirderSpanDataList)
                                OrderGirder(newGirderList)
                            End If
                        End If
                    End If
                Else
                    ' With no exact match, the partial pieces are returned so that later girders
                    ' can still claim them.
                    If girderSpanDataList0.Count > 0 Then
                        newGirderList.AddRange(girderSpanDataList0)
                        OrderGirder(newGirderList)
                    End If
                End If
            End If
        Next
        ' Commit only when every girder left in girderList0 produced a group, or when type is 4.
        ' Otherwise GirderData is left untouched and False is returned.
        If girderList0.Count = girderListall.Count OrElse type = 4 Then
            If newGirderList.Count > 0 Then
                ' Pieces no girder claimed are recorded in m_NoUseGirders.
                m_NoUseGirders.AddRange(newGirderList)
            End If
            For Each gdata As GirderGroupDataClass In girderListall
                Dim g0 As Girder = gdata.GirderList(0)
                '删除主梁对象
                DeleteGirderNameObj(GirderData, g0.lbz)
                AddGirder(GirderData, gdata.GirderSpanDataList, g0)
            Next
            For Each gdata As GirderGroupDataClass In gLbzList
                Dim g0 As Girder = gdata.GirderList(0)
                '删除主梁对象
                DeleteGirderNameObj(GirderData, g0.lbz)
                AddGirder(GirderData, gdata.GirderSpanDataList, g0)
            Next
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Removes from GirderData.GirderList only the first girder whose label name equals lbz.name.
    ''' Duplicates with the same name stay in the list.
    ''' </summary>
    Private Sub DeleteGirderNameObj(ByVal GirderData As GirderGroupDataClass, ByVal lbz As Lbz)
        For Each g As Girder In GirderData.GirderList
            Dim lbz0 As Lbz = g.lbz
            If g.lbz.name <> lbz.name Then
                Continue For
            End If
            GirderData.GirderList.Remove(g)
            ' Leaving the loop right after Remove is required, because continuing a For Each over
            ' a List that has just been changed would throw InvalidOperationException.
            Exit For
        Next
    End Sub
#End Region
End Class
