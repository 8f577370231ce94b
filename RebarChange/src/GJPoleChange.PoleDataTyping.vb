' Sorts the text and linework found around each pole in a drawing into typed groups for rebar
' data. GetNonNameGraphicsGroup assigns each graphics group to the first pole it touches and files
' that group's texts by NameTypeEnum into a ColumnDetailsConcentTextClass on the pole. It also
' moves texts that cross the pole's table lines into bzTextList. SetCentralTendon takes, for PA3
' poles, the nearest crossed 內部筋 texts from such a list and tags them CentralTendon.
' SetPoleDataType then merges names and sizes into each pole's position data, marks every group as
' in-situ or concentrate, and splits hooping texts that carry a braced segment.
Imports System.Text.RegularExpressions
Imports CadLib
Imports GraphicsMathLib
Imports CADLib.CADGeoLib.CADCommClass
Imports CADLib.CADGeoLib.CADComponentClass
Imports CADLib.CADGeoLib.CADCommClass.CADTextCommClass
Imports CADLib.CadGraphy.CADGraphyCommClass
Imports CADLib.CadGraphy.CADInterFace
Imports CADLib.CadGraphy.CADLayerClass
Imports CADLib.CadGraphy.CADLineClass
Imports CADLib.CadGraphy.CADTextClass
Imports CADLib.CadGraphy.CADUnionClass
Imports CADLib.Command
Imports CADLib.DataType
Imports CADLib.DataType.CADStructTypes
Imports CADLib.DataType.CADStructTypes.BasePointStruct
Imports CADLib.DataType.CADStructTypes.GraphicsData
Imports GraphicsMathLib.SameGraphyClass
Imports CxFormCommon.CxFmFunc

Partial Public Class GJPoleChange

    ''' <summary>
    ''' Moves qualifying 內部筋 texts out of bzTextList into the pole's position ZXSteelTexts as
    ''' CentralTendon entries. The list is passed ByRef and shrinks by the picked entries, so later
    ''' passes and later callers see only what is left.
    ''' </summary>
    Private Sub SetCentralTendon(ByVal poleDataGroup As PoleDataGroupClass, ByVal nameTextList As List(Of GraphyTableClass), ByRef bzTextList As List(Of TextObjectBlock))
        If GetJMType(poleDataGroup.PoleObj) = "PA3" Then
            Dim centralTendonList As New List(Of GraphyTableClass)
            Dim newPolyLine As GraphicsBlock = poleDataGroup.PoleObj
            ' Only the number of texts that TextProcessMode yields from the name texts is used: it
            ' sets how many selection passes run. For example, two resulting texts give two
            ' passes, and each pass can take up to two texts.
            Dim bookCaseDic = TextProcessMode(nameTextList, 1)
            Dim bookCaseTextList As New List(Of GraphyTableClass)
            For Each values In bookCaseDic.Values
                bookCaseTextList.AddRange(values)
            Next


            For k = 0 To bookCaseTextList.Count - 1
                ' The containment test below uses newPolyLine, which starts as the pole outline
                ' and is handed to GetExtenGraphy with a 350 extension, rather than PoleObj
                ' itself.
                LayerObjectClass.GetExtenGraphy(poleDataGroup.PoleObj, 350, newPolyLine, False)
                ' Each dictionary holds at most one entry, mapping a text angle to the smallest
                ' distance seen so far for that angle. The second one is for a second, distinct
                ' angle, so one pass can pick one text per direction.
                Dim crossDisRebarDic As New Dictionary(Of Double, Double)
                Dim crossDisRebarDic2 As New Dictionary(Of Double, Double)

                Dim minCrossRebarIndex As Integer = -1
                Dim minCrossRebarIndex2 As Integer = -1
                ' Walks backwards over bzTextList. Indexes are only recorded here and entries are
                ' removed after the loop, so the recorded indexes stay valid until removal.
                For i = bzTextList.Count - 1 To 0 Step -1
                    Dim tempText As TextObjectBlock = bzTextList(i)

                    '筛选名称文本 
                    If RebarCommClass.GetnameType(tempText.TextStr) <> NameTypeEnum.內部筋 Then
                        Continue For
                    End If

                    '筛选文本有无线穿过
                    Dim isCross As Boolean = False
                    ' A text counts as crossed when the perpendicular foot from its midpoint lies
                    ' on one of the pole union's member lines and that line runs at the text's
                    ' angle within a tolerance of 1.
                    For Each tempGraphy As GraphicsBlock In CType(poleDataGroup.PoleObj, UnionBlock).data
                        Dim BegPoint As New PointDouble, EndPoint As New PointDouble
                        tempGraphy.GetBegEndPoint(BegPoint, EndPoint)

                        Dim textMiddlePoint As PointDouble = CADCommTextClass.GetTextMidPt(tempText)
                        Dim pointMid As PointDouble = ComponentMath.NormalLineInterSect(textMiddlePoint, BegPoint, EndPoint)
                        If ComponentMath.IsBreakLine(BegPoint, EndPoint, pointMid) = False Then Continue For
                        Dim tempAngle As Double = ComponentMath.GetLineAngle(BegPoint, EndPoint)


                        If CADComponentMath.IsSameAngle(tempAngle, tempText.Angle, 1) Then
                            isCross = True
                            Exit For
                        End If
                    Next
                    If isCross = False Then
                        Continue For
                    End If

                    '筛选是否在里面
                    Dim nameTextGraphy As GraphicsBlock = CADCommTextClass.GetGraphyByText(tempText)
                    Dim nameTextPoint As New PointDouble(tempText.X, tempText.Y)
                    ' The text must overlap the extended outline or have its insertion point
                    ' inside it. A crossed text lying farther out is ignored.
                    If CADCommGraphyClass.TowGrapsIsIntersect(newPolyLine, nameTextGraphy) = False AndAlso OverlayClass.IsPointInGraphy(newPolyLine, nameTextPoint) = False Then
                        Continue For
                    End If

                    ' Assigning the Double angle to an Integer rounds it, so angles such as 89.6
                    ' and 90.4 both become key 90.
                    Dim tempAngleInt As Integer = tempText.Angle
                    ' The first qualifying text fixes the first angle group. The first later text
                    ' whose angle differs by more than tolerance 2 fixes the second group. After
                    ' that, a text matching either group replaces that group's pick only when it
                    ' is strictly nearer to PoleObj, so on equal distances the earlier-visited,
                    ' higher-index text is kept.
                    If crossDisRebarDic.Count = 0 Then
                        Dim dis As Double = CADCommGraphyClass.GraphyToGraphyMinDistance(poleDataGroup.PoleObj, nameTextGraphy)
                        crossDisRebarDic.Add(tempAngleInt, dis)
                        minCrossRebarIndex = i
                    ElseIf crossDisRebarDic2.Count = 0 AndAlso
                        CADComponentMath.IsSameAngle(crossDisRebarDic.ElementAt(0).Key, tempAngleInt, 2) = False Then
                        Dim dis As Double = CADCommGraphyClass.GraphyToGraphyMinDistance(poleDataGroup.PoleObj, nameTextGraphy)
                        crossDisRebarDic2.Add(tempAngleInt, dis)
                        minCrossRebarIndex2 = i
                    Else
                        '筛选文本角度相同 且与poleDataGroup.PoleObj距离更小的
                        If CADComponentMath.IsSameAngle(crossDisRebarDic.ElementAt(0).Key, tempAngleInt, 2) Then
                            Dim dis As Double = CADCommGraphyClass.GraphyToGraphyMinDistance(poleDataGroup.PoleObj, nameTextGraphy)
                            If crossDisRebarDic.ElementAt(0).Value > dis Then
                                minCrossRebarIndex = i
                                crossDisRebarDic(crossDisRebarDic.ElementAt(0).Key) = dis
                            End If
                        ElseIf CADComponentMath.IsSameAngle(crossDisRebarDic2.ElementAt(0).Key, tempAngleInt, 2) Then
                            Dim dis As Double = CADCommGraphyClass.GraphyToGraphyMinDistance(poleDataGroup.PoleObj, nameTextGraphy)
                            If crossDisRebarDic2.ElementAt(0).Value > dis Then
                                minCrossRebarIndex2 = i
                                crossDisRebarDic2(crossDisRebarDic2.ElementAt(0).Key) = dis
                            End If
                        End If
                    End If
                Next

                ' Each pick is wrapped in a new table entry before its text is removed from
                ' bzTextList, so the entry no longer depends on the list position.
                If minCrossRebarIndex <> -1 Then
                    Dim minCrossRebarText = bzTextList(minCrossRebarIndex)
                    centralTendonList.Add(RebarCommClass.AddGraphyTable(minCrossRebarText))
                End If
                If minCrossRebarIndex2 <> -1 Then
                    Dim minCrossRebarText = bzTextList(minCrossRebarIndex2)
                    centralTendonList.Add(RebarCommClass.AddGraphyTable(minCrossRebarText))
                End If
                ' Removing the higher index first keeps the lower index pointing at the same text.
                ' With picks 5 and 2, index 5 goes first and then 2. Both indexes are equal only
                ' when both are -1, and then nothing is removed.
                If minCrossRebarIndex2 > minCrossRebarIndex Then
                    bzTextList.RemoveAt(minCrossRebarIndex2)
                    If minCrossRebarIndex <> -1 Then bzTextList.RemoveAt(minCrossRebarIndex)
                Else
                    If minCrossRebarIndex <> -1 Then bzTextList.RemoveAt(minCrossRebarIndex)
                    If minCrossRebarIndex2 <> -1 Then bzTextList.RemoveAt(minCrossRebarIndex2)
                End If
            Next
            ' All entries gathered over all passes are tagged CentralTendon together and then
            ' appended to the pole's position steel texts. SetPoleDataType later leaves this tag
            ' in place.
            If centralTendonList.Count > 0 Then
                For Each tableText In centralTendonList
                    Dim angle As Integer = CType(tableText.obj, TextObjectBlock).Angle
                    tableText.type = DataTypeEnum.CentralTendon
                Next
                poleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts.AddRange(centralTendonList)
            End If
        End If
    End Sub

    ''' <summary>
    ''' For every pole, fills in the position name and size texts from its concentrate groups and
    ''' classifies each group as in-situ or concentrate. It then retypes the position texts and
    ''' splits braced hooping texts, so ColumnDetailsConcentTextList must already be filled by
    ''' GetNonNameGraphicsGroup.
    ''' </summary>
    Private Sub SetPoleDataType(ByVal PoleDataGroupList As List(Of PoleDataGroupClass))
        For Each poleDataGroup In PoleDataGroupList
            Dim posColumnDetailsData As ColumnDetailsDataClass = poleDataGroup.ColumnDetailsData '施工
            Dim posRebarTextList As List(Of GraphyTableClass) = poleDataGroup.ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys '施工

            Dim textList As New List(Of GraphyTableClass)
            Dim ConcentTextList = poleDataGroup.ColumnDetailsData.ColumnDetailsConcentTextList

            ' When position names already exist, a group's name is added only if it matches none
            ' of them. It is compared whole with IsSameName and also per text produced by
            ' TextProcessMode.
            If posColumnDetailsData.ColumnDetailsPosText.NameTexts.Count > 0 Then
                For Each groupText In ConcentTextList
                    For Each nameText In groupText.ColumnDetailsText.NameTexts
                        Dim isSame As Boolean = False
                        For Each tempNameText In posColumnDetailsData.ColumnDetailsPosText.NameTexts
                            If IsSameName(CType(nameText.obj, TextObjectBlock).TextStr, CType(tempNameText.obj, TextObjectBlock).TextStr) Then
                                isSame = True
                            Else
                                Dim textNameDic = TextProcessMode(New List(Of GraphyTableClass) From {nameText}, 1)
                                For Each textList2 In textNameDic.Values
                                    For Each textGrapghyTable In textList2
                                        If IsSameName(CType(tempNameText.obj, TextObjectBlock).TextStr, CType(textGrapghyTable.obj, TextObjectBlock).TextStr) Then
                                            isSame = True
                                            Exit For
                                        End If
                                    Next
                                Next
                            End If
                        Next
                        If isSame = True Then
                            Continue For
                        Else
                            ' Added names join the list that later group names are compared
                            ' against, so a name repeated across several groups is added once.
                            posColumnDetailsData.ColumnDetailsPosText.NameTexts.Add(nameText)
                        End If
                    Next
                Next
            ElseIf posColumnDetailsData.ColumnDetailsPosText.NameTexts.Count = 0 Then
                ' With no position names, every group's names are copied in without any duplicate
                ' check.
                For Each groupText In ConcentTextList
                    If groupText.ColumnDetailsText.NameTexts.Count > 0 Then
                        textList.AddRange(groupText.ColumnDetailsText.NameTexts)
                    End If
                Next
                posColumnDetailsData.ColumnDetailsPosText.NameTexts.AddRange(textList)
            End If
            If posColumnDetailsData.ColumnDetailsPosText.SizeTexts.Count = 0 Then
                ' textList may still hold the name texts gathered above. AddRange copied those
                ' into NameTexts, so clearing here leaves NameTexts unchanged. The list is new for
                ' each pole, so SizeTexts is never shared between poles.
                textList.Clear()
                For Each groupText In ConcentTextList
                    If groupText.ColumnDetailsText.SizeTexts.Count > 0 Then
                        textList.AddRange(groupText.ColumnDetailsText.SizeTexts)
                    End If
                Next
                posColumnDetailsData.ColumnDetailsPosText.SizeTexts = textList
            End If

            '找出图框最小的半径
            Dim minRadiu As Double = Double.MaxValue
            ' The smallest radius taken from the bounding boxes of the pole's steel graphics sets
            ' the reach of the hooping test below. With no steel graphics it stays at
            ' Double.MaxValue, and that test is skipped.
            For Each zxSteelGraphy In posRebarTextList
                Dim radius As Double = ComponentMath.GetRadiusByMbr(zxSteelGraphy.obj.DblMbr)
                If radius < minRadiu Then
                    minRadiu = radius
                End If
            Next


            For Each groupText In ConcentTextList
                ' Groups typed DetailGraphyLine keep their type and their texts' types, and are
                ' not reclassified here.
                If groupText.type = DataTypeEnum.DetailGraphyLine Then
                    '构造人工集中筋的时候已经处理过
                    Continue For
                End If

                ' A group is an in-situ candidate only when it has steel texts or hooping texts
                ' but not both. A group with both kinds, or with neither, goes straight to
                ' concentrate.
                Dim isSituLine As Boolean = False
                '第一步：首先筛选钢筋, 有名称，位置 且Groups不为空，如果有，则一定为现况钢筋
                If (groupText.ColumnDetailsText.ZXSteelTexts.Count > 0 AndAlso groupText.ColumnDetailsText.HoopingTexts.Count = 0) OrElse
                    (groupText.ColumnDetailsText.ZXSteelTexts.Count = 0 AndAlso groupText.ColumnDetailsText.HoopingTexts.Count > 0) Then
                    isSituLine = True
                End If
                If isSituLine = True Then
                    Dim isInPoint As Boolean = False

                    ' Steel-only groups are confirmed when a position steel graphic touches one of
                    ' the group's lines extended by 25.
                    If groupText.ColumnDetailsText.ZXSteelTexts.Count > 0 Then
                        '第二步：筛选名称文本是否有钢筋插入点在联合集中筋里面
                        '钢筋的交点在联合集中筋区域里面
                        For Each posSteelText In poleDataGroup.ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys
                            Dim isInGraphy As Boolean = False
                            For Each groupGraphy In groupText.GraphyList
                                Dim extenGraphy As GraphicsBlock = LayerObjectClass.GetExtendLineArc(groupGraphy, 25)
                                If CADCommGraphyClass.TowGrapsIsIntersect(posSteelText.obj, extenGraphy) = False Then
                                    Continue For
                                End If
                                isInGraphy = True
                                Exit For
                            Next
                            If isInGraphy = False Then
                                Continue For
                            End If
                            isInPoint = True
                            Exit For
                        Next

                        '现况集中筋与现况名称文本没有交点时，可能是联合集中筋, 可能现况集中筋的名称文本没有交点
                        If isInPoint = False Then
                            ' Fallback when no steel graphic touches the lines: the group lines
                            ' are merged, and only merged shapes passing IsJX or IsLX are tested
                            ' for a steel graphic's bounding-box centre lying inside them.
                            Dim UnionGraphys As Collection = CADCommGraphyClass.CreateUnionByObj(groupText.GraphyList, False)
                            If UnionGraphys IsNot Nothing AndAlso UnionGraphys.Count > 0 Then
                                For Each UnionGraphy As GraphicsBlock In UnionGraphys
                                    If IsJX(UnionGraphy) = False AndAlso IsLX(UnionGraphy) = False Then
                                        Continue For
                                    End If
                                    For Each posSteelText In poleDataGroup.ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys
                                        Dim pointPosRebarText As PointDouble = ComponentMath.GetOriginPtByMbr(posSteelText.obj.DblMbr)
                                        If OverlayClass.IsPointInGraphy(UnionGraphy, pointPosRebarText) = True Then
                                            isInPoint = True
                                            Exit For
                                        End If
                                    Next
                                    If isInPoint = True Then
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    End If

                    ' Because of the candidate rule, only hooping-only groups reach this step.
                    ' Each group line is extended by three times the smallest steel radius. For
                    ' example, a radius of 10 extends it by 30, and any hooping graphic touching
                    ' that extension confirms the group.
                    If isInPoint = False AndAlso groupText.ColumnDetailsText.HoopingTexts.Count > 0 AndAlso minRadiu < Double.MaxValue Then
                        '第四步，筛选有无箍筋交点在集中筋联合图元上面
                        For Each hoopingGraphy In poleDataGroup.ColumnDetailsData.ColumnDetailsRebarGraphy.HoopingGraphys
                            Dim extenLineArc As GraphicsBlock = Nothing
                            For Each tgraphy In groupText.GraphyList
                                extenLineArc = LayerObjectClass.GetExtendLineArc(tgraphy, minRadiu * 3)
                                If CADCommGraphyClass.TowGrapsIsIntersect(extenLineArc, hoopingGraphy.obj) = False Then
                                    Continue For
                                End If
                                isInPoint = True
                                Exit For
                            Next
                            If isInPoint Then
                                Exit For
                            End If
                        Next
                    End If

                    ' A candidate confirmed by none of the tests is demoted to concentrate.
                    If isInPoint = False Then
                        '不在现况集中筋里面
                        isSituLine = False
                    End If
                End If

                ' The group line type and the types of all its steel and hooping texts are set
                ' together, so a line and its texts always agree.
                If isSituLine = True Then
                    groupText.type = DataTypeEnum.InSituLine
                    For Each textZxText In groupText.ColumnDetailsText.ZXSteelTexts
                        textZxText.type = DataTypeEnum.InSituInformation
                    Next
                    For Each textHoopingText In groupText.ColumnDetailsText.HoopingTexts
                        textHoopingText.type = DataTypeEnum.InSituInformation
                    Next
                Else
                    groupText.type = DataTypeEnum.ConcentrateLine
                    For Each textZxText In groupText.ColumnDetailsText.ZXSteelTexts
                        textZxText.type = DataTypeEnum.ConcentrateInformation
                    Next
                    For Each textHoopingText In groupText.ColumnDetailsText.HoopingTexts
                        textHoopingText.type = DataTypeEnum.ConcentrateInformation
                    Next
                End If
            Next

            '对中心集中筋进行修改
            For Each posZXteelText In poleDataGroup.ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts
                ' Every position steel text becomes concentrate information except those tagged
                ' CentralTendon by SetCentralTendon.
                If posZXteelText.type = DataTypeEnum.CentralTendon Then
                    Continue For
                Else
                    posZXteelText.type = DataTypeEnum.ConcentrateInformation
                End If
            Next

            '对核筋集中筋进行修改
            For Each posHoopingText In poleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts
                ' Position hooping texts are all set to concentrate information before the split
                ' below, which may then retag some of them as kernelHooping.
                posHoopingText.type = DataTypeEnum.ConcentrateInformation
            Next

            ' Lazy match of one brace-delimited segment, braces included. On "X{Y}Z", Replace
            ' removes every such segment and leaves "XZ", while Match returns the first segment,
            ' "{Y}".
            Dim hoopingRegular As New System.Text.RegularExpressions.Regex("\{(.*?)\}")
            For Each groupText In ConcentTextList
                If groupText.ColumnDetailsText.HoopingTexts.Count = 0 Then Continue For
                ' Only texts in concentrate groups are split. In-situ groups keep their hooping
                ' texts whole.
                If groupText.type <> DataTypeEnum.ConcentrateLine Then Continue For
                ' Walks backwards because entries are removed at k and new ones appended. Appended
                ' entries sit beyond the starting bound, so they are never revisited.
                For k = groupText.ColumnDetailsText.HoopingTexts.Count - 1 To 0 Step -1
                    Dim hoopingText As GraphyTableClass = groupText.ColumnDetailsText.HoopingTexts(k)
                    Dim oldTextStr As String = CType(hoopingText.obj, TextObjectBlock).TextStr
                    '里面是否有核筋并且不在（）里面，那么此集中筋可以拆分两个集中筋
                    If oldTextStr.Contains(NewKeyWordDic(KeyWordType.核筋A)) = False AndAlso oldTextStr.Contains(NewKeyWordDic(KeyWordType.核筋B)) = False Then
                        Continue For
                    End If
                    ' preText keeps the text outside the braces, and heJinText keeps the first
                    ' braced segment. These become the two parts of a split.
                    Dim preText As String = hoopingRegular.Replace(oldTextStr, "")
                    Dim heJinText As String = hoopingRegular.Match(oldTextStr).Value

                    ' When the braced part matches regularHGJ, the original entry is replaced by
                    ' two entries built from it. The braced part is tagged kernelHooping, and the
                    ' remainder keeps whatever type NewGraphyTableClass gives it.
                    If RebarCommClass.regularHGJ.IsMatch(heJinText) Then
                        groupText.ColumnDetailsText.HoopingTexts.RemoveAt(k)

                        Dim heJinGraphyTable As GraphyTableClass = RebarCommClass.NewGraphyTableClass(hoopingText, heJinText)
                        heJinGraphyTable.type = DataTypeEnum.kernelHooping
                        groupText.ColumnDetailsText.HoopingTexts.Add(heJinGraphyTable)

                        Dim preGraphyTable As GraphyTableClass = RebarCommClass.NewGraphyTableClass(hoopingText, preText)
                        groupText.ColumnDetailsText.HoopingTexts.Add(preGraphyTable)
                    Else
                        ' A text with the keyword whose braced part does not match regularHGJ is
                        ' kept whole and tagged kernelHooping.
                        hoopingText.type = DataTypeEnum.kernelHooping
                    End If
                Next
            Next

            ' Applies the same split to the pole's position hooping texts. Here there is no
            ' group-type filter, so every position hooping text with the keyword is considered.
            For k = poleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.Count - 1 To 0 Step -1
                Dim hoopingText As GraphyTableClass = poleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts(k)
                Dim oldTextStr As String = CType(hoopingText.obj, TextObjectBlock).TextStr

                '里面是否有核筋并且不在（）里面，那么此集中筋可以拆分两个集中筋
                If CType(hoopingText.obj, TextObjectBlock).TextStr.Contains(NewKeyWordDic(KeyWordType.核筋A)) = False AndAlso CType(hoopingText.obj, TextObjectBlock).TextStr.Contains(NewKeyWordDic(KeyWordType.核筋B)) = False Then
                    Continue For
                End If
                Dim preText As String = hoopingRegular.Replace(oldTextStr, "")
                Dim heJinText As String = hoopingRegular.Match(oldTextStr).Value
                If RebarCommClass.regularHGJ.IsMatch(heJinText) Then
                    poleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.RemoveAt(k)

                    Dim heJinGraphyTable As GraphyTableClass = RebarCommClass.NewGraphyTableClass(hoopingText, heJinText)
                    heJinGraphyTable.type = DataTypeEnum.kernelHooping
                    poleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.Add(heJinGraphyTable)

                    Dim preGraphyTable As GraphyTableClass = RebarCommClass.NewGraphyTableClass(hoopingText, preText)
                    poleDataGroup.ColumnDetailsData.ColumnDetailsPosText.HoopingTexts.Add(preGraphyTable)
                Else
                    hoopingText.type = DataTypeEnum.kernelHooping
                End If
            Next

        Next
    End Sub

    ''' <summary>
    ''' Attaches each unnamed graphics group to the first pole in list order that it reaches,
    ''' building a concentrate-text group from its texts. Each assigned group is removed from
    ''' graphicsGroupList, so only unmatched groups remain there afterwards.
    ''' </summary>
    Private Sub GetNonNameGraphicsGroup(ByVal PoleDataGroupList As List(Of PoleDataGroupClass), ByVal graphicsGroupList As List(Of UnionGraphyClass.GraphicsGroupClass))
        ' bzTextList is emptied here and refilled only with texts this method diverts across pole
        ' table lines.
        bzTextList.Clear()

        ' Backwards, because a matched group is removed at index j.
        For j = graphicsGroupList.Count - 1 To 0 Step -1
            Dim graphicsGroup = graphicsGroupList(j)
            Dim xList As New List(Of GraphicsBlock)
            Dim posGraphyList As New List(Of GraphicsBlock)
            '获取最外层的十字线
            CADCommGraphyClass.GetMaxClose(graphicsGroup.GraphyObjs, posGraphyList)
            ' Among the outermost closed shapes of the group, only those passing IsJX are kept, as
            ' a second way to match a pole.
            If posGraphyList IsNot Nothing AndAlso posGraphyList.Count > 0 Then
                For Each tempGraphy In posGraphyList
                    If IsJX(tempGraphy) = False Then Continue For
                    xList.Add(tempGraphy)
                Next

            End If
            Dim extendGraphyList As New List(Of GraphicsBlock)
            For Each gra In graphicsGroup.GraphyObjs
                ' Each group line is extended by 50 so that leader lines stopping short of the
                ' pole outline still intersect it.
                Dim extendLineArc As GraphicsBlock = GraphicsMathLib.LayerObjectClass.GetExtendLineArc(gra, 50)
                extendGraphyList.Add(extendLineArc)
            Next
            ' A pole matches when any extended line crosses its outline. Failing that, it matches
            ' when one of the IsJX shapes passes IsAreaFullContain against the pole outline.
            For Each groupPoleData In PoleDataGroupList
                Dim tableUnion As GraphicsBlock = groupPoleData.PoleObj
                Dim isCorrect As Boolean = False
                For Each extendGraphy In extendGraphyList
                    If CADCommGraphyClass.TowGrapsIsIntersect(tableUnion, extendGraphy) Then
                        isCorrect = True
                        Exit For
                    End If
                Next
                If isCorrect = False Then


                    If xList.Count > 0 Then
                        For Each xGraphy In xList
                            If LayerObjectClass.IsAreaFullContain(xGraphy, tableUnion) Then
                                isCorrect = True
                                Exit For
                            End If
                        Next
                    End If

                End If
                If isCorrect = False Then Continue For
                Dim cDConcentTextClass As New ColumnDetailsConcentTextClass
                cDConcentTextClass.GraphyList = graphicsGroup.GraphyObjs

                ' Backwards, because diverted texts are removed from the group's TextList at k.
                For k = graphicsGroup.TextList.Count - 1 To 0 Step -1
                    Dim textObj As TextObjectBlock = graphicsGroup.TextList(k)
                    Dim textGraphy As UnionBlock = CType(CADCommTextClass.GetGraphyByText(textObj), UnionBlock)
                    Dim textPoint As PointDouble = ComponentMath.GetOriginPtByMbr(textGraphy.DblMbr)
                    ' Only applies when the pole has a table-line union with four members: a
                    ' segment from the text's box centre to the midpoint of the first extended
                    ' group line is tested against members 3 and 4.
                    If groupPoleData.tableLineGroupObj IsNot Nothing AndAlso CType(groupPoleData.tableLineGroupObj, UnionBlock).data.Count = 4 Then
                        Dim extendedgeLine As PointDouble = ComponentMath.GetLineArcMiddlePoint(extendGraphyList(0))
                        Dim textGraphy2 As GraphicsBlock = LayerObjectClass.ConstructGraphy(textPoint, extendedgeLine)
                        Dim checkLine1 As GraphicsBlock = CType(CType(groupPoleData.tableLineGroupObj, UnionBlock).data(3), GraphicsBlock)
                        Dim checkLine2 As GraphicsBlock = CType(CType(groupPoleData.tableLineGroupObj, UnionBlock).data(4), GraphicsBlock)

                        If CADCommGraphyClass.TowGrapsIsIntersect(checkLine1, textGraphy2) OrElse CADCommGraphyClass.TowGrapsIsIntersect(checkLine2, textGraphy2) Then
                            ' A text whose segment crosses either table line goes to bzTextList
                            ' instead of the group and is not classified below.
                            bzTextList.Add(textObj)
                            graphicsGroup.TextList.RemoveAt(k)
                            Continue For
                        End If
                    End If
                    ' Texts whose name type is not one of the five handled here get no table entry
                    ' and stay in the group's TextList.
                    Dim textType = RebarCommClass.GetnameType(textObj.TextStr)
                    If textType = NameTypeEnum.截面尺寸 Then
                        cDConcentTextClass.ColumnDetailsText.SizeTexts.Add(RebarCommClass.AddGraphyTable(textObj))
                    ElseIf textType = NameTypeEnum.內部筋 Then
                        cDConcentTextClass.ColumnDetailsText.ZXSteelTexts.Add(RebarCommClass.AddGraphyTable(textObj))
                    ElseIf textType = NameTypeEnum.核筋 Then
                        cDConcentTextClass.ColumnDetailsText.HoopingTexts.Add(RebarCommClass.AddGraphyTable(textObj))
                    ElseIf textType = NameTypeEnum.標高 Then
                        cDConcentTextClass.ColumnDetailsText.LevelTexts.Add(RebarCommClass.AddGraphyTable(textObj))
                    ElseIf textType = NameTypeEnum.桿名 Then
                        cDConcentTextClass.ColumnDetailsText.NameTexts.Add(RebarCommClass.AddGraphyTable(textObj))
                    End If
                Next
                ' The new concentrate group is attached to this pole only. The graphics group is
                ' then dropped from the input list, and the search stops, so no second pole can
                ' claim it.
                groupPoleData.ColumnDetailsData.ColumnDetailsConcentTextList.Add(cDConcentTextClass)
                graphicsGroupList.RemoveAt(j)
                Exit For
            Next
        Next

    End Sub
End Class
