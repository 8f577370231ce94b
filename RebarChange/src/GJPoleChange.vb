' Reads CAD annotation texts, lines, poles and table lines and turns them into a list of per-pole
' data groups. GetBzData rewrites recognised annotation strings in the shared bzTextList and moves
' texts it does not recognise to otherTextList. GetData runs the main pipeline: it groups names,
' decides where names sit relative to poles, frames each pole with nearby table lines, drops
' groups without detail data, and collects central tendon data. The Shared lists bzLineList and
' bzTextList are consumed and refilled as the pipeline runs, so the order of steps in GetData
' matters. NonNameGraphyGroup claims lines from bzLineList, and GetData appends texts back to
' bzTextList before the text-matching steps.
Imports System.Text.RegularExpressions
Imports CadLib
Imports GraphicsMathLib

Partial Public Class GJPoleChange
    ''' <summary>
    ''' Shared across all instances. The methods below remove items from these lists and append
    ''' items to them, so their contents change as the pipeline runs.
    ''' </summary>
    Public Shared bzLineList As List(Of GraphicsBlock)
    Public Shared bzTextList As List(Of TextObjectBlock)
    Public Shared poleObjList As List(Of GraphicsBlock)
    ''' <summary>
    ''' Receives texts that GetBzData neither rewrites nor recognises as bar types 1 to 5. It must
    ''' be created before GetBzData runs, or Add fails.
    ''' </summary>
    Private otherTextList As List(Of TextObjectBlock)
    ''' <summary>
    ''' Strings compared against each text after trimming it and removing ChrW(8224); a match
    ''' removes the text from bzTextList.
    ''' </summary>
    Private excludeStrList As List(Of String)

    ''' <summary>
    ''' Walks bzTextList backwards so that RemoveAt does not shift the indexes still to be visited.
    ''' Each text takes exactly one branch: it is dropped, rewritten in place, or, if unrecognised,
    ''' kept or moved to otherTextList.
    ''' </summary>
    Private Sub GetBzData()
        ' Type codes from RebarCommClass.GetnameType that let an unmatched text stay in
        ' bzTextList.
        Dim barTypeList1 As List(Of Integer) = New List(Of Integer) From {1, 2, 3, 4, 5}
        '处理第二种弯折标注,
        '判断是多排上还是上下排 分隔符/分隔开的是多排钢筋上下排
        Dim regexBz2 As Regex = New Regex("^(\d+[⊙|◎])\d+-Φ\d+/\d+-\d+-\d+/\d+~\d+@\d+/\d+$")
        ' Handled by the second ElseIf branch. Only texts matching the whole anchored pattern are
        ' rewritten there.
        Dim regexBzstr3 As Regex = New Regex("^(\d+[⊙|◎])\d+×\d+（\d+\+-\d+）\+\d+①Φ\d+\+\d+②Φ\d+-\s*\d+\+\d+$")
        ' This pattern is not anchored, so it matches when the title appears anywhere in the text.
        Dim bzstr3 As Regex = New Regex(ChrW(8224) + "墙暗柱纵筋连接平面示意图")
        For i As Integer = bzTextList.Count - 1 To 0 Step -1
            Dim textobj As TextObjectBlock = bzTextList.Item(i)
            If excludeStrList.Contains(textobj.TextStr.Trim.Replace(ChrW(8224), "")) = True Then
                bzTextList.RemoveAt(i)
            ElseIf regexBz2.IsMatch(textobj.TextStr) = True Then '弯折标注2
                ' 1⊙2-Φ12/10-600-500/100~200@4/6  当/表示多少根,@表示多少排，/表示多排时 上面/前面是第一排，下面/后面是第二排，以该例为4根第一排，6根第二排
                Dim bzstr As String = textobj.TextStr.Replace(ChrW(9711), "").Replace(ra2wc6crpds(1), ra2wc6crpds(0))
                ' str1 keeps everything before the first ChrW(9507), and str2 is that character
                ' plus the rest. If the character is absent, str1 is the whole string and str2 is
                ' empty.
                Dim str1 As String = New Regex(ChrW(9507) + ".*").Replace(bzstr, "")
                '截取最后一段处理
                Dim str2 As String = New Regex(ChrW(9507) + ".*").Match(bzstr).Value
                ' The split happens before ChrW(8227) is appended to str1, so element 1 holds only
                ' the text after the first '@'. regexBz2 requires an '@' in the original text.
                Dim bzstrList23 As String() = str1.Split({"@"c})
                str1 += ChrW(8227)
                ' The tail receives the '@' count from the head after ra2wc6crpds(12) and is
                ' closed with ChrW(12305). As a result, both halves of the rewritten text carry
                ' the count.
                str2 = str2.Replace(ChrW(9711), "").Replace(ra2wc6crpds(1), "") + ra2wc6crpds(12) + bzstrList23(1) + ChrW(12305)
                Dim bzstr2 = ""
                bzstr2 = str1 + ra2wc6crpds(250) + str2
                '仔细匹配文字内容分组
                bzTextList.Item(i).TextStr = bzstr2
            ElseIf regexBzstr3.IsMatch(textobj.TextStr) = True Then
                Dim bzstr As String = textobj.TextStr
                ' Splits on '~' after swapping ra2wc6crpds(41) for ChrW(9507). Element 0 is
                ' treated as the bar part and element 1 as the part holding '@'.
                Dim bzStrList23 = bzstr.Replace(ra2wc6crpds(41), ChrW(9507)).Split({"~"c})
                ' Texts without a second part that contains '@' are left unchanged in the list.
                If bzStrList23.Length < 2 OrElse Not bzStrList23(1).Contains("@") Then Continue For
                Dim bzStr1 = bzStrList23(0)
                Dim bzStr2 = bzStrList23(1)
                '取第一个 ⊙号后面的数字
                Dim regexSignCount As Regex = New Regex(ChrW(8745) + "(\d+[\+|×]?)+")
                ' Match.Value is empty when nothing matches, in which case the tail gets no
                ' prefix.
                Dim countStr = regexSignCount.Match(bzStr1).Value
                Dim str12 = bzStr2.Split({"@"c})
                ' The head gains the text after '@' plus ChrW(8227). The tail is prefixed with
                ' countStr so the count stays with the spacing part.
                bzStr1 = bzStr1 + ra2wc6crpds(12) + str12(1) + ChrW(8227)
                bzStr2 = countStr + bzStr2 + ChrW(12305)
                Dim bzstr23 = ""
                bzstr23 = bzStr1 + ra2wc6crpds(250) + bzStr2
                bzTextList.Item(i).TextStr = bzstr23
            ElseIf bzstr3.IsMatch(textobj.TextStr) = True Then
                Dim bzstr As String = textobj.TextStr.Replace(ChrW(9711), "").Replace(ra2wc6crpds(1), ra2wc6crpds(0))
                Dim str1 As String = New Regex(ChrW(9507) + ".*").Replace(bzstr, "")
                Dim str2 As String = New Regex(ChrW(9507) + ".*").Match(bzstr).Value
                ' Splits the tail on '+'. Each of the first two pieces gets the head str1
                ' appended, and the two are joined by ChrW(24179). The tail is expected to hold at
                ' least one '+'.
                Dim str2strList23 As String() = str2.Replace(ChrW(9711), "").Replace(ra2wc6crpds(1), "").Split({"+"c})
                Dim bzstr23 = str2strList23(0) + str1 + ChrW(24179) + str2strList23(1) + str1 + ChrW(12305)
                bzTextList.Item(i).TextStr = bzstr23
            Else
                ' Unrecognised shapes: the empty Then branch keeps the text as it is, and the Else
                ' branch moves it out of bzTextList.
                Dim num As Integer = RebarCommClass.GetnameType(textobj.TextStr)
                If barTypeList1.Contains(num) Then

                Else
                    otherTextList.Add(textobj)
                    bzTextList.RemoveAt(i)
                End If
            End If
        Next
    End Sub

    '获取暗柱信息
    Private Function GetData(poleObjList As List(Of GraphicsBlock), tableLineList As List(Of List(Of GraphicsBlock))) As List(Of PoleDataGroupClass)
        ' Each step fills fields of the groups that later steps read. For example, the
        ' nameLocation settled by GetNameGraphicsGroup and JudgeNameLocation feeds
        ' GetTableLineGroup and GetPoleName.
        Dim PoleDataGroupList = New List(Of PoleDataGroupClass)
        '重置钢筋图元数据
        GetRebarGraphyData(poleObjList, PoleDataGroupList)
        '构件名称
        Dim nameLocation As String = ""
        '构件名称图元归类
        '构件名称处理及关联构件
        Dim nameBzList As New List(Of TextObjectBlock)
        ' May set nameLocation directly and fills nameBzList. JudgeNameLocation only works the
        ' location out when nameLocation is still empty.
        GetNameGraphicsGroup(bzLineList, bzTextList, PoleDataGroupList, nameBzList, nameLocation)
        JudgeNameLocation(PoleDataGroupList, nameLocation, nameBzList)
        '构件明细表数据
        GetTableLineGroup(tableLineList, PoleDataGroupList, nameLocation)
        '构件名称的数据
        GetPoleName(PoleDataGroupList, nameBzList, nameLocation)
        '删除非明细表的数据
        For i As Integer = PoleDataGroupList.Count - 1 To 0 Step -1
            ' A group survives if it has concentrated texts or detail name texts. It is removed
            ' only when both lists are empty.
            Dim PoleDataGroup = PoleDataGroupList(i)
            If PoleDataGroup.ColumnDetailsData.ColumnDetailsConcentTextList.Count = 0 AndAlso
               PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.NameTexts.Count = 0 Then
                PoleDataGroupList.RemoveAt(i)
            End If
        Next
        ' An empty list skips every later step and is returned as is.
        If PoleDataGroupList.Count = 0 Then
            Return PoleDataGroupList
        End If
        '设置基本数据 墙中间筋信息的数据
        GetCentralTendonData(PoleDataGroupList)
        '非构件主体标注的归类
        Dim GraphyGroupList As New List(Of UnionGraphyClass.GraphicsGroupClass)
        ' Re-initialises UnionGraphyClass with bzTextList and moves claimed lines out of
        ' bzLineList, so it runs after the name grouping above has used bzLineList.
        GraphyGroupList = NonNameGraphyGroup() '非构件主体标注线的归类
        '构件名称之外的图名归类
        GetNonNameGraphicsGroup(PoleDataGroupList, GraphyGroupList)
        '集中标注已经取出的文字 
        bzTextList.AddRange(UnionGraphyClass.GetAllTexts())
        '明细表数据处理
        '找明细附近的筋
        GetDetailGraphys(PoleDataGroupList)
        '圈内的文字
        GetTextObjByDetailGraphy(bzTextList, PoleDataGroupList, GraphyGroupList)
        '根据名称及位置找文字
        GetTextObjByNameOrPoleObj(bzTextList, PoleDataGroupList)
        '设置文字处理方式
        SetPoleDataType(PoleDataGroupList)
        ' BzClassification returns a list for each group, so one input group may yield several
        ' result groups; they are flattened here.
        Dim ResultPoleDataGroupList As New List(Of PoleDataGroupClass)
        For Each PoleDataGroup In PoleDataGroupList
            ResultPoleDataGroupList.AddRange(BzClassification(PoleDataGroup))
        Next
        Return ResultPoleDataGroupList
    End Function

    '明细合并后 
    Private Sub JudgeNameLocation(PoleDataGroupList As List(Of PoleDataGroupClass), ByRef nameLocation As String, nameBzList As List(Of TextObjectBlock))
        ' Keeps a location already set by the caller. With no name texts, it falls back to
        ' ra2wc6crpds(5260).
        If String.IsNullOrEmpty(nameLocation) = False Then Return
        If nameBzList.Count = 0 Then
            nameLocation = ra2wc6crpds(5260)
            Return
        End If
        Dim nameCol As New Collection
        For Each nameBz In nameBzList
            nameCol.Add(nameBz)
        Next
        '排序dbmbr
        Dim nameBzCol As New Collection
        '行列排序
        Dim sort2 As New RowColumnOrderClass()
        ' Orders the name texts by rows and columns. GetNextAreaMbr then hands them out one at a
        ' time in that order.
        Call sort2.OrderRowColumn(nameCol, nameBzCol)
        Do While True
            Dim rowColObj As RowColumInfo = Nothing
            Dim rowColDblMbr As MBRDoubleVar = Nothing
            Dim bRet As Boolean = sort2.GetNextAreaMbr(nameBzCol, rowColDblMbr, rowColObj)
            If bRet = False Then Exit Do

            Dim textobj = DirectCast(rowColObj.Obj, TextObjectBlock)
            Dim unionG As UnionBlock = CADCommTextClass.GetGraphyByText(textobj)
            ' Every candidate is measured only against the first group's pole, and the single
            ' resulting location applies to all groups.
            Dim firstPoleDataGroup = PoleDataGroupList(0)
            Dim poleObj As GraphicsBlock = firstPoleDataGroup.PoleObj
            Dim deta = CADCommGraphyClass.GraphyToGraphyMinDistance(poleObj, unionG)
            ' The distance limit is 3000 without a table frame and 5500 once tableLineGroupObj is
            ' set. For example, a text 4000 away is skipped in the first case and accepted in the
            ' second.
            If firstPoleDataGroup.tableLineGroupObj Is Nothing Then
                If deta > 3000 Then Continue Do
            Else
                If deta > 5500 Then Continue Do
            End If
            ' Compares bounding boxes in this order: below gives 5260, above gives 5284, left
            ' gives 5296 and right gives 5308. A text both below and to the left counts as below,
            ' and a box overlapping the pole sets nothing.
            If unionG.DblMbr.YMax < poleObj.DblMbr.YMin Then
                nameLocation = ra2wc6crpds(5260)
            ElseIf unionG.DblMbr.YMin > poleObj.DblMbr.YMax Then
                nameLocation = ra2wc6crpds(5284)
            ElseIf unionG.DblMbr.XMax < poleObj.DblMbr.XMin Then
                nameLocation = ra2wc6crpds(5296)
            ElseIf unionG.DblMbr.XMin > poleObj.DblMbr.XMax Then
                nameLocation = ra2wc6crpds(5308)
            End If
            ' Stops at the first text within range even if it set nothing. The check below then
            ' supplies the default.
            Exit Do
        Loop
        If String.IsNullOrEmpty(nameLocation) Then
            nameLocation = ra2wc6crpds(5260)
        End If
    End Sub

    ''' <summary>
    ''' Groups annotation lines, then attaches to each group the remaining bzLineList lines that
    ''' intersect its graphics. A claimed line is removed from bzLineList, so it joins only the
    ''' first group that intersects it.
    ''' </summary>
    Private Function NonNameGraphyGroup() As List(Of UnionGraphyClass.GraphicsGroupClass)
        '1.构件图元与标注线 
        UnionGraphyClass.Init(bzTextList, Nothing)
        '标注线分组集合
        Dim GraphyGroupList = GetUnionGroup2()
        '标注线文字 如果多行文字不是标注内容的  不需要参与数据处理的
        GetUnionTexts(GraphyGroupList)
        '未参与归类的标注线
        bzLineList.AddRange(UnionGraphyClass.GetAllGraphics())
        For Each Graphy In GraphyGroupList
            Dim graphyObjList = Graphy.GraphyObjs
            ' Rebuilt for each group from the lines this group did not claim. It is installed as
            ' UnionGraphyClass.graphyQuadTree before the end-to-end joining.
            Dim tempBzLineQuadTree As New QuadTreeClass()
            Dim samePoleBzLineList As New List(Of GraphicsBlock)
            For j As Integer = bzLineList.Count - 1 To 0 Step -1
                Dim LineObj = bzLineList(j)
                '判断是归入墙的标注线
                If RebarCommClass.GroupGrphyIntersection(LineObj, graphyObjList) Then
                    samePoleBzLineList.Add(LineObj)
                    bzLineList.RemoveAt(j)
                Else
                    tempBzLineQuadTree.InsertObj(LineObj)
                End If
            Next
            If samePoleBzLineList.Count > 0 Then
                UnionGraphyClass.graphyQuadTree = tempBzLineQuadTree
                '构件的标注线进行连接 构件标注线由于存在编号名称和标注线上的钢筋标注线，所以分开进行连接
                UnionGraphyClass.UnionGraphyByEndToEnd(samePoleBzLineList)
                For Each GraphyObj In samePoleBzLineList
                    ' Lines joined to a group are tagged with ObjCode 2 before they are added to
                    ' the group's graphics.
                    GraphyObj.ObjCode = 2
                Next
                '标注线放在构件中 该墙构件的标注线
                graphyObjList.AddRange(samePoleBzLineList)
            End If
        Next
        Return GraphyGroupList
    End Function

    '根据明细表找钢筋 
    Private Sub GetTableLineGroup(tableLineList As List(Of List(Of GraphicsBlock)), PoleDataGroupList As List(Of PoleDataGroupClass), nameLocation As String)
        ' Only PolyLineBlock lines are indexed. Each pole is then framed by four of them: two
        ' taken from a horizontal probe and two from a vertical probe.
        If tableLineList.Count = 0 Then Return
        ''根据墙名称 墙名称的偏移位置 墙偏移范围找墙 再从对象和集中标注中找钢筋信息 ,并生成墙表格内线
        Dim tablelinequadTree As New QuadTreeClass()
        For Each tableLines In tableLineList
            For Each tableLine In tableLines
                If TypeOf (tableLine) IsNot PolyLineBlock Then '目前默认是CadLib.PolyLineBlock 块对象
                    Continue For
                End If
                tablelinequadTree.InsertObj(tableLine)
            Next
        Next
        For Each PoleDataGroup In PoleDataGroupList
            Dim poleObj = PoleDataGroup.PoleObj
            Dim poleObjPt = ComponentMath.GetOriginPtByMbr(poleObj.DblMbr)
            ' The search square has a half-width of offset around the pole origin. For example, an
            ' origin at (0,0) with the name on side 5296 searches from -11000 to 11000 on both
            ' axes.
            Dim offset = 10000
            If nameLocation = ra2wc6crpds(5296) OrElse nameLocation = ra2wc6crpds(5308) Then
                offset += 1000
            End If

            Dim beyondMbr As New MBRDoubleVar
            beyondMbr.XMax = poleObjPt.X + offset
            beyondMbr.YMax = poleObjPt.Y + offset
            beyondMbr.XMin = poleObjPt.X - offset
            beyondMbr.YMin = poleObjPt.Y - offset
            Dim idList = tablelinequadTree.GetIdListByMBR(beyondMbr)
            If idList Is Nothing OrElse idList.Count = 0 Then Continue For
            idList = idList.Distinct().ToList
            ' Fewer than two distinct nearby lines cannot frame the pole, so that pole gets no
            ' tableLineGroupObj.
            If idList.Count < 2 Then Continue For
            '大范围附近的线
            Dim graphyList = New List(Of GraphicsBlock)
            For Each graphyId In idList
                graphyList.Add(tablelinequadTree.GetGraphyById(graphyId))
            Next
            '在标识范围的小电集合中找表格 根据位置在范围中找表格
            Dim pt11 = ComponentMath.GetExtendPt(poleObjPt, 0, 100000)
            Dim pt12 = ComponentMath.GetExtendPt(poleObjPt, 180, 100000) '留一定的宽度
            Dim graphy1 = LayerObjectClass.ConstructGraphy(pt11, pt12)
            '交叉的线
            Dim bzLines1 = New List(Of GraphicsBlock)
            For oi As Integer = graphyList.Count - 1 To 0 Step -1
                Dim bzobj = graphyList(oi)
                If LayerObjectClass.IsIntersection(graphy1, bzobj) = True Then
                    bzLines1.Add(bzobj)
                    graphyList.RemoveAt(oi)
                End If
            Next
            If bzLines1.Count = 0 Then Continue For
            '对bzLines1排序 再找一组平行线
            CADCommGraphyClass.DeleteOverLine(bzLines1)
            '对线段根据坐标不同进行分组
            OrderClass.ParallelLineSort(bzLines1)
            '选择构件偏左就在桩较的右边一侧寻找
            Dim graphyleftid = -1
            Dim graphyrightid = -1
            Dim leftDetaMax = Double.MaxValue
            Dim rightDetaMax = Double.MaxValue
            ' graphyrightid ends on the line nearest the pole among those wholly left of it, and
            ' graphyleftid on the nearest line wholly right of it.
            For gi As Integer = 0 To bzLines1.Count - 1
                Dim bzline = bzLines1(gi)
                If bzline.DblMbr.XMax < poleObj.DblMbr.XMin Then
                    Dim deta = Math.Abs(bzline.DblMbr.XMax - poleObj.DblMbr.XMin)
                    If deta > rightDetaMax Then Continue For
                    rightDetaMax = deta
                    graphyrightid = gi

                ElseIf bzline.DblMbr.XMin > poleObj.DblMbr.XMax Then
                    Dim deta = Math.Abs(bzline.DblMbr.XMin - poleObj.DblMbr.XMax)
                    If deta > leftDetaMax Then Continue For
                    leftDetaMax = deta
                    graphyleftid = gi
                End If
            Next
            ' Both sides are needed; otherwise this pole gets no tableLineGroupObj.
            If graphyleftid = -1 OrElse graphyrightid = -1 Then Continue For
            Dim graphyList12 = New GraphicsBlock(3) {}
            ' With the name on side 5296, the first edge shifts to index - 1 in ParallelLineSort's
            ' order; with 5308, it shifts to index + 1. Both shifts are clamped at the list ends.
            ' Example: indexes 2 and 3 with 5296 select bzLines1(1) and bzLines1(3).
            If nameLocation = ra2wc6crpds(5296) Then
                If graphyrightid = 0 Then
                    graphyList12(0) = bzLines1(graphyrightid)
                Else
                    graphyList12(0) = bzLines1(graphyrightid - 1)
                End If
                graphyList12(1) = bzLines1(graphyleftid)
            ElseIf nameLocation = ra2wc6crpds(5308) Then
                If graphyleftid = bzLines1.Count - 1 Then
                    graphyList12(0) = bzLines1(graphyleftid)
                Else
                    graphyList12(0) = bzLines1(graphyleftid + 1)
                End If
                graphyList12(1) = bzLines1(graphyrightid)
            Else
                graphyList12(0) = bzLines1(graphyrightid)
                graphyList12(1) = bzLines1(graphyleftid)
            End If

            ''再定另外两个面
            Dim pt21 = ComponentMath.GetExtendPt(poleObjPt, 90, 100000)
            Dim pt22 = ComponentMath.GetExtendPt(poleObjPt, 270, 100000) '留一定的宽度
            Dim graphy2 = LayerObjectClass.ConstructGraphy(pt21, pt22)
            '交叉的线
            Dim bzLines2 = New List(Of GraphicsBlock)
            For oi As Integer = graphyList.Count - 1 To 0 Step -1
                Dim bzobj = graphyList(oi)
                If LayerObjectClass.IsIntersection(graphy2, bzobj) = True Then
                    bzLines2.Add(bzobj)
                    graphyList.RemoveAt(oi)
                End If
            Next
            If bzLines2.Count = 0 Then Continue For

            '对bzLines2排序 再找一组平行线
            CADCommGraphyClass.DeleteOverLine(bzLines2)
            '对线段根据坐标不同进行分组
            OrderClass.ParallelLineSort(bzLines2)
            Dim graphyleftid2 = -1
            Dim graphyrightid2 = -1
            Dim leftDetaMax2 = Double.MaxValue
            Dim rightDetaMax2 = Double.MaxValue
            For gi As Integer = 0 To bzLines2.Count - 1
                Dim bzline = bzLines2(gi)
                If bzline.DblMbr.YMax < poleObj.DblMbr.YMin Then
                    Dim deta = Math.Abs(bzline.DblMbr.YMax - poleObj.DblMbr.YMin)
                    If deta > rightDetaMax2 Then Continue For
                    rightDetaMax2 = deta
                    graphyrightid2 = gi

                ElseIf bzline.DblMbr.YMin > poleObj.DblMbr.YMax Then
                    Dim deta = Math.Abs(bzline.DblMbr.YMin - poleObj.DblMbr.YMax)
                    If deta > leftDetaMax2 Then Continue For
                    leftDetaMax2 = deta
                    graphyleftid2 = gi
                End If
            Next
            If graphyleftid2 = -1 OrElse graphyrightid2 = -1 Then Continue For
            graphyList12(2) = bzLines2(graphyrightid2)
            graphyList12(3) = bzLines2(graphyleftid2)
            ' Combines the four chosen lines into one graphic stored on the group.
            ' JudgeNameLocation widens its distance limit when this is set.
            Dim tableLineGroupObj = LayerObjectClass.ConstructGraphy(graphyList12)
            PoleDataGroup.tableLineGroupObj = tableLineGroupObj
        Next
    End Sub


    ''' <summary>
    ''' With detail names, a concentrated text is kept only if it matches no detail name, either
    ''' directly or through any piece from TextProcessMode mode 1. The survivors plus all detail
    ''' names go to SetCentralTendon. Without detail names, every concentrated name text is passed
    ''' on.
    ''' </summary>
    Private Sub GetCentralTendonData(PoleDataGroupList As List(Of PoleDataGroupClass))
        For Each PoleDataGroup In PoleDataGroupList
            Dim ColumnDetailsData = PoleDataGroup.ColumnDetailsData
            '表格数据旋转钢筋图元信息在集中标注信息中
            Dim ConcentTextList = PoleDataGroup.ColumnDetailsData.ColumnDetailsConcentTextList
            Dim nameList = New List(Of GraphyTableClass)
            If ColumnDetailsData.ColumnDetailsPosText.NameTexts.Count > 0 Then  '有明细表的处理
                For Each posText In ConcentTextList
                    '把集中标注“拆分”
                    For Each concentText In posText.ColumnDetailsText.NameTexts
                        Dim sameName = False
                        For Each nameText In ColumnDetailsData.ColumnDetailsPosText.NameTexts
                            ' The direct comparison passes the concentrated text first, while the
                            ' split comparison below passes the detail name first.
                            If IsSameName(DirectCast(concentText.Obj, TextObjectBlock).TextStr, DirectCast(nameText.Obj, TextObjectBlock).TextStr) = True Then
                                sameName = True
                            Else
                                '拆分集中标注文字
                                Dim tempConcentTextList = TextProcessMode(New List(Of GraphyTableClass) From {concentText}, 1)
                                For Each ctl In tempConcentTextList.Values
                                    For Each gce In ctl
                                        If IsSameName(DirectCast(nameText.Obj, TextObjectBlock).TextStr, DirectCast(gce.Obj, TextObjectBlock).TextStr) = True Then '集中标注文字中含名称
                                            sameName = True
                                            ' Exits only the innermost loop; the surrounding loops
                                            ' keep running, but sameName stays True.
                                            Exit For
                                        End If
                                    Next
                                Next
                            End If
                        Next
                        If sameName Then '同一构件名 不加入中间筋信息中 业务规则：同一构件中不会出现同一构件不同规格钢筋
                            Continue For
                        Else
                            nameList.Add(concentText)
                        End If
                    Next
                Next
                nameList.AddRange(ColumnDetailsData.ColumnDetailsPosText.NameTexts)
            ElseIf ColumnDetailsData.ColumnDetailsPosText.NameTexts.Count = 0 Then '还没有明细表的判断
                For Each posText In ConcentTextList
                    If posText.ColumnDetailsText.NameTexts.Count > 0 Then
                        nameList.AddRange(posText.ColumnDetailsText.NameTexts)
                    End If
                Next
            End If

            ' Also receives the shared bzTextList, which GetData extended before this call.
            SetCentralTendon(PoleDataGroup, nameList, bzTextList)
        Next
    End Sub


End Class
