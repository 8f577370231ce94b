' Splits one pole data group, whose name label lists several poles, into one new group per name
' text and appends each to newPoleDataGroups. It first takes the central-tendon and kernel-hooping
' texts out of the source group's lists, which changes those lists in place. Those texts, the
' remaining steel and hooping texts and each concentrate-line text set are then broken into
' dictionaries keyed by split type, through GetBracketSplitTextData and TextProcessMode. For the
' name at index i, a dictionary that has more than one entry and as many entries as the name list
' gives its matching entry; any other dictionary gives all of its entries. Pole object, rebar
' graphics and size texts are shared by reference with the source group, and level texts are
' attached last.
Imports CadLib

Partial Public Class GJPoleChange
    ''' <summary>
    ''' After the call, the source group no longer holds its kernel-hooping texts, and it holds its
    ''' central-tendon texts only when they are put back in the equal-groups branch. No group is
    ''' produced unless textNameObjDic holds at least one name text. Level texts come only from
    ''' textLevelObjDic.
    ''' </summary>
    Private Sub GetDataByCommaSplitText(PoleDataGroup As PoleDataGroupClass, newPoleDataGroups As List(Of PoleDataGroupClass), textNameObjDic As Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass)), textLevelObjDic As Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass)))
        Dim PoleConcentTextList As List(Of ColumnDetailsConcentTextClass) = PoleDataGroup.ColumnDetailsData.ColumnDetailsConcentTextList

        Dim centralTendonObjs As New List(Of GraphyTableClass)
        ' Walks backwards so that RemoveAt(i) only shifts items already visited, which is why
        ' centralTendonObjs holds the tendons in reverse list order.
        For i = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.Count - 1 To 0 Step -1
            Dim obj As GraphyTableClass = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts(i)
            If Not obj.type = DataTypeEnum.CentralTendon Then
                Continue For
            End If
            centralTendonObjs.Add(obj)
            PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.RemoveAt(i)
        Next
        Dim firstTendonTextObjDic As New Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass))
        Dim CentraltendonTextObjDic As New Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass))

        If centralTendonObjs.Count > 0 Then
            Dim objDicTableDic As New Dictionary(Of Double, List(Of GraphyTableClass))
            Dim objDicTableDic1 As New Dictionary(Of Double, List(Of GraphyTableClass))
            ' Sorts tendon texts into at most two angle groups. The first text sets the key of
            ' group 0, and a later text within a tolerance of 1 of that key joins it. The first
            ' text that misses becomes the key of group 1. A text matching neither key joins no
            ' group, so angles 0, 90, 0, 45 give group 0 {0, 0}, group 1 {90}, and the 45 text is
            ' left out. The angle is stored in an Integer before it is compared.
            For Each obj In centralTendonObjs
                Dim sds As Integer = DirectCast(obj.obj, TextObjectBlock).Angle
                If objDicTableDic.Count = 0 Then
                    objDicTableDic.Add(sds, New List(Of GraphyTableClass) From {obj})
                    Continue For
                End If
                Dim key As Double = objDicTableDic.ElementAt(0).Key
                If CADComponentMath.IsSameAngle(sds, key, 1) Then
                    objDicTableDic.ElementAt(0).Value.Add(obj)
                    Continue For
                Else
                    If objDicTableDic1.Count = 0 Then
                        objDicTableDic1.Add(sds, New List(Of GraphyTableClass) From {obj})
                        Continue For
                    End If
                    Dim key1 As Double = objDicTableDic1.ElementAt(0).Key
                    If CADComponentMath.IsSameAngle(sds, key1, 1) Then
                        objDicTableDic1.ElementAt(0).Value.Add(obj)
                        Continue For
                    End If
                End If
            Next
            ' Entered when group 1 is empty (counts 1 and 0) or when the two groups differ in
            ' size. OrElse stops at the count mismatch, so ElementAt(0) on an empty group 1 is
            ' never evaluated. Two groups of equal size instead send all tendons back to
            ' ZXSteelTexts in the Else branch, which leaves both tendon dictionaries empty.
            If objDicTableDic1.Count <> objDicTableDic.Count OrElse Not objDicTableDic1.ElementAt(0).Value.Count = objDicTableDic.ElementAt(0).Value.Count Then
                GetBracketSplitTextData(objDicTableDic.ElementAt(0).Value, 2, CentraltendonTextObjDic)
                ' When the bracket split finds nothing, the whole group is filed under
                ' NonSeparatorSplit, so this dictionary always ends up nonempty. The
                ' objDicTableDic.Count test always holds here.
                If CentraltendonTextObjDic.Count = 0 AndAlso objDicTableDic.Count > 0 Then

                    For Each obj In objDicTableDic.ElementAt(0).Value
                        If Not CentraltendonTextObjDic.ContainsKey(SplitTypeEnum.NonSeparatorSplit) Then
                            CentraltendonTextObjDic.Add(SplitTypeEnum.NonSeparatorSplit, New List(Of GraphyTableClass) From {obj})
                        Else
                            CentraltendonTextObjDic(SplitTypeEnum.NonSeparatorSplit).Add(obj)
                        End If

                    Next

                End If

                ' Group 1 gets the same split and fallback into firstTendonTextObjDic and stays
                ' empty when there was no second angle.
                If objDicTableDic1.Count > 0 Then
                    GetBracketSplitTextData(objDicTableDic1.ElementAt(0).Value, 2, firstTendonTextObjDic)
                End If
                If firstTendonTextObjDic.Count = 0 AndAlso objDicTableDic1.Count > 0 Then

                    For Each obj In objDicTableDic1.ElementAt(0).Value
                        If Not firstTendonTextObjDic.ContainsKey(SplitTypeEnum.NonSeparatorSplit) Then
                            firstTendonTextObjDic.Add(SplitTypeEnum.NonSeparatorSplit, New List(Of GraphyTableClass) From {obj})
                        Else
                            firstTendonTextObjDic(SplitTypeEnum.NonSeparatorSplit).Add(obj)
                        End If

                    Next

                End If
                ' The dictionary with fewer keys receives each missing key mapped to its own first
                ' list. The ElseIf needs firstTendonTextObjDic to be nonempty before it reads
                ' ElementAt(0). The If branch needs no such test because CentraltendonTextObjDic
                ' is always filled above.
                If CentraltendonTextObjDic.Count < firstTendonTextObjDic.Count Then
                    For Each key In firstTendonTextObjDic.Keys
                        If CentraltendonTextObjDic.ContainsKey(key) Then
                            Continue For
                        End If
                        CentraltendonTextObjDic.Add(key, CentraltendonTextObjDic.ElementAt(0).Value)
                    Next
                ElseIf CentraltendonTextObjDic.Count > firstTendonTextObjDic.Count AndAlso firstTendonTextObjDic.Count > 0 Then
                    For Each key In CentraltendonTextObjDic.Keys
                        If firstTendonTextObjDic.ContainsKey(key) Then
                            Continue For
                        End If
                        firstTendonTextObjDic.Add(key, firstTendonTextObjDic.ElementAt(0).Value)
                    Next
                End If
            Else
                PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(centralTendonObjs)
            End If

        End If

        Dim kernelHoopingObjs As New List(Of GraphyTableClass)
        ' Only concentrate-line texts that have hooping texts give up their kernel hooping. Each
        ' list is walked backwards so RemoveAt is safe, and texts of other concentrate types keep
        ' theirs.
        For Each Conobj In PoleConcentTextList
            If Conobj.ColumnDetailsText.HoopingTexts.Count = 0 OrElse Not Conobj.type = DataTypeEnum.ConcentrateLine Then
                Continue For
            End If
            For i = Conobj.ColumnDetailsText.HoopingTexts.Count - 1 To 0 Step -1
                Dim obj As GraphyTableClass = Conobj.ColumnDetailsText.HoopingTexts(i)
                If Not obj.type = DataTypeEnum.kernelHooping Then
                    Continue For
                End If
                kernelHoopingObjs.Add(obj)
                Conobj.ColumnDetailsText.HoopingTexts.RemoveAt(i)
            Next
        Next
        ' Kernel hooping is also taken from the group's own hooping list, after the concentrate
        ' texts.
        For i = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.Count - 1 To 0 Step -1
            Dim obj As GraphyTableClass = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts(i)
            If Not obj.type = DataTypeEnum.kernelHooping Then
                Continue For
            End If
            obj.type = DataTypeEnum.kernelHooping
            kernelHoopingObjs.Add(obj)
            PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.RemoveAt(i)
        Next
        ' These splits run after the removals, so steel excludes central tendons unless they were
        ' put back, and hooping excludes kernel hooping.
        Dim kernelHoopingObjDic As Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass)) = TextProcessMode(kernelHoopingObjs, 3)
        Dim ColumnDZXSteelObjDic As Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass)) = TextProcessMode(PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts, 2)
        Dim ColumnHoopingObjDic As Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass)) = TextProcessMode(PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts, 3)
        Dim ColumnConcentTextObjDicList As New List(Of Dictionary(Of SplitTypeEnum, ColumnDetailsConcentTextClass))
        ' Each concentrate text becomes a dictionary from split type to a new
        ' ColumnDetailsConcentTextClass. The NonSeparatorSplit fallbacks reuse the source lists
        ' themselves rather than copies.
        For Each Conobj In PoleConcentTextList
            Dim curConcentTextObjDic As New Dictionary(Of SplitTypeEnum, ColumnDetailsConcentTextClass)
            Dim CurColumnDetailsConcentText As New ColumnDetailsConcentTextClass
            Dim curTmpZXSteelObjDic As New Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass))
            GetBracketSplitTextData(Conobj.ColumnDetailsText.ZXSteelTexts, 2, curTmpZXSteelObjDic)
            If curTmpZXSteelObjDic.Count = 0 AndAlso Conobj.ColumnDetailsText.ZXSteelTexts.Count > 0 Then
                curTmpZXSteelObjDic.Add(SplitTypeEnum.NonSeparatorSplit, Conobj.ColumnDetailsText.ZXSteelTexts)
            End If
            Dim curTmpHoopingObjDic As New Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass))
            GetBracketSplitTextData(Conobj.ColumnDetailsText.HoopingTexts, 3, curTmpHoopingObjDic)
            If curTmpHoopingObjDic.Count = 0 AndAlso Conobj.ColumnDetailsText.HoopingTexts.Count > 0 Then
                curTmpHoopingObjDic.Add(SplitTypeEnum.NonSeparatorSplit, Conobj.ColumnDetailsText.HoopingTexts)
            End If

            ' When both sides are nonempty, the side with fewer splits receives each missing key
            ' mapped to its own first list, so steel and hooping line up key by key. Example:
            ' steel {NonSeparatorSplit, CommaSplit} and hooping {NonSeparatorSplit} give hooping a
            ' CommaSplit entry that points at the same list as its NonSeparatorSplit entry.
            If curTmpZXSteelObjDic.Count > curTmpHoopingObjDic.Count AndAlso curTmpHoopingObjDic.Count > 0 Then
                For Each key In curTmpZXSteelObjDic.Keys
                    If Not curTmpHoopingObjDic.ContainsKey(key) Then
                        curTmpHoopingObjDic.Add(key, curTmpHoopingObjDic.ElementAt(0).Value)
                    End If
                Next
            ElseIf curTmpHoopingObjDic.Count > curTmpZXSteelObjDic.Count AndAlso curTmpZXSteelObjDic.Count > 0 Then
                For Each key In curTmpHoopingObjDic.Keys
                    If Not curTmpZXSteelObjDic.ContainsKey(key) Then
                        curTmpZXSteelObjDic.Add(key, curTmpZXSteelObjDic.ElementAt(0).Value)
                    End If
                Next
            End If
            ' Each steel key creates a new concentrate text. Hooping for a key that already exists
            ' is appended to that object's hooping list; any other hooping key creates an object
            ' that holds only hooping.
            If curTmpZXSteelObjDic.Count > 0 Then
                For Each key In curTmpZXSteelObjDic.Keys
                    If Not curConcentTextObjDic.ContainsKey(key) Then
                        CurColumnDetailsConcentText = New ColumnDetailsConcentTextClass
                        CurColumnDetailsConcentText.ColumnDetailsText.ZXSteelTexts = curTmpZXSteelObjDic(key)
                        curConcentTextObjDic.Add(key, CurColumnDetailsConcentText)
                    Else
                        curConcentTextObjDic(key).ColumnDetailsText.ZXSteelTexts.AddRange(curTmpZXSteelObjDic(key))
                    End If
                Next
            End If
            If curTmpHoopingObjDic.Count > 0 Then
                For Each key In curTmpHoopingObjDic.Keys
                    If Not curConcentTextObjDic.ContainsKey(key) Then
                        CurColumnDetailsConcentText = New ColumnDetailsConcentTextClass
                        CurColumnDetailsConcentText.ColumnDetailsText.HoopingTexts = curTmpHoopingObjDic(key)
                        curConcentTextObjDic.Add(key, CurColumnDetailsConcentText)
                    Else
                        curConcentTextObjDic(key).ColumnDetailsText.HoopingTexts.AddRange(curTmpHoopingObjDic(key))
                    End If
                Next
            End If
            ' Every split of this concentrate text shares its type and graphics by reference. It
            ' shares the size texts too, but only when there are some.
            For Each key In curConcentTextObjDic.Keys
                If Not Conobj.ColumnDetailsText.SizeTexts.Count = 0 Then
                    curConcentTextObjDic(key).ColumnDetailsText.SizeTexts = Conobj.ColumnDetailsText.SizeTexts
                End If
                curConcentTextObjDic(key).type = Conobj.type
                curConcentTextObjDic(key).GraphyList = Conobj.GraphyList
            Next
            ColumnConcentTextObjDicList.Add(curConcentTextObjDic)
        Next
        ' Each name text in each split list becomes its own group. Here i is its position within
        ' that list, and obj1.Count is the count that per-name dictionaries must match.
        For Each obj1 In textNameObjDic.Values
            For i = 0 To obj1.Count - 1
                Dim obj As GraphyTableClass = obj1(i)
                Dim newPoleDataGroup As New PoleDataGroupClass
                newPoleDataGroup.PoleObj = PoleDataGroup.PoleObj
                newPoleDataGroup.ColumnDetailsData.ColumnDetailsRebarGraphy = PoleDataGroup.ColumnDetailsData.ColumnDetailsRebarGraphy
                newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.NameTexts.Add(obj)
                newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.SizeTexts = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.SizeTexts
                For Each curConcentTextObjDic In ColumnConcentTextObjDicList
                    ' This is the selection rule used for each split dictionary below. With more
                    ' than one entry and as many entries as names, name 0 takes the
                    ' NonSeparatorSplit entry, or nothing if there is none. Name i takes entry i,
                    ' or entry i-1 when entry i is NonSeparatorSplit. With two names and entry
                    ' order {CommaSplit, NonSeparatorSplit}, name 0 gets the NonSeparatorSplit
                    ' entry and name 1 steps back to entry 0, the CommaSplit one. Positions follow
                    ' the dictionary's enumeration order.
                    If curConcentTextObjDic.Count > 1 AndAlso curConcentTextObjDic.Count = obj1.Count Then

                        If i = 0 Then
                            Dim ss1 As ColumnDetailsConcentTextClass = Nothing
                            If curConcentTextObjDic.TryGetValue(SplitTypeEnum.NonSeparatorSplit, ss1) Then
                                newPoleDataGroup.ColumnDetailsData.ColumnDetailsConcentTextList.Add(ss1)
                            End If
                        Else
                            If Not curConcentTextObjDic.ElementAt(i).Key = SplitTypeEnum.NonSeparatorSplit Then
                                newPoleDataGroup.ColumnDetailsData.ColumnDetailsConcentTextList.Add(curConcentTextObjDic.ElementAt(i).Value)
                            Else
                                newPoleDataGroup.ColumnDetailsData.ColumnDetailsConcentTextList.Add(curConcentTextObjDic.ElementAt(i - 1).Value)
                            End If

                        End If


                    Else
                        ' Any other concentrate dictionary gives every one of its splits to every
                        ' new group.
                        For Each v In curConcentTextObjDic.Values
                            newPoleDataGroup.ColumnDetailsData.ColumnDetailsConcentTextList.Add(v)
                        Next
                    End If
                Next
                If ColumnHoopingObjDic.Count > 1 AndAlso ColumnHoopingObjDic.Count = obj1.Count Then
                    ' Hooping also requires that the number of hooping split keys found in
                    ' textNameObjDic equals textNameObjDic's entry count. When that fails, the
                    ' group receives the whole source hooping list.
                    Dim isAllMatched As Object = IIf(ColumnHoopingObjDic.Where(Function(p) textNameObjDic.ContainsKey(p.Key)).Count = textNameObjDic.Count, True, False)
                    If CBool(isAllMatched) Then
                        If i = 0 Then
                            Dim ss1 As List(Of GraphyTableClass) = Nothing
                            If ColumnHoopingObjDic.TryGetValue(SplitTypeEnum.NonSeparatorSplit, ss1) Then
                                newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts = ss1
                            End If
                        Else
                            If Not ColumnHoopingObjDic.ElementAt(i).Key = SplitTypeEnum.NonSeparatorSplit Then
                                newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts = ColumnHoopingObjDic.ElementAt(i).Value
                            Else
                                newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts = ColumnHoopingObjDic.ElementAt(i - 1).Value
                            End If
                        End If
                    Else
                        newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts
                    End If
                ElseIf PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.Count > 0 Then
                    newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts
                End If

                ' Steel uses the same selection rule without the key check, and otherwise shares
                ' the source steel list when it is nonempty.
                If ColumnDZXSteelObjDic.Count > 1 AndAlso ColumnDZXSteelObjDic.Count = obj1.Count Then
                    If i = 0 Then
                        Dim ss1 As List(Of GraphyTableClass) = Nothing
                        If ColumnDZXSteelObjDic.TryGetValue(SplitTypeEnum.NonSeparatorSplit, ss1) Then
                            newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts = ss1
                        End If
                    Else
                        If Not ColumnDZXSteelObjDic.ElementAt(i).Key = SplitTypeEnum.NonSeparatorSplit Then
                            newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts = ColumnDZXSteelObjDic.ElementAt(i).Value
                        Else
                            newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts = ColumnDZXSteelObjDic.ElementAt(i - 1).Value
                        End If

                    End If
                ElseIf PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.Count > 0 Then
                    newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts
                End If

                ' At this point the hooping list may be the source group's list or a dictionary
                ' list shared with other new groups. It is copied before kernel hooping is
                ' appended so that one group's additions do not show up in every other group.
                newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts = New List(Of GraphyTableClass)(newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts)
                If kernelHoopingObjDic.Count > 1 AndAlso kernelHoopingObjDic.Count = obj1.Count Then
                    If i = 0 Then
                        Dim ss1 As List(Of GraphyTableClass) = Nothing
                        If kernelHoopingObjDic.TryGetValue(SplitTypeEnum.NonSeparatorSplit, ss1) Then
                            newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.AddRange(ss1)
                        End If

                    Else
                        If Not kernelHoopingObjDic.ElementAt(i).Key = SplitTypeEnum.NonSeparatorSplit Then
                            newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.AddRange(kernelHoopingObjDic.ElementAt(i).Value)
                        Else
                            newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.AddRange(kernelHoopingObjDic.ElementAt(i - 1).Value)
                        End If

                    End If

                Else
                    ' Otherwise every new group receives all kernel-hooping texts.
                    If kernelHoopingObjs.Count > 0 Then
                        newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.AddRange(kernelHoopingObjs)
                    End If

                End If

                ' Same copy for steel, for the same reason, before tendon texts are appended.
                newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts = New List(Of GraphyTableClass)(newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts)
                ' If the tendons were put back, both tendon dictionaries are empty and nothing is
                ' added here. A dictionary that does not fit the name count adds all its lists,
                ' and padded keys point at the same list, so that list's texts are added once per
                ' key.
                If CentraltendonTextObjDic.Count > 1 AndAlso CentraltendonTextObjDic.Count = obj1.Count Then
                    If i = 0 Then
                        Dim ss1 As List(Of GraphyTableClass) = Nothing
                        If CentraltendonTextObjDic.TryGetValue(SplitTypeEnum.NonSeparatorSplit, ss1) Then
                            newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(ss1)
                        End If
                    Else
                        If Not CentraltendonTextObjDic.ElementAt(i).Key = SplitTypeEnum.NonSeparatorSplit Then
                            newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(CentraltendonTextObjDic.ElementAt(i).Value)
                        Else
                            newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(CentraltendonTextObjDic.ElementAt(i - 1).Value)
                        End If
                    End If
                Else
                    For Each v In CentraltendonTextObjDic.Values
                        newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(v)
                    Next

                End If

                ' Tendons from the second angle group follow the same rule and are appended after
                ' the central ones.
                If firstTendonTextObjDic.Count > 1 AndAlso firstTendonTextObjDic.Count = obj1.Count Then
                    If i = 0 Then
                        Dim ss1 As List(Of GraphyTableClass) = Nothing
                        If firstTendonTextObjDic.TryGetValue(SplitTypeEnum.NonSeparatorSplit, ss1) Then
                            newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(ss1)
                        End If
                    Else
                        If Not firstTendonTextObjDic.ElementAt(i).Key = SplitTypeEnum.NonSeparatorSplit Then
                            newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(firstTendonTextObjDic.ElementAt(i).Value)
                        Else
                            newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(firstTendonTextObjDic.ElementAt(i - 1).Value)
                        End If
                    End If
                Else
                    For Each v In firstTendonTextObjDic.Values
                        newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(v)
                    Next

                End If

                ' Level texts are paired with names only when both dictionaries have the same
                ' number of splits and a comma split exists. The i-th comma level is used when the
                ' number of comma level texts equals the name count, and the first one
                ' otherwise.
                If textNameObjDic.Count = textLevelObjDic.Count Then
                    If textLevelObjDic.ContainsKey(SplitTypeEnum.CommaSplit) Then
                        If textLevelObjDic(SplitTypeEnum.CommaSplit).Count = obj1.Count Then
                            ' The index i is in range here because this list's count equals
                            ' obj1.Count.
                            Dim levelObj = textLevelObjDic(SplitTypeEnum.CommaSplit).ElementAt(i)
                            newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.LevelTexts.Add(levelObj)
                        Else
                            Dim levelObj = textLevelObjDic(SplitTypeEnum.CommaSplit).ElementAt(0)
                            newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.LevelTexts.Add(levelObj)
                        End If
                    Else
                        ' Without a comma split, every name gets the first text of the first level
                        ' split.
                        Dim levelObj = textLevelObjDic.ElementAt(0).Value(0)
                        newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.LevelTexts.Add(levelObj)
                    End If
                Else
                    ' When the split counts differ, every name gets that same first level text, or
                    ' no level text if textLevelObjDic is empty.
                    If textLevelObjDic.Count > 0 Then
                        Dim levelObj = textLevelObjDic.ElementAt(0).Value(0)
                        newPoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.LevelTexts.Add(levelObj)
                    End If
                End If

                ' Groups are appended in name order within each split list, one split list after
                ' another.
                newPoleDataGroups.Add(newPoleDataGroup)
            Next
        Next

    End Sub

End Class
