' Filters arc-shaped pipe symbols and labels each with a diameter and a serial number read from
' nearby annotation. ComPipeIdentify numbers the pipes from 1, indexes them in a quad tree, and
' lets ConstructMaxArcOb join connectable pieces and drop shapes that fail the angle or size test.
' It then thins the tree with DeleteLineByOver and runs GetTextData once for diameter texts and
' once for number texts. Each text pass loads the shared UnionGraphyClass state and assigns
' values, first from lone texts and then from text groups along lines. Pipes missing from the
' final tree are dropped, and any zero diameter gets the default from Init.
Imports CadLib
Imports GraphicsMathLib

Public Class VerticalPipeIdentify
    ''' <summary>
    ''' Init sets this to the caller's list itself, so the ids written in ComPipeIdentify land on
    ''' the caller's objects.
    ''' </summary>
    Private pipeDatas As New List(Of AZFMDataClass)
    Private diameterTextList As New List(Of TextObjectBlock)
    Private numberTextList As New List(Of TextObjectBlock)
    Private bzLineList As New List(Of GraphicsBlock)

    Private bzKeys As New List(Of String) From {
        "YJ-", "GBZ-", "EBZ-", "LBZ-", "ZJL-"
    }
    ''' <summary>
    ''' Fallback for any pipe whose diameter is still 0 after both text passes.
    ''' </summary>
    Private diameter As Double
    ''' <summary>
    ''' Upper bound on twice the radius for an arc to survive ConstructMaxArcOb; an equal value
    ''' passes.
    ''' </summary>
    Private maxDiameter As Double
    ''' <summary>
    ''' Must run before ComPipeIdentify; it only stores references, so later changes the caller
    ''' makes to these lists are seen here.
    ''' </summary>
    Public Sub Init(ByVal pipeDatas As List(Of AZFMDataClass), ByVal bzTextList As List(Of TextObjectBlock), ByVal numberTextList As List(Of TextObjectBlock), ByVal bzLineList As List(Of GraphicsBlock), ByVal diameter As Double, ByVal maxDiameter As Double)
        Me.pipeDatas = pipeDatas
        Me.diameterTextList = bzTextList
        Me.numberTextList = numberTextList
        Me.bzLineList = bzLineList
        Me.diameter = diameter
        Me.maxDiameter = maxDiameter
    End Sub
    Public Function ComPipeIdentify() As List(Of AZFMDataClass)
        ' Keys run 1, 2, 3 in input order and match the quad tree ids, so each side can look up
        ' the other.
        Dim pipeDatasDic As New Dictionary(Of Integer, AZFMDataClass)
        Dim m_quadTree As New QuadTreeClass
        Dim i As Integer = 1
        For Each item In pipeDatas
            item.id = i
            m_quadTree.InsertObj(item.id, item.Obj1)
            pipeDatasDic.Add(i, item)
            i += 1
        Next
        ' A failure while merging or reading labels goes on to the caller: the pipes would be
        ' left unfiltered and unlabelled.
        Try
            '读取附近标注文字内容
            ConstructMaxArcOb(pipeDatasDic, m_quadTree)
            ' DeleteLineByOver returns a tree that replaces the old one, and the final filter
            ' below checks pipes against this new tree.
            m_quadTree = CADCommGraphyClass.DeleteLineByOver(m_quadTree)

            ' Diameter runs before Number. In the diameter pass, the group stage skips pipes that
            ' already have a nonzero diameter.
            GetTextData(diameterTextList, pipeDatasDic, m_quadTree, TextTypeEnum.Diameter)
            GetTextData(numberTextList, pipeDatasDic, m_quadTree, TextTypeEnum.Number)
        Catch ex As Exception
            Throw
        End Try

        ' Walks backwards, so Remove on the current key does not shift entries still to be
        ' visited. A pipe the tree no longer holds is dropped from the result.
        For i = pipeDatasDic.Count - 1 To 0 Step -1
            Dim value = pipeDatasDic.ElementAt(i).Value
            Dim key = pipeDatasDic.ElementAt(i).Key
            Dim obj = m_quadTree.GetGraphyById(key)
            If obj Is Nothing Then
                pipeDatasDic.Remove(key)
                Continue For
            End If

            ' Zero means no diameter text was matched; with an Init diameter of 100, an unlabelled
            ' pipe is returned with 100.
            If value.Diameter = 0 Then
                value.Diameter = diameter
            End If

        Next
        Return pipeDatasDic.Values.ToList
    End Function
    ''' <summary>
    ''' 获取直径文字，或编号文字
    ''' </summary>
    ''' <param name="bzTextList"></param>
    ''' <param name="pipeDatasDic"></param>
    ''' <param name="m_quadTree"></param>
    ''' <param name="textType"></param>
    Private Sub GetTextData(ByVal bzTextList As List(Of TextObjectBlock), ByVal pipeDatasDic As Dictionary(Of Integer, AZFMDataClass), ByVal m_quadTree As QuadTreeClass, ByVal textType As TextTypeEnum)
        ' UnionGraphyClass is used through its shared members, so its texts, lines and tree are
        ' set here on each call, and the two passes must run one after the other.
        Call UnionGraphyClass.Init(bzTextList, Me.bzLineList)
        Call UnionGraphyClass.DeleteOverData()
        Dim graphyList = GroupConcentrateData()
        Call GetUnionTexts(graphyList)
        ' Reassigns only the local parameter; the caller's list object is not replaced.
        bzTextList = UnionGraphyClass.GetAllTexts
        ' Points the shared tree at the pipe tree before the lookups by text below.
        UnionGraphyClass.graphyQuadTree = m_quadTree
        Call GetDiameterOrNumberData(pipeDatasDic, graphyList, bzTextList, textType)
    End Sub
    Private Function GroupConcentrateData() As List(Of UnionGraphyClass.GraphicsGroupClass)
        Dim graphicsGroupList As New List(Of UnionGraphyClass.GraphicsGroupClass)
        ' Both grouping runs use a distance of 500 with different flag sets, and their groups are
        ' joined into one list.
        Dim groupList1 = UnionGraphyClass.UnionTextAndGraphy(500, True, True, True, False, False, True)
        graphicsGroupList.AddRange(groupList1)
        Dim groupList2 = UnionGraphyClass.UnionTextAndGraphy(500, True, False, False, False, False, True)
        graphicsGroupList.AddRange(groupList2)
        Return graphicsGroupList
    End Function
    ''' <summary>
    ''' 获取所有Group的线的附近的文字，并合并到一起
    ''' </summary>
    ''' <param name="graphicsGroupList"></param>
    Private Sub GetUnionTexts(ByVal graphicsGroupList As List(Of UnionGraphyClass.GraphicsGroupClass))
        ' Each group needs at least one graphic and one text, because item 0 of each is read
        ' without a check.
        For Each groupItem In graphicsGroupList
            Dim graphyObjs = groupItem.GraphyObjs
            Dim graphy = graphyObjs(0)
            Dim length = 400
            Dim text = groupItem.TextList(0)
            ' The seed text is removed and replaced by whatever TextAndLineFindTexts finds within
            ' 400 along the group's first graphic, so a group's TextList can end up empty.
            groupItem.TextList.RemoveAt(0)
            Dim textList As New List(Of TextObjectBlock)
            textList = UnionGraphyClass.TextAndLineFindTexts(text, graphy, length)
            groupItem.TextList.AddRange(textList)
        Next
    End Sub

    Private Sub GetDiameterOrNumberData(ByVal pipeDatasDic As Dictionary(Of Integer, AZFMDataClass), ByVal nameGroupList As List(Of UnionGraphyClass.GraphicsGroupClass), ByVal bzTextList As List(Of TextObjectBlock), ByVal textType As TextTypeEnum)

        ' First stage: each loose text is matched to one pipe within 600. The loop runs backwards
        ' so that RemoveAt on a matched text keeps the remaining indices valid, and texts whose id
        ' is -1 or not in pipeDatasDic stay in the list.
        For i = bzTextList.Count - 1 To 0 Step -1
            Dim bzTextItem = bzTextList(i)
            Dim pipeObjId = UnionGraphyClass.GetGraphyIdByTextFind(bzTextItem, 600)
            If pipeObjId = -1 Then
                Continue For
            End If
            Dim data As AZFMDataClass = Nothing
            If pipeDatasDic.TryGetValue(pipeObjId, data) Then
                If textType = TextTypeEnum.Diameter Then
                    Dim diameter = AZFMCommFunc.GetDiameter(bzTextItem.TextStr)
                    data.Diameter = diameter
                ElseIf textType = TextTypeEnum.Number Then
                    data.SerialNumber = bzTextItem.TextStr
                End If
                bzTextList.RemoveAt(i)
            End If
        Next
        ' Second stage: each group's lines lead to the pipes they reach, and the group's texts are
        ' paired with those pipes in order. Reading TextList(0) needs a non-empty text list.
        For i = nameGroupList.Count - 1 To 0 Step -1
            Dim items = nameGroupList(i)
            Dim pipeIdList = UnionGraphyClass.BzLineFindGraphys(items.GraphyObjs, items.TextList(0), )
            If pipeIdList.Count = 0 Then Continue For

            '获取对应的管线（） 
            Dim pipeList As New Dictionary(Of PointDouble, AZFMDataClass)
            For Each pipeId In pipeIdList
                Dim data As AZFMDataClass = Nothing
                If pipeDatasDic.TryGetValue(pipeId, data) Then
                    ' Pipes that already have a diameter are skipped in the diameter pass.
                    If textType = TextTypeEnum.Diameter AndAlso data.Diameter <> 0 Then Continue For
                    ' Records one crossing point per pipe: the first point of the first line that
                    ' meets the pipe and lies more than 2 units from every stored point, so two
                    ' pipes cannot share one key.
                    For Each pipeLine In items.GraphyObjs
                        Dim pts = CADCommGraphyClass.GetTowObjsIntersectPts(pipeLine, data.Obj1)
                        If pts.Count = 0 Then Continue For
                        Dim have = False
                        For Each pt In pts
                            If pipeList.Keys.ToList.Exists(Function(x) ComponentMath.IsSamePoint(x, pt, 2)) Then
                                Continue For
                            Else
                                pipeList.Add(pt, data)
                                have = True
                                Exit For
                            End If
                        Next
                        If have Then Exit For

                    Next
                End If
            Next
            If pipeList.Count = 0 Then Continue For
            '获取标注沿管的顺序


            Dim textList = CADCommTextClass.OrderTextObjs(items.TextList)
            pipeList = AZFMCommFunc.OrderObjByPt(pipeList)
            Dim cnt = Math.Min(textList.Count, pipeList.Count)
            For j = 0 To cnt - 1
                Dim text = textList(j)
                Dim pipeItem = pipeList.ElementAt(j).Value
                If textType = TextTypeEnum.Diameter Then
                    Dim diameter = AZFMCommFunc.GetDiameter(text.TextStr)

                    pipeItem.Diameter = diameter
                ElseIf textType = TextTypeEnum.Number Then
                    pipeItem.SerialNumber = text.TextStr
                End If
            Next
            ' One text covering several pipes is copied to all of them. With 1 text and 3 pipes,
            ' cnt is 1, so pipe 0 gets it above and pipes 1 and 2 get it here; with 2 texts and 3
            ' pipes, pipe 2 stays unlabelled.
            If textList.Count = 1 AndAlso cnt < pipeList.Count Then
                Dim text = textList(0)
                For j = cnt To pipeList.Count - 1
                    Dim pipeItem = pipeList.ElementAt(j).Value
                    If textType = TextTypeEnum.Diameter Then
                        Dim diameter = AZFMCommFunc.GetDiameter(text.TextStr)

                        pipeItem.Diameter = diameter
                    ElseIf textType = TextTypeEnum.Number Then
                        pipeItem.SerialNumber = text.TextStr
                    End If
                Next
            End If
            ' Groups that produced pipes are removed, while groups with no matched pipe stay in
            ' the list.
            nameGroupList.RemoveAt(i)
        Next
    End Sub

    ''' <summary>
    ''' Works in two steps, changing both quadTree and pipeDatasDic in place: first it joins pieces,
    ''' then it removes shapes that fail the angle or size test.
    ''' </summary>
    Private Sub ConstructMaxArcOb(ByVal pipeDatasDic As Dictionary(Of Integer, AZFMDataClass), ByVal quadTree As QuadTreeClass)
        Dim pipeDatas As Dictionary(Of Integer, GraphicsBlock) = quadTree.GetAllGraphy
        Dim index As Integer = 0
        ' index is not advanced after a successful join, so the merged shape at the same index is
        ' tried again until nothing more joins.
        While index <= pipeDatas.Count - 1
            Dim keyValue = pipeDatas.ElementAt(index)
            Dim id = keyValue.Key
            Dim pipeItemData As AZFMDataClass = Nothing
            ' An id already merged away or removed fails this lookup and is skipped.
            If Not pipeDatasDic.TryGetValue(id, pipeItemData) Then
                index += 1
                Continue While
            End If
            Dim ob = pipeItemData.Obj1
            Dim mbr = CADCommGraphyClass.GetGraphyMBR(ob)

            Dim ids = quadTree.GetIdListByMBR(mbr)
            If ids Is Nothing OrElse ids.Count = 0 Then
                index += 1
                Continue While
            End If
            ' Distinct stops the same neighbour from being tried twice when the tree query returns
            ' it more than once.
            ids = ids.Distinct.ToList
            Dim have As Boolean = False
            For Each jid In ids
                If jid = id Then Continue For
                Dim itemData As AZFMDataClass = Nothing
                If Not pipeDatasDic.TryGetValue(jid, itemData) Then Continue For
                Dim iob = itemData.Obj1
                Dim icnnOb = CADCommGraphyClass.ConnectJoinLines(ob, iob)
                If icnnOb Is Nothing Then Continue For
                ' The joined shape replaces the current entry in both maps, and the absorbed
                ' neighbour leaves the tree and the dictionary, so one pipe remains for the pair.
                pipeDatas(id) = icnnOb
                pipeDatasDic(id).Obj1 = icnnOb
                quadTree.DeleteObj(jid)
                pipeDatasDic.Remove(jid)
                have = True
                Exit For
            Next
            If have Then
                Continue While
            End If
            index += 1
        End While

        ' Backwards because entries are removed from the tree and the dictionary during the walk.
        For index = pipeDatas.Count - 1 To 0 Step -1
            Dim keyValue = pipeDatas.ElementAt(index)
            Dim id = keyValue.Key
            Dim pipeItemData As AZFMDataClass = Nothing
            If Not pipeDatasDic.TryGetValue(id, pipeItemData) Then
                Continue For
            End If

            Dim ob = pipeItemData.Obj1
            Dim radius = ComponentMath.GetRadiusByMbr(ob.DblMbr)
            ' Every remaining Obj1, merged results included, must be an ArcBlock, or the cast
            ' throws, and ComPipeIdentify passes the error on.
            Dim arcOb = CType(ob, ArcBlock)
            ' The arc's angles are mirrored as 360 minus the end and 360 minus the start before
            ' they are compared.
            Dim begAng = 360 - arcOb.EndAng
            Dim endAng = 360 - arcOb.StartAng

            ' A shape stays only if the mirrored angles pass IsSameAngle1 with tolerance 1 and its
            ' diameter fits. With maxDiameter 100, radius 50 gives 100 and is kept, while radius
            ' 60 gives 120 and is removed.
            If CADComponentMath.IsSameAngle1(begAng, endAng, 1) AndAlso radius * 2 <= maxDiameter Then
                Continue For
            End If
            quadTree.DeleteObj(id)
            pipeDatasDic.Remove(id)

        Next
    End Sub
    ''' <summary>
    ''' Diameter stores the value parsed by GetDiameter; Number stores the text string unchanged.
    ''' </summary>
    Public Enum TextTypeEnum
        Diameter
        Number
    End Enum
End Class
