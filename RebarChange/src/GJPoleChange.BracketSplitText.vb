' Splits one pole data group whose annotation texts carry bracketed alternatives into several new
' pole data groups, one per name text under each split type, and then places leftover unsplit
' texts into the nearest of those groups. GetDataByBracketSplitText first pulls the
' reinforcing-tendon texts and the kernel-hooping texts out of the source group. It then splits
' the steel texts, the hooping texts and each concentrated annotation by bracket type, using
' GetBracketSplitTextData and TextProcessMode. Each new group receives the pieces whose split key
' matches its name text, or else the NonSeparatorSplit piece. AddBzData works on that list of new
' groups and needs their name or level texts to be filled already. The source group's text lists
' are changed in place along the way.
Imports MxDrawXLib
Imports GeometryLib
Imports System.Math
Imports GraphicsMathLib
Imports System.Runtime.InteropServices
Imports CadLib
Imports Draw = CadLib.CADDrawDataClass
Imports Common = CadLib.CADCommGraphyClass
Imports Comm = CadLib.CADCommTextClass
Imports RebarChange.GJPoleChange

Partial Public Class GJPoleChange
    ''' <summary>
    ''' Builds one new PoleDataGroupClass per name text in textNameObjDic and appends it to
    ''' newPoleDataGroups. textNameObjDic and textLevelObjDic hold name and level texts already
    ''' grouped by split type, and every other text list of a new group is chosen by that same key.
    ''' </summary>
    Private Sub GetDataByBracketSplitText(PoleDataGroup As PoleDataGroupClass,
                                          textNameObjDic As Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass)),
                                          textLevelObjDic As Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass)),
                                          newPoleDataGroups As List(Of PoleDataGroupClass))
        ' These are the source group's concentrated annotations. Each one is split on its own
        ' below, after its kernel hooping texts have been taken out (for concentrated-line
        ' entries).
        Dim PosList = PoleDataGroup.ColumnDetailsData.ColumnDetailsConcentTextList

        ' Holds one entry per concentrated annotation, mapping each split type to a rebuilt
        ' annotation that holds only that split's steel and hooping texts.
        Dim BracketSplitConcentTextList As New List(Of Dictionary(Of SplitTypeEnum, ColumnDetailsConcentTextClass))

        '===============================================================================
        '起始、末端钢筋的加强筋需要通过括号合并
        Dim CentralTendonRebarTextList As New List(Of GraphyTableClass)
        ' Walks backwards so RemoveAt does not shift indices still to be visited. Tendon texts
        ' leave ZXSteelTexts here and are put back only if both directions turn out to have equal
        ' tendon counts.
        For i = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.Count - 1 To 0 Step -1
            Dim text = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts(i)
            If text.type = DataTypeEnum.CentralTendon Then
                CentralTendonRebarTextList.Add(text)
                PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.RemoveAt(i)
            End If
        Next
        Dim oneDirectionSteelCentralTendon_splitTextDic As New Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass)) '末端钢筋加强筋
        Dim twoDirectionSteelCentralTendon_splitTextDic As New Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass)) '起始钢筋加强筋
        If CentralTendonRebarTextList.Count > 0 Then
            ' Tendon texts are grouped by text angle. The first text's angle founds the group
            ' named twoDirection, and the first text at a different angle founds the oneDirection
            ' group.
            Dim twoDirectionSteelCentralTendonTextDic As New Dictionary(Of Double, List(Of GraphyTableClass))
            Dim oneDirectionSteelCentralTendonTextDic As New Dictionary(Of Double, List(Of GraphyTableClass))
            For Each steel In CentralTendonRebarTextList
                Dim text As TextObjectBlock = steel.obj
                Dim angle = text.Angle
                If twoDirectionSteelCentralTendonTextDic.Count = 0 Then
                    twoDirectionSteelCentralTendonTextDic.Add(angle, New List(Of GraphyTableClass) From {steel})
                Else
                    Dim dicAngle = twoDirectionSteelCentralTendonTextDic.ElementAt(0).Key
                    ' Angles within the tolerance passed to IsSameAngle count as one direction.
                    ' For example, texts at 0, 0 and 90 give two texts in this group and one in
                    ' the other.
                    If CADComponentMath.IsSameAngle(angle, dicAngle, 1) Then
                        twoDirectionSteelCentralTendonTextDic.ElementAt(0).Value.Add(steel)
                    Else
                        '其它的放在非里面去
                        If oneDirectionSteelCentralTendonTextDic.Count = 0 Then
                            oneDirectionSteelCentralTendonTextDic.Add(angle, New List(Of GraphyTableClass) From {steel})
                        Else
                            ' A text whose angle matches neither group's angle goes into neither
                            ' dictionary, so at most two directions are kept.
                            Dim dicAngle2 = oneDirectionSteelCentralTendonTextDic.ElementAt(0).Key
                            If CADComponentMath.IsSameAngle(angle, dicAngle2, 1) Then
                                oneDirectionSteelCentralTendonTextDic.ElementAt(0).Value.Add(steel)
                            End If
                        End If
                    End If
                End If
            Next

            '判断加强筋数量是否一致，如果不一致的话就另外再分割一下
            If oneDirectionSteelCentralTendonTextDic.Count <> twoDirectionSteelCentralTendonTextDic.Count OrElse
                oneDirectionSteelCentralTendonTextDic.ElementAt(0).Value.Count <> twoDirectionSteelCentralTendonTextDic.ElementAt(0).Value.Count Then
                ' Reached when the second direction is missing or its tendon count differs. OrElse
                ' stops before ElementAt(0) is called on an empty second group. Each direction is
                ' then split by brackets on its own, with steel type 2.
                GetBracketSplitTextData(twoDirectionSteelCentralTendonTextDic.ElementAt(0).Value, 2, twoDirectionSteelCentralTendon_splitTextDic)
                ' When no bracket split is found, every text of this direction goes under
                ' NonSeparatorSplit. Because at least one tendon exists here, this dictionary
                ' always ends with at least one key.
                If twoDirectionSteelCentralTendon_splitTextDic.Count = 0 Then
                    If twoDirectionSteelCentralTendonTextDic.Count > 0 Then
                        For Each text1 In twoDirectionSteelCentralTendonTextDic.ElementAt(0).Value
                            If Not twoDirectionSteelCentralTendon_splitTextDic.ContainsKey(SplitTypeEnum.NonSeparatorSplit) Then
                                twoDirectionSteelCentralTendon_splitTextDic.Add(SplitTypeEnum.NonSeparatorSplit, New List(Of GraphyTableClass) From {text1})
                            Else
                                twoDirectionSteelCentralTendon_splitTextDic(SplitTypeEnum.NonSeparatorSplit).Add(text1)
                            End If
                        Next
                    End If
                End If

                ' The second direction may be empty, so it is split only when present; an empty
                ' one leaves its split dictionary empty.
                If oneDirectionSteelCentralTendonTextDic.Count > 0 Then
                    GetBracketSplitTextData(oneDirectionSteelCentralTendonTextDic.ElementAt(0).Value, 2, oneDirectionSteelCentralTendon_splitTextDic)
                End If
                If oneDirectionSteelCentralTendon_splitTextDic.Count = 0 Then
                    If oneDirectionSteelCentralTendonTextDic.Count > 0 Then
                        For Each text1 In oneDirectionSteelCentralTendonTextDic.ElementAt(0).Value
                            If Not oneDirectionSteelCentralTendon_splitTextDic.ContainsKey(SplitTypeEnum.NonSeparatorSplit) Then
                                oneDirectionSteelCentralTendon_splitTextDic.Add(SplitTypeEnum.NonSeparatorSplit, New List(Of GraphyTableClass) From {text1})
                            Else
                                oneDirectionSteelCentralTendon_splitTextDic(SplitTypeEnum.NonSeparatorSplit).Add(text1)
                            End If
                        Next
                    End If
                End If

                ' Makes both directions cover the same split keys by mapping each key missing from
                ' the smaller dictionary to that dictionary's first list. For example, if
                ' twoDirection has {NonSeparatorSplit} and oneDirection has {A, B}, twoDirection
                ' gains A and B, both pointing at its NonSeparatorSplit list.
                If twoDirectionSteelCentralTendon_splitTextDic.Count < oneDirectionSteelCentralTendon_splitTextDic.Count Then
                    For Each t In oneDirectionSteelCentralTendon_splitTextDic.Keys
                        If twoDirectionSteelCentralTendon_splitTextDic.ContainsKey(t) Then
                            Continue For
                        Else
                            twoDirectionSteelCentralTendon_splitTextDic.Add(t, twoDirectionSteelCentralTendon_splitTextDic.ElementAt(0).Value)
                        End If
                    Next
                ElseIf twoDirectionSteelCentralTendon_splitTextDic.Count > oneDirectionSteelCentralTendon_splitTextDic.Count AndAlso oneDirectionSteelCentralTendon_splitTextDic.Count > 0 Then
                    ' The reverse case runs only when the second direction produced at least one
                    ' key, since ElementAt(0) needs one.
                    For Each t In twoDirectionSteelCentralTendon_splitTextDic.Keys
                        If oneDirectionSteelCentralTendon_splitTextDic.ContainsKey(t) Then
                            Continue For
                        Else
                            oneDirectionSteelCentralTendon_splitTextDic.Add(t, oneDirectionSteelCentralTendon_splitTextDic.ElementAt(0).Value)
                        End If
                    Next
                End If
            Else
                ' With equal counts in both directions, the tendons go back among the ordinary
                ' steel texts and are split with them by TextProcessMode. Both tendon split
                ' dictionaries then stay empty.
                PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(CentralTendonRebarTextList)
            End If
        End If
        '================================================================================
        Dim allHoopingTextList As New List(Of GraphyTableClass)
        '箍筋需要解析一下，数据放在前面
        For Each ConcentText In PosList
            '判断该集中标注里面是否包含kernelHooping
            If ConcentText.ColumnDetailsText.HoopingTexts.Count = 0 OrElse
            Not ConcentText.type = DataTypeEnum.ConcentrateLine Then
                ' Only concentrated-line annotations that carry hooping texts can hold kernel
                ' hooping.
                Continue For
            End If
            '一般只有1个
            For j = ConcentText.ColumnDetailsText.HoopingTexts.Count - 1 To 0 Step -1
                ' Walks backwards again because matched texts are removed from the annotation, so
                ' they are not split a second time with its ordinary hooping further down.
                Dim ktext = ConcentText.ColumnDetailsText.HoopingTexts(j)
                If ktext.type = DataTypeEnum.kernelHooping Then
                    ktext.type = DataTypeEnum.kernelHooping
                    allHoopingTextList.Add(ktext)
                    ConcentText.ColumnDetailsText.HoopingTexts.RemoveAt(j)
                End If
            Next
        Next
        ' Kernel hooping placed directly on the pole is gathered into the same list and removed
        ' the same way, so the ordinary hooping split below never sees it.
        For i = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.Count - 1 To 0 Step -1
            Dim ktext = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts(i)
            If ktext.type = DataTypeEnum.kernelHooping Then
                ktext.type = DataTypeEnum.kernelHooping
                allHoopingTextList.Add(ktext)
                PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.RemoveAt(i)
            End If
        Next
        ' All kernel hooping from both sources is split together as one list, with hooping type 3.
        Dim KGJ_splitTextDic = TextProcessMode(allHoopingTextList, 3)

        '===============================================================================
        '中间钢筋部分需要额外梳理括号
        Dim GJ_splitTextDic = TextProcessMode(PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts, 2)

        ' These TextProcessMode calls must come after the removals above, because they read the
        ' pruned ZXSteelTexts and HoopingTexts.
        Dim GuJin_splitTextDic = TextProcessMode(PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts, 3)

        '要重新计算下市政箍筋的拆分
        For Each ConcentText In PosList
            Dim GJ_splitTextDic1 = New Dictionary(Of SplitTypeEnum, ColumnDetailsConcentTextClass)  '根据括号分组的集中标注对象
            Dim GJ_concentText1 As New ColumnDetailsConcentTextClass '这是一个非括号分割的新的集中标注，它应该和一个有括号的集中标注完全一致，不同之处就是没有括号

            ' Splits this annotation's steel texts by brackets. When no split is found, the whole
            ' list is kept under NonSeparatorSplit, and an annotation without steel texts
            ' contributes no key.
            Dim GJ_splitTextDic2 As New Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass))
            GetBracketSplitTextData(ConcentText.ColumnDetailsText.ZXSteelTexts, 2, GJ_splitTextDic2)
            If GJ_splitTextDic2.Count = 0 Then
                If ConcentText.ColumnDetailsText.ZXSteelTexts.Count > 0 Then
                    GJ_splitTextDic2.Add(SplitTypeEnum.NonSeparatorSplit, ConcentText.ColumnDetailsText.ZXSteelTexts)
                End If
            End If

            ' Splits the annotation's hooping texts the same way, using type 3.
            Dim GuJin_splitTextDic2 As New Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass))
            GetBracketSplitTextData(ConcentText.ColumnDetailsText.HoopingTexts, 3, GuJin_splitTextDic2)
            If GuJin_splitTextDic2.Count = 0 Then
                If ConcentText.ColumnDetailsText.HoopingTexts.Count > 0 Then
                    GuJin_splitTextDic2.Add(SplitTypeEnum.NonSeparatorSplit, ConcentText.ColumnDetailsText.HoopingTexts)
                End If
            End If

            ' Aligns the steel and hooping key sets in the same way as the tendons, but only when
            ' the side with fewer keys has at least one. For example, steel {A, B} with hooping
            ' {NonSeparatorSplit} gives hooping keys A and B that share the single hooping list.
            If GJ_splitTextDic2.Count > GuJin_splitTextDic2.Count AndAlso GuJin_splitTextDic2.Count > 0 Then
                For Each t In GJ_splitTextDic2.Keys
                    If Not GuJin_splitTextDic2.ContainsKey(t) Then
                        GuJin_splitTextDic2.Add(t, GuJin_splitTextDic2.ElementAt(0).Value)
                    End If
                Next
            ElseIf GuJin_splitTextDic2.Count > GJ_splitTextDic2.Count AndAlso GJ_splitTextDic2.Count > 0 Then
                For Each t In GuJin_splitTextDic2.Keys
                    If Not GJ_splitTextDic2.ContainsKey(t) Then
                        GJ_splitTextDic2.Add(t, GJ_splitTextDic2.ElementAt(0).Value)
                    End If
                Next
            End If

            ' Creates one rebuilt annotation per steel key, holding that key's split steel list.
            If GJ_splitTextDic2.Count > 0 Then
                For Each t As SplitTypeEnum In GJ_splitTextDic2.Keys
                    If Not GJ_splitTextDic1.ContainsKey(t) Then
                        GJ_concentText1 = New ColumnDetailsConcentTextClass
                        GJ_concentText1.ColumnDetailsText.ZXSteelTexts = GJ_splitTextDic2(t)
                        GJ_splitTextDic1.Add(t, GJ_concentText1)
                    Else
                        GJ_splitTextDic1(t).ColumnDetailsText.ZXSteelTexts.AddRange(GJ_splitTextDic2(t))
                    End If
                Next
            End If

            ' Hooping for a key that already has a rebuilt annotation is appended to it. A key
            ' present in both sets therefore yields one annotation holding both steel and hooping.
            If GuJin_splitTextDic2.Count > 0 Then
                For Each t As SplitTypeEnum In GuJin_splitTextDic2.Keys
                    If Not GJ_splitTextDic1.ContainsKey(t) Then
                        GJ_concentText1 = New ColumnDetailsConcentTextClass
                        GJ_concentText1.ColumnDetailsText.HoopingTexts = GuJin_splitTextDic2(t)
                        GJ_splitTextDic1.Add(t, GJ_concentText1)
                    Else
                        GJ_splitTextDic1(t).ColumnDetailsText.HoopingTexts.AddRange(GuJin_splitTextDic2(t))
                    End If
                Next
            End If

            ' Every split annotation inherits the original's type and graphics list, and its size
            ' texts when it has any.
            For Each t As SplitTypeEnum In GJ_splitTextDic1.Keys
                If ConcentText.ColumnDetailsText.SizeTexts.Count > 0 Then
                    GJ_splitTextDic1(t).ColumnDetailsText.SizeTexts = ConcentText.ColumnDetailsText.SizeTexts
                End If
                GJ_splitTextDic1(t).type = ConcentText.type
                GJ_splitTextDic1(t).GraphyList = ConcentText.GraphyList
            Next
            BracketSplitConcentTextList.Add(GJ_splitTextDic1)
        Next

        '遍历所有分割的集中标注
        For Each t In textNameObjDic.Keys
            ' Builds one new group per name text. A split key with two name texts therefore yields
            ' two groups that receive the same steel, hooping and level texts.
            For Each text As GraphyTableClass In textNameObjDic(t)
                Dim newPoleData As New PoleDataGroupClass

                ' The pole object and the rebar graphics are shared with the source group and are
                ' not split.
                newPoleData.PoleObj = PoleDataGroup.PoleObj
                newPoleData.ColumnDetailsData.ColumnDetailsRebarGraphy = PoleDataGroup.ColumnDetailsData.ColumnDetailsRebarGraphy
                newPoleData.ColumnDetailsData.ColumnDetailsPosText.NameTexts.Add(text)
                newPoleData.ColumnDetailsData.ColumnDetailsPosText.SizeTexts = PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.SizeTexts
                Dim objs As List(Of GraphyTableClass) = Nothing
                ' Level texts follow a fallback chain that most lists below reuse: first the entry
                ' for the same split key, then the NonSeparatorSplit entry, and last all level
                ' texts of the source group.
                If textLevelObjDic.TryGetValue(t, objs) Then
                    newPoleData.ColumnDetailsData.ColumnDetailsPosText.LevelTexts.AddRange(objs)
                Else
                    If textLevelObjDic.ContainsKey(SplitTypeEnum.NonSeparatorSplit) = True Then
                        newPoleData.ColumnDetailsData.ColumnDetailsPosText.LevelTexts.AddRange(textLevelObjDic(SplitTypeEnum.NonSeparatorSplit))
                    Else
                        If PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.LevelTexts.Count > 0 Then
                            newPoleData.ColumnDetailsData.ColumnDetailsPosText.LevelTexts.AddRange(PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.LevelTexts)
                        End If
                    End If
                End If

                ' Steel texts use the same chain. After the tendon step, the source ZXSteelTexts
                ' holds either all of the tendons or none of them.
                If GJ_splitTextDic.TryGetValue(t, objs) Then
                    newPoleData.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(objs)
                Else
                    If GJ_splitTextDic.ContainsKey(SplitTypeEnum.NonSeparatorSplit) = True Then
                        newPoleData.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(GJ_splitTextDic(SplitTypeEnum.NonSeparatorSplit))
                    Else
                        If PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.Count > 0 Then
                            newPoleData.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts)
                        End If
                    End If
                End If

                ' Hooping has an extra rule when it splits into exactly as many keys as the names.
                ' If every hooping key is also a name key, the sets are equal and each group takes
                ' its own key's hooping. Otherwise each group takes all of the source hooping, so
                ' names {A} with hooping {B} give the A group everything.
                If GuJin_splitTextDic.Count = textNameObjDic.Count Then
                    Dim isAllKeysMatched = IIf(GuJin_splitTextDic.Where(Function(x) textNameObjDic.ContainsKey(x.Key)).Count = textNameObjDic.Count, True, False)
                    If isAllKeysMatched Then
                        If GuJin_splitTextDic.TryGetValue(t, objs) Then
                            newPoleData.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.AddRange(objs)
                        End If
                    Else
                        newPoleData.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.AddRange(PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts)
                    End If
                Else
                    ' When the number of keys differs, the usual chain applies; for example, a
                    ' single NonSeparatorSplit hooping list is given whole to every group.
                    If GuJin_splitTextDic.TryGetValue(t, objs) Then
                        newPoleData.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.AddRange(objs)
                    Else
                        If GuJin_splitTextDic.ContainsKey(SplitTypeEnum.NonSeparatorSplit) = True Then
                            newPoleData.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.AddRange(GuJin_splitTextDic(SplitTypeEnum.NonSeparatorSplit))
                        Else
                            If PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.Count > 0 Then
                                newPoleData.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.AddRange(PoleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts)
                            End If
                        End If
                    End If
                End If

                '添加和起始钢筋或者末端钢筋一样数量的加强筋
                If twoDirectionSteelCentralTendon_splitTextDic.Count > 0 Then
                    ' Tendons are added from the matching key or from NonSeparatorSplit only, with
                    ' no fallback to the source lists. Both tendon dictionaries are empty when the
                    ' tendons went back among the ordinary steel texts.
                    If twoDirectionSteelCentralTendon_splitTextDic.TryGetValue(t, objs) Then
                        newPoleData.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(objs)
                    Else
                        If twoDirectionSteelCentralTendon_splitTextDic.ContainsKey(SplitTypeEnum.NonSeparatorSplit) = True Then
                            newPoleData.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(twoDirectionSteelCentralTendon_splitTextDic(SplitTypeEnum.NonSeparatorSplit))
                        End If
                    End If
                End If
                '添加末端钢筋加强筋
                If oneDirectionSteelCentralTendon_splitTextDic.Count > 0 Then
                    If oneDirectionSteelCentralTendon_splitTextDic.TryGetValue(t, objs) Then
                        newPoleData.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(objs)
                    Else
                        If oneDirectionSteelCentralTendon_splitTextDic.ContainsKey(SplitTypeEnum.NonSeparatorSplit) = True Then
                            newPoleData.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(oneDirectionSteelCentralTendon_splitTextDic(SplitTypeEnum.NonSeparatorSplit))
                        End If
                    End If
                End If

                ' Kernel hooping follows the same rule as the tendons and is appended after the
                ' ordinary hooping.
                If KGJ_splitTextDic.Count > 0 Then
                    If KGJ_splitTextDic.TryGetValue(t, objs) Then
                        newPoleData.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.AddRange(objs)
                    Else
                        If KGJ_splitTextDic.ContainsKey(SplitTypeEnum.NonSeparatorSplit) = True Then
                            newPoleData.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.AddRange(KGJ_splitTextDic(SplitTypeEnum.NonSeparatorSplit))
                        End If
                    End If
                End If

                ' Each concentrated annotation contributes its rebuilt piece for this key, else
                ' its NonSeparatorSplit piece, and otherwise nothing.
                For Each concentTextDic In BracketSplitConcentTextList
                    Dim GJ_concentText1 As ColumnDetailsConcentTextClass = Nothing
                    If concentTextDic.TryGetValue(t, GJ_concentText1) Then
                        newPoleData.ColumnDetailsData.ColumnDetailsConcentTextList.Add(GJ_concentText1)
                    Else
                        If concentTextDic.TryGetValue(SplitTypeEnum.NonSeparatorSplit, GJ_concentText1) Then
                            newPoleData.ColumnDetailsData.ColumnDetailsConcentTextList.Add(GJ_concentText1)
                        End If
                    End If
                Next
                newPoleDataGroups.Add(newPoleData)
            Next
        Next
    End Sub

    ''' <summary>
    ''' 添加不和括号分割相关的字符，比方层高字符或者截面字符
    ''' </summary>
    ''' <param name="newPoleDataGroups">拆分后的钢筋数据</param>
    ''' <param name="bzTextList">需要添加的字符数据</param>
    ''' <param name="type">字符属性 2.钢筋 3.箍筋 4.层高 5.截面</param>
    ''' <param name="minLenType">比较距离类型 1.名称字符 2.层高字符</param>
    Private Sub AddBzData(newPoleDataGroups As List(Of PoleDataGroupClass), bzTextList As List(Of GraphyTableClass), type As Integer, Optional minLenType As Integer = 1)
        '遍历所有不需要拆分的数据
        For i = bzTextList.Count - 1 To 0 Step -1
            ' Walks backwards because each placed text is removed from bzTextList. Texts that
            ' cannot be placed stay in the list for the caller.
            Dim text_graphy As GraphyTableClass = bzTextList(i)
            ' The text and each reference text are turned into graphics so that their shortest
            ' distance can be measured.
            Dim text As GraphicsBlock = CADCommTextClass.GetGraphyByText(text_graphy.obj)

            ' Searches every group for the single reference text nearest to this text. minLenType
            ' 1 compares against name texts and 2 against level texts; any other value leaves the
            ' reference list empty, so the text is not placed.
            Dim minLen = Double.MaxValue
            Dim minIndex As Integer = -1
            For j = 0 To newPoleDataGroups.Count - 1
                Dim PoleData = newPoleDataGroups(j)
                Dim nameTexts As List(Of GraphyTableClass) = New List(Of GraphyTableClass)

                If minLenType = 1 Then
                    nameTexts = PoleData.ColumnDetailsData.ColumnDetailsPosText.NameTexts
                ElseIf minLenType = 2 Then
                    nameTexts = PoleData.ColumnDetailsData.ColumnDetailsPosText.LevelTexts
                End If
                For Each nameText In nameTexts
                    If nameText Is Nothing Then Continue For
                    Dim nameGraphy = CADCommTextClass.GetGraphyByText(nameText.obj)
                    Dim len = CADCommGraphyClass.GraphyToGraphyMinDistance(text, nameGraphy)
                    ' Only strictly larger distances are skipped, so a tie goes to the later
                    ' reference text. For example, a distance of 3 to group 0 and a distance of 3
                    ' to group 2 pick group 2.
                    If len > minLen Then
                        Continue For
                    End If
                    minLen = len
                    minIndex = j
                Next
            Next

            ' No group had a reference text of the chosen kind, so the text stays in bzTextList.
            If minIndex = -1 Then
                Continue For
            End If
            ' A type outside 2 to 5 attaches the text to no list, yet the text is still removed
            ' from bzTextList below.
            If type = 2 Then
                newPoleDataGroups(minIndex).ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.Add(text_graphy)
            ElseIf type = 3 Then
                newPoleDataGroups(minIndex).ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.Add(text_graphy)
            ElseIf type = 4 Then
                newPoleDataGroups(minIndex).ColumnDetailsData.ColumnDetailsPosText.LevelTexts.Add(text_graphy)
            ElseIf type = 5 Then
                newPoleDataGroups(minIndex).ColumnDetailsData.ColumnDetailsPosText.SizeTexts.Add(text_graphy)
            End If

            bzTextList.RemoveAt(i)
        Next
    End Sub

End Class
