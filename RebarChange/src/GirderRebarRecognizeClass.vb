' Recognises girder reinforcement annotations in a drawing and attaches their strings to girder
' data. RebarRecognizeMain runs a fixed pipeline over the state that Init stores in the fields. It
' can clip lines to a single girder, then normalises and filters texts and groups texts with lines
' into annotation groups. It then matches concentrated annotations to whole girders, shares them
' between same-name girders, and matches positional annotations to individual girder segments.
' Girder outlines sit in a quadtree keyed by curEleId beside a dictionary with the same keys, and
' girderIdList records which girders received a concentrated annotation; only those girders are
' returned. Init must be called before RebarRecognizeMain, and a run removes items from the
' caller's text list.
Imports System.Text.RegularExpressions
Imports CadLib
Imports GraphicsMathLib

Public Class GirderRebarRecognizeClass
    ''' <summary>
    ''' 桩号的正则
    ''' </summary>
    Dim GirderNameRegex As New Regex("桩号\s*=\s*\s*\w+")
    ''' <summary>
    ''' Longitudinal-bar test, anchored at both ends: a count, one character from the bracketed
    ''' symbol set, and a diameter, e.g. "4Φ25". Text with anything around it, such as "4Φ25;2Φ20",
    ''' does not match, so IsVerticalGJ and MatchText reject it.
    ''' </summary>
    Dim regularVGJ As Regex = New Regex("^\d+[Φ  ⌀Ф]\d+$")
    ''' <summary>
    ''' Hoop-bar test with three anchored alternatives: symbol, diameter, optional spaces, @ and
    ''' spacing ("Φ10@150"); a bracketed count, symbol and diameter ("(4Φ10)"); or symbol and
    ''' diameter alone ("Φ10").
    ''' </summary>
    Dim regularHGJ As Regex = New Regex("^[Φ  ⌀Ф]\d+\s*@\d+$|^[(]\d+[Φ  ⌀Ф]\d+[)]$|^[Φ  ⌀Ф]\d+$")
    ''' <summary>
    ''' Waist-bar test. The last alternative, ^N\d+, has no end anchor, so any text that begins with
    ''' N and a digit matches, which already covers the four separator forms before it; "N4" and
    ''' "N4Φ12" both match.
    ''' </summary>
    Dim regularYaoJin As Regex = New Regex("^N\d+,Φ\d+$|^N\d+，Φ\d+$|^N\d+:Φ\d+$|^N\d+：Φ\d+$|^N\d+")
    ''' <summary>
    ''' Unanchored section-size pattern such as "300*600"; IsSameName deletes every occurrence
    ''' before comparing names.
    ''' </summary>
    Dim regexSize As Regex = New Regex("\d+\s*[*]\s*\d+")

    ''' <summary>
    ''' 尺寸标注正则
    ''' </summary>
    Dim regularSize As Regex = New Regex("d?\d+\s*[|]?\s*[*]\s*d?\s*\d+\s*([*]\s*d?\s*\d+)?")
    ''' <summary>
    ''' Used only in IsSameName: a name is cut before its first ⌀ only when one of these three
    ''' matches it and it contains ⌀.
    ''' </summary>
    Dim regex1 As New Regex(""), regex2 As New Regex(""), regex3 As New Regex("") '承台钢筋的正则
    ''' <summary>
    ''' Replaced during GroupRebarData by the groups from its first grouping pass; BzLineFindGirder
    ''' removes each group it matches, so after a run the list holds the groups left unmatched.
    ''' </summary>
    Public nameBzInfoList As New List(Of AnnotationInfo)
    ''' <summary>
    ''' Filled from the second grouping pass; PosBzLineFindGirder removes each group it attaches to
    ''' a girder segment.
    ''' </summary>
    Public nonNameBzInfoList As New List(Of AnnotationInfo)
    ''' <summary>
    ''' Text clusters without lines that hold at least one longitudinal, hoop or waist text;
    ''' PosBzFindGirder consumes their texts and GetGirderPosRebarData removes a cluster once it
    ''' reports a single match.
    ''' </summary>
    Public posBzInfoList As New List(Of AnnotationInfo)

    ''' <summary>
    ''' Girders to annotate, set by Init; RebarRecognizeMain returns an empty list when it is empty
    ''' and clips lines only when it holds exactly one girder.
    ''' </summary>
    Dim GirderKsDataList As New List(Of GirderKsDataClass)
    ''' <summary>
    ''' Annotation texts shared with the caller and edited in place: MatchText removes texts that
    ''' fit no pattern, GroupRebarData takes out DK texts and then reuses the list as a bucket for
    ''' leftover texts between grouping passes.
    ''' </summary>
    Dim bzTextList As New List(Of TextObjectBlock)
    ''' <summary>
    ''' Annotation lines; in the single-girder case GetIntersecBzLine clears this list and refills
    ''' it with the lines that reach the girder.
    ''' </summary>
    Dim bzLineList As New List(Of GraphicsBlock)
    ''' <summary>
    ''' When set, JudgeRebarType inverts its side test and BzLineFindGirder swaps the upper and
    ''' lower longitudinal strings of each concentrated annotation.
    ''' </summary>
    Dim isJCL As Boolean
    ''' <summary>
    ''' Maps a replacement key to lists of strings; Replaced_Rebar rewrites each listed string in a
    ''' text to the first character of its key.
    ''' </summary>
    Dim keyStrDic As New Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' Creates an empty recogniser; without Init, RebarRecognizeMain returns an empty list because
    ''' GirderKsDataList starts empty.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Stores the caller's lists and dictionary themselves, not copies, so later removals from
    ''' bzTextList and bzLineList change the caller's lists too; nothing else is reset, so the
    ''' public annotation lists keep their values until the next run.
    ''' </summary>
    Public Sub Init(ByVal bzTextList As List(Of TextObjectBlock), ByVal bzLineList As List(Of GraphicsBlock), ByVal GirderKsDataList As List(Of GirderKsDataClass), ByVal keyStrDic As Dictionary(Of String, List(Of String)), ByVal isJCL As Boolean)
        Me.bzTextList = bzTextList
        Me.bzLineList = bzLineList
        Me.GirderKsDataList = GirderKsDataList
        Me.keyStrDic = keyStrDic
        Me.isJCL = isJCL
    End Sub

    ''' <summary>
    ''' Order matters: texts are filtered before grouping, girders enter the quadtree and dictionary
    ''' before matching, and concentrated annotations are matched first because girderIdList limits
    ''' both same-name sharing and positional matching to girders that already have one.
    ''' RecognizeInSitu only enables copying of positional strings between same-name girders.
    ''' </summary>
    Public Function RebarRecognizeMain(Optional ByVal RecognizeInSitu As Boolean = False) As List(Of GirderKsDataClass)
        Dim girderGroupList As New List(Of GirderKsDataClass) '要返回的梁数据
        ' No girders: nothing is grouped, and the public lists keep their previous contents.
        If GirderKsDataList.Count = 0 Then Return girderGroupList
        ' With exactly one girder only lines that reach it are kept; with several girders every
        ' line is kept.
        If GirderKsDataList.Count = 1 Then
            '裁剪一下
            Dim girderGraphList As List(Of GraphsKsDataClass) = GirderKsDataList.First.GraphsKsDataList
            Dim quadtree = New QuadTreeClass
            For Each obj In bzLineList
                quadtree.InsertObj(obj)
            Next
            ' DeleteLineByOver returns a tree that replaces the one just built.
            quadtree = CADCommGraphyClass.DeleteLineByOver(quadtree)
            ' Moves the lines near the girder out of the tree and into bzLineList.
            GetIntersecBzLine(girderGraphList, quadtree)
            ' If no line reaches the girder, the method returns before any text is processed.
            If bzLineList.Count = 0 Then Return girderGroupList
            ' The tree, now without the lines moved into bzLineList, is set as
            ' UnionGraphyClass.graphyQuadTree before UnionGraphyByEndToEnd runs on bzLineList.
            UnionGraphyClass.graphyQuadTree = quadtree
            UnionGraphyClass.UnionGraphyByEndToEnd(bzLineList)
        End If

        ' Normalises symbols and drops texts that fit none of the rebar or name patterns, so
        ' grouping sees only candidate texts.
        MatchText()

        ' Fresh lists for this run; GroupRebarData replaces the first two through ByRef and
        ' appends to the third.
        nameBzInfoList = New List(Of AnnotationInfo)
        nonNameBzInfoList = New List(Of AnnotationInfo)
        posBzInfoList = New List(Of AnnotationInfo)
        GroupRebarData(bzTextList, bzLineList, nameBzInfoList, nonNameBzInfoList, posBzInfoList)
        ' Both are keyed by curEleId: the dictionary gives the girder data and the tree gives one
        ' combined outline per girder.
        Dim girderKsDataDic As New Dictionary(Of Integer, GirderKsDataClass)
        Dim quadTreeGirder As New QuadTreeClass
        '获取所有的钢筋
        AddDataInQuadTree(GirderKsDataList, girderKsDataDic, quadTreeGirder)

        ' Receives the curEleId of each girder that gets a concentrated annotation, in matching
        ' order; that order is also the order of the returned list.
        Dim girderIdList As New List(Of Integer)
        quadTreeGirder = GetGirderConcentrateRebarData(nameBzInfoList, quadTreeGirder, girderKsDataDic, girderIdList)

        ' Lets a matched girder with no longitudinal strings take the concentrated data of a
        ' same-name girder.
        ApplyRebarBySameName(quadTreeGirder, girderKsDataDic, girderIdList)

        ' Attaches positional annotations to segments and builds the result from the girders in
        ' girderIdList.
        girderGroupList = GetGirderPosRebarData(RecognizeInSitu, nonNameBzInfoList, posBzInfoList, quadTreeGirder, girderKsDataDic, girderIdList)


        '生成梁钢筋对象  
        Return girderGroupList
    End Function

    ''' <summary>
    ''' 获取在梁里的格构线
    ''' </summary>
    Private Sub GetIntersecBzLine(ByVal GirderGrapyhList As List(Of GraphsKsDataClass), ByVal quadTree As QuadTreeClass)

        ' bzLineList is rebuilt only from lines found near each segment's main graph and its child
        ' graphs; a line picked for one graph is removed from the tree, so it is never added
        ' twice.
        bzLineList.Clear()
        For Each GirderGrapyh In GirderGrapyhList
            AddIntersectLine(quadTree, GirderGrapyh.GirderGraphs)
            Dim GirderGraphsList As List(Of GirderGraphsClass) = GirderGrapyh.GirderGraphsList
            For Each child In GirderGraphsList
                AddIntersectLine(quadTree, child)
            Next

        Next

    End Sub

    ''' <summary>
    ''' Selects lines that touch one girder graph: the graph's line is widened by half its width on
    ''' each side into an area, the tree is searched within that area's box grown by 300, and each
    ''' candidate, lengthened by 200 with GetExtendLineArc, must intersect the area. Each line kept
    ''' moves from the tree to bzLineList.
    ''' </summary>
    Private Sub AddIntersectLine(ByVal quadTree As QuadTreeClass, ByVal GirderGrapyh As GirderGraphsClass)
        Dim lineObj As GraphicsBlock = GirderGrapyh.lineObj
        Dim width As Double = GirderGrapyh.width
        Dim area As GraphicsBlock = CADCommGraphyClass.GetAreaObj(lineObj, width / 2)
        Dim mbr As MBRDoubleVar = ComponentMath.GetMbr(area)
        ' Growing the search box by 300 also finds lines that stop just short of the girder; they
        ' still have to pass the intersection test below.
        Dim ExtenMbr As MBRDoubleVar = CADCommGraphyClass.ExtenMBR(area.DblMbr, 300) '扩展下
        Dim idList As List(Of Integer) = quadTree.GetIdListByMBR(ExtenMbr)
        If idList Is Nothing Or idList.Count = 0 Then Return

        ' Each id is tested once.
        idList = idList.Distinct.ToList

        For Each id In idList
            Dim obj As GraphicsBlock = (quadTree.GetGraphyById(id))
            ' Lengthening by 200 lets a line that ends slightly before the girder band still count
            ' as touching it.
            Dim extenObj As GraphicsBlock = LayerObjectClass.GetExtendLineArc(obj, 200)
            If CADCommGraphyClass.TowGrapsIsIntersect(extenObj, area) = False Then Continue For
            bzLineList.Add(obj)
            ' Removing the line here keeps later graphs of the same girder from selecting it
            ' again.
            quadTree.DeleteObj(id)
        Next

    End Sub

    ''' <summary>
    ''' Fills YWRebarInfo of each matched girder with positional strings per segment index. It seeds
    ''' one entry per segment, lets text clusters find segments through PosBzFindGirder, then runs
    ''' leader groups through PosBzLineFindGirder in three passes of decreasing strictness. It can
    ''' copy strings between same-name girders and finally makes sure every segment index has an
    ''' entry carrying its elemID.
    ''' </summary>
    Private Function GetGirderPosRebarData(ByVal RecognizeInSitu As Boolean, ByVal nonNameBzInfoList As List(Of AnnotationInfo), ByVal posBzInfoList As List(Of AnnotationInfo), ByVal quadTreeGirder As QuadTreeClass, ByVal girderKsDataDic As Dictionary(Of Integer, GirderKsDataClass), ByVal girderIdList As List(Of Integer)) As List(Of GirderKsDataClass)
        Dim resultList As New List(Of GirderKsDataClass)
        ' Girders without a concentrated annotation are never in girderIdList, so they are absent
        ' from the result; with none matched the result is empty.
        If girderIdList.Count = 0 Then Return resultList
        For k = 0 To girderIdList.Count - 1
            Dim GirderKsDataItem As GirderKsDataClass = Nothing
            If girderKsDataDic.TryGetValue(girderIdList(k), GirderKsDataItem) = False Then Continue For
            If GirderKsDataItem Is Nothing Then Continue For

            Dim YwdictionaryRebar As Dictionary(Of Integer, InsituAnnotationInfo) = GirderKsDataItem.YWRebarInfo
            Dim girderGraphList As List(Of GraphsKsDataClass) = GirderKsDataItem.GraphsKsDataList
            For i = 0 To girderGraphList.Count - 1
                Dim girderGraph = girderGraphList(i)
                Dim ajzInsituRebarInfo As New InsituAnnotationInfo
                ajzInsituRebarInfo.elemID = girderGraph.GirderGraphs.elemId

                ' Keys are segment indices 0 to n-1. Dictionary.Add throws on an existing key, so
                ' YWRebarInfo must not already hold these indices when the method starts.
                YwdictionaryRebar.Add(i, ajzInsituRebarInfo)
            Next
        Next
        '位置标注的钢筋找到自己的梁 
        '位置标注 
        For dd = posBzInfoList.Count - 1 To 0 Step -1
            Dim posBzInfo = posBzInfoList(dd)
            Dim GirderFindResult As Integer = PosBzFindGirder(quadTreeGirder, girderKsDataDic, girderIdList, posBzInfo)
            If GirderFindResult = 2 Then
                dd = dd + 1
            ElseIf GirderFindResult = 1 Then
                ' Result 1: the cluster's texts are used, so it leaves the list; result 3 keeps it
                ' in posBzInfoList.
                posBzInfoList.RemoveAt(dd)

            End If
        Next

        ' First pass with the defaults: a straight girder line must match the text angle,
        ' IsLineChLine must accept the leader, the best distance must have been set exactly once,
        ' and the leader is not lengthened.
        PosBzLineFindGirder(nonNameBzInfoList, quadTreeGirder, girderKsDataDic, girderIdList)

        ' Second pass drops the angle test and lengthens the leader in steps of 50 up to 300.
        PosBzLineFindGirder(nonNameBzInfoList, quadTreeGirder, girderKsDataDic, girderIdList, False, True, True, 300)
        '获取未识别到的钢筋
        PosBzLineFindGirder(nonNameBzInfoList, quadTreeGirder, girderKsDataDic, girderIdList, False, False, False, 300)

        ' For girders with the same name and the same number of entries, a segment index whose
        ' down, mid, left and right strings are all empty takes a copy of the other girder's strings
        ' at that index. Hoop and waist strings are not checked.
        If RecognizeInSitu Then
            For i = 0 To girderIdList.Count - 1
                Dim girderKsDataClassI As GirderKsDataClass = Nothing
                If girderKsDataDic.TryGetValue(girderIdList(i), girderKsDataClassI) = False Then Continue For
                If girderKsDataClassI Is Nothing Then Continue For

                Dim YwdictionaryRebarI As Dictionary(Of Integer, InsituAnnotationInfo) = girderKsDataClassI.YWRebarInfo
                Dim girderGraphList As List(Of GraphsKsDataClass) = girderKsDataClassI.GraphsKsDataList

                For j = 0 To girderIdList.Count - 1
                    If i = j Then Continue For
                    Dim girderKsDataClassJ As GirderKsDataClass = Nothing
                    If girderKsDataDic.TryGetValue(girderIdList(j), girderKsDataClassJ) = False Then Continue For
                    If girderKsDataClassJ Is Nothing Then Continue For

                    If IsSameName(girderKsDataClassI.JZRebarInfo.namestr, girderKsDataClassJ.JZRebarInfo.namestr) = False Then Continue For

                    Dim YwdictionaryRebarJ As Dictionary(Of Integer, InsituAnnotationInfo) = girderKsDataClassJ.YWRebarInfo
                    If YwdictionaryRebarI.Count <> YwdictionaryRebarJ.Count Then Continue For

                    ' Both girders' dictionaries were seeded with keys 0 to segment count-1 and
                    ' only segment indices are added later, so with equal counts every ii exists
                    ' in both.
                    For ii = 0 To girderGraphList.Count - 1
                        Dim keI = YwdictionaryRebarI(ii)
                        Dim keJ = YwdictionaryRebarJ(ii)
                        ' Pairs are ordered, so each pair is visited twice; the filled side copies
                        ' into the empty side, and after a copy the later visit finds neither side
                        ' empty and does nothing.
                        If (string.IsNullOrEmpty(keI.downstr) = False OrElse string.IsNullOrEmpty(keI.midstr) = False OrElse string.IsNullOrEmpty(keI.leftstr) = False OrElse string.IsNullOrEmpty(keI.rightstr) = False) _
                                AndAlso (string.IsNullOrEmpty(keJ.downstr) AndAlso string.IsNullOrEmpty(keJ.midstr) AndAlso string.IsNullOrEmpty(keJ.leftstr) AndAlso string.IsNullOrEmpty(keJ.rightstr)) Then
                            CopyInsituStrings(keI, keJ)
                        ElseIf (string.IsNullOrEmpty(keI.downstr) AndAlso string.IsNullOrEmpty(keI.midstr) AndAlso string.IsNullOrEmpty(keI.leftstr) AndAlso string.IsNullOrEmpty(keI.rightstr)) _
                        AndAlso ((string.IsNullOrEmpty(keJ.downstr) = False OrElse string.IsNullOrEmpty(keJ.midstr) = False OrElse string.IsNullOrEmpty(keJ.leftstr) = False) _
                                OrElse string.IsNullOrEmpty(keJ.rightstr) = False) Then
                            CopyInsituStrings(keJ, keI)
                        End If
                    Next

                Next
            Next

        End If


        ' Final pass in girderIdList order: every segment index gets an entry, existing entries
        ' get their elemID refreshed, and the girder is added to the result.
        For Each girderId In girderIdList
            Dim girderKsData As GirderKsDataClass = Nothing
            If girderKsDataDic.TryGetValue(girderId, girderKsData) = False Then Continue For
            If girderKsData Is Nothing Then Continue For
            Dim girderGraphList As List(Of GraphsKsDataClass) = girderKsData.GraphsKsDataList
            For i = 0 To girderGraphList.Count - 1
                If girderKsData.YWRebarInfo.ContainsKey(i) Then
                    girderKsData.YWRebarInfo(i).elemID = girderGraphList(i).GirderGraphs.elemId
                Else
                    Dim ajzInsituRebarInfo As New InsituAnnotationInfo
                    ajzInsituRebarInfo.elemID = girderGraphList(i).GirderGraphs.elemId
                    girderKsData.YWRebarInfo.Add(i, ajzInsituRebarInfo)
                End If
            Next
            resultList.Add(girderKsData)

        Next

        Return resultList

    End Function

    ''' <summary>
    ''' Overwrites all nine annotation strings of target with those of source, even where the source
    ''' value is empty; elemID is left alone, so the target keeps its own segment id.
    ''' </summary>
    Private Sub CopyInsituStrings(ByVal source As InsituAnnotationInfo, ByVal target As InsituAnnotationInfo)
        target.downstr = source.downstr
        target.upzjstr = source.upzjstr
        target.downzjstr = source.downzjstr
        target.midstr = source.midstr
        target.yjstr = source.yjstr
        target.gjstr = source.gjstr
        target.gjzs = source.gjzs
        target.leftstr = source.leftstr
        target.rightstr = source.rightstr
    End Sub


    ''' <summary>
    ''' Attaches leader-line groups to one segment of a girder that already has a concentrated
    ''' annotation. The group's last graphic gives two end points, its free end is found from the
    ''' graphic before it, and for each lengthening step that segment is intersected with every
    ''' segment band of nearby girders. The crossing nearest the free end within 600 wins. The
    ''' group's strings are merged into YWRebarInfo at that segment index and the group is removed.
    ''' </summary>
    Private Sub PosBzLineFindGirder(ByVal BzInfoList As List(Of AnnotationInfo), ByRef quadTreeGirder As QuadTreeClass, ByVal girderKsDataDic As Dictionary(Of Integer, GirderKsDataClass), ByVal girderIdList As List(Of Integer), Optional ByVal isSameAngle As Boolean = True, Optional ByVal isVertical As Boolean = True, Optional onlyOne As Boolean = True, Optional continueValue As Integer = 0)
        Dim minGirderId As Integer
        For i = BzInfoList.Count - 1 To 0 Step -1
            Dim bzInfo As AnnotationInfo = BzInfoList(i)
            ' The direction for the angle test comes from the first longitudinal text, else the
            ' first hoop text, else the first waist text; with none it stays 0.
            Dim angle1 As Double = 0
            If bzInfo.zxSteelList.Count > 0 Then
                angle1 = bzInfo.zxSteelList(0).Angle
            ElseIf bzInfo.hoopingList.Count > 0 Then
                angle1 = bzInfo.hoopingList(0).Angle
            ElseIf bzInfo.waistSteelList.Count > 0 Then
                angle1 = bzInfo.waistSteelList(0).Angle
            End If
            '点1 点2
            Dim textUnion As GraphicsBlock = bzInfo.graphyList.Last
            Dim area As MBRDoubleVar = OverlayClass.GetMbrByAreaObj(textUnion)
            Dim temppt1 As New PointDouble
            Dim temppt2 As New PointDouble
            textUnion.GetBegEndPoint(temppt1, temppt2)
            ' Girders whose outline box lies within 300 of that graphic's box are candidates.
            Dim ExtenMbr As MBRDoubleVar = CADCommGraphyClass.ExtenMBR((area), 300) '扩展下
            Dim idList As List(Of Integer) = quadTreeGirder.GetIdListByMBR(ExtenMbr)
            If idList Is Nothing Or idList.Count = 0 Then Continue For

            idList = idList.Distinct.ToList

            ' leftPt and rightPt mark the free end: if temppt1 lies on or at an end of the
            ' previous graphic, temppt2 is free and becomes leftPt; if temppt2 does, temppt1
            ' becomes rightPt. A marker left unset keeps its default value, which the code detects
            ' by comparing with New PointDouble. A group with a single graphic sets both, so
            ' distances run to the nearer end.
            Dim leftPt As PointDouble
            Dim rightPt As PointDouble
            If bzInfo.graphyList.Count > 1 Then
                Dim preLine As GraphicsBlock = bzInfo.graphyList(bzInfo.graphyList.Count - 2)
                Dim prestartPt As PointDouble
                Dim preendPt As PointDouble
                preLine.GetBegEndPoint(prestartPt, preendPt)
                If TypeOf preLine Is PolyLineBlock Then
                    If (ComponentMath.IsOnSect(temppt1, preendPt, prestartPt) OrElse (ComponentMath.IsSamePoint(temppt1, prestartPt))) OrElse (ComponentMath.IsSamePoint(temppt1, preendPt)) Then
                        leftPt = temppt2
                    ElseIf (ComponentMath.IsOnSect(temppt2, preendPt, prestartPt) OrElse (ComponentMath.IsSamePoint(temppt2, prestartPt))) OrElse (ComponentMath.IsSamePoint(temppt2, preendPt)) Then
                        rightPt = temppt1
                    End If
                ElseIf TypeOf preLine Is ArcBlock Then
                    If (ComponentMath.IsOnArc(temppt1, preLine) OrElse (ComponentMath.IsSamePoint(temppt1, prestartPt))) OrElse (ComponentMath.IsSamePoint(temppt1, preendPt)) Then
                        leftPt = temppt2
                    ElseIf (ComponentMath.IsOnArc(temppt2, preLine) OrElse (ComponentMath.IsSamePoint(temppt2, prestartPt))) OrElse (ComponentMath.IsSamePoint(temppt2, preendPt)) Then
                        rightPt = temppt1
                    End If
                End If
            Else
                leftPt = temppt2
                rightPt = temppt1
            End If

            ' kk takes 0, 50, … up to continueValue, so 0 gives one step and 300 gives seven.
            ' temppt1 and temppt2 are overwritten each step, so the lengthening accumulates: after
            ' kk = 150 each end has been pushed out 0+50+100+150 = 300.
            For kk = 0 To continueValue Step 50
                '从两边延拓
                temppt1 = ComponentMath.GetExtendPt(temppt2, temppt1, kk)
                temppt2 = ComponentMath.GetExtendPt(temppt1, temppt2, kk)
                ' A marker that was set follows its moved point; an unset marker stays unset.
                If Not rightPt.Equals(New PointDouble) Then
                    rightPt = temppt1
                End If
                If Not leftPt.Equals(New PointDouble) Then
                    leftPt = temppt2
                End If
                ' Reset on every lengthening step, so only that step's crossings compete.
                Dim interCount As Integer = 0
                Dim Minlen As Double = Double.MaxValue
                Dim girderKsDataIndex As Integer = -1
                For Each id In idList
                    ' Only girders that already carry a concentrated annotation can take
                    ' positional strings.
                    If girderIdList.Contains(id) = False Then Continue For

                    Dim girderKsDataItem As GirderKsDataClass = Nothing
                    If girderKsDataDic.TryGetValue(id, girderKsDataItem) = False Then Continue For
                    If girderKsDataItem Is Nothing Then Continue For
                    Dim girderGraphList As List(Of GraphsKsDataClass) = girderKsDataItem.GraphsKsDataList
                    For j = 0 To girderGraphList.Count - 1
                        Dim girderGraph As GraphsKsDataClass = girderGraphList(j)
                        '判断与面积是否相交
                        GetGirderKsDataIndex(isSameAngle, isVertical, angle1, temppt1, temppt2, leftPt, rightPt, interCount, Minlen, girderKsDataIndex, minGirderId, id, j, girderGraph.GirderGraphs)

                        Dim GirderGraphsList As List(Of GirderGraphsClass) = girderGraph.GirderGraphsList
                        For k = 0 To GirderGraphsList.Count - 1
                            Dim childGirderGraphsList As GirderGraphsClass = GirderGraphsList(k)
                            GetGirderKsDataIndex(isSameAngle, isVertical, angle1, temppt1, temppt2, leftPt, rightPt, interCount, Minlen, girderKsDataIndex, minGirderId, id, j, childGirderGraphsList)
                        Next
                    Next
                Next
                ' interCount counts how often the best distance improved, so with onlyOne a step
                ' is accepted only when the first qualifying crossing stayed the best.
                If Minlen <> Double.MaxValue AndAlso (interCount = 1 OrElse onlyOne = False) Then
                    '找到了 退出循环
                    Dim girderKsDataItem As GirderKsDataClass = Nothing
                    ' Continue For here moves on to the next lengthening step, not the next group.
                    If girderKsDataDic.TryGetValue(minGirderId, girderKsDataItem) = False Then Continue For
                    If girderKsDataItem Is Nothing Then Continue For

                    Dim keyVal As Integer = girderKsDataItem.curEleId
                    Dim gjzs As String = ""
                    Dim gjstr As String = ""
                    ' A hoop text containing ⌀ and ( is split: gjzs is the text without brackets
                    ' and gjstr the part before (. For "(4⌀10)" that gives gjzs "4⌀10" and an
                    ' empty gjstr.
                    If bzInfo.hoopingList.Count > 0 Then
                        gjstr = bzInfo.hoopingList(0).TextStr.Trim
                        If gjstr.Contains("⌀") AndAlso gjstr.Contains("(") Then
                            gjzs = Regex.Replace(gjstr, "[\(\)]", "")
                            gjstr = gjstr.Substring(0, gjstr.IndexOf("("c))
                        End If
                    End If
                    Dim upzjstr As String = ""
                    Dim downzjstr As String = ""
                    ' One text may hold both strings separated by ; or ；, so "a;b" gives "a" and
                    ' "b"; two texts give the first and the second. In this record they end up in
                    ' midstr and downstr.
                    If bzInfo.zxSteelList.Count = 1 Then
                        Dim arrStr As String() = bzInfo.zxSteelList(0).TextStr.Replace("；", ";").Split(";")
                        If arrStr.Length > 1 Then
                            upzjstr = arrStr(0).Trim
                            downzjstr = arrStr(1).Trim
                        Else
                            upzjstr = arrStr(0).Trim
                        End If
                    ElseIf bzInfo.zxSteelList.Count > 1 Then
                        upzjstr = bzInfo.zxSteelList(0).TextStr.Trim
                        downzjstr = bzInfo.zxSteelList(1).TextStr.Trim
                    End If
                    Dim yjstr As String = ""
                    If bzInfo.waistSteelList.Count > 0 Then
                        yjstr = bzInfo.waistSteelList(0).TextStr.Trim
                    End If

                    Dim InsituRebarInfo As New InsituAnnotationInfo
                    ' Dots are removed from a hoop string that has 层 but not 道.
                    If gjstr.Contains("道") = False AndAlso gjstr.Contains("层") Then
                        gjstr = gjstr.Replace(".", "")
                    End If
                    InsituRebarInfo.gjstr = gjstr
                    ' A waist string with 层 gets the (外) prefix unless it already contains both
                    ' (外) and a dot.
                    If yjstr.Contains("层") AndAlso (yjstr.Contains("(外)") = False OrElse yjstr.Contains(".") = False) Then
                        yjstr = "(外)" & yjstr
                    End If
                    InsituRebarInfo.yjstr = yjstr
                    ' Same dot removal, applied to the first longitudinal string.
                    If upzjstr.Contains("道") = False AndAlso upzjstr.Contains("层") Then
                        upzjstr = upzjstr.Replace(".", "")
                    End If
                    InsituRebarInfo.midstr = upzjstr
                    InsituRebarInfo.downstr = downzjstr
                    InsituRebarInfo.gjzs = gjzs


                    ' Merge rule: a field already filled at this segment is kept and only empty
                    ' fields take the new value, so the first annotation to reach a segment wins
                    ' field by field.
                    If girderKsDataItem.YWRebarInfo.ContainsKey(girderKsDataIndex) Then
                        Dim ajzInsituRebarInfo As InsituAnnotationInfo = girderKsDataItem.YWRebarInfo(girderKsDataIndex)
                        If String.IsNullOrEmpty(ajzInsituRebarInfo.downstr) Then ajzInsituRebarInfo.downstr = InsituRebarInfo.downstr
                        If String.IsNullOrEmpty(ajzInsituRebarInfo.upzjstr) Then ajzInsituRebarInfo.upzjstr = InsituRebarInfo.upzjstr

                        If String.IsNullOrEmpty(ajzInsituRebarInfo.downzjstr) Then ajzInsituRebarInfo.downzjstr = InsituRebarInfo.downzjstr

                        If String.IsNullOrEmpty(ajzInsituRebarInfo.midstr) Then ajzInsituRebarInfo.midstr = InsituRebarInfo.midstr

                        If String.IsNullOrEmpty(ajzInsituRebarInfo.yjstr) Then ajzInsituRebarInfo.yjstr = InsituRebarInfo.yjstr

                        If String.IsNullOrEmpty(ajzInsituRebarInfo.gjstr) Then ajzInsituRebarInfo.gjstr = InsituRebarInfo.gjstr

                        If String.IsNullOrEmpty(ajzInsituRebarInfo.gjzs) Then ajzInsituRebarInfo.gjzs = InsituRebarInfo.gjzs

                        If String.IsNullOrEmpty(ajzInsituRebarInfo.leftstr) Then ajzInsituRebarInfo.leftstr = InsituRebarInfo.leftstr

                        If String.IsNullOrEmpty(ajzInsituRebarInfo.rightstr) Then ajzInsituRebarInfo.rightstr = InsituRebarInfo.rightstr

                    Else
                        girderKsDataItem.YWRebarInfo.Add(girderKsDataIndex, InsituRebarInfo)
                    End If
                    ' Removing at i is safe because the group loop runs backwards; Exit For ends
                    ' the lengthening steps for this group.
                    BzInfoList.RemoveAt(i)
                    Exit For
                End If
            Next

        Next
    End Sub

    ''' <summary>
    ''' Tests one girder graph against the lengthened segment pt1–pt2 and, when a crossing of the
    ''' graph's band lies closer than both minlen and 600 to the free end, records newId, segment
    ''' index j and the distance. For a straight girder line the text angle must be within 2 of the
    ''' line when isSameAngle is set, and IsLineChLine must accept the segment when isVertical is
    ''' set; arc girders skip both tests.
    ''' </summary>
    Private Sub GetGirderKsDataIndex(isSameAngle As Boolean, isVertical As Boolean, ByVal angle1 As Double, ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByRef leftPt As PointDouble, ByRef rightPt As PointDouble, ByRef interCount As Integer, ByRef minlen As Double, ByRef GirderKsDataIndex As Integer, ByRef id As Integer, ByVal newId As Integer, ByVal j As Integer, ByVal GirderGraphs As GirderGraphsClass)
        '判断与面积是否相交
        Dim lineObj As GraphicsBlock = GirderGraphs.lineObj
        Dim width As Double = GirderGraphs.width
        ' The band is the girder line widened by half its width on each side.
        Dim area As GraphicsBlock = CADCommGraphyClass.GetAreaObj(lineObj, width / 2)
        '多段线两头的点
        If TypeOf lineObj Is PolyLineBlock Then
            '判断方向是否一致
            Dim ptGirder1 As New PointDouble
            Dim ptGirder2 As New PointDouble
            lineObj.GetBegEndPoint(ptGirder1, ptGirder2)
            Dim lineAngle2 = GraphicsMathLib.ComponentMath.GetLineAngle(ptGirder1, ptGirder2)
            If isSameAngle AndAlso CADComponentMath.IsSameAngle(angle1, lineAngle2, 2) = False Then Exit Sub
            If isVertical AndAlso ComponentMath.IsLineChLine(pt1, pt2, ptGirder1, ptGirder2) = False Then Exit Sub
        End If

        ' Crossing points of the segment with the band; with none, nothing is recorded.
        Dim ptlist As List(Of PointDouble) = CADCommGraphyClass.GetTowObjsIntersectPts(LayerObjectClass.ConstructGraphy(pt1, pt2), area)

        ' Only the left end is set, so distances run from leftPt.
        If leftPt.Equals(New PointDouble) = False AndAlso rightPt.Equals(New PointDouble) Then
            If ptlist.Count > 0 Then
                '计算是左边 还是右边
                For Each pt As PointDouble In ptlist
                    Dim len = ComponentMath.CalcDistance(leftPt, pt)
                    If len < minlen AndAlso len < 600 Then
                        id = newId
                        GirderKsDataIndex = j
                        minlen = len
                        ' interCount rises once per improvement, not once per crossing;
                        ' GetGirderId counts every crossing instead.
                        interCount += 1
                    End If
                Next
            End If

        ElseIf rightPt.Equals(New PointDouble) = False AndAlso leftPt.Equals(New PointDouble) Then
            If ptlist.Count > 0 Then
                '计算是左边 还是右边
                For Each pt As PointDouble In ptlist
                    Dim len = ComponentMath.CalcDistance(rightPt, pt)
                    If len < minlen AndAlso len < 600 Then
                        id = newId
                        GirderKsDataIndex = j
                        minlen = len
                        interCount += 1
                    End If
                Next
            End If

        Else
            ' Both markers set, or neither: the smaller distance to leftPt or rightPt is used.
            If ptlist.Count > 0 Then
                '计算是左边 还是右边
                For Each pt As PointDouble In ptlist
                    Dim len = Math.Min(ComponentMath.CalcDistance(rightPt, pt), ComponentMath.CalcDistance(leftPt, pt))
                    If len < minlen AndAlso len < 600 Then
                        id = newId
                        GirderKsDataIndex = j
                        minlen = len
                        interCount += 1
                    End If

                Next
            End If

        End If

    End Sub


    ''' <summary>
    ''' 返回值 1表示找到一个 2 找到多个 3表示没有找到
    ''' </summary>
    Private Function PosBzFindGirder(ByVal quadTreeGirder As QuadTreeClass, ByVal girderKsDataDic As Dictionary(Of Integer, GirderKsDataClass), ByVal girderIdList As List(Of Integer), ByVal posBzInfo As AnnotationInfo) As Integer
        '判断是否在范围内
        Dim posTextList As New List(Of TextObjectBlock)
        Dim isNoTying As Boolean = False
        ' With several longitudinal texts only they compete, and posTextList is zxSteelList
        ' itself, so minBzIndex indexes zxSteelList directly; otherwise every text of the cluster
        ' competes.
        If posBzInfo.zxSteelList.Count > 1 Then
            posTextList = posBzInfo.zxSteelList
        Else
            posTextList.AddRange(posBzInfo.zxSteelList)
            posTextList.AddRange(posBzInfo.hoopingList)
            posTextList.AddRange(posBzInfo.waistSteelList)
        End If

        Dim textStr As String = ""
        Dim girderId As Integer = -1
        Dim GirderKsDataId As Integer = -1
        Dim minBzIndex As Integer = -1
        Dim minLen As Double = Double.MaxValue
        For i = 0 To posTextList.Count - 1
            Dim singleTextObj As TextObjectBlock = posTextList(i)
            Dim textAngle As Integer = singleTextObj.Angle
            Dim textPt As PointDouble = CADCommTextClass.GetTextMidPt(singleTextObj)
            Dim textUnion As GraphicsBlock = CADCommTextClass.GetGraphyByText(singleTextObj)

            Dim area As MBRDoubleVar = OverlayClass.GetMbrByAreaObj(textUnion)
            ' The search box is the text outline's box grown by 1500.
            Dim idList As List(Of Integer) = quadTreeGirder.GetIdListByMBR(CADCommGraphyClass.ExtenMBR((area), 1500)) '扩展下
            If idList Is Nothing Or idList.Count = 0 Then Continue For

            idList = idList.Distinct.ToList

            '点1 点2
            Dim temppt1 As New PointDouble(singleTextObj.X, singleTextObj.Y)
            Dim temppt2 As New PointDouble
            temppt2 = ComponentMath.GetExtendPt(temppt1, singleTextObj.Angle, singleTextObj.MBR.XMax)

            For Each id In idList
                If girderIdList.Contains(id) = False Then Continue For

                Dim girderKsDataItem As GirderKsDataClass = Nothing
                If girderKsDataDic.TryGetValue(id, girderKsDataItem) = False Then Continue For
                If girderKsDataItem Is Nothing Then Continue For
                Dim girderGraphList As List(Of GraphsKsDataClass) = girderKsDataItem.GraphsKsDataList
                For j = 0 To girderGraphList.Count - 1
                    Dim girderGraph As GraphsKsDataClass = girderGraphList(j)

                    Dim len As Double = 0
                    '判断与面积是否相交
                    GetGirderKsId(girderId, GirderKsDataId, minBzIndex, minLen, i, singleTextObj, textAngle, textPt, textUnion, temppt1, temppt2, id, j, len, girderGraph.GirderGraphs)

                    Dim GirderGraphsList As List(Of GirderGraphsClass) = girderGraph.GirderGraphsList
                    For k = 0 To GirderGraphsList.Count - 1
                        Dim childGirderGraphsList As GirderGraphsClass = GirderGraphsList(k)
                        GetGirderKsId(girderId, GirderKsDataId, minBzIndex, minLen, i, singleTextObj, textAngle, textPt, textUnion, temppt1, temppt2, id, j, len, childGirderGraphsList)
                    Next
                Next
            Next

        Next
        If girderId <> -1 Then
            ' isNoTying is decided here, before any text is removed.
            If posBzInfo.zxSteelList.Count > 1 Then
                isNoTying = True
            End If
            Dim girderKsDataItem As GirderKsDataClass = Nothing
            If girderKsDataDic.TryGetValue(girderId, girderKsDataItem) = False Then
                Return 3
            Else
                If girderKsDataItem Is Nothing Then Return 3
            End If

            Dim girderGraph As GraphsKsDataClass = girderKsDataItem.GraphsKsDataList(GirderKsDataId)

            Dim singleTextObj As TextObjectBlock = posTextList(minBzIndex)
            Dim PosType As Integer = JudgeRebarType(girderGraph, singleTextObj)

            Dim downstr As String = ""
            Dim leftstr As String = ""
            Dim midstr As String = ""
            Dim rightstr As String = ""
            Dim gjstr As String = ""
            Dim yjstr As String = ""
            Dim gjzs As String = ""
            Dim InsituRebarInfo As New InsituAnnotationInfo
            ' Down or OverlayDownRight: with several longitudinal texts and a Down position only
            ' the matched text is taken and removed; otherwise the first longitudinal text becomes
            ' downstr and all longitudinal texts are dropped.
            If PosType = PosRebarType.Down OrElse PosType = PosRebarType.OverlayDownRight Then
                If isNoTying AndAlso PosType = PosRebarType.Down Then
                    downstr = posBzInfo.zxSteelList(minBzIndex).TextStr.Trim
                    InsituRebarInfo.downstr = downstr
                    posBzInfo.zxSteelList.RemoveAt(minBzIndex)
                ElseIf posBzInfo.zxSteelList.Count > 0 Then
                    downstr = posBzInfo.zxSteelList(0).TextStr.Trim
                    InsituRebarInfo.downstr = downstr
                    posBzInfo.zxSteelList.Clear()
                End If

                ' The first waist text is taken, with a dot inserted after its first character
                ' when RegexFM reports a digit, and all waist texts are dropped.
                If posBzInfo.waistSteelList.Count > 0 Then
                    yjstr = posBzInfo.waistSteelList(0).TextStr
                    If RegexFM.IsMatch(yjstr, "[0-9]", Nothing) Then
                        yjstr = yjstr(0) & "." & yjstr.Substring(1)
                    End If
                    InsituRebarInfo.yjstr = yjstr
                    posBzInfo.waistSteelList.Clear()
                End If

                ' The first hoop text is taken; 余 is rewritten to ⌀ and 都 to 道 before the bracket
                ' split, and all hoop texts are dropped.
                If posBzInfo.hoopingList.Count > 0 Then
                    InsituRebarInfo.gjstr = posBzInfo.hoopingList(0).TextStr

                    InsituRebarInfo.gjstr = InsituRebarInfo.gjstr.Replace("余", "⌀")
                    InsituRebarInfo.gjstr = InsituRebarInfo.gjstr.Replace("都", "道")
                    If InsituRebarInfo.gjstr.Contains("⌀") AndAlso InsituRebarInfo.gjstr.Contains("(") Then
                        InsituRebarInfo.gjzs = Regex.Replace(InsituRebarInfo.gjstr, "[\(\)]", "")
                        InsituRebarInfo.gjstr = InsituRebarInfo.gjstr.Substring(0, InsituRebarInfo.gjstr.IndexOf("("c))
                    End If
                    posBzInfo.hoopingList.Clear()
                End If
            Else
                ' Middle, Left and Right store the matched text itself; any other PosType stores
                ' nothing but still removes the matched text.
                If PosType = PosRebarType.Middle Then
                    midstr = singleTextObj.TextStr
                    InsituRebarInfo.midstr = midstr
                ElseIf PosType = PosRebarType.Left Then
                    leftstr = singleTextObj.TextStr
                    InsituRebarInfo.leftstr = leftstr
                ElseIf PosType = PosRebarType.Right Then
                    rightstr = singleTextObj.TextStr
                    InsituRebarInfo.rightstr = rightstr
                End If
                posBzInfo.zxSteelList.RemoveAt(minBzIndex)
            End If

            ' Same merge rule as PosBzLineFindGirder: only empty fields are filled.
            If girderKsDataItem.YWRebarInfo.ContainsKey(GirderKsDataId) Then
                Dim ajzInsituRebarInfo As InsituAnnotationInfo = girderKsDataItem.YWRebarInfo(GirderKsDataId)
                If String.IsNullOrEmpty(ajzInsituRebarInfo.downstr) Then ajzInsituRebarInfo.downstr = InsituRebarInfo.downstr
                If String.IsNullOrEmpty(ajzInsituRebarInfo.upzjstr) Then ajzInsituRebarInfo.upzjstr = InsituRebarInfo.upzjstr

                If String.IsNullOrEmpty(ajzInsituRebarInfo.downzjstr) Then ajzInsituRebarInfo.downzjstr = InsituRebarInfo.downzjstr

                If String.IsNullOrEmpty(ajzInsituRebarInfo.midstr) Then ajzInsituRebarInfo.midstr = InsituRebarInfo.midstr

                If String.IsNullOrEmpty(ajzInsituRebarInfo.yjstr) Then ajzInsituRebarInfo.yjstr = InsituRebarInfo.yjstr

                If String.IsNullOrEmpty(ajzInsituRebarInfo.gjstr) Then ajzInsituRebarInfo.gjstr = InsituRebarInfo.gjstr

                If String.IsNullOrEmpty(ajzInsituRebarInfo.gjzs) Then ajzInsituRebarInfo.gjzs = InsituRebarInfo.gjzs

                If String.IsNullOrEmpty(ajzInsituRebarInfo.leftstr) Then ajzInsituRebarInfo.leftstr = InsituRebarInfo.leftstr

                If String.IsNullOrEmpty(ajzInsituRebarInfo.rightstr) Then ajzInsituRebarInfo.rightstr = InsituRebarInfo.rightstr

            Else
                girderKsDataItem.YWRebarInfo.Add(GirderKsDataId, InsituRebarInfo)
            End If
            ' Every path that returns 2 has removed at least one longitudinal text, so the
            ' caller's repeated calls on one cluster come to an end.
            If isNoTying Then Return 2

            Return 1
        Else
            Return 3
        End If


    End Function

    ''' <summary>
    ''' Tests one girder graph for textObj and, when it is at least as close as the best so far,
    ''' records girder id, segment index j, text index i and distance. A straight line needs the
    ''' text angle within 2 of the line, an outline distance of at most 500, and an overlap of the
    ''' text's projection of at least a third of MBR.XMax; with MBR.XMax 900 the overlap must reach
    ''' 300. An arc needs the text within 5 of the tangent and within 700.
    ''' </summary>
    Private Sub GetGirderKsId(ByRef minGiderId As Integer, ByRef minGiderKsId As Integer, ByRef minBzIndex As Integer, ByRef minLen As Double, i As Integer, ByVal textObj As TextObjectBlock, ByVal angle1 As Integer, ByVal textPt As PointDouble, ByVal textUnion As GraphicsBlock, ByVal temppt1 As PointDouble, ByVal temppt2 As PointDouble, ByVal newId As Integer, ByVal j As Integer, ByRef len As Double, ByVal GirderGraphs As GirderGraphsClass)
        '判断与面积是否相交
        Dim lineObj As GraphicsBlock = GirderGraphs.lineObj
        Dim width As Double = GirderGraphs.width
        Dim area As GraphicsBlock = CADCommGraphyClass.GetAreaObj(lineObj, width / 2)
        '多段线两头的点
        If TypeOf lineObj Is PolyLineBlock Then
            '先判断线段之间的最短距离小于一个阈值 如小于 500 在判断是否小于最小值
            Dim ptGirder1 As New PointDouble
            Dim ptGirder2 As New PointDouble
            lineObj.GetBegEndPoint(ptGirder1, ptGirder2)
            Dim lineAngle2 = GraphicsMathLib.ComponentMath.GetLineAngle(ptGirder1, ptGirder2)
            If CADComponentMath.IsSameAngle(angle1, lineAngle2, 2) = False Then Exit Sub
            len = CADCommGraphyClass.GraphyToGraphyMinDistance(textUnion, area)
            ' A distance equal to minLen still passes, so among equal distances the last graph
            ' tested wins.
            If len > minLen OrElse len > 500 Then Exit Sub

            '判断长度 标注的两端是否在图元 如果距离小于一个阈值 可以判读是梁ks里的
            '垂足点
            Dim foot1 As PointDouble = ComponentMath.NormalLineInterSect(temppt1, ptGirder1, ptGirder2)
            Dim foot2 As PointDouble = ComponentMath.NormalLineInterSect(temppt2, ptGirder1, ptGirder2)
            '要大于文字的长度的1/3
            Dim interLen As Double = ComponentMath.GetOverLineLen(ptGirder1, ptGirder2, foot1, foot2) '判断公共部分的长度
            If interLen < textObj.MBR.XMax / 3 Then Exit Sub
        ElseIf TypeOf lineObj Is ArcBlock Then
            '圆心
            Dim originPt As PointDouble = ComponentMath.GetOriginPtByMbr(lineObj.DblMbr)
            '圆心文字连线
            Dim circleObj As GraphicsBlock = GraphicsMathLib.LayerObjectClass.GetExtendLineArc(GraphicsMathLib.LayerObjectClass.ConstructGraphy(textPt, originPt), 100000)
            Dim pts As List(Of PointDouble) = CADCommGraphyClass.GetTowObjsIntersectPts(circleObj, area)
            If pts Is Nothing OrElse pts.Count = 0 Then Exit Sub
            '垂足点 和圆心连线
            Dim rotateLine As GraphicsBlock = GraphicsMathLib.LayerObjectClass.GetRotateObj(GraphicsMathLib.LayerObjectClass.ConstructGraphy(textPt, originPt), 90, pts(0))
            Dim tempPt5 As New PointDouble
            Dim tempPt6 As New PointDouble
            rotateLine.GetBegEndPoint(tempPt5, tempPt6)
            Dim angle2 As Double = ComponentMath.GetLineAngle(tempPt5, tempPt6)

            If CADComponentMath.IsSameAngle(textObj.Angle, angle2, 5) = False Then
                '判断文字方向和法线方向是否一致
                Exit Sub
            End If
            len = ComponentMath.CalcDistance(pts(0), textPt)
            If len > minLen OrElse len > 700 Then
                '判断距离
                Exit Sub
            End If

        Else
            Exit Sub
        End If
        ' Reached only by a graph that passed every test above.
        minLen = len
        minGiderKsId = j
        minGiderId = newId
        minBzIndex = i
    End Sub

    ''' <summary>
    ''' 判断  下标注 中间 左右标注
    ''' </summary>
    ''' <param name="GraphsKsData"></param>
    ''' <param name="textObj"></param>
    Private Function JudgeRebarType(ByVal GraphsKsData As GraphsKsDataClass, ByVal textObj As TextObjectBlock) As Integer
        '优先按照正则判断  然后就是夹角  然后就是 长度  所在位置
        Dim PosType As Integer = 0
        Dim beginPt, endPt As PointDouble
        Dim len1, len2, len3 As Double
        '1 纵筋 2 箍筋 3 腰筋 4 尺寸
        Dim PreferType As Integer = 0
        If regularYaoJin.IsMatch(textObj.TextStr) Then
            PreferType = 3
        ElseIf regularHGJ.IsMatch(textObj.TextStr) Then
            PreferType = 2
        ElseIf IsVerticalGJ(textObj.TextStr) Then
            PreferType = 1
        ElseIf regularSize.IsMatch(textObj.TextStr) Then
            PreferType = 4
        End If


        Dim lineObj As GraphicsBlock = GraphsKsData.GirderGraphs.lineObj
        Dim GirderGraphsList As List(Of GirderGraphsClass) = GraphsKsData.GirderGraphsList
        ' For a straight line whose last child graph is also straight, the line is rebuilt from
        ' the main start point to the last child's end point, so the thirds span the whole run.
        If TypeOf lineObj Is PolyLineBlock Then
            '多段线
            Dim pline As PolyLineBlock = lineObj
            Dim startPt As New PointDouble
            Dim endPt1 As New PointDouble
            pline.GetBegEndPoint(startPt, endPt1)
            If GirderGraphsList.Count > 0 Then
                Dim endindex As Integer = GirderGraphsList.Count - 1
                Dim endPt3 As New PointDouble
                If TypeOf GirderGraphsList(endindex).lineObj Is PolyLineBlock Then
                    Dim polyLine As PolyLineBlock = GirderGraphsList(endindex).lineObj
                    Dim preStartPT As New PointDouble
                    polyLine.GetBegEndPoint(preStartPT, endPt3)
                    pline = LayerObjectClass.ConstructGraphy(startPt, endPt3)
                End If
            End If
            beginPt = pline.ps(0)
            endPt = pline.ps(1)
            ' After OrderLine, pt1–pt2, pt3–pt4 and pt5–pt6 are consecutive thirds starting at
            ' beginPt, each a third of the length long.
            ComponentMath.OrderLine(beginPt, endPt)
            Dim angle As Double = ComponentMath.GetLineAngle(endPt, beginPt)
            Dim dist As Double = ComponentMath.CalcDistance(beginPt, endPt) / 3
            '分成3段
            Dim pt1 As PointDouble = beginPt
            Dim pt2 As PointDouble = ComponentMath.GetExtendPt(pt1, angle, dist)
            Dim pt3 As PointDouble = pt2
            Dim pt4 As PointDouble = ComponentMath.GetExtendPt(pt3, angle, dist)
            Dim pt5 As PointDouble = pt4
            Dim pt6 As PointDouble = ComponentMath.GetExtendPt(pt5, angle, dist)

            Dim tempPt8 As New PointDouble(textObj.X, textObj.Y)
            Dim tempPt9 As New PointDouble
            tempPt9 = ComponentMath.GetExtendPt(tempPt8, textObj.Angle, textObj.MBR.XMax)
            ' The text's start and its end along MBR.XMax are dropped onto the girder line, and
            ' len1 to len3 are the lengths of that projection inside each third.
            Dim tempPt10 = ComponentMath.NormalLineInterSect(tempPt8, beginPt, endPt)
            Dim tempPt11 = ComponentMath.NormalLineInterSect(tempPt9, beginPt, endPt)

            len1 = ComponentMath.GetOverLineLen(pt1, pt2, tempPt10, tempPt11)
            len2 = ComponentMath.GetOverLineLen(pt3, pt4, tempPt10, tempPt11)
            len3 = ComponentMath.GetOverLineLen(pt5, pt6, tempPt10, tempPt11)
        ElseIf TypeOf lineObj Is ArcBlock Then
            Dim arcObj As ArcBlock = lineObj
            '圆
            Dim arcStartPt As New PointDouble()
            Dim arcEndPt As New PointDouble()
            arcObj.GetBegEndPoint(arcStartPt, arcEndPt)
            Dim startAngle As Double = 360 - arcObj.EndAng
            Dim endAngle As Double = 360 - arcObj.StartAng
            Dim arcRadius As Double = ComponentMath.GetRadiusByMbr(arcObj.DblMbr)
            Dim originPt As PointDouble = ComponentMath.GetOriginPtByMbr(arcObj.DblMbr)

            ' For an arc whose last child is also an arc, one arc about the same centre and radius
            ' is built from the smallest to the largest of the four 360-minus angles, covering
            ' both.
            If GirderGraphsList.Count > 0 Then
                Dim endindex As Integer = GirderGraphsList.Count - 1
                Dim endPt3 As New PointDouble
                If TypeOf GirderGraphsList(endindex).lineObj Is ArcBlock Then
                    Dim preArc As ArcBlock = GirderGraphsList(endindex).lineObj
                    Dim angleList As New List(Of Double)
                    angleList.Add(360 - arcObj.StartAng)
                    angleList.Add(360 - arcObj.EndAng)
                    angleList.Add(360 - preArc.StartAng)
                    angleList.Add(360 - preArc.EndAng)
                    angleList.Sort()
                    arcObj = LayerObjectClass.ConstructGraphy1(originPt, arcRadius, angleList(0), angleList(angleList.Count - 1))
                End If
            End If


            Dim Startptf As New PointDouble(textObj.X, textObj.Y)
            Dim Endptf As New PointDouble()
            Endptf = ComponentMath.GetExtendPt(Startptf, textObj.Angle, textObj.MBR.XMax)
            ComponentMath.OrderLine(Startptf, Endptf)

            ' The text's two ends are projected onto the arc, and an arc between their angles
            ' about the centre stands for the text's extent.
            beginPt = CADCommGraphyClass.ProjectPointToArc(Startptf, arcObj)
            endPt = CADCommGraphyClass.ProjectPointToArc(Endptf, arcObj)
            ComponentMath.OrderLine(beginPt, endPt)

            Dim viewAngle1 As Double = ComponentMath.GetLineAngle(beginPt, originPt)
            Dim viewAngle2 As Double = ComponentMath.GetLineAngle(endPt, originPt)

            Dim minAngle As Double = Math.Min(viewAngle1, viewAngle2)
            Dim maxAngle As Double = Math.Max(viewAngle1, viewAngle2)

            Dim newarc As GraphicsBlock = LayerObjectClass.ConstructGraphy1(originPt, arcRadius, minAngle, maxAngle)


            '开始分3段
            Dim arcDglList As List(Of ArcBlock) = CADCommGraphyClass.CutArcByCount(arcObj, 3)
            len1 = LayerObjectClass.GetCrossPartLen(arcDglList(0), newarc)
            len2 = LayerObjectClass.GetCrossPartLen(arcDglList(1), newarc)
            len3 = LayerObjectClass.GetCrossPartLen(arcDglList(2), newarc)
        End If


        ' GetDirection gives the side of the girder line on which the text midpoint lies; the sign
        ' is inverted for text turned between 92 and 268 degrees and again when isJCL is set, so
        ' the two inversions cancel.
        Dim Direction As Integer = CADCommGraphyClass.GetDirection(beginPt, endPt, CADCommTextClass.GetTextMidPt(textObj))
        If textObj.Angle > 92 AndAlso textObj.Angle < 268 Then
            Direction = Direction * -1
        End If

        If isJCL Then
            Direction = Direction * -1
        End If

        ' A longitudinal text on side -1 is Down. Otherwise the largest overlap picks the third,
        ' with 1 unit of tolerance, and a middle third that ties within 1 with a non-zero end
        ' third is Middle. len1 0, len2 400, len3 120 gives Middle; len1 500, len2 80, len3 0
        ' gives Left, which becomes Right for text at 180 degrees. All three at 0 also gives
        ' Middle.
        If PreferType = 1 Then
            If Direction = -1 Then
                PosType = PosRebarType.Down
            Else
                If len2 > 0 AndAlso len1 > 0 AndAlso Math.Abs(len2 - len1) <= 1 OrElse (len2 > 0 AndAlso len3 > 0 AndAlso Math.Abs(len2 - len3) <= 1) Then
                    PosType = PosRebarType.Middle
                ElseIf len2 + 1 > len1 AndAlso len2 + 1 > len3 Then
                    PosType = PosRebarType.Middle
                ElseIf len1 + 1 > len2 AndAlso len1 + 1 > len3 Then
                    PosType = PosRebarType.Left
                ElseIf len3 + 1 > len2 AndAlso len3 + 1 > len1 Then
                    PosType = PosRebarType.Right
                End If
                If textObj.Angle > 92 AndAlso textObj.Angle < 268 Then
                    If PosType = PosRebarType.Left Then
                        PosType = PosRebarType.Right
                    ElseIf PosType = PosRebarType.Right Then
                        PosType = PosRebarType.Left
                    End If
                End If
            End If

        ElseIf PreferType = 2 OrElse PreferType = 3 Then
            PosType = PosRebarType.OverlayDownRight

        End If

        Return PosType
    End Function

    ''' <summary>
    ''' For each pair of matched girders with the same name, taken once with i before j, a girder
    ''' with neither an upper nor a lower longitudinal string takes the whole JZRebarInfo of one
    ''' that has either. Which donor is used depends on girderIdList order, since a girder that has
    ''' been filled no longer counts as empty.
    ''' </summary>
    Private Sub ApplyRebarBySameName(ByVal quadTreeGirder As QuadTreeClass, ByVal girderKsDataDic As Dictionary(Of Integer, GirderKsDataClass), ByVal girderIdList As List(Of Integer))
        For i = 0 To girderIdList.Count - 1
            Dim girderKsDataI As GirderKsDataClass = Nothing
            If girderKsDataDic.TryGetValue(girderIdList(i), girderKsDataI) = False Then Continue For
            If girderKsDataI Is Nothing Then Continue For
            Dim jzRebarInfoI As CentralizedAnnotationInfo = girderKsDataI.JZRebarInfo
            For j = i + 1 To girderIdList.Count - 1
                Dim girderKsDataJ As GirderKsDataClass = Nothing
                If girderKsDataDic.TryGetValue(girderIdList(j), girderKsDataJ) = False Then Continue For
                If girderKsDataJ Is Nothing Then Continue For
                Dim jzRebarInfoJ As CentralizedAnnotationInfo = girderKsDataJ.JZRebarInfo
                ' IsSameName treats two empty names as the same.
                If IsSameName(jzRebarInfoI.namestr, jzRebarInfoJ.namestr) = False Then Continue For

                If (String.IsNullOrEmpty(jzRebarInfoI.downzjstr) = False OrElse String.IsNullOrEmpty(jzRebarInfoI.upzjstr) = False) _
                        AndAlso (String.IsNullOrEmpty(jzRebarInfoJ.downzjstr) AndAlso String.IsNullOrEmpty(jzRebarInfoJ.upzjstr)) Then
                    girderKsDataJ.JZRebarInfo = girderKsDataI.JZRebarInfo
                ElseIf String.IsNullOrEmpty(jzRebarInfoI.downzjstr) AndAlso String.IsNullOrEmpty(jzRebarInfoI.upzjstr) _
                        AndAlso (String.IsNullOrEmpty(jzRebarInfoJ.downzjstr) = False OrElse String.IsNullOrEmpty(jzRebarInfoJ.upzjstr) = False) Then
                    girderKsDataI.JZRebarInfo = girderKsDataJ.JZRebarInfo
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Compares two names after removing section sizes such as 300*600 and, when regex1, regex2 or
    ''' regex3 matches and the name contains ⌀, cutting it before the first ⌀. Together the tests
    ''' below require the reduced names to be equal: "KL1 300*600" and "KL1" both reduce to "KL1"
    ''' and match, and two empty names count as the same.
    ''' </summary>
    Private Function IsSameName(ByVal pName As String, ByVal mName As String) As Boolean
        Dim nameRegex1 As New Regex("")
        Dim nameRegex2 As New Regex("")
        Dim numberDic As New Dictionary(Of Integer, Integer)
        If regexSize.IsMatch(pName) Then pName = regexSize.Replace(pName, "").Trim
        If regexSize.IsMatch(mName) Then mName = regexSize.Replace(mName, "").Trim
        If ((regex1.IsMatch(pName) OrElse regex2.IsMatch(pName)) OrElse regex3.IsMatch(pName)) AndAlso pName.Contains("⌀") Then pName = Trim(pName.Substring(0, pName.IndexOf("⌀")))
        If ((regex1.IsMatch(mName) OrElse regex2.IsMatch(mName)) OrElse regex3.IsMatch(mName)) AndAlso mName.Contains("⌀") Then mName = Trim(mName.Substring(0, mName.IndexOf("⌀")))
        ' Fails when pName is non-empty and lacks mName, or when only pName is empty; otherwise
        ' the names still have to be equal.
        If Not (String.IsNullOrEmpty(pName) OrElse pName.Contains(mName)) OrElse (String.IsNullOrEmpty(mName) = False AndAlso String.IsNullOrEmpty(pName)) Then
            Return False
        ElseIf pName <> mName Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Runs BzLineFindGirder three times over the same list, each pass seeing only the groups and
    ''' girders earlier passes left unmatched: first with angle and IsLineChLine tests and no
    ''' lengthening, then without the angle test and with lengthening up to 300, then without either
    ''' test and without the uniqueness rule. The same tree object is returned.
    ''' </summary>
    Private Function GetGirderConcentrateRebarData(ByVal nameBzInfoList As List(Of AnnotationInfo), ByVal quadTreeGirder As QuadTreeClass, ByVal girderKsDataDic As Dictionary(Of Integer, GirderKsDataClass), ByVal girderIdList As List(Of Integer)) As QuadTreeClass
        BzLineFindGirder(nameBzInfoList, quadTreeGirder, girderKsDataDic, girderIdList, True, True, True, 0)
        BzLineFindGirder(nameBzInfoList, quadTreeGirder, girderKsDataDic, girderIdList, False, True, True, 300)
        BzLineFindGirder(nameBzInfoList, quadTreeGirder, girderKsDataDic, girderIdList, False, False, False, 300)
        Return quadTreeGirder
    End Function

    ''' <param name="BzInfoList">要遍历的标注</param>
    ''' <param name="quadTreeGirder">要集中标注匹配的四叉树</param>
    ''' <param name="girderKsDataDic">要集中标注匹配梁线的字典 key为ks id value为ks类</param>
    ''' <param name="girderIdList">保存ks id的列表</param>
    ''' <remarks>利用集中标注文字找同名称的梁线，匹配集中标注</remarks>
    Private Sub BzLineFindGirder(ByVal BzInfoList As List(Of AnnotationInfo), ByRef quadTreeGirder As QuadTreeClass, ByVal girderKsDataDic As Dictionary(Of Integer, GirderKsDataClass), ByVal girderIdList As List(Of Integer), Optional ByVal isSameAngle As Boolean = True, Optional ByVal isVertical As Boolean = True, Optional onlyOne As Boolean = True, Optional continueValue As Integer = 0)
        For i = BzInfoList.Count - 1 To 0 Step -1
            ' Stops once girderIdList holds as many ids as GetAllGraphy returns for the tree.
            If girderIdList.Count = quadTreeGirder.GetAllGraphy.Count Then Exit For
            Dim bzInfo As AnnotationInfo = BzInfoList(i)
            '点1 点2
            Dim textUnion As GraphicsBlock = bzInfo.graphyList.Last
            Dim area As MBRDoubleVar = OverlayClass.GetMbrByAreaObj(textUnion)
            Dim temppt1 As New PointDouble
            Dim temppt2 As New PointDouble
            textUnion.GetBegEndPoint(temppt1, temppt2)
            ' The angle test uses the name text's angle.
            Dim angle1 As Integer = bzInfo.nameText.Angle '文字的角度
            Dim ExtenMbr As MBRDoubleVar = CADCommGraphyClass.ExtenMBR((area), 300) '扩展下
            Dim idList As List(Of Integer) = quadTreeGirder.GetIdListByMBR(ExtenMbr)
            If idList Is Nothing Or idList.Count = 0 Then Continue For

            idList = idList.Distinct.ToList

            Dim leftPt As PointDouble
            Dim rightPt As PointDouble
            If bzInfo.graphyList.Count > 1 Then
                Dim preLine As GraphicsBlock = bzInfo.graphyList(bzInfo.graphyList.Count - 2)
                Dim prestartPt As PointDouble
                Dim preendPt As PointDouble
                preLine.GetBegEndPoint(prestartPt, preendPt)
                If TypeOf preLine Is PolyLineBlock Then
                    If (ComponentMath.IsOnSect(temppt1, preendPt, prestartPt) OrElse (ComponentMath.IsSamePoint(temppt1, prestartPt))) OrElse (ComponentMath.IsSamePoint(temppt1, preendPt)) Then
                        leftPt = temppt2
                    ElseIf (ComponentMath.IsOnSect(temppt2, preendPt, prestartPt) OrElse (ComponentMath.IsSamePoint(temppt2, prestartPt))) OrElse (ComponentMath.IsSamePoint(temppt2, preendPt)) Then
                        rightPt = temppt1
                    End If
                ElseIf TypeOf preLine Is ArcBlock Then
                    If (ComponentMath.IsOnArc(temppt1, preLine) OrElse (ComponentMath.IsSamePoint(temppt1, prestartPt))) OrElse (ComponentMath.IsSamePoint(temppt1, preendPt)) Then
                        leftPt = temppt2
                    ElseIf (ComponentMath.IsOnArc(temppt2, preLine) OrElse (ComponentMath.IsSamePoint(temppt2, prestartPt))) OrElse (ComponentMath.IsSamePoint(temppt2, preendPt)) Then
                        rightPt = temppt1
                    End If
                End If
            Else
                leftPt = temppt2
                rightPt = temppt1
            End If

            For kk = 0 To continueValue Step 50
                '从两边延拓
                temppt1 = ComponentMath.GetExtendPt(temppt2, temppt1, kk)
                temppt2 = ComponentMath.GetExtendPt(temppt1, temppt2, kk)
                If Not rightPt.Equals(New PointDouble) Then
                    rightPt = temppt1
                End If
                If Not leftPt.Equals(New PointDouble) Then
                    leftPt = temppt2
                End If
                Dim interCount As Integer = 0
                Dim Minlen As Double = Double.MaxValue
                ' Receives the best girder id from GetGirderId; it is read only after Minlen shows
                ' that this step set it.
                Dim girderKsDataIndex As Integer
                For Each id In idList
                    '梁线id已经用过 直接跳过
                    If girderIdList.Contains(id) Then Continue For

                    Dim girderKsDataItem As GirderKsDataClass = Nothing
                    If girderKsDataDic.TryGetValue(id, girderKsDataItem) = False Then Continue For
                    If girderKsDataItem Is Nothing Then Continue For
                    Dim girderGraphList As List(Of GraphsKsDataClass) = girderKsDataItem.GraphsKsDataList
                    For j = 0 To girderGraphList.Count - 1
                        Dim girderGraph As GraphsKsDataClass = girderGraphList(j)
                        '判断与面积是否相交
                        GetGirderId(isSameAngle, isVertical, temppt1, temppt2, angle1, leftPt, rightPt, interCount, Minlen, girderKsDataIndex, id, girderGraph.GirderGraphs)

                        Dim GirderGraphsList As List(Of GirderGraphsClass) = girderGraph.GirderGraphsList
                        For k = 0 To GirderGraphsList.Count - 1
                            Dim childGirderGraphsList As GirderGraphsClass = GirderGraphsList(k)
                            GetGirderId(isSameAngle, isVertical, temppt1, temppt2, angle1, leftPt, rightPt, interCount, Minlen, girderKsDataIndex, id, childGirderGraphsList)
                        Next
                    Next
                Next
                ' Here interCount is the number of crossing points over all candidates, so with
                ' onlyOne the segment must cross the bands exactly once.
                If Minlen <> Double.MaxValue AndAlso (interCount = 1 OrElse onlyOne = False) Then
                    '找到了 退出循环
                    Dim girderKsDataItem As GirderKsDataClass = Nothing
                    ' Continue For moves on to the next lengthening step.
                    If girderKsDataDic.TryGetValue(girderKsDataIndex, girderKsDataItem) = False Then Continue For
                    If girderKsDataItem Is Nothing Then Continue For

                    Dim keyVal As Integer = girderKsDataItem.curEleId
                    Dim gjzs As String = ""
                    Dim gjstr As String = ""
                    If bzInfo.hoopingList.Count > 0 Then
                        gjstr = bzInfo.hoopingList(0).TextStr.Trim

                        If gjstr.Contains("⌀") AndAlso gjstr.Contains("(") Then
                            gjzs = Regex.Replace(gjstr, "[\(\)]", "")
                            gjstr = gjstr.Substring(0, gjstr.IndexOf("("c))
                        End If
                    End If
                    Dim upzjstr As String = ""
                    Dim downzjstr As String = ""
                    If bzInfo.zxSteelList.Count = 1 Then
                        Dim arrStr As String() = bzInfo.zxSteelList(0).TextStr.Replace("；", ";").Split(";")
                        If arrStr.Length > 1 Then
                            upzjstr = arrStr(0).Trim
                            downzjstr = arrStr(1).Trim
                        Else
                            upzjstr = arrStr(0).Trim
                        End If
                    ElseIf bzInfo.zxSteelList.Count > 1 Then
                        upzjstr = bzInfo.zxSteelList(0).TextStr.Trim
                        downzjstr = bzInfo.zxSteelList(1).TextStr.Trim
                    End If
                    Dim yjstr As String = ""
                    If bzInfo.waistSteelList.Count > 0 Then
                        yjstr = bzInfo.waistSteelList(0).TextStr.Trim
                    End If

                    ' The record is built from the group's first hoop and waist texts and one or
                    ' two longitudinal texts, with the same splitting and 层/道 clean-up as the
                    ' positional records; here the strings go to upzjstr and downzjstr, and the
                    ' lower string also gets the dot removal.
                    Dim CentralizedAnnotationInfo As New CentralizedAnnotationInfo

                    CentralizedAnnotationInfo.namestr = bzInfo.nameText.TextStr

                    If gjstr.Contains("道") = False AndAlso gjstr.Contains("层") Then
                        gjstr = gjstr.Replace(".", "")
                    End If
                    CentralizedAnnotationInfo.gjstr = gjstr
                    If yjstr.Contains("层") AndAlso (yjstr.Contains("(外)") = False OrElse yjstr.Contains(".") = False) Then
                        yjstr = "(外)" & yjstr
                    End If


                    CentralizedAnnotationInfo.yjstr = yjstr
                    If upzjstr.Contains("道") = False AndAlso upzjstr.Contains("层") Then
                        upzjstr = upzjstr.Replace(".", "")
                    End If
                    CentralizedAnnotationInfo.upzjstr = upzjstr
                    If downzjstr.Contains("道") = False AndAlso downzjstr.Contains("层") Then
                        downzjstr = downzjstr.Replace(".", "")
                    End If
                    CentralizedAnnotationInfo.downzjstr = downzjstr

                    CentralizedAnnotationInfo.gjzs = gjzs
                    ' When isJCL is set the upper and lower longitudinal strings change places.
                    If isJCL Then
                        Dim downzj As String = CentralizedAnnotationInfo.downzjstr
                        CentralizedAnnotationInfo.downzjstr = CentralizedAnnotationInfo.upzjstr
                        CentralizedAnnotationInfo.upzjstr = downzj
                    End If

                    ' Replaces any earlier JZRebarInfo; adding the id both excludes this girder
                    ' from later matches and admits it to positional matching.
                    girderKsDataItem.JZRebarInfo = CentralizedAnnotationInfo
                    girderIdList.Add(girderKsDataIndex)
                    BzInfoList.RemoveAt(i)
                    Exit For
                End If
            Next

        Next
    End Sub

    ''' <summary>
    ''' Like GetGirderKsDataIndex but for whole girders: it records only newId and the distance, and
    ''' interCount rises for every crossing point whatever its distance. The same 2-unit angle test,
    ''' IsLineChLine test, 600 limit and left/right rules apply, and arc girders skip the two line
    ''' tests.
    ''' </summary>
    Private Sub GetGirderId(ByVal isSameAngle As Boolean, ByVal isVertical As Boolean, ByVal pt1 As PointDouble, ByVal pt2 As PointDouble, ByVal angle1 As Integer, ByVal leftPt As PointDouble, ByVal rightPt As PointDouble, ByRef interCount As Integer, ByRef minlen As Double, ByRef id As Integer, ByVal newId As Integer, ByVal GirderGraphs As GirderGraphsClass)
        '判断与面积是否相交
        Dim lineObj As GraphicsBlock = GirderGraphs.lineObj
        Dim width As Double = GirderGraphs.width
        Dim area As GraphicsBlock = CADCommGraphyClass.GetAreaObj(lineObj, width / 2)
        '多段线两头的点
        If TypeOf lineObj Is PolyLineBlock Then
            '判断方向是否一致
            Dim ptGirder1 As New PointDouble
            Dim ptGirder2 As New PointDouble
            lineObj.GetBegEndPoint(ptGirder1, ptGirder2)
            Dim lineAngle2 = GraphicsMathLib.ComponentMath.GetLineAngle(ptGirder1, ptGirder2)
            If isSameAngle AndAlso CADComponentMath.IsSameAngle(angle1, lineAngle2, 2) = False Then Exit Sub
            If isVertical AndAlso ComponentMath.IsLineChLine(pt1, pt2, ptGirder1, ptGirder2) = False Then Exit Sub
        End If

        Dim ptlist As List(Of PointDouble) = CADCommGraphyClass.GetTowObjsIntersectPts(LayerObjectClass.ConstructGraphy(pt1, pt2), area)

        If leftPt.Equals(New PointDouble) = False AndAlso rightPt.Equals(New PointDouble) Then
            If ptlist.Count > 0 Then
                '计算是左边 还是右边
                For Each pt As PointDouble In ptlist
                    interCount += 1
                    Dim len = ComponentMath.CalcDistance(leftPt, pt)
                    If len < minlen AndAlso len < 600 Then
                        id = newId

                        minlen = len
                    End If
                Next
            End If

        ElseIf rightPt.Equals(New PointDouble) = False AndAlso leftPt.Equals(New PointDouble) Then
            If ptlist.Count > 0 Then
                '计算是左边 还是右边
                For Each pt As PointDouble In ptlist
                    interCount += 1
                    Dim len = ComponentMath.CalcDistance(rightPt, pt)
                    If len < minlen AndAlso len < 600 Then
                        id = newId

                        minlen = len
                    End If
                Next
            End If

        Else
            If ptlist.Count > 0 Then
                '计算是左边 还是右边
                For Each pt As PointDouble In ptlist
                    interCount += 1
                    Dim len = Math.Min(ComponentMath.CalcDistance(rightPt, pt), ComponentMath.CalcDistance(leftPt, pt))

                    If len < minlen AndAlso len < 600 Then
                        id = newId

                        minlen = len
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds the annotation groups in three stages. With the DK texts in
    ''' UnionGraphyClass.textQuadTree the first GroupConcentrateData call yields nameBzInfoList, a
    ''' second call over the texts still left yields nonNameBzInfoList, and UnionTexts(200) clusters
    ''' the rest into line-free groups in posBzInfoList. Between stages bzTextList is cleared,
    ''' GetUnionTexts puts the texts it did not use back into it, and those are handed to
    ''' UnionGraphyClass.AddTexts.
    ''' </summary>
    Private Sub GroupRebarData(ByVal bzTextList As List(Of TextObjectBlock), ByVal bzLineList As List(Of GraphicsBlock), ByRef nameBzInfoList As List(Of AnnotationInfo), ByRef nonNameBzInfoList As List(Of AnnotationInfo), ByRef posBzInfoList As List(Of AnnotationInfo))
        Dim quadtree As New QuadTreeClass
        For Each obj In bzLineList
            quadtree.InsertObj(obj)
        Next
        ' Overlapping lines are removed before grouping, as in the single-girder clipping.
        quadtree = CADCommGraphyClass.DeleteLineByOver(quadtree)

        '将所有梁名保存起来，从文字列表中，倒着遍历，把符合梁名规范的文字放入梁名的文字集合中，并不停的从文字集合中删除
        CADCommTextClass.DeleteTextBySamePoint(bzTextList)
        Dim girderNumbertTextList As New List(Of TextObjectBlock)

        For itext = bzTextList.Count - 1 To 0 Step -1
            Dim txtObj As TextObjectBlock = bzTextList(itext)

            ' The test is case-insensitive through ToUpper; every text with DK goes to the name
            ' tree and leaves bzTextList.
            If txtObj.TextStr.ToUpper.Contains("DK") = False Then Continue For
            girderNumbertTextList.Add(txtObj)
            bzTextList.RemoveAt(itext)
        Next


        Dim quadTreeGirder As New QuadTreeClass
        For Each obj In girderNumbertTextList
            quadTreeGirder.InsertObj(obj)
        Next

        UnionGraphyClass.graphyQuadTree = quadtree
        UnionGraphyClass.textQuadTree = quadTreeGirder
        Dim graphyGrouplist As List(Of UnionGraphyClass.GraphicsGroupClass) = GroupConcentrateData()
        ' After the DK texts are taken out, the remaining texts go to UnionGraphyClass.Init, and
        ' bzTextList is emptied so GetUnionTexts can collect its leftovers there.
        UnionGraphyClass.Init(bzTextList, Nothing)
        bzTextList.Clear()
        nameBzInfoList = GetUnionTexts(graphyGrouplist, 350)
        UnionGraphyClass.AddTexts(bzTextList)
        bzTextList.Clear()
        Dim graphyGrouplist2 As List(Of UnionGraphyClass.GraphicsGroupClass) = GroupConcentrateData()

        nonNameBzInfoList = GetUnionTexts(graphyGrouplist2, 350)
        UnionGraphyClass.AddTexts(bzTextList)
        Dim textListDic As Dictionary(Of Integer, List(Of TextObjectBlock)) = Nothing
        ' Texts left after both grouping passes are clustered with a distance of 200.
        textListDic = UnionGraphyClass.UnionTexts(200)

        For Each textList As List(Of TextObjectBlock) In textListDic.Values
            Dim bzInfo As New AnnotationInfo
            Dim zxSteelList As New List(Of TextObjectBlock)
            Dim hoopingList As New List(Of TextObjectBlock)
            Dim waistSteelList As New List(Of TextObjectBlock)
            Dim DimensionList As New List(Of TextObjectBlock)
            Dim nameStr As String = ""
            ' Each text is trimmed and stripped of ordinary spaces in place, then classified as
            ' waist, hoop or longitudinal, first match winning. A waist text gets a dot after its
            ' first character, so "N4" becomes "N.4", and is kept only when RegexFM reports a
            ' digit. Texts matching nothing are left out.
            For i = textList.Count - 1 To 0 Step -1
                Dim text As TextObjectBlock = textList(i)
                text.TextStr = text.TextStr.Trim
                text.TextStr = Regex.Replace(text.TextStr, " ", "")
                If regularYaoJin.IsMatch(text.TextStr) Then
                    If RegexFM.IsMatch(text.TextStr, "[0-9]", Nothing) Then
                        text.TextStr = text.TextStr(0) & "." & text.TextStr.Substring(1)
                        waistSteelList.Add(text)
                    End If

                ElseIf regularHGJ.IsMatch(text.TextStr) Then
                    hoopingList.Add(text)
                ElseIf IsVerticalGJ(text.TextStr) Then
                    zxSteelList.Add(text)

                End If
            Next
            ' These clusters carry no graphics; PosBzFindGirder places them by text geometry
            ' alone.
            If hoopingList.Count + zxSteelList.Count + waistSteelList.Count > 0 Then
                bzInfo.hoopingList = hoopingList
                bzInfo.zxSteelList = zxSteelList
                bzInfo.waistSteelList = waistSteelList
                posBzInfoList.Add(bzInfo)
            End If
        Next


    End Sub
    ''' <summary>
    ''' 分组
    ''' </summary>
    Private Function GroupConcentrateData() As List(Of UnionGraphyClass.GraphicsGroupClass)
        Dim res As List(Of UnionGraphyClass.GraphicsGroupClass) = UnionGraphyClass.UnionTextAndGraphy(1000, False, True, True, True, False, True)
        res.AddRange(UnionGraphyClass.UnionTextAndGraphy(1000, False, False, False, True, False, True))
        res.AddRange(UnionGraphyClass.UnionTextAndGraphy(1000, True, True, True, True, False, True))
        res.AddRange(UnionGraphyClass.UnionTextAndGraphy(1000, True, False, False, True, False, True))
        res.AddRange(UnionGraphyClass.UnionTextAndGraphy(1500, True, False, False, True, False, True))
        res.AddRange(UnionGraphyClass.UnionTextAndGraphy(2000, True, False, False, True, False, True))
        Return res
    End Function

    ''' <summary>
    ''' Turns line-and-text groups into AnnotationInfo records. The first text of a group is its
    ''' main text and the first graphic its line; texts found within distance are classified, and
    ''' the nearest hoop, waist and longitudinal texts are attached, with a possible second
    ''' longitudinal text. Texts it does not use are added to bzTextList for the next stage.
    ''' </summary>
    Private Function GetUnionTexts(ByVal graphicsGroupList As List(Of UnionGraphyClass.GraphicsGroupClass), ByVal distance As Double) As List(Of AnnotationInfo)
        Dim newbzInfoList As New List(Of AnnotationInfo)
        Dim singleText As String = ""
        For Each graphicsGroup As UnionGraphyClass.GraphicsGroupClass In graphicsGroupList
            ' A group of four or more graphics in which GetMaxClose finds a closed outline is not
            ' taken as an annotation; its texts go back to bzTextList.
            If graphicsGroup.GraphyObjs.Count >= 4 Then
                Dim bigObjs As New List(Of GraphicsBlock)
                CADCommGraphyClass.GetMaxClose(graphicsGroup.GraphyObjs, bigObjs)
                If bigObjs IsNot Nothing AndAlso bigObjs.Count > 0 Then
                    '去除集中标注干扰线
                    bzTextList.AddRange(graphicsGroup.TextList)
                    Continue For
                End If
            End If
            Dim bzInfo As New AnnotationInfo
            bzInfo.graphyList = graphicsGroup.GraphyObjs
            Dim lineObj As GraphicsBlock = graphicsGroup.GraphyObjs(0)
            ' A group whose first graphic is an arc produces no record and puts none of its texts
            ' back.
            If TypeOf lineObj Is ArcBlock Then
            Else
                Dim textUnion As TextObjectBlock = graphicsGroup.TextList(0)
                Dim leftTextList As New List(Of TextObjectBlock)
                leftTextList = UnionGraphyClass.TextAndLineFindTexts(textUnion, lineObj, distance)
                Dim zxSteelList As New List(Of TextObjectBlock)
                Dim hoopingList As New List(Of TextObjectBlock)
                Dim waistSteelList As New List(Of TextObjectBlock)
                Dim DimensionList As New List(Of TextObjectBlock)
                For i = leftTextList.Count - 1 To 0 Step -1
                    Dim text As TextObjectBlock = leftTextList(i)
                    text.TextStr = text.TextStr.Trim
                    text.TextStr = Regex.Replace(text.TextStr, " ", "")
                    ' Same classification and waist dot insertion as in GroupRebarData.
                    If regularYaoJin.IsMatch(text.TextStr) Then
                        If RegexFM.IsMatch(text.TextStr, "[0-9]", Nothing) Then
                            text.TextStr = text.TextStr(0) & "." & text.TextStr.Substring(1)
                            waistSteelList.Add(text)

                        End If

                    ElseIf regularHGJ.IsMatch(text.TextStr) Then

                        hoopingList.Add(text)
                    ElseIf IsVerticalGJ(text.TextStr) Then

                        zxSteelList.Add(text)

                    End If
                Next
                Dim textUnionBlock As UnionBlock = CADCommTextClass.GetGraphyByText(textUnion)
                '先提取箍筋
                If hoopingList.Count > 0 Then
                    Dim minIndex As Integer = GetMinLenBzIndex(lineObj, textUnion, hoopingList)
                    If minIndex <> -1 Then
                        bzInfo.hoopingList.Add(hoopingList(minIndex))
                        hoopingList.RemoveAt(minIndex)
                    End If
                End If
                '再提取腰筋
                If waistSteelList.Count > 0 Then
                    Dim minIndex As Integer = GetMinLenBzIndex(lineObj, textUnion, waistSteelList)
                    If minIndex <> -1 Then
                        bzInfo.waistSteelList.Add(waistSteelList(minIndex))
                        waistSteelList.RemoveAt(minIndex)
                    End If
                End If

                If zxSteelList.Count > 0 Then
                    Dim minIndex As Integer = GetMinLenBzIndex(lineObj, textUnion, zxSteelList)
                    If minIndex <> -1 Then
                        Dim topTextObj As TextObjectBlock = zxSteelList(minIndex)
                        zxSteelList.RemoveAt(minIndex)
                        bzInfo.zxSteelList.Add(topTextObj)
                        Dim unionTopTextObj As UnionBlock = CADCommTextClass.GetGraphyByText(topTextObj)
                        Dim arr As String() = topTextObj.TextStr.Replace("；", ";").Split(";")
                        ' When the chosen text is not a pair like "a;b" whose two parts both match
                        ' regularVGJ, a second longitudinal text is sought: it must lie on the
                        ' same line as the first (tolerances 5 and 20) or at a line distance
                        ' within 100 of the first, and its outline must be within 350 of the
                        ' first's; the nearest wins.
                        If arr.Length < 2 OrElse (Not regularVGJ.IsMatch(arr(0)) OrElse Not regularVGJ.IsMatch(arr(1))) Then
                            '如果是单标注则第二道上下指针指向同一个筋，查看第二道是否有另一根筋
                            Dim startPt As New PointDouble(topTextObj.X, topTextObj.Y)
                            Dim endPt As PointDouble = ComponentMath.GetExtendPt(startPt, topTextObj.Angle, topTextObj.MBR.XMax)
                            Dim lineGTopText = LayerObjectClass.ConstructGraphy(startPt, endPt)
                            Dim len = CADCommGraphyClass.GraphyToGraphyMinDistance(lineGTopText, lineObj)
                            Dim minLen As Double = Double.MaxValue
                            Dim minIndex1 As Integer = -1

                            For i = zxSteelList.Count - 1 To 0 Step -1
                                Dim textobj As TextObjectBlock = zxSteelList(i)
                                Dim startPt1 As New PointDouble(textobj.X, textobj.Y)
                                Dim endPt1 As PointDouble = ComponentMath.GetExtendPt(startPt1, textobj.Angle, textobj.MBR.XMax)
                                Dim lineGTopText1 = LayerObjectClass.ConstructGraphy(startPt1, endPt1)
                                '两根筋方向一致
                                If CADComponentMath.IsOnTheSameLine(startPt, endPt, startPt1, endPt1, 5, 20) = False Then
                                    Dim len1 = CADCommGraphyClass.GraphyToGraphyMinDistance(lineGTopText1, lineObj)
                                    If Math.Abs(len - len1) > 100 Then Continue For
                                End If

                                '两段文字之间的距离

                                Dim unionTopTextObj1 As UnionBlock = CADCommTextClass.GetGraphyByText(textobj)
                                Dim len2 = CADCommGraphyClass.GraphyToGraphyMinDistance(unionTopTextObj, unionTopTextObj1)
                                If len2 < minLen AndAlso len2 < 350 Then
                                    minLen = len2
                                    minIndex1 = i
                                End If

                            Next
                            If minIndex1 <> -1 Then
                                '添加第二道
                                bzInfo.zxSteelList.Add(zxSteelList(minIndex1))
                                zxSteelList.RemoveAt(minIndex1)
                            End If

                        End If


                    End If
                End If

                ' A main text with DK makes a named record. Otherwise the group is kept only when
                ' more than one text was found near it, else those texts return to bzTextList. In
                ' both kept cases the unused classified texts return, while texts that matched no
                ' pattern do not.
                If textUnion.TextStr.ToUpper.Contains("DK") = True Then
                    bzInfo.nameText = textUnion
                    newbzInfoList.Add(bzInfo)
                    If hoopingList.Count > 0 Then
                        bzTextList.AddRange(hoopingList)
                    End If
                    If waistSteelList.Count > 0 Then
                        bzTextList.AddRange(waistSteelList)
                    End If
                    If zxSteelList.Count > 0 Then
                        bzTextList.AddRange(zxSteelList)
                    End If
                Else
                    If leftTextList.Count <= 1 Then
                        bzTextList.AddRange(leftTextList)
                    Else
                        newbzInfoList.Add(bzInfo)
                        If hoopingList.Count > 0 Then
                            bzTextList.AddRange(hoopingList)
                        End If
                        If waistSteelList.Count > 0 Then
                            bzTextList.AddRange(waistSteelList)
                        End If
                        If zxSteelList.Count > 0 Then
                            bzTextList.AddRange(zxSteelList)
                        End If
                    End If
                End If
            End If
        Next
        Return newbzInfoList
    End Function

    ''' <summary>
    ''' True only when the whole text matches regularVGJ.
    ''' </summary>
    Private Function IsVerticalGJ(ByVal name As String) As Boolean
        If regularVGJ.IsMatch(name) = False Then Return False
        Return True

    End Function

    ''' <summary>
    ''' 得到最近的文字
    ''' </summary>
    ''' <param name="lineObj">线</param>
    ''' <param name="textObj">文字</param>
    ''' <param name="textList">要遍历的文字列表</param>
    Private Function GetMinLenBzIndex(ByVal lineObj As GraphicsBlock, ByVal textObj As TextObjectBlock, ByVal textList As List(Of TextObjectBlock)) As Integer
        Dim minLen As Double = Double.MaxValue
        Dim minBzIndex As Integer = -1 '存最小索引
        Dim temppt1, temppt2 As New PointDouble
        lineObj.GetBegEndPoint(temppt1, temppt2)
        '文字的长度点
        Dim tempPt8 As New PointDouble(textObj.X, textObj.Y)
        Dim tempPt9 As New PointDouble
        tempPt9 = ComponentMath.GetExtendPt(tempPt8, textObj.Angle, textObj.MBR.XMax)
        Dim unionTextObj As UnionBlock = CADCommTextClass.GetGraphyByText(textObj)
        For i = textList.Count - 1 To 0 Step -1
            Dim testTextObj As TextObjectBlock = textList(i)
            Dim pt1 As New PointDouble(testTextObj.X, testTextObj.Y)
            Dim pt2 As PointDouble
            pt2 = ComponentMath.GetExtendPt(pt1, testTextObj.Angle, testTextObj.MBR.XMax)
            '判断是否在范围内
            If CADComponentMath.LineProjetAndParallHalf(tempPt8, tempPt9, pt1, pt2, 2) = False Then Continue For
            Dim unionTestTextObj As UnionBlock = CADCommTextClass.GetGraphyByText(testTextObj)
            Dim foot As PointDouble = ComponentMath.NormalLineInterSect(pt1, temppt1, temppt2)
            Dim len = ComponentMath.CalcDistance(foot, pt1)
            If len < minLen Then
                minLen = len
                minBzIndex = i
            End If
        Next
        Return minBzIndex
    End Function


    ''' <summary>
    ''' Registers each girder once under its curEleId: the bands of its main and child graphs are
    ''' gathered into one array, combined with ConstructGraphy and inserted into the tree, and the
    ''' girder is added to the dictionary. A later girder whose id is already present is skipped, so
    ''' the first one wins.
    ''' </summary>
    Private Sub AddDataInQuadTree(ByVal GirderKsDataList As List(Of GirderKsDataClass), ByVal girderKsDataDic As Dictionary(Of Integer, GirderKsDataClass), ByVal quadTreeGirder As QuadTreeClass)
        '获取所有的钢筋
        For Each GirderKsDataItem In GirderKsDataList
            If girderKsDataDic.ContainsKey(GirderKsDataItem.curEleId) Then Continue For

            Dim AreaObs As GraphicsBlock() = Nothing
            For Each GirderGraphy In GirderKsDataItem.GraphsKsDataList
                AddAreaObjs(AreaObs, GirderGraphy.GirderGraphs)
                Dim GirderGraphsList As List(Of GirderGraphsClass) = GirderGraphy.GirderGraphsList
                For Each GirderGraphyChild In GirderGraphsList
                    AddAreaObjs(AreaObs, GirderGraphyChild)
                Next
            Next
            Dim GirderGraphyObj As GraphicsBlock = LayerObjectClass.ConstructGraphy(AreaObs)
            quadTreeGirder.InsertObj(GirderKsDataItem.curEleId, GirderGraphyObj)
            girderKsDataDic.Add(GirderKsDataItem.curEleId, GirderKsDataItem)
        Next

    End Sub

    ''' <summary>
    ''' Appends the parts of the graph's band to AreaObs; GetAreaObj has to return a UnionBlock,
    ''' otherwise CType throws InvalidCastException.
    ''' </summary>
    Private Sub AddAreaObjs(ByRef AreaObs As GraphicsBlock(), ByVal GirderGrapyh As GirderGraphsClass)
        '添加到面积集合中
        Dim lineObj As GraphicsBlock = GirderGrapyh.lineObj
        Dim width As Double = GirderGrapyh.width

        Dim area As GraphicsBlock = CADCommGraphyClass.GetAreaObj(lineObj, width / 2)
        For Each item1 As GraphicsBlock In CType(area, UnionBlock).data
            If AreaObs Is Nothing Then
                ReDim AreaObs(0)
            Else
                ' Grows the array by one: an array of length 3 is redimensioned with upper bound
                ' 3, giving length 4, and the new part goes into index 3.
                ReDim Preserve AreaObs(AreaObs.Length)
            End If
            AreaObs(AreaObs.Length - 1) = item1
        Next
    End Sub

    ''' <summary>
    ''' Normalises every text, then keeps only those matching the longitudinal, hoop, waist or
    ''' GirderNameRegex pattern. All other texts are removed from bzTextList before grouping.
    ''' </summary>
    Private Sub MatchText()
        ' Runs backwards so RemoveAt does not skip the next text.
        For i = bzTextList.Count - 1 To 0 Step -1
            Dim curITextObj As TextObjectBlock = bzTextList(i)
            ' Normalisation comes first because the pattern tests read the rewritten text.
            Replaced_Rebar(curITextObj)
            If regularVGJ.IsMatch(curITextObj.TextStr) = False AndAlso regularHGJ.IsMatch(curITextObj.TextStr) = False AndAlso regularYaoJin.IsMatch(curITextObj.TextStr) = False AndAlso GirderNameRegex.IsMatch(curITextObj.TextStr) = False Then
                bzTextList.RemoveAt(i)
            Else
                bzTextList(i) = curITextObj
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rewrites the text in place: RegexFM.Replaced runs first, then every string listed under each
    ''' key of keyStrDic is replaced, each step working on the result of the one before.
    ''' </summary>
    Private Sub Replaced_Rebar(ByRef text As TextObjectBlock)
        '先统一符号
        RegexFM.Replaced(text.TextStr)
        For Each item In keyStrDic
            Dim type As String = item.Key
            Dim valueStrList As List(Of String) = item.Value
            For Each valueStr As String In valueStrList
                text.TextStr = StrToABC_Rebar(text.TextStr, valueStr, type)
            Next
        Next

    End Sub

    ''' <summary>
    ''' Returns str unchanged when value or type is empty. Otherwise both kinds of semicolon in
    ''' value become commas, value is split on commas, and each non-empty piece found in str is
    ''' replaced by the first character of type; type "C" with value "a;b" turns "4a25" into "4C25".
    ''' A full-width comma is not a separator.
    ''' </summary>
    Private Function StrToABC_Rebar(ByVal str As String, ByVal value As String, ByVal type As String) As String
        If String.IsNullOrEmpty(value) OrElse String.IsNullOrEmpty(type) Then Return str
        value = value.Replace("；", ",").Replace(";", ",")
        Dim keyStrArr As String() = value.Split(",")

        For Each keyStr As String In keyStrArr
            If String.IsNullOrEmpty(keyStr) = False AndAlso str.Contains(keyStr) Then
                str = str.Replace(keyStr, type.First)
            End If
        Next

        Return str

    End Function


End Class
