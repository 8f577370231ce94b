' Turns the rebar detail drawing of a column into structured data. UnionDetailGraphy snaps loose
' polyline segments in each detail group so that their ends meet, then assembles them into blocks
' through GetCloseGraphy and tags each block as a tie piece or a hoop by how many parts it has.
' OrderGraphys reorders such tagged blocks in place by their bounding boxes. BzClassification
' checks how the name and level annotation texts are split and sends the group to a split-specific
' builder; GetDataByNonSeparatorText is one of these builders. Each builder emits one new
' PoleDataGroupClass per name text and hands out the steel, hoop and level texts to those groups.
' The builders share list references with the input group and can change its lists, so the input
' group should not be treated as untouched afterwards.
Imports CadLib
Imports CadLib.CADOperaterClass
Imports GraphicsMathLib

Imports CadLib.RevitAPI
Imports CadLib.MXDraw
Imports System.Runtime.CompilerServices
Imports BelneVia
Imports CxFmCommon.TableInfoLib
Imports System.Windows.Forms

Partial Public Class GJPoleChange

    ''' <summary>
    ''' 构建图形集合关系
    ''' </summary>
    ''' <param name="detailLists"></param>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function UnionDetailGraphy(detailLists As List(Of List(Of PolyLineBlock))) As List(Of List(Of GraphyTableClass))
        ' The result holds one list per input group, in the same order as detailLists; empty input
        ' gives an empty result.
        Dim returnData As New List(Of List(Of GraphyTableClass))
        If detailLists.Count = 0 Then Return returnData
        For Each Item As List(Of PolyLineBlock) In detailLists
            ' Each segment i in turn is tried as one side of an outline. Item is changed in place
            ' inside this loop, so later segments are tested against coordinates that were already
            ' snapped.
            For i As Integer = 0 To Item.Count - 1
                Dim TmpObj As PolyLineBlock = Item(i)
                '找到线段左下角的点
                Dim gybegpt As PointDouble = Nothing, gyendpt As PointDouble = Nothing
                TmpObj.GetBegEndPoint(gybegpt, gyendpt)
                ' Puts segment i's endpoints into a fixed order through GetLocationLeftAndRight,
                ' so the begin/end comparisons below do not depend on the direction the segment
                ' was drawn.
                CADCommGraphyClass.GetLocationLeftAndRight(gybegpt, gyendpt, gybegpt, gyendpt)

                ' First pass: find the partner of segment i. The partner is the closest segment
                ' that passes the projection-and-parallel test and is not excluded by conditon1.
                Dim shortestLen As Double = Double.MaxValue
                Dim TmpIndex As Integer = -1 '记录最接近的轮廓图元索引值
                Dim RemovList As New List(Of Integer)
                For j As Integer = 0 To Item.Count - 1
                    If i = j Then Continue For
                    Dim TmpLaterObj = Item(j)
                    Dim toSectionBegtPt As PointDouble = Nothing, toSectionEndPt As PointDouble = Nothing
                    TmpLaterObj.GetBegEndPoint(toSectionBegtPt, toSectionEndPt)
                    CADCommGraphyClass.GetLocationLeftAndRight(toSectionBegtPt, toSectionEndPt, toSectionBegtPt, toSectionEndPt)

                    '符合条件的直接绘制 
                    Dim conditon1 As Boolean = ((GraphicsMathLib.LayerObjectClass.IsVirticalObj(TmpObj, TmpLaterObj) AndAlso CADComponentMath.IsOnTheSameLine(toSectionBegtPt, toSectionEndPt, gybegpt, gyendpt, 2, 3)) OrElse Math.Abs(TmpObj.CalcLen - TmpLaterObj.CalcLen) <= 10) '水平位置偏差在允许 长度相等或者接近
                    ' A candidate is skipped when it is perpendicular to segment i and collinear
                    ' with it within tolerances 2 and 3, or when its length is within 10 of
                    ' segment i's length. For example, lengths 300 and 308 differ by 8, so that
                    ' candidate is skipped. Any other candidate must pass LineProjetAndParallHalf
                    ' with tolerance 2.
                    If Not (conditon1) AndAlso CADComponentMath.LineProjetAndParallHalf(gybegpt, gyendpt, toSectionBegtPt, toSectionEndPt, 2) Then
                        Dim tmpDist As Double = Double.MaxValue
                        tmpDist = GraphicsMathLib.ComponentMath.GetTwoObjDist(TmpObj, TmpLaterObj)
                        ' Strict less-than keeps the first of several equally distant candidates.
                        If tmpDist < shortestLen Then
                            shortestLen = tmpDist
                            TmpIndex = j
                        End If
                    End If
                Next

                ' With no partner, segment i stays unchanged and forms no outline.
                If TmpIndex = -1 Then Continue For
                ' RemovList only ever holds this one partner index. It is read back as
                ' RemovList(0) and keeps the partner out of the second pass.
                RemovList.Add(TmpIndex)

                ' Second pass: collect up to two connecting segments that bridge segment i and its
                ' partner.
                Dim addList As New List(Of Integer)
                For j As Integer = 0 To Item.Count - 1
                    If i = j OrElse RemovList.Contains(j) Then Continue For
                    Dim SectionFromObj = Item(RemovList(0))
                    Dim toSectionObj = Item(j)
                    Dim toSectionBegtPt As PointDouble = Nothing, toSectionEndPt As PointDouble = Nothing
                    toSectionObj.GetBegEndPoint(toSectionBegtPt, toSectionEndPt)
                    Dim fromSectionBegtPt As PointDouble = Nothing, fromSectionEndPt As PointDouble = Nothing
                    SectionFromObj.GetBegEndPoint(fromSectionBegtPt, fromSectionEndPt)
                    CADCommGraphyClass.GetLocationLeftAndRight(fromSectionBegtPt, fromSectionEndPt, fromSectionBegtPt, fromSectionEndPt)

                    '首先取偏差符合条件的图元
                    Dim tmpgyPt As PointDouble = GraphicsMathLib.ComponentMath.NormalLineInterSect(gybegpt, fromSectionBegtPt, fromSectionEndPt)
                    ' A connector qualifies if it is perpendicular to the partner and its length
                    ' is within 80 of the partner distance; a distance of 400 accepts lengths 320
                    ' to 480. It also qualifies if it passes the projection test against the line
                    ' from segment i's begin point to its foot on the partner (tmpgyPt).
                    Dim conditon As Boolean = ((GraphicsMathLib.LayerObjectClass.IsVirticalObj(SectionFromObj, toSectionObj) AndAlso Math.Abs(shortestLen - toSectionObj.CalcLen) <= 80))
                    If conditon OrElse CADComponentMath.LineProjetAndParallHalf(gybegpt, tmpgyPt, toSectionBegtPt, toSectionEndPt, 2) Then
                        ' Skips a candidate that repeats the current segment in either direction,
                        ' within 1 unit. This add runs before the intersection checks below, and a
                        ' candidate rejected there is taken out of addList again.
                        If Not (CADComponentMath.IsSamePoint(gybegpt, toSectionBegtPt, 1) AndAlso CADComponentMath.IsSamePoint(gyendpt, toSectionEndPt, 1)) AndAlso (Not (CADComponentMath.IsSamePoint(gyendpt, toSectionBegtPt, 1) AndAlso CADComponentMath.IsSamePoint(gybegpt, toSectionEndPt, 1))) Then
                            addList.Add(j)
                        End If

                        'gsbx  截面图轮廓线交点
                        Dim tmpToPt As PointDouble = GraphicsMathLib.LayerObjectClass.GetTowGraphyPt(TmpObj, toSectionObj)

                        ' Rejects a connector whose crossing with segment i lies strictly inside
                        ' either segment, meaning more than 1 away from both of that segment's
                        ' endpoints. Connectors may only meet at or near ends. The next check
                        ' applies the same rule to the partner.
                        If (GraphicsMathLib.ComponentMath.IsBreakLine(gybegpt, gyendpt, tmpToPt) AndAlso
                   (Not CADComponentMath.IsSamePoint(gybegpt, tmpToPt, 1) AndAlso Not CADComponentMath.IsSamePoint(gyendpt, tmpToPt, 1))) OrElse
                  (GraphicsMathLib.ComponentMath.IsBreakLine(toSectionBegtPt, toSectionEndPt, tmpToPt) AndAlso
                   Not CADComponentMath.IsSamePoint(toSectionBegtPt, tmpToPt, 1) AndAlso Not CADComponentMath.IsSamePoint(toSectionEndPt, tmpToPt, 1)) Then
                            ' Remove undoes the earlier add, and Continue For skips the distance
                            ' test, so this index cannot come back in.
                            addList.Remove(j)
                            Continue For
                        End If

                        'gy 内部贯穿线交点 
                        Dim tmpFromPt As PointDouble = GraphicsMathLib.LayerObjectClass.GetTowGraphyPt(toSectionObj, SectionFromObj)
                        If (GraphicsMathLib.ComponentMath.IsBreakLine(fromSectionBegtPt, fromSectionEndPt, tmpFromPt) AndAlso
                   (Not CADComponentMath.IsSamePoint(fromSectionBegtPt, tmpFromPt, 1) AndAlso Not CADComponentMath.IsSamePoint(fromSectionEndPt, tmpFromPt, 1))) OrElse
                  (GraphicsMathLib.ComponentMath.IsBreakLine(toSectionBegtPt, toSectionEndPt, tmpFromPt) AndAlso
                   Not CADComponentMath.IsSamePoint(toSectionBegtPt, tmpFromPt, 1) AndAlso Not CADComponentMath.IsSamePoint(toSectionEndPt, tmpFromPt, 1)) Then
                            addList.Remove(j)
                            Continue For
                        End If

                        'gy 与截面交点最短距离小于50 直接添加
                        Dim tmpSectionDist As Double = Double.MaxValue
                        ' The shortest distance between segment i, using its ordered endpoints,
                        ' and the connector.
                        tmpSectionDist = GraphicsMathLib.ComponentMath.GetSectToSectMinLen(gybegpt, gyendpt, toSectionBegtPt, toSectionEndPt)
                        ' A link within 50 is added only if the test above has not added it
                        ' already, so each link counts once.
                        If tmpSectionDist < 50 AndAlso Not addList.Contains(j) Then addList.Add(j)

                        '添加两个符合条件的图元 追加分组 
                        If addList.Count = 2 Then
                            Exit For
                        End If
                    End If
                Next

                ' Snapping runs only with exactly two connectors. With fewer, all segments keep
                ' their geometry.
                If addList.Count = 2 Then
                    Dim sectionfromPt = Item(RemovList(0))
                    Dim fromBegPt As PointDouble = Nothing, fromEndPt As PointDouble = Nothing
                    ' The partner's endpoints are taken as stored, without the reordering used in
                    ' the passes above.
                    sectionfromPt.GetBegEndPoint(fromBegPt, fromEndPt)

                    ' For each connector, the nearer endpoint of segment i and the nearer endpoint
                    ' of the connector move onto their crossing point. The partner and the
                    ' connector are then treated the same way. For example, if segment i runs from
                    ' (0,0) to (100,0) and the crossing is (2,0), then (0,0) is nearer, so the
                    ' begin point becomes (2,0).
                    For Each addIndex As Integer In addList
                        Dim toSectionObj = Item(addIndex)
                        Dim toSectionobjBegPt As PointDouble = Nothing, toSectionobjEndPt As PointDouble = Nothing
                        toSectionObj.GetBegEndPoint(toSectionobjBegPt, toSectionobjEndPt)
                        ' TmpObj still holds segment i's unsnapped geometry, so both crossings are
                        ' computed against it rather than against the updated gybegpt and gyendpt.
                        Dim tmpToPt As PointDouble = GraphicsMathLib.LayerObjectClass.GetTowGraphyPt(TmpObj, toSectionObj)

                        If GraphicsMathLib.ComponentMath.CalcDistance(gybegpt, tmpToPt) < GraphicsMathLib.ComponentMath.CalcDistance(gyendpt, tmpToPt) Then
                            gybegpt = tmpToPt
                        Else
                            gyendpt = tmpToPt
                        End If

                        If GraphicsMathLib.ComponentMath.CalcDistance(toSectionobjBegPt, tmpToPt) < GraphicsMathLib.ComponentMath.CalcDistance(toSectionobjEndPt, tmpToPt) Then
                            toSectionobjBegPt = tmpToPt
                        Else
                            toSectionobjEndPt = tmpToPt
                        End If

                        Dim tmpfromPt As PointDouble = GraphicsMathLib.LayerObjectClass.GetTowGraphyPt(sectionfromPt, toSectionObj)
                        If GraphicsMathLib.ComponentMath.CalcDistance(fromBegPt, tmpfromPt) < GraphicsMathLib.ComponentMath.CalcDistance(fromEndPt, tmpfromPt) Then
                            fromBegPt = tmpfromPt
                        Else
                            fromEndPt = tmpfromPt
                        End If

                        If GraphicsMathLib.ComponentMath.CalcDistance(toSectionobjBegPt, tmpfromPt) < GraphicsMathLib.ComponentMath.CalcDistance(toSectionobjEndPt, tmpfromPt) Then
                            toSectionobjBegPt = tmpfromPt
                        Else
                            toSectionobjEndPt = tmpfromPt
                        End If

                        ' Rebuilding puts a new object into the list, so later values of i see the
                        ' snapped connector.
                        Item(addIndex) = GraphicsMathLib.LayerObjectClass.ConstructGraphy(toSectionobjBegPt, toSectionobjEndPt)
                    Next

                    ' Segment i and the partner are rebuilt only after both connectors are
                    ' handled, so each keeps both of its moved ends.
                    Item(i) = GraphicsMathLib.LayerObjectClass.ConstructGraphy(gybegpt, gyendpt)
                    Item(RemovList(0)) = GraphicsMathLib.LayerObjectClass.ConstructGraphy(fromBegPt, fromEndPt)
                End If
            Next
        Next

        ' Second phase: each snapped group is handed to GetCloseGraphy, which fills allGraphys,
        ' and each resulting block is tagged.
        For Each items As List(Of PolyLineBlock) In detailLists
            Dim tmpgraphys As PolyLineBlock() = items.ToArray
            Dim allGraphys As New List(Of GraphicsBlock)
            GetCloseGraphy(allGraphys, tmpgraphys, Nothing)

            Dim tglist As New List(Of GraphyTableClass)
            For Each grapby As GraphicsBlock In allGraphys
                Dim tmpData As New GraphyTableClass
                tmpData.obj = grapby
                ' Every block is cast to UnionBlock, so any other block type makes CType throw
                ' InvalidCastException. Fewer than 4 parts makes a tie piece; 4 or more makes a
                ' hoop.
                If CType(grapby, UnionBlock).data.Count < 4 Then
                    tmpData.type = DataTypeEnum.Tiepiece
                Else
                    tmpData.type = DataTypeEnum.Hooping
                End If
                tglist.Add(tmpData)
            Next
            ' A group for which GetCloseGraphy yields nothing still adds an empty list, which
            ' keeps the result aligned with detailLists.
            returnData.Add(tglist)
        Next

        Return returnData
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Sub OrderGraphys(graphyList As List(Of GraphyTableClass))
        ' Selection-style pass: position i takes any later item whose bounding box beats the
        ' current holder, and after each swap the reference box becomes the swapped-in box.
        For i As Integer = 0 To graphyList.Count - 1
            Dim targobj As GraphicsBlock = graphyList(i).obj
            ' Bounding box of the item now at position i. Despite the max prefix, these hold all
            ' four extents.
            Dim maxxl As Double = targobj.DblMbr.XMin, maxxh As Double = targobj.DblMbr.XMax,
                maxyl As Double = targobj.DblMbr.YMin, maxyh As Double = targobj.DblMbr.YMax

            ' Later items are compared against the latest holder. The three rules are not a strict
            ' ordering, so the result can depend on input order.
            For j As Integer = i + 1 To graphyList.Count - 1
                Dim tmpObj As GraphicsBlock = graphyList(j).obj
                Dim tmpxl As Double = tmpObj.DblMbr.XMin, tmpxh As Double = tmpObj.DblMbr.XMax,
                    tmpyl As Double = tmpObj.DblMbr.YMin, tmpyh As Double = tmpObj.DblMbr.YMax

                ' Swaps when the later box is no higher at top and bottom and no further right at
                ' its left edge. For example, a holder spanning Y 0..100 with X from 10 loses to a
                ' candidate spanning Y 0..60 with X from 5.
                If tmpyh <= maxyh AndAlso tmpyl <= maxyl AndAlso tmpxl <= maxxl Then
                    Dim tmptex As GraphyTableClass = graphyList(i)
                    graphyList(i) = graphyList(j)
                    graphyList(j) = tmptex
                    maxxl = tmpxl : maxxh = tmpxh : maxyl = tmpyl : maxyh = tmpyh
                ElseIf tmpyh < maxyh AndAlso tmpyl >= maxyl Then
                    Dim tmptex As GraphyTableClass = graphyList(i)
                    graphyList(i) = graphyList(j)
                    graphyList(j) = tmptex
                    maxxl = tmpxl : maxxh = tmpxh : maxyl = tmpyl : maxyh = tmpyh
                ElseIf tmpyh = maxyh AndAlso tmpxl = maxxl AndAlso tmpxh < maxxh Then
                    Dim tmptex As GraphyTableClass = graphyList(i)
                    graphyList(i) = graphyList(j)
                    graphyList(j) = tmptex
                    maxxl = tmpxl : maxxh = tmpxh : maxyl = tmpyl : maxyh = tmpyh
                End If
            Next
        Next
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function BzClassification(PoleDataGroup As PoleDataGroupClass) As List(Of PoleDataGroupClass)
        ' The returned groups; the list stays empty when no branch below applies.
        Dim newPoleDataGroups As New List(Of PoleDataGroupClass) '分类后的钢筋数据
        Dim columnDetailsData As ColumnDetailsDataClass = PoleDataGroup.ColumnDetailsData
        ' Name texts and level texts are bucketed by split style through TextProcessMode, with
        ' modes 1 and 4.
        Dim textNameObjDic As Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass)) = TextProcessMode(columnDetailsData.ColumnDetailsPosText.NameTexts, 1)
        Dim textLevelObjDic As Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass)) = TextProcessMode(columnDetailsData.ColumnDetailsPosText.LevelTexts, 4)

        '文字为逗号
        If textNameObjDic.ContainsKey(SplitTypeEnum.CommaSplit) Then
            ' A comma-split name takes priority over any level style.
            GetDataByCommaSplitText(PoleDataGroup, newPoleDataGroups, textNameObjDic, textLevelObjDic) '根据文字类型分组 

        ElseIf textNameObjDic.ContainsKey(SplitTypeEnum.NonSplit) Then
            ' Plain names with plain levels or no levels go to the non-separator builder, which
            ' needs the NonSplit level key whenever any levels exist.
            If textLevelObjDic.ContainsKey(SplitTypeEnum.NonSplit) OrElse textLevelObjDic.Count = 0 Then
                GetDataByNonSeparatorText(PoleDataGroup, newPoleDataGroups, textNameObjDic, textLevelObjDic) '根据文字类型分组 

            ElseIf textLevelObjDic.ContainsKey(SplitTypeEnum.CommaSplit) Then
                ' Pads the plain name list by repeating its first entry until it matches the
                ' number of comma-split levels. For example, 1 name and 3 levels add 2 copies;
                ' nothing is added when names already match or outnumber levels.
                Dim tmpLevelList As List(Of GraphyTableClass) = textLevelObjDic(SplitTypeEnum.CommaSplit)
                Dim sizeCount As Integer = textNameObjDic(SplitTypeEnum.NonSplit).Count
                For i As Integer = sizeCount To tmpLevelList.Count - 1
                    textNameObjDic(SplitTypeEnum.NonSplit).Add(textNameObjDic(SplitTypeEnum.NonSplit)(0))
                Next
                GetDataByCommaSplitText(PoleDataGroup, newPoleDataGroups, textNameObjDic, textLevelObjDic) '根据文字类型分组 

            ElseIf textLevelObjDic.Count > 0 Then
                If textLevelObjDic.Keys.Count > 1 Then
                    ' With several level styles, the plain name list is re-keyed as
                    ' NonSeparatorSplit and also registered under every level key. All these
                    ' entries point to the same list object.
                    textNameObjDic.Add(SplitTypeEnum.NonSeparatorSplit, textNameObjDic(SplitTypeEnum.NonSplit))
                    textNameObjDic.Remove(SplitTypeEnum.NonSplit)
                    For Each splitTypeItem As SplitTypeEnum In textLevelObjDic.Keys
                        If Not textNameObjDic.ContainsKey(splitTypeItem) Then textNameObjDic.Add(splitTypeItem, textNameObjDic(SplitTypeEnum.NonSeparatorSplit))
                    Next
                    GetDataByBracketSplitText(PoleDataGroup, textNameObjDic, textLevelObjDic, newPoleDataGroups)
                Else
                    ' A single level style of another kind is re-keyed as NonSplit so the
                    ' non-separator builder can find it.
                    textLevelObjDic.Add(SplitTypeEnum.NonSplit, textLevelObjDic.ElementAt(0).Value)
                    textLevelObjDic.Remove(textLevelObjDic.ElementAt(0).Key)
                    GetDataByNonSeparatorText(PoleDataGroup, newPoleDataGroups, textNameObjDic, textLevelObjDic) '根据文字类型分组
                End If
            End If

        Else
            ' When names are neither comma-split nor plain, the bracket builder runs only if names
            ' have at least as many styles as levels. Otherwise no groups are produced.
            If textNameObjDic.Count >= textLevelObjDic.Count Then
                GetDataByBracketSplitText(PoleDataGroup, textNameObjDic, textLevelObjDic, newPoleDataGroups)
            End If
        End If

        Return newPoleDataGroups
    End Function

    ''' <summary>
    ''' 同组中数据统计
    ''' </summary>
    ''' <param name="PoleDataGroup"></param>
    ''' <param name="newPoleDataGroups"></param>
    ''' <param name="textNameObjDic"></param>
    ''' <param name="textLevelObjDic"></param>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Sub GetDataByNonSeparatorText(PoleDataGroup As PoleDataGroupClass, newPoleDataGroups As List(Of PoleDataGroupClass), textNameObjDic As Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass)), textLevelObjDic As Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass)))
        ' These lists are references into the input group and the name dictionary, so RemoveAt and
        ' padding below change the caller's data.
        Dim nameTexts As List(Of GraphyTableClass) = textNameObjDic(SplitTypeEnum.NonSplit)
        Dim ZXSteelTexts As List(Of GraphyTableClass) = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts
        Dim hoopingTexts As List(Of GraphyTableClass) = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts
        Dim levelTexts As List(Of GraphyTableClass) = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.LevelTexts

        Dim centralList As New List(Of GraphyTableClass)
        ' AndAlso binds tighter than OrElse, so this branch runs when there are no levels, or when
        ' plain names are at least as many as plain levels. The ElseIf below indexes the NonSplit
        ' level key directly, so callers must supply that key whenever levels exist.
        If (textLevelObjDic.ContainsKey(SplitTypeEnum.NonSplit)) AndAlso textNameObjDic(SplitTypeEnum.NonSplit).Count >= textLevelObjDic(SplitTypeEnum.NonSplit).Count OrElse textLevelObjDic.Count = 0 Then
            ' A single name gives one output group that shares every text list with the input by
            ' reference.
            If nameTexts.Count = 1 Then
                Dim nametext As GraphyTableClass = nameTexts(0)
                Dim newdata As New PoleDataGroupClass
                newdata.PoleObj = PoleDataGroup.PoleObj
                newdata.ColumnDetailsData.ColumnDetailsRebarGraphy = PoleDataGroup.ColumnDetailsData.ColumnDetailsRebarGraphy
                newdata.ColumnDetailsData.ColumnDetailsPosText.NameTexts.Add(nametext)
                newdata.ColumnDetailsData.ColumnDetailsConcentTextList = PoleDataGroup.ColumnDetailsData.ColumnDetailsConcentTextList

                newdata.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts
                newdata.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts
                newdata.ColumnDetailsData.ColumnDetailsPosText.SizeTexts = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.SizeTexts
                newdata.ColumnDetailsData.ColumnDetailsPosText.LevelTexts = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.LevelTexts
                newPoleDataGroups.Add(newdata)
            Else

                ' For a pole whose GetJMType returns 中间筋, central-tendon steel texts are moved out
                ' of the shared list. The loop walks backward so RemoveAt does not shift items not
                ' yet visited, which leaves centralList in reverse order.
                If GraphicsMathLib.SameGraphyClass.GetJMType(PoleDataGroup.PoleObj) = "中间筋" Then
                    For i As Integer = ZXSteelTexts.Count - 1 To 0 Step -1
                        Dim ZXSteelItem As GraphyTableClass = ZXSteelTexts(i)
                        If ZXSteelItem.type = DataTypeEnum.CentralTendon Then
                            centralList.Add(ZXSteelItem)
                            ZXSteelTexts.RemoveAt(i)
                        End If
                    Next
                End If

                ' One output group per name, each sharing the rebar graphics, concentrated text
                ' list and size texts; central-tendon texts are copied into every group.
                For Each nametext As GraphyTableClass In nameTexts
                    Dim newdata As New PoleDataGroupClass
                    newdata.PoleObj = PoleDataGroup.PoleObj
                    newdata.ColumnDetailsData.ColumnDetailsRebarGraphy = PoleDataGroup.ColumnDetailsData.ColumnDetailsRebarGraphy
                    newdata.ColumnDetailsData.ColumnDetailsPosText.NameTexts.Add(nametext)
                    newdata.ColumnDetailsData.ColumnDetailsConcentTextList = PoleDataGroup.ColumnDetailsData.ColumnDetailsConcentTextList

                    newdata.ColumnDetailsData.ColumnDetailsPosText.SizeTexts = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.SizeTexts
                    If centralList.Count > 0 Then
                        newdata.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(centralList)
                    End If
                    newPoleDataGroups.Add(newdata)
                Next

                ' Steel texts whose count matches the name count are distributed through AddBzData
                ' with type 2; otherwise every group gets all of them. Hoop texts (3) and level
                ' texts (4) follow the same rule.
                If (ZXSteelTexts.Count = nameTexts.Count) Then '钢筋信息与间隔筋中钢筋数量匹配
                    AddBzData(newPoleDataGroups, ZXSteelTexts, 2, 1)
                ElseIf ZXSteelTexts.Count > 0 Then '不匹配的情况下只能根据钢筋规格匹配
                    For Each newdata In newPoleDataGroups
                        newdata.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(ZXSteelTexts)
                    Next
                End If

                If hoopingTexts.Count = nameTexts.Count Then '钢筋信息与间隔筋中钢筋数量匹配
                    AddBzData(newPoleDataGroups, hoopingTexts, 3, 1)
                ElseIf hoopingTexts.Count > 0 Then '不匹配的情况下只能根据钢筋规格匹配
                    For Each newdata In newPoleDataGroups
                        newdata.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.AddRange(hoopingTexts)
                    Next
                End If

                If levelTexts.Count = nameTexts.Count Then '钢筋信息与间隔筋中钢筋数量匹配
                    AddBzData(newPoleDataGroups, levelTexts, 4, 1)
                ElseIf levelTexts.Count > 0 Then
                    For Each newdata In newPoleDataGroups '都没有对应多个标注数量对一个钢筋信息
                        newdata.ColumnDetailsData.ColumnDetailsPosText.LevelTexts.AddRange(levelTexts)
                    Next
                End If
            End If

        ElseIf textNameObjDic(SplitTypeEnum.NonSplit).Count < textLevelObjDic(SplitTypeEnum.NonSplit).Count Then
            ' Fewer names than plain levels: central-tendon texts are pulled out the same way as
            ' above.
            If GraphicsMathLib.SameGraphyClass.GetJMType(PoleDataGroup.PoleObj) = "中间筋" Then
                For i As Integer = ZXSteelTexts.Count - 1 To 0 Step -1
                    Dim ZXSteelItem As GraphyTableClass = ZXSteelTexts(i)
                    If ZXSteelItem.type = DataTypeEnum.CentralTendon Then
                        centralList.Add(ZXSteelItem)
                        ZXSteelTexts.RemoveAt(i)
                    End If
                Next
            End If

            Dim levelDatas As List(Of GraphyTableClass) = textLevelObjDic(SplitTypeEnum.NonSplit)
            Dim count As Integer = nameTexts.Count
            ' Pads names with copies of the first name up to the level count; names [A,B] with 4
            ' levels become [A,B,A,A]. This also grows the list held in textNameObjDic.
            For i As Integer = count To levelDatas.Count - 1
                nameTexts.Add(nameTexts(0))
            Next

            count = 0
            ' Each group gets the name and the level at the same index, so levels pair one to one
            ' with the padded names.
            For Each nametext As GraphyTableClass In nameTexts
                Dim newdata As New PoleDataGroupClass
                newdata.PoleObj = PoleDataGroup.PoleObj
                newdata.ColumnDetailsData.ColumnDetailsRebarGraphy = PoleDataGroup.ColumnDetailsData.ColumnDetailsRebarGraphy
                newdata.ColumnDetailsData.ColumnDetailsPosText.NameTexts.Add(nametext)
                newdata.ColumnDetailsData.ColumnDetailsConcentTextList = PoleDataGroup.ColumnDetailsData.ColumnDetailsConcentTextList

                newdata.ColumnDetailsData.ColumnDetailsPosText.SizeTexts = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.SizeTexts
                newdata.ColumnDetailsData.ColumnDetailsPosText.LevelTexts.Add(levelDatas(count))
                If centralList.Count > 0 Then
                    newdata.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(centralList)
                End If
                newPoleDataGroups.Add(newdata)
                count += 1
            Next

            ' After padding, the name count equals the level count. Steel and hoop texts use
            ' AddBzData with last argument 2 when their counts match, and otherwise go to every
            ' group. Levels need no step here because they were assigned above.
            If (ZXSteelTexts.Count = nameTexts.Count) Then
                AddBzData(newPoleDataGroups, ZXSteelTexts, 2, 2)
            ElseIf ZXSteelTexts.Count > 0 Then '不匹配的情况下只能根据钢筋规格匹配
                For Each newdata In newPoleDataGroups
                    newdata.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(ZXSteelTexts)
                Next
            End If

            '添加箍筋信息
            If hoopingTexts.Count = nameTexts.Count Then '钢筋信息与间隔筋中钢筋数量匹配
                AddBzData(newPoleDataGroups, hoopingTexts, 3, 2)
            ElseIf hoopingTexts.Count > 0 Then '不匹配的情况下只能根据钢筋规格匹配
                For Each newdata In newPoleDataGroups
                    newdata.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.AddRange(hoopingTexts)
                Next
            End If

        End If
    End Sub

End Class
