''' <summary>
''' Turns a recognised column detail (pole outline, round longitudinal bars, hoops and their
''' annotation texts) into drawn rebar objects and saved column records. DrawGJZSInfo is the entry
''' point. It estimates a reference distance and a bar radius from the bars, then drives one
''' PolegjzsClass instance to draw the outline, bars and hoops. It then calls SaveIns to build
''' ColumnRebarManage records and appends them to the caller's collection. Bar labels come from
''' GetZXSteelInfo, which runs four passes in a fixed order over one dictionary keyed by orderId.
''' Later passes skip keys already set, except the "角钢" case, and several passes rewrite the shared
''' text lists, so reordering them changes which text a bar receives. Hoop labels come from
''' GetHoopingInfo, which can also change the type of hooping graphics in place.
''' </summary>
Public Class GJIdentificationClass
    ''' <summary>
    ''' 绘制杆件的构件信息
    ''' </summary> 
    Public Function DrawGJZSInfo(PoleInfoData As PoleDataGroupClass,
                                 ByRef gjInfoCol As Collection,
                                 findAllPoleName As Boolean, entirelySameName As Boolean) As Boolean
        ' Returns False without drawing when the detail has no name text, because later steps read
        ' NameTexts(0) for error messages, for the record name and for the text passed to SaveIns.
        ' True means the drawing steps ran, even when SaveIns produced no record. findAllPoleName
        ' chooses repeated SaveIns calls, and entirelySameName is only passed through to SaveIns.
        If PoleInfoData.ColumnDetailsData.ColumnDetailsPosText.NameTexts.Count = 0 Then
            Return False
        End If

        Dim PoleObj As CadLib.GraphicsBlock = PoleInfoData.PoleObj
        Dim colData As ColumnDetailsDataClass = PoleInfoData.ColumnDetailsData
        Dim ClnR As Double = 0
        Dim bhcLen As Double = 0
        ' clnMap groups the distances from each round bar centre to the pole outline. A new
        ' distance joins the first existing key within 3 units and raises that key's count;
        ' otherwise it becomes a new key with count 1. Keys keep the first value seen. With
        ' distances 40, 43 and 46, the 43 joins 40 (the difference is exactly 3), but 46 starts
        ' its own key. ClnR ends as the radius of the last arc or ellipse bar visited.
        Dim clnMap As New Dictionary(Of Double, Integer)
        For i As Integer = 0 To colData.ColumnDetailsRebarGraphy.ZXSteelGraphys.Count - 1
            Dim tb As GraphyTableClass = colData.ColumnDetailsRebarGraphy.ZXSteelGraphys(i)
            Dim clnObj As CadLib.GraphicsBlock = tb.obj
            ' Only arc and ellipse bars count. A bar of any other shape affects neither the
            ' distance estimate nor ClnR.
            If (TypeOf clnObj Is CadLib.ArcBlock) OrElse TryCast(clnObj, CadLib.EllipseBlock) IsNot Nothing Then
                Dim clnCenterPt As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(clnObj.DblMbr)
                ClnR = GraphicsMathLib.ComponentMath.GetRadiusByMbr(clnObj.DblMbr)
                Dim bhcLen1 As Double = RebarCommClass.GetPtToObjbhcPLy(clnCenterPt, PoleObj)
                If clnMap.Count = 0 Then
                    clnMap.Add(bhcLen1, 1)
                Else
                    Dim rob As Double = 0
                    Dim isExixt As Boolean = False
                    For Each bRob As Double In clnMap.Keys
                        If Math.Abs(bRob - bhcLen1) > 3 Then
                            Continue For
                        Else
                            Dim item = clnMap.Item(bRob)
                            item += 1
                            clnMap.Item(bRob) = item
                            isExixt = True
                            Exit For
                        End If
                    Next
                    If isExixt = False Then
                        clnMap.Add(bhcLen1, 1)
                    End If
                End If
            End If
        Next
        ' With no arc or ellipse bars there is no distance to estimate, so the method stops before
        ' anything is drawn and reports False.
        If clnMap.Count = 0 Then
            Return False
        End If
        ' bhcLen is the key with the highest count; for example, counts {40: 3, 60: 1} give 40. On
        ' a tie, the first such key in the dictionary's enumeration wins. This single value is the
        ' reference distance for PolegjzsClass.Init, for GetZXSteelType and for every label pass
        ' inside GetZXSteelInfo.
        Dim maxVol As Integer = clnMap.Max(Function(x) x.Value)
        bhcLen = clnMap.Where(Function(x) x.Value = maxVol).First.Key
        ' The drawing object gets the reference distance and the last bar radius in Init before
        ' the outline is passed through UionObjToUnion, DrawObj and OrderLine. Bar and hoop
        ' drawing below uses this same instance, so Init must come first.
        Dim bGJObj As New PolegjzsClass
        bGJObj.Init(PubModule.CadObj, bhcLen, ClnR, False)
        CADCommGraphyClass.UionObjToUnion(PoleObj, PoleObj)
        bGJObj.DrawObj(PoleObj)
        bGJObj.OrderLine()
        ' ClnPt is the centre of the outline's bounding rectangle. It is the common reference
        ' point handed to DrawCJ for every bar and to GetRectfids2 for every hoop.
        Dim ClnPt As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(PoleObj.DblMbr)
        If colData.ColumnDetailsRebarGraphy.ZXSteelGraphys.Count > 0 Then
            ' zxSteelTextDic maps a bar's orderId to its label text. An empty result is logged
            ' with the pole's first name text as a prefix, and drawing still goes on with empty
            ' labels.
            Dim zxSteelTextDic As Dictionary(Of Integer, String) = GetZXSteelInfo(PoleInfoData, bhcLen)
            If zxSteelTextDic.Count = 0 Then
                ' The name text read here is the one whose presence was checked on entry.
                Dim errs As String = CType(colData.ColumnDetailsPosText.NameTexts(0).obj, CadLib.TextObjectBlock).TextStr + "工程化杆件绘制，柱大样纵筋标注信息未获取到！"
                RebarCommClass.AddErrStrs(errs)
            End If

            Dim zxSteelType As New List(Of Integer)
            ' GetZXSteelType appends exactly one code per bar, so zxSteelType(i) lines up with
            ' ZXSteelGraphys(i). Only code 3 changes the call below: it sets bDlpt, while codes 1
            ' and 2 draw the bar with bDlpt left False.
            GetZXSteelType(colData.ColumnDetailsRebarGraphy.ZXSteelGraphys, zxSteelType, PoleInfoData.PoleObj, bhcLen)

            For i As Integer = 0 To colData.ColumnDetailsRebarGraphy.ZXSteelGraphys.Count - 1
                Dim tb As GraphyTableClass = colData.ColumnDetailsRebarGraphy.ZXSteelGraphys(i)
                Dim clnTb As CadLib.GraphicsBlock = tb.obj
                Dim bZJPt As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(clnTb.DblMbr)
                Dim bDlpt As Boolean = False
                Dim bhcLen1 As Double = RebarCommClass.GetPtToObjbhcPLy(bZJPt, PoleObj)
                If zxSteelType(i) = 3 Then
                    bDlpt = True
                End If
                Dim r As Double = GraphicsMathLib.ComponentMath.GetRadiusByMbr(clnTb.DblMbr)
                Dim cjValue As String = ""
                ' cjValue stays empty unless the loop index is below the number of labelled bars
                ' and the dictionary holds a value for this bar's orderId. A bar without a label
                ' is still passed to DrawCJ.
                If i <= zxSteelTextDic.Count - 1 AndAlso
                    zxSteelTextDic(tb.orderId) IsNot Nothing Then
                    cjValue = zxSteelTextDic(tb.orderId)
                End If
                Dim bDrawOk As Boolean = bGJObj.DrawCJ(cjValue, ClnPt, bZJPt, bDlpt)

            Next
        End If

        ' Hoops follow the same pattern as bars: GetHoopingInfo returns labels keyed by orderId,
        ' an empty result is logged, and every hoop is still drawn, with an empty description when
        ' no label applies.
        If colData.ColumnDetailsRebarGraphy.HoopingGraphys.Count > 0 Then
            Dim HoopingInfo As Dictionary(Of Integer, String) = GetHoopingInfo(PoleInfoData)
            If HoopingInfo.Count = 0 Then
                Dim errs As String = CType(colData.ColumnDetailsPosText.NameTexts(0).obj, CadLib.TextObjectBlock).TextStr + "工程化杆件绘制，柱大样箍筋标注信息未获取到！"
                RebarCommClass.AddErrStrs(errs)
            End If
            For i As Integer = 0 To colData.ColumnDetailsRebarGraphy.HoopingGraphys.Count - 1
                Dim HoopingGraphy As GraphyTableClass = colData.ColumnDetailsRebarGraphy.HoopingGraphys(i)
                Dim hoopingObj As CadLib.GraphicsBlock = HoopingGraphy.obj
                Dim hoopingDesc As String = ""
                If i <= HoopingInfo.Count - 1 AndAlso
                    HoopingInfo(HoopingGraphy.orderId) IsNot Nothing Then
                    hoopingDesc = HoopingInfo(HoopingGraphy.orderId)
                End If
                Dim fids As Integer() = Nothing
                ' GetRectfids2 fills fids for this hoop from the last bar radius and the outline
                ' centre. Its Boolean result is passed unchanged as the last argument of
                ' DrawNewGJ; only that flag differs between the two calls.
                Dim bRet As Boolean = bGJObj.GetRectfids2(hoopingObj, ClnR, ClnPt, fids)
                If bRet = False Then
                    bGJObj.DrawNewGJ(hoopingDesc, fids, False)
                Else
                    bGJObj.DrawNewGJ(hoopingDesc, fids, True)
                End If
            Next
        End If
        If colData.ColumnDetailsPosText.NameTexts.Count > 0 Then
            Dim KernelInfo As New PoleGJInfo()
            ' KernelInfo carries the outline and the first name text; the outline stored here is
            ' what both SaveIns variants below receive.
            KernelInfo.PoleObj = PoleObj
            KernelInfo.name = CType(colData.ColumnDetailsPosText.NameTexts(0).obj, CadLib.TextObjectBlock).TextStr
            Dim nameText As CadLib.TextObjectBlock = colData.ColumnDetailsPosText.NameTexts(0).obj
            ' gao_textLi is the same List object as ColumnDetailsPosText.LevelTexts. The AddRange
            ' below therefore writes the level texts of the concentrated annotations into the
            ' detail's own positional list, and they remain there after this method returns.
            Dim gao_textLi As List(Of GraphyTableClass) = colData.ColumnDetailsPosText.LevelTexts
            If gao_textLi.Count = 0 Then
                For Each cdct In colData.ColumnDetailsConcentTextList
                    If cdct.ColumnDetailsText.LevelTexts.Count = 0 Then
                        Continue For
                    End If
                    gao_textLi.AddRange(cdct.ColumnDetailsText.LevelTexts)
                Next
            End If
            ' tuhaoStr and gaoStr take only the first size text and the first level text. Each
            ' stays empty when no such text exists and is passed to SaveIns as it is.
            Dim tuhaoStr As String = ""
            If colData.ColumnDetailsPosText.SizeTexts.Count > 0 Then
                tuhaoStr = CType(colData.ColumnDetailsPosText.SizeTexts(0).obj, CadLib.TextObjectBlock).TextStr
            End If
            Dim gaoStr As String = ""
            If gao_textLi.Count > 0 Then
                gaoStr = CType(gao_textLi(0).obj, CadLib.TextObjectBlock).TextStr
            End If
            ' hoopingStr comes first from concentrated-line hooping texts. Each text is split on
            ' "+", and the first segment containing "-" or "@" is run through regularHGJ. Exit For
            ' leaves only the segment loop, so each later text with such a segment replaces the
            ' value, and the last one found wins.
            Dim hoopingStr As String = ""
            For Each ConcentText As ColumnDetailsConcentTextClass In colData.ColumnDetailsConcentTextList
                If ConcentText.ColumnDetailsText.HoopingTexts.Count = 0 OrElse Not ConcentText.type = DataTypeEnum.ConcentrateLine Then
                    Continue For
                End If
                For Each hoopingText In ConcentText.ColumnDetailsText.HoopingTexts
                    Dim HoopingValues As String() = CType(hoopingText.obj, CadLib.TextObjectBlock).TextStr.Split("+")
                    For Each HoopingValue In HoopingValues
                        If Not HoopingValue.Contains("-") AndAlso Not HoopingValue.Contains("@") Then
                            Continue For
                        End If
                        hoopingStr = RebarCommClass.regularHGJ.Match(HoopingValue).Value
                        Exit For
                    Next
                Next
            Next
            ' The positional hooping texts are tried only when the search above left hoopingStr
            ' empty. Here the outer loop stops at the first text that yields a non-empty match.
            If String.IsNullOrEmpty(hoopingStr) Then
                For Each hoopingText In colData.ColumnDetailsPosText.HoopingTexts
                    Dim HoopingValues As String() = CType(hoopingText.obj, CadLib.TextObjectBlock).TextStr.Split("+")
                    For Each HoopingValue In HoopingValues
                        If Not HoopingValue.Contains("-") AndAlso Not HoopingValue.Contains("@") Then
                            Continue For
                        End If
                        hoopingStr = RebarCommClass.regularHGJ.Match(HoopingValue).Value
                        Exit For
                    Next
                    If Not String.IsNullOrEmpty(hoopingStr) Then
                        Exit For
                    End If
                Next
            End If
            ' PoleTypeInfo is a new dictionary filled with the entries of the first value in
            ' GJPoleChange.floorPoleTypeObjDic. The keys cannot repeat, because they come from a
            ' dictionary.
            If findAllPoleName Then
                Dim PoleTypeInfo As New Dictionary(Of String, CadLib.GraphicsBlock)
                For Each layername As String In GJPoleChange.floorPoleTypeObjDic.First.Value.Keys
                    PoleTypeInfo.Add(layername, (GJPoleChange.floorPoleTypeObjDic.First.Value(layername)))
                Next

                ' SaveIns is called again and again with identical arguments, and each record it
                ' returns is filled and added. The loop ends only when SaveIns returns Nothing, so
                ' it depends on SaveIns to stop producing records.
                Do
                    Dim GJInfo As ColumnRebarManage = bGJObj.SaveIns(KernelInfo.PoleObj, nameText, False, gaoStr, tuhaoStr, entirelySameName, PoleTypeInfo)
                    If GJInfo Is Nothing Then
                        Exit Do
                    End If
                    ' textDataList receives the positional bar texts and the bar texts of every
                    ' concentrated annotation, whatever its type. GetZXSteelInfo ran earlier, and
                    ' DeleteSameZXSteelInfo may already have shortened, replaced or removed
                    ' entries in these lists. The text objects attached here can therefore differ
                    ' from the ones first recognised.
                    For Each ZXSteelText In colData.ColumnDetailsPosText.ZXSteelTexts
                        GJInfo.textDataList.Add(ZXSteelText.obj)
                    Next
                    For Each ConcentText As ColumnDetailsConcentTextClass In colData.ColumnDetailsConcentTextList
                        For Each zxSteelText In ConcentText.ColumnDetailsText.ZXSteelTexts
                            GJInfo.textDataList.Add(zxSteelText.obj)
                        Next
                    Next
                    ' kernelHooping is the single hoop string found above. Every record produced
                    ' in this loop gets the same value.
                    GJInfo.kernelHooping = hoopingStr
                    gjInfoCol.Add(GJInfo)
                Loop
            Else
                ' An empty floorPoleTypeObjDic leaves PoleTypeInfo empty here, and SaveIns is
                ' still called once.
                Dim PoleTypeInfo As New Dictionary(Of String, CadLib.GraphicsBlock)
                If GJPoleChange.floorPoleTypeObjDic.Count > 0 Then
                    For Each layername As String In GJPoleChange.floorPoleTypeObjDic.First.Value.Keys
                        PoleTypeInfo.Add(layername, (GJPoleChange.floorPoleTypeObjDic.First.Value(layername)))
                    Next
                End If
                Dim GJInfo As ColumnRebarManage = bGJObj.SaveIns(KernelInfo.PoleObj, nameText, False, gaoStr, tuhaoStr, entirelySameName, PoleTypeInfo)
                ' A Nothing record is not treated as failure. The method still reports True; only
                ' nothing is added to gjInfoCol.
                If GJInfo Is Nothing Then
                    Return True
                End If
                For Each ZXSteelText In colData.ColumnDetailsPosText.ZXSteelTexts
                    GJInfo.textDataList.Add(ZXSteelText.obj)
                Next
                For Each ConcentText As ColumnDetailsConcentTextClass In colData.ColumnDetailsConcentTextList
                    For Each zxSteelText In ConcentText.ColumnDetailsText.ZXSteelTexts
                        GJInfo.textDataList.Add(zxSteelText.obj)
                    Next
                Next
                GJInfo.kernelHooping = hoopingStr
                gjInfoCol.Add(GJInfo)
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' 获取杆件的纵筋信息
    ''' </summary>
    Private Function GetZXSteelInfo(PoleInfoData As PoleDataGroupClass, bhcPly As Double) As Dictionary(Of Integer, String)
        ' Builds the bar-label dictionary in four passes that share zxSteelTextDic: in-situ
        ' annotations, then central-tendon texts, then big and small bar texts, then "角钢", "槽钢"
        ' and "绞线" segments and leftover text. Each pass sees what earlier passes stored, and
        ' several return at once when every bar already has a key. The later passes strip used
        ' segments from the shared text lists, so the order decides which text each bar receives.
        Dim colData As ColumnDetailsDataClass = PoleInfoData.ColumnDetailsData
        Dim ConcentTextLi As List(Of ColumnDetailsConcentTextClass) = colData.ColumnDetailsConcentTextList
        Dim zxSteelTextDic As New Dictionary(Of Integer, String)
        ' bhcPly is the reference distance found in DrawGJZSInfo. GetCentralTendonInfo receives it
        ' as zjR and uses it to size the search box around each bar.
        GetInfoByBZGraphys(PoleInfoData, ConcentTextLi, zxSteelTextDic, bhcPly)
        '获取杆件的中间筋的信息
        GetCentralTendonInfo(PoleInfoData, bhcPly, colData, zxSteelTextDic)
        GetInfoByZXSteelSize(colData, zxSteelTextDic)
        '获取角钢和其它
        GetAngleSteelAndOtherInfo(bhcPly, PoleInfoData, zxSteelTextDic)
        Return zxSteelTextDic
    End Function
    ''' <summary>
    ''' 获取角钢和其它
    ''' </summary>
    ''' <param name="bhcPly"></param>
    ''' <param name="PoleInfoData"></param>
    ''' <param name="zxSteelTextDic"></param>
    Private Sub GetAngleSteelAndOtherInfo(bhcPly As Double, PoleInfoData As PoleDataGroupClass,
                                          zxSteelTextDic As Dictionary(Of Integer, String))
        ' This last pass handles segments naming "角钢", "槽钢" or "绞线" and then gives any remaining
        ' text to every bar still without a label. It returns at once when the dictionary already
        ' has as many keys as there are bars.
        Dim colData As ColumnDetailsDataClass = PoleInfoData.ColumnDetailsData
        If zxSteelTextDic.Count = colData.ColumnDetailsRebarGraphy.ZXSteelGraphys.Count Then
            Return
        End If
        '如果主筋与主筋编号标注没有完全对应，那么需要整理
        If zxSteelTextDic.Count > 0 Then
            Dim ConcentText As ColumnDetailsConcentTextClass
            '先删除已经对应的主筋信息
            DeleteSameZXSteelInfo(colData.ColumnDetailsPosText.ZXSteelTexts, zxSteelTextDic)
            ' Runs only when some bars already have labels. It removes segments whose GetZJInfo
            ' value is already stored, first from the positional texts and then from the
            ' concentrated-line texts, so they are not assigned again below.
            For i As Integer = colData.ColumnDetailsConcentTextList.Count - 1 To 0 Step -1
                ConcentText = colData.ColumnDetailsConcentTextList(i)
                If Not ConcentText.type = DataTypeEnum.ConcentrateLine Then
                    Continue For
                End If
                DeleteSameZXSteelInfo(ConcentText.ColumnDetailsText.ZXSteelTexts, zxSteelTextDic)
            Next
        End If
        ' ZXStrs holds one list of "+"-separated segments per ConcentrateInformation text,
        ' positional texts first and then those of concentrated lines. Segments are removed from
        ' these lists as they are used, which shapes the fallbacks further down.
        Dim ZXStrs As New List(Of List(Of String))
        Dim ZXStr As New List(Of String) '字符存储
        For Each Text As GraphyTableClass In colData.ColumnDetailsPosText.ZXSteelTexts
            If Not Text.type = DataTypeEnum.ConcentrateInformation Then
                Continue For
            End If
            ZXStr = CType(Text.obj, CadLib.TextObjectBlock).TextStr.Split("+").ToList
            ZXStrs.Add(ZXStr)
        Next
        For Each ConcentText As ColumnDetailsConcentTextClass In colData.ColumnDetailsConcentTextList
            If Not ConcentText.type = DataTypeEnum.ConcentrateLine Then
                Continue For
            End If
            For Each Text As GraphyTableClass In ConcentText.ColumnDetailsText.ZXSteelTexts
                If Not Text.type = DataTypeEnum.ConcentrateInformation Then
                    Continue For
                End If
                ZXStr = CType(Text.obj, CadLib.TextObjectBlock).TextStr.Split("+").ToList
                ZXStrs.Add(ZXStr)
            Next
        Next


        Dim ZXSteelTypeList As New List(Of Integer) '筋的类型  靠近主筋的筋=2  不靠近主筋的筋=3   两个主筋中间存在的筋=1
        ' The codes are computed over all bars of the detail and are indexed in the same order as
        ' ZXSteelGraphys, so ZXSteelTypeList(idx) and ZXSteelGraphys(idx) refer to the same bar.
        GetZXSteelType(colData.ColumnDetailsRebarGraphy.ZXSteelGraphys, ZXSteelTypeList, PoleInfoData.PoleObj, bhcPly)
        ' isJ and isT let each category be taken once across all texts. A "角钢" segment seen before
        ' either flag is set sets both, labels type 1 and 3 bars, and blocks every later match.
        ' Otherwise, scanning each text from its last segment, the first "槽钢"/"绞线" segment labels
        ' unlabelled type 1 bars and the second labels unlabelled type 3 bars. For example,
        ' segments [A, B槽钢, C绞线] give C to type 1 and B to type 3, and leave A.
        Dim isJ As Boolean = False
        Dim isT As Boolean = False
        For Each ZXStr In ZXStrs
            For i As Integer = ZXStr.Count - 1 To 0 Step -1
                Dim zxinfo As String = ZXStr(i) '的信息
                If isJ = False AndAlso isT = False AndAlso zxinfo.Contains("角钢") Then
                    isT = True
                    isJ = True
                    Dim zixinfo1 As String = ZXStr(i)
                    zixinfo1 = RebarCommClass.GetZJInfo(zixinfo1)
                    For idx As Integer = 0 To ZXSteelTypeList.Count - 1
                        Dim type As Integer = ZXSteelTypeList(idx)
                        If type = 1 OrElse type = 3 Then
                            Dim Graphy As GraphyTableClass = colData.ColumnDetailsRebarGraphy.ZXSteelGraphys(idx)
                            If Not zxSteelTextDic.ContainsKey(Graphy.orderId) Then
                                zxSteelTextDic.Add(Graphy.orderId, zixinfo1)
                            Else
                                ' This is the only place across the passes that overwrites a
                                ' stored label: a "角钢" value replaces whatever earlier passes gave
                                ' to type 1 and type 3 bars.
                                zxSteelTextDic(Graphy.orderId) = zixinfo1
                            End If
                        End If
                    Next
                    ' Removing the used segment keeps it out of the two-value and single-value
                    ' fallbacks below. Walking each list backwards keeps the indexes still to be
                    ' visited valid after RemoveAt.
                    ZXStr.RemoveAt(i)
                ElseIf isT = False AndAlso (zxinfo.Contains("槽钢") OrElse zxinfo.Contains("绞线")) Then
                    isT = True
                    Dim zixinfo1 As String = ZXStr(i)
                    zixinfo1 = RebarCommClass.GetZJInfo(zixinfo1)
                    For idx As Integer = 0 To ZXSteelTypeList.Count - 1
                        Dim type As Integer = ZXSteelTypeList(idx)
                        If type = 1 Then
                            Dim Graphy As GraphyTableClass = colData.ColumnDetailsRebarGraphy.ZXSteelGraphys(idx)
                            If Not zxSteelTextDic.ContainsKey(Graphy.orderId) Then
                                zxSteelTextDic.Add(Graphy.orderId, zixinfo1)
                            End If
                        End If
                    Next
                    ZXStr.RemoveAt(i)
                ElseIf isJ = False AndAlso (zxinfo.Contains("槽钢") OrElse zxinfo.Contains("绞线")) Then
                    isJ = True
                    Dim zixinfo1 As String = ZXStr(i)
                    zixinfo1 = RebarCommClass.GetZJInfo(zixinfo1)
                    For idx As Integer = 0 To ZXSteelTypeList.Count - 1
                        Dim type As Integer = ZXSteelTypeList(idx)
                        If type = 3 Then
                            Dim Graphy As GraphyTableClass = colData.ColumnDetailsRebarGraphy.ZXSteelGraphys(idx)
                            If Not zxSteelTextDic.ContainsKey(Graphy.orderId) Then
                                zxSteelTextDic.Add(Graphy.orderId, zixinfo1)
                            End If
                        End If
                    Next
                    ZXStr.RemoveAt(i)
                End If
            Next
        Next
        If zxSteelTextDic.Count = colData.ColumnDetailsRebarGraphy.ZXSteelGraphys.Count Then
            Return
        End If
        ' When the loop runs to completion, zxSteelTextListIdx ends equal to ZXStrs.Count. That
        ' happens when no list still has two or more segments, including when ZXStrs is empty, and
        ' the check below tests for exactly that.
        Dim zxSteelTextListIdx As Integer = 0

        For zxSteelTextListIdx = 0 To ZXStrs.Count - 1
            If ZXStrs(zxSteelTextListIdx).Count > 1 Then
                Exit For
            End If
        Next
        ' With a list of two or more segments, the first segment labels type 1 bars and the second
        ' labels every other bar. Only the first such list is used, and any third or later segment
        ' is ignored.
        If Not zxSteelTextListIdx = ZXStrs.Count Then
            Dim ZXStr2 As List(Of String) = ZXStrs(zxSteelTextListIdx)
            Dim zixinfo1 As String = ZXStr2(0)
            Dim zixinfo2 As String = ZXStr2(1)
            zixinfo1 = RebarCommClass.GetZJInfo(zixinfo1)
            zixinfo2 = RebarCommClass.GetZJInfo(zixinfo2)
            For idx As Integer = 0 To ZXSteelTypeList.Count - 1
                Dim type As Integer = ZXSteelTypeList(idx)
                Dim Graphy As GraphyTableClass = colData.ColumnDetailsRebarGraphy.ZXSteelGraphys(idx)
                If type = 1 Then
                    If Not zxSteelTextDic.ContainsKey(Graphy.orderId) Then
                        zxSteelTextDic.Add(Graphy.orderId, zixinfo1)
                    End If
                Else
                    If Not zxSteelTextDic.ContainsKey(Graphy.orderId) Then
                        zxSteelTextDic.Add(Graphy.orderId, zixinfo2)
                    End If
                End If
            Next
        Else
            ' Otherwise one value serves all remaining bars. It is the first leftover segment;
            ' failing that, the whole first positional bar text through GetZJInfo; failing that,
            ' the first label already stored; failing all of these, an empty string. After this
            ' loop every bar has a key.
            Dim zXSteelInfo As String = ""
            If ZXStrs.Count > 0 AndAlso ZXStrs(0).Count > 0 Then
                zXSteelInfo = ZXStrs(0)(0)
                zXSteelInfo = RebarCommClass.GetZJInfo(zXSteelInfo)
            ElseIf colData.ColumnDetailsPosText.ZXSteelTexts.Count > 0 Then
                zXSteelInfo = CType(colData.ColumnDetailsPosText.ZXSteelTexts(0).obj, CadLib.TextObjectBlock).TextStr
                zXSteelInfo = RebarCommClass.GetZJInfo(zXSteelInfo)
            Else
                If zxSteelTextDic.Count > 0 Then
                    zXSteelInfo = zxSteelTextDic.ElementAt(0).Value
                End If

            End If
            For Each Graphy As GraphyTableClass In colData.ColumnDetailsRebarGraphy.ZXSteelGraphys
                If Not zxSteelTextDic.ContainsKey(Graphy.orderId) Then
                    zxSteelTextDic.Add(Graphy.orderId, zXSteelInfo)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Classifies each bar by how many PenCode 1 objects, from GetLayerObj with code 100081,
    ''' overlap a box near it. More than one gives 1, exactly one gives 2 and none gives 3, with one
    ''' code appended per bar. Each bar centre is first moved by bDis along bAngle, the distance and
    ''' direction from the fixed point (5000000, 5000000) to the pole centre. The box is that point
    ''' plus and minus twice the radius, rounded to integers by CInt.
    ''' </summary>
    Private Sub ZXSteelType(ZXSteelGraphys As List(Of GraphyTableClass),
                            zxSteelTypeList As List(Of Integer), poleObj As CadLib.GraphicsBlock)
        Dim bRefPt As New CadLib.PointDouble(5000000, 5000000)
        Dim bZJPt As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(poleObj.DblMbr)
        Dim bDis As Double = OrderClass.CalcDistance(bZJPt, bRefPt)
        Dim bAngle As Double = GraphicsMathLib.ComponentMath.GetLineAngle(bRefPt, bZJPt)
        For i As Integer = 0 To ZXSteelGraphys.Count - 1
            Dim bZJPt52 As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(ZXSteelGraphys(i).obj.DblMbr)
            bZJPt52 = GraphicsMathLib.ComponentMath.GetExtendPt(bZJPt52, bAngle, bDis)
            Dim r As Double = GraphicsMathLib.ComponentMath.GetRadiusByMbr(ZXSteelGraphys(i).obj.DblMbr)
            Dim bMbr52 As New CadLib.MBRDoubleVar
            bMbr52.XMin = CInt(bZJPt52.X - r * 2)
            bMbr52.YMin = CInt(bZJPt52.Y - r * 2)
            bMbr52.XMax = CInt(bZJPt52.X + r * 2)
            bMbr52.YMax = CInt(bZJPt52.Y + r * 2)
            Dim bUnion As CadLib.GraphicsBlock = CADCommGraphyClass.GetUnionGraphyByMbr(bMbr52)
            Dim objfids2 As Integer() = Nothing
            PubModule.CadObj.GetLayerObj(100081, bMbr52.XMin, bMbr52.YMin, bMbr52.XMax, bMbr52.YMax, objfids2, True)
            Dim bGraLi As New List(Of CadLib.GraphicsBlock)   '存柱子内部的梁的图素
            If objfids2 IsNot Nothing Then
                For Each fid As Integer In objfids2
                    Dim bGra As CadLib.GraphicsBlock = PubModule.CadObj.GetObjValue(100081, fid)
                    If Not bGra.PenCode = 1 Then
                        Continue For
                    End If
                    If Not GraphicsMathLib.OverlayClass.IsMbrOver(bGra.DblMbr, bMbr52) Then
                        Continue For
                    End If
                    bGraLi.Add(bGra)
                Next
            End If
            If bGraLi.Count > 1 Then
                zxSteelTypeList.Add(1)
            ElseIf bGraLi.Count = 1 Then
                zxSteelTypeList.Add(2)
            Else
                zxSteelTypeList.Add(3)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Appends one code (1, 2 or 3) per bar of the given list, in the same order, so callers index
    ''' the result by the bar's position. The code depends first on how many PenCode 1 objects from
    ''' GetLayerObj (code 100081) overlap a box around the shifted centre. It is then refined by
    ''' comparing distances with neighbouring bars. When a subset list is passed, only bars in that
    ''' subset count as neighbours.
    ''' </summary>
    Private Sub GetZXSteelType(ZXSteelGraphys As List(Of GraphyTableClass),
                            zxSteelTypeList As List(Of Integer), poleObj As CadLib.GraphicsBlock, bhcLen As Double)
        ' Each bar centre is moved by bDis along bAngle, the distance and angle from (5000000,
        ' 5000000) to the pole's centre, before the boxes for GetLayerObj are built. The neighbour
        ' tests further down use the unshifted centre, because they intersect the bars' own
        ' objects.
        Dim bRefPt As New CadLib.PointDouble(5000000, 5000000)
        Dim bPolePt As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(poleObj.DblMbr)
        Dim bDis As Double = OrderClass.CalcDistance(bPolePt, bRefPt)
        Dim bAngle As Double = GraphicsMathLib.ComponentMath.GetLineAngle(bRefPt, bPolePt)
        For i As Integer = 0 To ZXSteelGraphys.Count - 1
            Dim bZJPt As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(ZXSteelGraphys(i).obj.DblMbr)
            Dim bZJPt52 As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetExtendPt(bZJPt, bAngle, bDis)
            Dim r As Double = GraphicsMathLib.ComponentMath.GetRadiusByMbr(ZXSteelGraphys(i).obj.DblMbr)
            Dim bMbr52 As New CadLib.MBRDoubleVar
            ' The first box is the shifted centre plus and minus 2r, rounded by CInt. For example,
            ' shifted centre (120.4, 80.6) with r = 10 gives X from 100 to 140 and Y from 61 to
            ' 101.
            bMbr52.XMin = CInt(bZJPt52.X - r * 2)
            bMbr52.YMin = CInt(bZJPt52.Y - r * 2)
            bMbr52.XMax = CInt(bZJPt52.X + r * 2)
            bMbr52.YMax = CInt(bZJPt52.Y + r * 2)
            Dim bUnion As CadLib.GraphicsBlock = CADCommGraphyClass.GetUnionGraphyByMbr(bMbr52)
            Dim objfids2 As Integer() = Nothing
            PubModule.CadObj.GetLayerObj(100081, bMbr52.XMin, bMbr52.YMin, bMbr52.XMax, bMbr52.YMax, objfids2, True)
            Dim bGraLi As New List(Of CadLib.GraphicsBlock)   '存柱子内部的梁的图素
            ' Only objects with PenCode 1 whose bounding rectangle overlaps the box are kept. A
            ' Nothing id array counts as no objects.
            If objfids2 IsNot Nothing Then
                For Each fid As Integer In objfids2
                    Dim bGra As CadLib.GraphicsBlock = PubModule.CadObj.GetObjValue(100081, fid)
                    If Not bGra.PenCode = 1 Then
                        Continue For
                    End If
                    If Not GraphicsMathLib.OverlayClass.IsMbrOver(bGra.DblMbr, bMbr52) Then
                        Continue For
                    End If
                    bGraLi.Add(bGra)
                Next
            End If
            ' Two or more such objects give code 1 directly, with no neighbour comparison.
            If bGraLi.Count > 1 Then
                zxSteelTypeList.Add(1)
            ElseIf bGraLi.Count = 1 Then
                ' With exactly one object, other bars touching a box of plus and minus 3r around
                ' the original centre are compared. rob becomes the smallest distance from a
                ' neighbour's centre to that object. If rob exceeds this bar's own distance, the
                ' bar is the closest and gets code 2; otherwise it gets 3. For example, own
                ' distance 10 with neighbours at 12 and 8 gives rob 8, hence code 3. No neighbours
                ' gives 2.
                bMbr52.XMin = CInt(bZJPt.X - r * 3)
                bMbr52.YMin = CInt(bZJPt.Y - r * 3)
                bMbr52.XMax = CInt(bZJPt.X + r * 3)
                bMbr52.YMax = CInt(bZJPt.Y + r * 3)
                Dim unionTJX As CadLib.GraphicsBlock = CADCommGraphyClass.GetUnionGraphyByMbr(bMbr52)
                Dim bGraLiTemp As New List(Of CadLib.GraphicsBlock)
                For idx As Integer = 0 To ZXSteelGraphys.Count - 1
                    If i = idx Then
                        Continue For
                    End If
                    Dim bobj As CadLib.GraphicsBlock = ZXSteelGraphys(idx).obj
                    If CADCommGraphyClass.TowGrapsIsIntersect(bobj, unionTJX) = False Then
                        Continue For
                    End If
                    bGraLiTemp.Add(bobj)
                Next
                If bGraLiTemp.Count > 0 Then
                    Dim rob As Double = Double.MaxValue
                    For idx As Integer = 0 To bGraLiTemp.Count - 1
                        Dim ptTemp As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(bGraLiTemp(idx).DblMbr)
                        Dim robTemp As Double = GraphicsMathLib.ComponentMath.GetPtToObjMinLen(ptTemp, bGraLi(0))
                        If robTemp > rob Then
                            Continue For
                        End If
                        rob = robTemp
                    Next
                    Dim biaoroblen As Double = GraphicsMathLib.ComponentMath.GetPtToObjMinLen(bZJPt, bGraLi(0))
                    If rob > biaoroblen Then
                        zxSteelTypeList.Add(2)
                    Else
                        zxSteelTypeList.Add(3)
                    End If
                Else
                    zxSteelTypeList.Add(2)
                End If
            Else
                ' With no object at all, a bar whose distance to the pole outline exceeds the
                ' reference distance plus five radii gets code 3 at once. For example, with bhcLen
                ' 40 and r 10, a distance of 95 (more than 90) gives 3, while 85 goes on to the
                ' wider search.
                Dim CRobLen1 As Double = GraphicsMathLib.ComponentMath.GetPtToObjMinLen(bZJPt, poleObj)
                If CRobLen1 > bhcLen + r * 5 Then
                    zxSteelTypeList.Add(3)
                    Continue For
                End If
                ' The second search uses a box of plus and minus 5r around the shifted centre and
                ' reuses bMbr52, bUnion, objfids2 and bGraLi with the same PenCode and overlap
                ' filters.
                bMbr52.XMin = CInt(bZJPt52.X - r * 5)
                bMbr52.YMin = CInt(bZJPt52.Y - r * 5)
                bMbr52.XMax = CInt(bZJPt52.X + r * 5)
                bMbr52.YMax = CInt(bZJPt52.Y + r * 5)
                bUnion = CADCommGraphyClass.GetUnionGraphyByMbr(bMbr52)
                objfids2 = Nothing
                PubModule.CadObj.GetLayerObj(100081, bMbr52.XMin, bMbr52.YMin, bMbr52.XMax, bMbr52.YMax, objfids2, True)
                bGraLi = New List(Of CadLib.GraphicsBlock)   '存柱子内部的梁的图素
                If objfids2 IsNot Nothing Then
                    For Each fid As Integer In objfids2
                        Dim bGra As CadLib.GraphicsBlock = PubModule.CadObj.GetObjValue(100081, fid)
                        If Not bGra.PenCode = 1 Then
                            Continue For
                        End If
                        If Not GraphicsMathLib.OverlayClass.IsMbrOver(bGra.DblMbr, bMbr52) Then
                            Continue For
                        End If
                        bGraLi.Add(bGra)
                    Next
                End If
                ' With two or more objects in the wide box, neighbours within 4r of the original
                ' centre are compared by their distance to the pole outline. If the nearest
                ' neighbour lies farther out than this bar, or there are no neighbours, the code
                ' is 1; otherwise it is 3.
                If bGraLi.Count > 1 Then
                    bMbr52.XMin = CInt(bZJPt.X - r * 4)
                    bMbr52.YMin = CInt(bZJPt.Y - r * 4)
                    bMbr52.XMax = CInt(bZJPt.X + r * 4)
                    bMbr52.YMax = CInt(bZJPt.Y + r * 4)
                    Dim unionTJX As CadLib.GraphicsBlock = CADCommGraphyClass.GetUnionGraphyByMbr(bMbr52)
                    Dim bGraLiTemp As New List(Of CadLib.GraphicsBlock)
                    For idx As Integer = 0 To ZXSteelGraphys.Count - 1
                        If i = idx Then
                            Continue For
                        End If
                        Dim bobj As CadLib.GraphicsBlock = ZXSteelGraphys(idx).obj
                        If CADCommGraphyClass.TowGrapsIsIntersect(bobj, unionTJX) = False Then
                            Continue For
                        End If
                        bGraLiTemp.Add(bobj)
                    Next
                    If bGraLiTemp.Count > 0 Then
                        Dim rob As Double = Double.MaxValue
                        For idx As Integer = 0 To bGraLiTemp.Count - 1
                            Dim ptTemp As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(bGraLiTemp(idx).DblMbr)
                            Dim robTemp As Double = GraphicsMathLib.ComponentMath.GetPtToObjMinLen(ptTemp, poleObj)
                            If robTemp > rob Then
                                Continue For
                            End If
                            rob = robTemp
                        Next
                        If rob > CRobLen1 Then
                            zxSteelTypeList.Add(1)
                        Else
                            zxSteelTypeList.Add(3)
                        End If
                    Else
                        zxSteelTypeList.Add(1)
                    End If
                Else
                    ' With at most one object in the wide box, the same 4r neighbour test decides
                    ' between 2 and 3. The bar gets 2 when it is nearer the outline than every
                    ' neighbour, or has no neighbours; otherwise it gets 3.
                    bMbr52.XMin = CInt(bZJPt.X - r * 4)
                    bMbr52.YMin = CInt(bZJPt.Y - r * 4)
                    bMbr52.XMax = CInt(bZJPt.X + r * 4)
                    bMbr52.YMax = CInt(bZJPt.Y + r * 4)
                    Dim unionTJX As CadLib.GraphicsBlock = CADCommGraphyClass.GetUnionGraphyByMbr(bMbr52)
                    Dim bGraLiTemp As New List(Of CadLib.GraphicsBlock)
                    For idx As Integer = 0 To ZXSteelGraphys.Count - 1
                        If i = idx Then
                            Continue For
                        End If
                        Dim bobj As CadLib.GraphicsBlock = ZXSteelGraphys(idx).obj
                        If CADCommGraphyClass.TowGrapsIsIntersect(bobj, unionTJX) = False Then
                            Continue For
                        End If
                        bGraLiTemp.Add(bobj)
                    Next
                    If bGraLiTemp.Count > 0 Then
                        Dim rob As Double = Double.MaxValue
                        For idx As Integer = 0 To bGraLiTemp.Count - 1
                            Dim ptTemp As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(bGraLiTemp(idx).DblMbr)
                            Dim robTemp As Double = GraphicsMathLib.ComponentMath.GetPtToObjMinLen(ptTemp, poleObj)
                            If robTemp > rob Then
                                Continue For
                            End If
                            rob = robTemp
                        Next
                        If rob > CRobLen1 Then
                            zxSteelTypeList.Add(2)
                        Else
                            zxSteelTypeList.Add(3)
                        End If
                    Else
                        zxSteelTypeList.Add(2)
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' 通过获取间距水环等信息的标注得到部分纵筋信息
    ''' </summary>
    ''' <param name="PoleInfoData"></param>
    ''' <param name="ConcentTextList"></param>
    ''' <param name="zxSteelTextDic"></param>
    ''' <param name="bhcPly"></param>
    Private Sub GetInfoByBZGraphys(PoleInfoData As PoleDataGroupClass,
                                   ConcentTextList As List(Of ColumnDetailsConcentTextClass),
                                   zxSteelTextDic As Dictionary(Of Integer, String), bhcPly As Double)
        ' This is the first pass. Only InSituLine annotations with at least one bar text take
        ' part, and only their first bar text is read. Closed shapes built from each annotation's
        ' lines (members of the CreateUnionByObj result that pass IsJX or IsLX) are paired with
        ' that text. Bars whose centres fall inside a shape get its values through
        ' GetZXSteelInfoByCloseGraphy.
        Dim colData As ColumnDetailsDataClass = PoleInfoData.ColumnDetailsData
        Dim zxSteelTextLi1 As New List(Of String)
        Dim zxSteelTextLi2 As New List(Of String)
        Dim ZXInfoUnionBlkLi As New List(Of CadLib.UnionBlock)
        Dim ZXInfoListGraphys2 As New List(Of CadLib.GraphicsBlock)
        For Each ConcentText As ColumnDetailsConcentTextClass In ConcentTextList
            If Not ConcentText.type = DataTypeEnum.InSituLine OrElse
                ConcentText.ColumnDetailsText.ZXSteelTexts.Count = 0 Then
                Continue For
            End If
            Dim zxinfoStr As String = CType(ConcentText.ColumnDetailsText.ZXSteelTexts(0).obj, CadLib.TextObjectBlock).TextStr
            Dim zxinfoStr1 As String = zxinfoStr '用于填充的字符
            Dim zxinfoUnion As Collection = CADCommGraphyClass.CreateUnionByObj(ConcentText.GraphyList, False)
            If zxinfoUnion IsNot Nothing AndAlso zxinfoUnion.Count > 0 Then
                For Each Graphy As CadLib.GraphicsBlock In zxinfoUnion
                    If Not (GraphicsMathLib.SameGraphyClass.IsJX(Graphy) OrElse
                        GraphicsMathLib.SameGraphyClass.IsLX(Graphy)) Then
                        Continue For
                    End If
                    ZXInfoUnionBlkLi.Add(Graphy)
                    zxSteelTextLi1.Add(zxinfoStr1)
                Next
            End If
            ' The fallback checks the running list, not just this annotation. Once any earlier
            ' annotation has produced a closed shape, later annotations without one are skipped.
            ' Otherwise ConstructGraphy combines the annotation's lines into one block, which is
            ' paired by index with the same text in zxSteelTextLi2.
            If ZXInfoUnionBlkLi.Count = 0 Then
                Dim zxinfoUnionBlk As CadLib.UnionBlock = GraphicsMathLib.LayerObjectClass.ConstructGraphy(ConcentText.GraphyList.ToArray)
                ZXInfoListGraphys2.Add(zxinfoUnionBlk)
                zxSteelTextLi2.Add(zxinfoStr1)
            End If
        Next
        ' Returns when no in-situ annotation gave either a closed shape or a fallback block.
        If ZXInfoUnionBlkLi.Count = 0 AndAlso ZXInfoListGraphys2.Count = 0 Then
            Return
        End If
        ' zxSteelTextLi1 is filled in step with ZXInfoUnionBlkLi, so index i pairs each shape with
        ' its annotation text. The text is split on "+" into one or more values.
        For i As Integer = 0 To ZXInfoUnionBlkLi.Count - 1
            Dim zxsteleobj As CadLib.UnionBlock = ZXInfoUnionBlkLi(i)
            Dim zxInfoLi As List(Of String) = zxSteelTextLi1(i).Split("+").ToList
            GetZXSteelInfoByCloseGraphy(PoleInfoData, zxSteelTextDic, colData, zxsteleobj,
                                        zxInfoLi, bhcPly)
        Next
        For InJLi As Integer = 0 To ZXInfoListGraphys2.Count - 1
            Dim unionSingleGrphys As New List(Of CadLib.GraphicsBlock)
            Dim bObj As CadLib.UnionBlock = ZXInfoListGraphys2(InJLi)
            ' unionSingleGrphys gathers the entries of the whole ZXInfoListGraphys2 list whose
            ' ObjCode is 2, not the members of bObj. With four or more of them a union is built,
            ' and its closed shapes are handled like the shapes above, using this block's text.
            For Each Graphy As CadLib.GraphicsBlock In ZXInfoListGraphys2
                If Not Graphy.ObjCode = 2 Then
                    Continue For
                End If
                unionSingleGrphys.Add(Graphy)
            Next
            Dim unionFindedGrphys As New List(Of CadLib.GraphicsBlock)  '存放找到集合的圆
            Dim unionFindedText As New List(Of String)  '存放找到集合的圆对应的值
            If unionSingleGrphys.Count >= 4 Then
                Dim unionGrphys As Collection = CADCommGraphyClass.CreateUnionByObj(unionSingleGrphys, False)
                If unionGrphys IsNot Nothing AndAlso unionGrphys.Count > 0 Then
                    '遍历集合 为集合分配标注内容
                    Dim unionText As String = zxSteelTextLi2(InJLi)
                    For Each Graphy As CadLib.GraphicsBlock In unionGrphys
                        If Not (GraphicsMathLib.SameGraphyClass.IsJX(Graphy) OrElse
                            GraphicsMathLib.SameGraphyClass.IsLX(Graphy)) Then
                            Continue For
                        End If
                        unionFindedGrphys.Add(Graphy)
                        unionFindedText.Add(unionText)
                    Next
                End If
            End If
            If unionFindedGrphys.Count > 0 Then
                '有集合的情况
                For IdxIn As Integer = 0 To unionFindedGrphys.Count - 1
                    Dim zxsteleobj As CadLib.GraphicsBlock = unionFindedGrphys(IdxIn)
                    Dim zxInfoLi As List(Of String) = unionFindedText(IdxIn).Split("+").ToList
                    GetZXSteelInfoByCloseGraphy(PoleInfoData, zxSteelTextDic, colData, zxsteleobj,
                                        zxInfoLi, bhcPly)
                Next
            Else
                ' Without closed shapes, the gathered entries are appended to bObj.data, which
                ' changes the stored block. A bar not yet labelled is then picked when any member
                ' of bObj, or of a nested union, after GetExtendLineArc with 25, intersects the
                ' rectangle built from the bar's bounding box.
                For Each Graphy As CadLib.GraphicsBlock In unionSingleGrphys
                    bObj.data.Add(Graphy)
                Next
                Dim zxSteelValues As List(Of String) = zxSteelTextLi2(InJLi).Split("+").ToList
                Dim Graphys As New List(Of GraphyTableClass)  '找到的圆
                '通过箍筋匹配到纵筋
                For Each Graphy As GraphyTableClass In colData.ColumnDetailsRebarGraphy.ZXSteelGraphys
                    If zxSteelTextDic.ContainsKey(Graphy.orderId) Then
                        Continue For
                    End If
                    Dim unionGraphy1 As CadLib.GraphicsBlock = CADCommGraphyClass.GetUnionGraphyByMbr(Graphy.obj.DblMbr)
                    Dim Isisn As Boolean = False
                    For Each Graphy1 As CadLib.GraphicsBlock In bObj.data
                        Dim Graphy3 As CadLib.GraphicsBlock
                        If TypeOf Graphy1 Is CadLib.UnionBlock Then
                            For Each GraphyIn As CadLib.GraphicsBlock In CType(Graphy1, CadLib.UnionBlock).data
                                Dim Graphy2 As CadLib.GraphicsBlock = GraphicsMathLib.LayerObjectClass.GetExtendLineArc(GraphyIn, 25)
                                If Not CADCommGraphyClass.TowGrapsIsIntersect(Graphy2, unionGraphy1) Then
                                    Continue For
                                End If
                                Isisn = True
                                Exit For
                            Next
                        Else
                            Graphy3 = GraphicsMathLib.LayerObjectClass.GetExtendLineArc(Graphy1, 25)
                            If Not CADCommGraphyClass.TowGrapsIsIntersect(Graphy3, unionGraphy1) Then
                                Continue For
                            End If
                            Isisn = True
                        End If
                        If Isisn Then
                            Exit For
                        End If
                    Next

                    If Not Isisn Then
                        Continue For
                    End If
                    Graphys.Add(Graphy)
                Next
                If Graphys.Count = 0 Then
                    Continue For
                End If
                ' One value labels every picked bar. With two or more values, GetZXSteelType
                ' classifies only the picked bars: type 1 gets the first value and any other type
                ' gets the second, and further values are ignored. Bars labelled earlier keep
                ' their label.
                If zxSteelValues.Count = 1 Then  '一种类型
                    Dim zixinfo1 As String = zxSteelValues(0)
                    zixinfo1 = RebarCommClass.GetZJInfo(zixinfo1)
                    For Each Graphy As GraphyTableClass In Graphys
                        If zxSteelTextDic.ContainsKey(Graphy.orderId) Then
                            Continue For
                        End If
                        zxSteelTextDic.Add(Graphy.orderId, zixinfo1)
                    Next
                ElseIf zxSteelValues.Count > 1 Then
                    Dim zxInfoTypeLi As New List(Of Integer)
                    GetZXSteelType(Graphys, zxInfoTypeLi, PoleInfoData.PoleObj, bhcPly)
                    Dim zixinfo1 As String = zxSteelValues(0)
                    Dim zixinfo2 As String = zxSteelValues(1)
                    zixinfo1 = RebarCommClass.GetZJInfo(zixinfo1)
                    zixinfo2 = RebarCommClass.GetZJInfo(zixinfo2)
                    For idx As Integer = 0 To zxInfoTypeLi.Count - 1
                        Dim type As Integer = zxInfoTypeLi(idx)
                        Dim Graphy As GraphyTableClass = Graphys(idx)
                        If zxSteelTextDic.ContainsKey(Graphy.orderId) Then
                            Continue For
                        End If
                        If type = 1 Then
                            zxSteelTextDic.Add(Graphy.orderId, zixinfo1)
                        Else
                            zxSteelTextDic.Add(Graphy.orderId, zixinfo2)
                        End If
                    Next
                End If
            End If

        Next
    End Sub
    ''' <summary>
    ''' 通过获取间距水环等信息的标注得到部分纵筋信息(不包括集合，更新于2024-2-20)
    ''' </summary>
    ''' <param name="PoleInfoData"></param>
    ''' <param name="zxSteelTextDic"></param>
    ''' <param name="ColumnDetailsData"></param>
    ''' <param name="union"></param>
    ''' <param name="zxSteelValues"></param>
    ''' <param name="bhcPly"></param>
    Private Sub GetZXSteelInfoByCloseGraphy(PoleInfoData As PoleDataGroupClass,
                                            zxSteelTextDic As Dictionary(Of Integer, String),
                                            ColumnDetailsData As ColumnDetailsDataClass,
                                            union As CadLib.UnionBlock,
                                            zxSteelValues As List(Of String), bhcPly As Double)
        ' Picks bars without a label whose bounding-box centre lies inside the given shape, then
        ' applies the one-value or two-value rule. The classification runs on the picked bars
        ' alone, so a bar's neighbours are only other bars inside the same shape.
        Dim Graphys As New List(Of GraphyTableClass)
        For Each Graphy As GraphyTableClass In ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys
            If zxSteelTextDic.ContainsKey(Graphy.orderId) Then
                Continue For
            End If
            Dim pt As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(Graphy.obj.DblMbr)
            If Not GraphicsMathLib.OverlayClass.IsPointInGraphy(union, pt) Then
                Continue For
            End If
            Graphys.Add(Graphy)
        Next
        If Graphys.Count = 0 Then
            Return
        End If

        ' For example, values ["A", "B"] with picked bars classified [1, 2, 3] give GetZJInfo of A
        ' to the first bar and GetZJInfo of B to the other two.
        If zxSteelValues.Count = 1 Then  '一种类型
            Dim zixinfo1 As String = zxSteelValues(0)
            zixinfo1 = RebarCommClass.GetZJInfo(zixinfo1)
            For Each Graphy As GraphyTableClass In Graphys
                If zxSteelTextDic.ContainsKey(Graphy.orderId) Then
                    Continue For
                End If
                zxSteelTextDic.Add(Graphy.orderId, zixinfo1)
            Next
        ElseIf zxSteelValues.Count > 1 Then
            Dim zxInfoTypeLi As New List(Of Integer)
            GetZXSteelType(Graphys, zxInfoTypeLi, PoleInfoData.PoleObj, bhcPly)
            Dim zixinfo1 As String = zxSteelValues(0)
            Dim zixinfo2 As String = zxSteelValues(1)
            zixinfo1 = RebarCommClass.GetZJInfo(zixinfo1)
            zixinfo2 = RebarCommClass.GetZJInfo(zixinfo2)
            For idx As Integer = 0 To zxInfoTypeLi.Count - 1
                Dim type As Integer = zxInfoTypeLi(idx)
                Dim Graphy As GraphyTableClass = Graphys(idx)
                If zxSteelTextDic.ContainsKey(Graphy.orderId) Then
                    Continue For
                End If
                If type = 1 Then
                    zxSteelTextDic.Add(Graphy.orderId, zixinfo1)
                Else
                    zxSteelTextDic.Add(Graphy.orderId, zixinfo2)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' 获取纵筋数量信息
    ''' </summary>
    Private Sub GetInfoByZXSteelSize(ColumnDetailsData As ColumnDetailsDataClass, zxSteelTextDic As Dictionary(Of Integer, String))
        ' This is the third pass, for bars already typed as big or small. It returns at once when
        ' every bar has a label. Because keys come from bar orderIds, an empty bar list with an
        ' empty dictionary also returns here, which keeps the ZXSteelGraphys(0) access below in
        ' range.
        If zxSteelTextDic.Count = ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys.Count Then
            Return
        End If
        Dim ConcentText As ColumnDetailsConcentTextClass
        '如果主筋与主筋编号标注没有完全对应，那么需要整理
        If zxSteelTextDic.Count > 0 Then
            '先删除已经对应的主筋信息
            DeleteSameZXSteelInfo(ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts, zxSteelTextDic)
            For i As Integer = ColumnDetailsData.ColumnDetailsConcentTextList.Count - 1 To 0 Step -1
                ConcentText = ColumnDetailsData.ColumnDetailsConcentTextList(i)
                If Not ConcentText.type = DataTypeEnum.ConcentrateLine Then
                    Continue For
                End If
                DeleteSameZXSteelInfo(ConcentText.ColumnDetailsText.ZXSteelTexts, zxSteelTextDic)
            Next
        End If
        ' Only the first bar's type is checked. When it is BigZXSteel or SamllZXSteel, all
        ' ConcentrateInformation segments, positional texts first and then concentrated-line
        ' texts, are flattened into ZXInfoListStr. Otherwise the pass ends after the stripping
        ' above.
        If ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys(0).type = DataTypeEnum.BigZXSteel OrElse
            ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys(0).type = DataTypeEnum.SamllZXSteel Then '如果已经有主筋被判定，则无法用主筋的数量进行判定
            Dim Text As GraphyTableClass
            Dim ZXInfoListStr As New List(Of String)
            For Each Text In ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts
                If Not Text.type = DataTypeEnum.ConcentrateInformation Then
                    Continue For
                End If

                ZXInfoListStr.AddRange(CType(Text.obj, CadLib.TextObjectBlock).TextStr.Split("+").ToList)
            Next
            For Each ConcentText In ColumnDetailsData.ColumnDetailsConcentTextList
                If Not ConcentText.type = DataTypeEnum.ConcentrateLine Then
                    Continue For
                End If
                For Each Text In ConcentText.ColumnDetailsText.ZXSteelTexts
                    If Not Text.type = DataTypeEnum.ConcentrateInformation Then
                        Continue For
                    End If
                    ZXInfoListStr.AddRange(CType(Text.obj, CadLib.TextObjectBlock).TextStr.Split("+").ToList)
                Next
            Next
            ' Scanning from the last segment, the first segment containing "大纵筋" labels unlabelled
            ' BigZXSteel bars, and the first containing "小纵筋" labels unlabelled SamllZXSteel bars.
            ' Either match ends the pass and leaves bars of other types to later passes.
            Dim isJ As Boolean = False
            Dim isT As Boolean = False
            For i As Integer = ZXInfoListStr.Count - 1 To 0 Step -1
                Dim zxinfo As String = ZXInfoListStr(i)
                If isJ = False AndAlso zxinfo.Contains("大纵筋") Then
                    isJ = True
                    zxinfo = RebarCommClass.GetZJInfo(zxinfo)
                    For Each Graphy As GraphyTableClass In ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys
                        If Graphy.type = DataTypeEnum.BigZXSteel Then
                            If Not zxSteelTextDic.ContainsKey(Graphy.orderId) Then
                                zxSteelTextDic.Add(Graphy.orderId, zxinfo)
                            End If
                        End If
                    Next
                    ZXInfoListStr.RemoveAt(i)
                ElseIf isT = False AndAlso zxinfo.Contains("小纵筋") Then
                    isT = True
                    zxinfo = RebarCommClass.GetZJInfo(zxinfo)
                    For Each Graphy As GraphyTableClass In ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys
                        If Graphy.type = DataTypeEnum.SamllZXSteel Then
                            If Not zxSteelTextDic.ContainsKey(Graphy.orderId) Then
                                zxSteelTextDic.Add(Graphy.orderId, zxinfo)
                            End If
                        End If
                    Next
                    ZXInfoListStr.RemoveAt(i)
                End If
            Next
            If isT OrElse isJ Then
                Return
            End If

            ' Orders the segments so that the one with the largest GetZJInfo value, with
            ' full-width bracketed parts removed, comes first. temp11 is recomputed after every
            ' swap, so the loop works as a selection sort. The comparison is by characters: "9"
            ' sorts before "12" because '9' is greater than '1'.
            For idx1 As Integer = 0 To ZXInfoListStr.Count - 1
                For idx2 As Integer = idx1 + 1 To ZXInfoListStr.Count - 1
                    Dim temp1 As String = ZXInfoListStr(idx1)
                    temp1 = RebarCommClass.GetZJInfo(temp1)
                    Dim temp11 As String = System.Text.RegularExpressions.Regex.Replace(temp1, "（[^）]*）", "")

                    Dim temp = ZXInfoListStr(idx2)
                    temp = RebarCommClass.GetZJInfo(temp)
                    Dim temp12 As String = System.Text.RegularExpressions.Regex.Replace(temp, "（[^）]*）", "")

                    If Not temp12 > temp11 Then
                        Continue For
                    End If
                    Dim temp13 As String = ZXInfoListStr(idx1)
                    ZXInfoListStr(idx1) = ZXInfoListStr(idx2)
                    ZXInfoListStr(idx2) = temp13
                Next
            Next
            ' Any segment containing "槽钢" or "绞线" stops the pass, so that
            ' GetAngleSteelAndOtherInfo can assign it.
            For Each ZXstr2 As String In ZXInfoListStr
                If ZXstr2.Contains("槽钢") OrElse ZXstr2.Contains("绞线") Then
                    Return
                End If
            Next
            ' With two or more segments, big bars get the first (largest) segment and small bars
            ' the last, and bars of other types stay unlabelled. With exactly one segment every
            ' unlabelled bar gets it; with none, every unlabelled bar gets an empty string.
            For Each Graphy In ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys
                If (ZXInfoListStr.Count > 1) Then
                    If (Graphy.type = DataTypeEnum.BigZXSteel) Then

                        Dim strInfo As String = RebarCommClass.GetZJInfo(ZXInfoListStr(0))
                        If (Not zxSteelTextDic.ContainsKey(Graphy.orderId)) Then
                            zxSteelTextDic.Add(Graphy.orderId, strInfo)
                        End If
                    ElseIf (Graphy.type = DataTypeEnum.SamllZXSteel) Then
                        Dim strInfo As String = RebarCommClass.GetZJInfo(ZXInfoListStr(ZXInfoListStr.Count - 1))
                        If (Not zxSteelTextDic.ContainsKey(Graphy.orderId)) Then
                            zxSteelTextDic.Add(Graphy.orderId, strInfo)
                        End If
                    End If

                Else
                    Dim strInfo As String = ""
                    If ZXInfoListStr.Count > 0 Then
                        strInfo = RebarCommClass.GetZJInfo(ZXInfoListStr(0))
                    End If
                    If (Not zxSteelTextDic.ContainsKey(Graphy.orderId)) Then
                        zxSteelTextDic.Add(Graphy.orderId, strInfo)
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' 获取杆件中间筋的信息
    ''' </summary>
    ''' <param name="zxSteelTextDic"></param>
    Private Sub GetCentralTendonInfo(PoleInfoData As PoleDataGroupClass,
                                     zjR As Double, ColumnDetailsData As ColumnDetailsDataClass,
                                     zxSteelTextDic As Dictionary(Of Integer, String))
        ' This is the second pass, only for outlines that GetJMType reports as "方". It takes
        ' CentralTendon bar texts from the positional texts and sorts the outline's edges into two
        ' direction groups. It then finds which group each text is parallel to and labels the bars
        ' lying on edges of that group.
        If GraphicsMathLib.SameGraphyClass.GetJMType(PoleInfoData.PoleObj) <> "方" Then
            Return
        End If
        If zxSteelTextDic.Count = ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys.Count Then
            Return
        End If
        '如果主筋与主筋编号标注没有完全对应，那么需要整理
        If zxSteelTextDic.Count > 0 Then
            '先删除已经对应的主筋信息
            DeleteSameZXSteelInfo(ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts, zxSteelTextDic)
            For i As Integer = ColumnDetailsData.ColumnDetailsConcentTextList.Count - 1 To 0 Step -1
                Dim ConcentText As ColumnDetailsConcentTextClass = ColumnDetailsData.ColumnDetailsConcentTextList(i)
                If Not ConcentText.type = DataTypeEnum.ConcentrateLine Then
                    Continue For
                End If
                DeleteSameZXSteelInfo(ConcentText.ColumnDetailsText.ZXSteelTexts, zxSteelTextDic)
            Next
        End If
        ' Only positional texts typed CentralTendon are used; the texts of concentrated
        ' annotations are not searched here.
        Dim Texts As New List(Of GraphyTableClass)
        For Each Text As GraphyTableClass In ColumnDetailsData.ColumnDetailsPosText.ZXSteelTexts
            If Not Text.type = DataTypeEnum.CentralTendon Then
                Continue For
            End If
            Texts.Add(Text)
        Next
        If Texts.Count = 0 Then
            Return
        End If
        Dim vertexlenline1 As New List(Of CadLib.TextObjectBlock)
        Dim vertexlenline2 As New List(Of CadLib.TextObjectBlock)
        Dim dic1 As New Dictionary(Of Double, List(Of CadLib.GraphicsBlock))  '保存方向同瓶子一致的瓶子线
        Dim dic02 As New Dictionary(Of Double, List(Of CadLib.GraphicsBlock))  '保存方向不同瓶子的瓶子线
        Dim gra1 As New List(Of CadLib.GraphicsBlock)  '保存柱子的大边框信息
        Dim gra2 As New List(Of CadLib.GraphicsBlock)  '保存柱子的小边框信息
        Dim zxSteelTypeList As New List(Of Integer)
        Dim clmUnoin1 As CadLib.UnionBlock = PoleInfoData.PoleObj
        Dim clmLen As Integer = clmUnoin1.data.Count
        Dim ClmAngle As Double
        Dim ClmPt1 As CadLib.PointDouble
        Dim ClmPt2 As CadLib.PointDouble
        ' Outline edges are read from data(1) through data(Count). dic1 takes the direction of the
        ' first edge plus every edge within a 1-unit angle tolerance of it. dic02 takes the first
        ' differing direction and the edges that match it, and edges matching neither are dropped.
        ' Only the first key of each dictionary is ever read.
        For i As Integer = 1 To clmLen
            Dim Graphy As CadLib.GraphicsBlock = clmUnoin1.data(i)
            ClmPt1 = New CadLib.PointDouble()
            ClmPt2 = New CadLib.PointDouble()
            Graphy.GetBegEndPoint(ClmPt1, ClmPt2)
            ClmAngle = GraphicsMathLib.ComponentMath.GetLineAngle(ClmPt1, ClmPt2)
            If dic1.Count = 0 Then
                dic1.Add(ClmAngle, New List(Of CadLib.GraphicsBlock) From {Graphy})
            Else
                Dim tempAngle = dic1.ElementAt(0).Key '取得第一个角度
                If CADComponentMath.IsSameAngle(ClmAngle, tempAngle, 1) Then
                    dic1.ElementAt(0).Value.Add(Graphy)
                Else
                    If dic02.Count = 0 Then
                        dic02.Add(ClmAngle, New List(Of CadLib.GraphicsBlock) From {Graphy})
                    Else
                        Dim tempAngle2 = dic02.ElementAt(0).Key '取得第一个角度
                        If CADComponentMath.IsSameAngle(ClmAngle, tempAngle2, 1) Then
                            dic02.ElementAt(0).Value.Add(Graphy)
                        End If
                    End If
                End If
            End If
        Next
        If dic02.Count > 0 OrElse dic1.Count > 0 Then
            For Each zxinfoGraphy As GraphyTableClass In Texts
                ' txtAngle is an Integer, so the text's angle is converted to a whole number
                ' before the comparison. Texts parallel to dic1's direction go to vertexlenline1,
                ' texts parallel to dic02's direction go to vertexlenline2, and other texts are
                ' ignored.
                Dim txtAngle As Integer = CType(zxinfoGraphy.obj, CadLib.TextObjectBlock).Angle
                If CADComponentMath.IsSameAngle(dic1.ElementAt(0).Key, txtAngle, 1) Then
                    vertexlenline1.Add(CType(zxinfoGraphy.obj, CadLib.TextObjectBlock))
                ElseIf CADComponentMath.IsSameAngle(dic02.ElementAt(0).Key, txtAngle, 1) Then
                    '集中标注的角度和同连线正交的角度一致
                    vertexlenline2.Add(CType(zxinfoGraphy.obj, CadLib.TextObjectBlock))
                End If
            Next
        End If


        '分为柱子小边长中间走线和大边长中间走线2种
        If vertexlenline1.Count = 0 AndAlso vertexlenline2.Count = 0 Then
            Return
        End If
        '遍历主筋的角度 找到纵筋所在的线处于2根平行线的中间还是其他
        For i As Integer = 0 To ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys.Count - 1
            ' Each bar gets exactly one code in zxSteelTypeList, in bar order, from testing a box
            ' of half-width zjR + 2r around its centre against every outline edge. For example,
            ' zjR 40 and r 10 give a box 120 units wide. Codes 1 (several edges) and 6 (no edge)
            ' are never labelled by this pass.
            Dim ZJPt As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys(i).obj.DblMbr)
            Dim r As Double = GraphicsMathLib.ComponentMath.GetRadiusByMbr(ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys(i).obj.DblMbr)
            Dim RangeMBR As New CadLib.MBRDoubleVar
            RangeMBR.XMax = ZJPt.X + zjR + r * 2
            RangeMBR.YMax = ZJPt.Y + zjR + r * 2
            RangeMBR.XMin = ZJPt.X - zjR - r * 2
            RangeMBR.YMin = ZJPt.Y - zjR - r * 2
            Dim rangeUnion1 As CadLib.GraphicsBlock = CADCommGraphyClass.GetUnionGraphyByMbr(RangeMBR)
            Dim mbrOverGraphyCount As Integer = 0
            Dim mbRangeGra As CadLib.GraphicsBlock = Nothing
            For Each Graphy As CadLib.GraphicsBlock In clmUnoin1.data
                Dim overMbr As CadLib.MBRDoubleVar = Graphy.DblMbr
                If GraphicsMathLib.OverlayClass.IsMbrOver(RangeMBR, overMbr) Then
                    mbRangeGra = Graphy
                    mbrOverGraphyCount = mbrOverGraphyCount + 1
                End If
            Next
            If mbrOverGraphyCount > 1 Then
                zxSteelTypeList.Add(1)
                Continue For '多个线处于范围内
            End If
            If mbRangeGra Is Nothing Then  '找不到一个线处于范围内
                zxSteelTypeList.Add(6)
                Continue For
            End If
            ' With exactly one edge in range, that edge's direction selects the group. Bars on an
            ' edge that IsOverLineGraphy matches with the group's first edge get 2 (dic1) or 4
            ' (dic02); the rest get 3 or 5.
            Dim ZJPt1 As New CadLib.PointDouble
            Dim ZJPt2 As New CadLib.PointDouble
            mbRangeGra.GetBegEndPoint(ZJPt1, ZJPt2)
            Dim ClmAngle2 = GraphicsMathLib.ComponentMath.GetLineAngle(ZJPt1, ZJPt2) '柱子中主筋所处于的那条直线的角度
            Dim firstGraphy As Double = dic1.ElementAt(0).Key
            If CADComponentMath.IsSameAngle(ClmAngle2, firstGraphy, 1) Then '主筋和柱子大边平行
                Dim values = dic1.ElementAt(0).Value
                Dim gra11 As CadLib.GraphicsBlock = values(0)
                Dim gra22 As CadLib.GraphicsBlock = values(1)
                If GraphicsMathLib.OverlayClass.IsOverLineGraphy(gra11, mbRangeGra) Then '主筋处于第一根线的中间
                    zxSteelTypeList.Add(2)
                Else
                    zxSteelTypeList.Add(3)
                End If
            Else '主筋和小边平行
                Dim values = dic02.ElementAt(0).Value
                Dim gra11 As CadLib.GraphicsBlock = values(0)
                Dim gra22 As CadLib.GraphicsBlock = values(1)
                If GraphicsMathLib.OverlayClass.IsOverLineGraphy(gra11, mbRangeGra) Then '主筋处于第一根线的中间
                    zxSteelTypeList.Add(4)
                Else
                    zxSteelTypeList.Add(5)
                End If
            End If
        Next
        ' A text without "个/" gives its GetZJInfo value to every unlabelled bar with code 2 or 3,
        ' that is, the bars on both edges of dic1's direction.
        If vertexlenline1.Count > 0 Then
            If Not vertexlenline1(0).TextStr.Contains("个/") Then
                Dim ConcentTextStr As String = vertexlenline1(0).TextStr
                ConcentTextStr = RebarCommClass.GetZJInfo(ConcentTextStr)
                For j As Integer = 0 To zxSteelTypeList.Count - 1
                    Dim type As Integer = zxSteelTypeList(j)
                    If type = 2 OrElse type = 3 Then
                        If vertexlenline1.Count > 0 Then   '如果中间筋标注的个数大于0
                            Dim graphyInfo = ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys(j)
                            If Not zxSteelTextDic.ContainsKey(graphyInfo.orderId) Then
                                zxSteelTextDic.Add(graphyInfo.orderId, ConcentTextStr)
                            End If
                        End If
                    End If
                Next
            ElseIf vertexlenline1(0).TextStr.Contains("个/") Then
                ' With "个/", the text is split on "+": the first part supplies Info1 and its
                ' count, and the second part supplies Info2. Each edge's bars are sorted with
                ' GraphicsSort, so that the Info1 bars can be taken from both ends of the sorted
                ' list.
                Dim ZXSteelLi2 As New List(Of GraphyTableClass) '靠近长边的纵筋
                Dim ZXSteelLi3 As New List(Of GraphyTableClass) '远离长边的纵筋
                For j As Integer = 0 To zxSteelTypeList.Count - 1
                    Dim type As Integer = zxSteelTypeList(j)
                    If type = 2 Then
                        ZXSteelLi2.Add(ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys(j))
                    ElseIf type = 3 Then
                        ZXSteelLi3.Add(ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys(j))
                    End If
                Next
                GraphicsSort(ZXSteelLi2)
                GraphicsSort(ZXSteelLi3)
                Dim ConcentTextStr As String() = vertexlenline1(0).TextStr.Split("+")
                Dim Info1 As String = RebarCommClass.GetZJInfo(ConcentTextStr(0)) '内筋信息
                Dim Info2 As String = RebarCommClass.GetZJInfo(ConcentTextStr(1)) '外筋信息
                Dim count1 As Integer = RebarCommClass.GetZJCountByInfo(ConcentTextStr(0))  '内筋数量
                Dim count2 As Integer = RebarCommClass.GetZJCountByInfo(ConcentTextStr(1))  '外筋数量
                ' With an even count1, bNum bars are taken from each end; for example, count1 = 4
                ' on 8 sorted bars gives Info1 to positions 0, 1, 6 and 7. With count1 = 5, bNum =
                ' 2 bars come from the start and bNum1 = 3 from the end, so positions 0, 1, 5, 6
                ' and 7 get Info1 and positions 2 to 4 get Info2.
                If (count1 Mod 2) = 0 Then   '如果是2的倍数
                    Dim bNum As Double = count1 / 2
                    ' The order of calls matters. Info1 must be placed at both ends before
                    ' AddZXSteelInfo3 fills everything still unset with Info2. A group with
                    ' fewer bars than a count gives all its bars Info1.
                    AddZXSteelInfo1(zxSteelTextDic, ZXSteelLi2, Info1, bNum)
                    AddZXSteelInfo2(zxSteelTextDic, ZXSteelLi2, Info1, bNum)
                    AddZXSteelInfo3(zxSteelTextDic, ZXSteelLi2, Info2)

                    AddZXSteelInfo1(zxSteelTextDic, ZXSteelLi3, Info1, bNum)
                    AddZXSteelInfo2(zxSteelTextDic, ZXSteelLi3, Info1, bNum)
                    AddZXSteelInfo3(zxSteelTextDic, ZXSteelLi3, Info2)
                Else
                    Dim bNum As Double = (count1 - 1) / 2
                    Dim bNum1 As Double = count1 - bNum
                    AddZXSteelInfo1(zxSteelTextDic, ZXSteelLi2, Info1, bNum)
                    AddZXSteelInfo2(zxSteelTextDic, ZXSteelLi2, Info1, bNum1)
                    AddZXSteelInfo3(zxSteelTextDic, ZXSteelLi2, Info2)

                    AddZXSteelInfo1(zxSteelTextDic, ZXSteelLi3, Info1, bNum)
                    AddZXSteelInfo2(zxSteelTextDic, ZXSteelLi3, Info1, bNum1)
                    AddZXSteelInfo3(zxSteelTextDic, ZXSteelLi3, Info2)
                End If
            End If
        End If

        ' The same procedure applies to texts parallel to dic02's direction, with codes 4 and 5 in
        ' place of 2 and 3.
        If vertexlenline2.Count > 0 Then
            If Not vertexlenline2(0).TextStr.Contains("个/") Then
                Dim ConcentTextStr As String = vertexlenline2(0).TextStr
                ConcentTextStr = RebarCommClass.GetZJInfo(ConcentTextStr)
                For j As Integer = 0 To zxSteelTypeList.Count - 1
                    Dim type As Integer = zxSteelTypeList(j)
                    If type = 4 OrElse type = 5 Then
                        If vertexlenline2.Count > 0 Then   '如果中间筋标注的个数大于0
                            Dim graphyInfo = ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys(j)
                            If Not zxSteelTextDic.ContainsKey(graphyInfo.orderId) Then
                                zxSteelTextDic.Add(graphyInfo.orderId, ConcentTextStr)
                            End If
                        End If
                    End If
                Next
            ElseIf vertexlenline2(0).TextStr.Contains("个/") Then
                Dim ZXSteelLi2 As New List(Of GraphyTableClass) '靠近长边的纵筋
                Dim ZXSteelLi3 As New List(Of GraphyTableClass) '远离长边的纵筋
                For j As Integer = 0 To zxSteelTypeList.Count - 1
                    Dim type As Integer = zxSteelTypeList(j)
                    If type = 4 Then
                        ZXSteelLi2.Add(ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys(j))
                    ElseIf type = 5 Then
                        ZXSteelLi3.Add(ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys(j))
                    End If
                Next
                GraphicsSort(ZXSteelLi2)
                GraphicsSort(ZXSteelLi3)
                Dim ConcentTextStr As String() = vertexlenline2(0).TextStr.Split("+")
                Dim Info1 As String = RebarCommClass.GetZJInfo(ConcentTextStr(0)) '内筋信息
                Dim Info2 As String = RebarCommClass.GetZJInfo(ConcentTextStr(1)) '外筋信息
                Dim count1 As Integer = RebarCommClass.GetZJCountByInfo(ConcentTextStr(0))  '内筋数量
                Dim count2 As Integer = RebarCommClass.GetZJCountByInfo(ConcentTextStr(1))  '外筋数量
                If (count1 Mod 2) = 0 Then   '如果是2的倍数
                    Dim bNum As Double = count1 / 2
                    AddZXSteelInfo1(zxSteelTextDic, ZXSteelLi2, Info1, bNum)
                    AddZXSteelInfo2(zxSteelTextDic, ZXSteelLi2, Info1, bNum)
                    AddZXSteelInfo3(zxSteelTextDic, ZXSteelLi2, Info2)

                    AddZXSteelInfo1(zxSteelTextDic, ZXSteelLi3, Info1, bNum)
                    AddZXSteelInfo2(zxSteelTextDic, ZXSteelLi3, Info1, bNum)
                    AddZXSteelInfo3(zxSteelTextDic, ZXSteelLi3, Info2)
                Else
                    Dim bNum As Double = (count1 - 1) / 2
                    Dim bNum1 As Double = count1 - bNum
                    AddZXSteelInfo1(zxSteelTextDic, ZXSteelLi2, Info1, bNum)
                    AddZXSteelInfo2(zxSteelTextDic, ZXSteelLi2, Info1, bNum1)
                    AddZXSteelInfo3(zxSteelTextDic, ZXSteelLi2, Info2)

                    AddZXSteelInfo1(zxSteelTextDic, ZXSteelLi3, Info1, bNum)
                    AddZXSteelInfo2(zxSteelTextDic, ZXSteelLi3, Info1, bNum1)
                    AddZXSteelInfo3(zxSteelTextDic, ZXSteelLi3, Info2)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' 填充纵筋的信息
    ''' </summary>
    ''' <param name="zxSteelTextDic"></param>
    ''' <param name="bZXSteelGraphys1"></param>
    ''' <param name="bInfo2"></param>
    Private Shared Sub AddZXSteelInfo3(zxSteelTextDic As Dictionary(Of Integer, String), bZXSteelGraphys1 As List(Of GraphyTableClass), bInfo2 As String)
        ' Gives bInfo2 to every bar in the list that has no label yet. Called after
        ' AddZXSteelInfo1 and AddZXSteelInfo2, it fills whatever those left between the two ends.
        For idx As Integer = 0 To bZXSteelGraphys1.Count - 1
            Dim Graphy As GraphyTableClass = bZXSteelGraphys1(idx)
            If zxSteelTextDic.ContainsKey(Graphy.orderId) Then
            Else
                zxSteelTextDic.Add(Graphy.orderId, bInfo2)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Walks min(count, list size) bars from the end of the list. A bar that already has a label is
    ''' skipped but still uses one of the count slots, so it does not push the range further inward.
    ''' For example, count 3 on a list of 2 bars covers both.
    ''' </summary>
    Private Shared Sub AddZXSteelInfo2(zxSteelTextDic As Dictionary(Of Integer, String), bZXSteelGraphys1 As List(Of GraphyTableClass), bInfo1 As String, count As Double)
        For i As Double = 0 To Math.Min(count, bZXSteelGraphys1.Count) - 1
            Dim Graphy As GraphyTableClass = bZXSteelGraphys1(bZXSteelGraphys1.Count - 1 - i)


            If zxSteelTextDic.ContainsKey(Graphy.orderId) Then
                Continue For
            Else
                zxSteelTextDic.Add(Graphy.orderId, bInfo1)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Mirrors AddZXSteelInfo2 from the start of the list: the first min(count, list size) bars get
    ''' bInfo1 unless they already have a label.
    ''' </summary>
    Private Shared Sub AddZXSteelInfo1(zxSteelTextDic As Dictionary(Of Integer, String), bZXSteelGraphys1 As List(Of GraphyTableClass), bInfo1 As String, count As Double)
        For i As Double = 0 To Math.Min(count, bZXSteelGraphys1.Count) - 1
            ' CInt turns the Double loop counter into the list index. The counts passed in by
            ' GetCentralTendonInfo are whole numbers.
            Dim Graphy As GraphyTableClass = bZXSteelGraphys1(CInt(i))
            If zxSteelTextDic.ContainsKey(Graphy.orderId) Then
                Continue For
            Else
                zxSteelTextDic.Add(Graphy.orderId, bInfo1)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Sorts the list in place by swapping elements. The type of the first element picks the
    ''' comparison, and every element is cast to that type. Polylines compare their first two
    ''' vertices with OrderClass.Compare, and arcs compare bounding-box centres with
    ''' OrderClass.ComparePt. A pair is swapped whenever the comparison returns False. Nothing, a
    ''' list of fewer than two elements, or one whose first element is another shape is left
    ''' unchanged.
    ''' </summary>
    Public Shared Sub GraphicsSort(ByRef Graphicslist As List(Of GraphyTableClass))
        '方法一：冒泡排序
        If Graphicslist Is Nothing OrElse Graphicslist.Count <= 1 Then
            Return
        End If
        If TypeOf Graphicslist(0).obj Is CadLib.PolyLineBlock Then
            Dim temp As Object
            For idx1 As Integer = 0 To Graphicslist.Count - 2
                Dim g1 As CadLib.PointDouble = CType(Graphicslist(idx1).obj, CadLib.PolyLineBlock).ps(0)
                Dim g2 As CadLib.PointDouble = CType(Graphicslist(idx1).obj, CadLib.PolyLineBlock).ps(1)
                For idx2 As Integer = idx1 + 1 To Graphicslist.Count - 1
                    Dim g3 As CadLib.PointDouble = CType(Graphicslist(idx2).obj, CadLib.PolyLineBlock).ps(0)
                    Dim g4 As CadLib.PointDouble = CType(Graphicslist(idx2).obj, CadLib.PolyLineBlock).ps(1)
                    ' g1 and g2 are read once for each outer position, before any swap in the
                    ' inner loop.
                    If OrderClass.Compare(g1, g2, g3, g4) Then
                        Continue For
                    End If
                    temp = Graphicslist(idx1)
                    Graphicslist(idx1) = Graphicslist(idx2)
                    Graphicslist(idx2) = temp
                Next
            Next
        ElseIf TypeOf Graphicslist(0).obj Is CadLib.ArcBlock Then
            Dim temp As Object
            For idx1 As Integer = 0 To Graphicslist.Count - 2
                Dim arc1 As CadLib.ArcBlock = Graphicslist(idx1).obj
                Dim g1 As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(arc1.DblMbr)
                For idx2 As Integer = idx1 + 1 To Graphicslist.Count - 1
                    Dim arc2 As CadLib.ArcBlock = Graphicslist(idx2).obj
                    Dim g2 As CadLib.PointDouble = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(arc2.DblMbr)
                    If OrderClass.ComparePt(g2, g1) Then
                        Continue For
                    End If
                    temp = Graphicslist(idx1)
                    Graphicslist(idx1) = Graphicslist(idx2)
                    Graphicslist(idx2) = temp
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' 删除重复的纵筋信息
    ''' </summary>
    ''' <param name="ZXSteelTexts"></param>
    ''' <param name="zxSteelTextDic"></param>
    Private Sub DeleteSameZXSteelInfo(ZXSteelTexts As List(Of GraphyTableClass), zxSteelTextDic As Dictionary(Of Integer, String))
        ' Removes from ConcentrateInformation texts the "+" segments whose GetZJInfo value is
        ' already a label in zxSteelTextDic, so later passes see only unused values. Texts with a
        ' single segment are not reduced, and segments containing "角钢" or "绞线" are always kept.
        ' The list passed in is modified: each surviving text is replaced through
        ' RebarCommClass.NewGraphyTableClass with the rejoined string, and a text left with no
        ' segments is removed. For example, "A+B" with GetZJInfo(B) already stored becomes "A".
        Dim sjzxInfo As GraphyTableClass
        Dim sjzX As List(Of String)
        ' Walking backwards lets RemoveAt(j) drop a text without shifting entries still to be
        ' visited.
        For j As Integer = ZXSteelTexts.Count - 1 To 0 Step -1
            sjzxInfo = ZXSteelTexts(j)
            If Not sjzxInfo.type = DataTypeEnum.ConcentrateInformation Then
                Continue For
            End If
            sjzX = CType(sjzxInfo.obj, CadLib.TextObjectBlock).TextStr.Split("+").ToList
            If sjzX.Count > 1 Then
                For Each zXSteelText As String In zxSteelTextDic.Values
                    For idx1 As Integer = sjzX.Count - 1 To 0 Step -1
                        Dim child As String = sjzX(idx1)
                        If child.Contains("角钢") OrElse child.Contains("绞线") Then
                            Continue For
                        End If
                        Dim child2 As String = RebarCommClass.GetZJInfo(child)
                        If Not zXSteelText = child2 Then
                            Continue For
                        End If
                        sjzX.RemoveAt(idx1)
                    Next
                Next
            End If
            If sjzX.Count > 0 Then
                Dim strInfo As String = ""
                strInfo = sjzX(0)
                For idx1 As Integer = 1 To sjzX.Count - 1
                    Dim child As String = sjzX(idx1)
                    strInfo = strInfo + "+" + child
                Next
                ZXSteelTexts(j) = RebarCommClass.NewGraphyTableClass(sjzxInfo, strInfo)
            Else
                ZXSteelTexts.RemoveAt(j)
            End If
        Next
    End Sub
    ''' <summary>
    ''' 获取箍筋信息
    ''' </summary>
    Private Function GetHoopingInfo(PoleInfoData As PoleDataGroupClass) As Dictionary(Of Integer, String)
        ' Builds hoop labels keyed by orderId in stages. First it matches detail-line and in-situ
        ' annotations geometrically. On "方" outlines it then names the largest suitable hoop
        ' WHooping and the others NHooping, and applies text rules per hoop type. A final fallback
        ' gives every hooping graphic a key. The renaming stage changes HoopingGraphys in place,
        ' and callers see the change.
        Dim hoopingTextDic As New Dictionary(Of Integer, String)
        Dim ColumnDetailsData As ColumnDetailsDataClass = PoleInfoData.ColumnDetailsData
        Dim ConcentTextList As List(Of ColumnDetailsConcentTextClass) = ColumnDetailsData.ColumnDetailsConcentTextList
        Dim HoopingInfoLi As New List(Of String)
        ' HoopingInfoLi collects the regularHGJ match of every "+" segment of every hooping text
        ' in DetailGraphyLine and InSituLine annotations, across all of them. Split always yields
        ' at least one element, so the list is non-empty when read below. Every geometric match
        ' stores HoopingInfoLi(0), the first segment of the first such annotation, which is not
        ' necessarily the annotation being processed.
        For Each ConcentText As ColumnDetailsConcentTextClass In ConcentTextList
            If ConcentText.ColumnDetailsText.HoopingTexts.Count = 0 OrElse
                (Not ConcentText.type = DataTypeEnum.DetailGraphyLine AndAlso
                Not ConcentText.type = DataTypeEnum.InSituLine) Then
                Continue For
            End If
            For Each zxinfoGraphy In ConcentText.ColumnDetailsText.HoopingTexts
                '获取箍筋的信息
                Dim ConcentTextStr1 As String() = CType(zxinfoGraphy.obj, CadLib.TextObjectBlock).TextStr.Split("+")
                For Each ConcentTextStr2 As String In ConcentTextStr1
                    ConcentTextStr2 = RebarCommClass.regularHGJ.Match(ConcentTextStr2).Value
                    HoopingInfoLi.Add(ConcentTextStr2)
                Next
            Next
            ' For a detail annotation, only lines with ObjCode 2 form GraphysOver, and detail
            ' graphics whose orderId equals Nothing (its type's default value) are skipped. A
            ' detail graphic is labelled when an endpoint of any annotation line lies on its path,
            ' or when GroupGrphyIntersection reports contact with the group. Without ObjCode 2
            ' lines, the whole line list is used for the intersection test.
            If ConcentText.type = DataTypeEnum.DetailGraphyLine Then  '如果是大样标注
                Dim GraphysOver As New List(Of CadLib.GraphicsBlock)
                For Each bGraph As CadLib.GraphicsBlock In ConcentText.GraphyList
                    If Not bGraph.ObjCode = 2 Then
                        Continue For
                    End If
                    GraphysOver.Add(bGraph)
                Next
                If GraphysOver.Count > 0 Then   '如果大样图中的线条判断到集合
                    For Each bHoopingGraphy As GraphyTableClass In ColumnDetailsData.ColumnDetailsRebarGraphy.DetailGraphys
                        If bHoopingGraphy.orderId = Nothing Then   '如果订单号为空，跳过
                            Continue For
                        End If
                        For Each bGraph As CadLib.GraphicsBlock In ConcentText.GraphyList
                            Dim pt1, pt2 As New CadLib.PointDouble
                            bGraph.GetBegEndPoint(pt1, pt2)
                            If GraphicsMathLib.OverlayClass.IsOnObjPath(bHoopingGraphy.obj, pt1) OrElse
                                GraphicsMathLib.OverlayClass.IsOnObjPath(bHoopingGraphy.obj, pt2) Then
                                If Not hoopingTextDic.ContainsKey(bHoopingGraphy.orderId) Then
                                    hoopingTextDic.Add(bHoopingGraphy.orderId, HoopingInfoLi(0))
                                End If
                                Exit For

                            End If
                        Next
                    Next
                    For Each bHoopingGraphy As GraphyTableClass In ColumnDetailsData.ColumnDetailsRebarGraphy.DetailGraphys
                        If bHoopingGraphy.orderId = Nothing Then
                            Continue For
                        End If
                        Dim bGraph As CadLib.GraphicsBlock = bHoopingGraphy.obj
                        If Not RebarCommClass.GroupGrphyIntersection(bGraph, GraphysOver) Then
                            Continue For
                        End If
                        If Not hoopingTextDic.ContainsKey(bHoopingGraphy.orderId) Then
                            hoopingTextDic.Add(bHoopingGraphy.orderId, HoopingInfoLi(0))
                        End If
                    Next
                Else   '如果大样图点或集合没有判断到集合
                    For Each bHoopingGraphy As GraphyTableClass In ColumnDetailsData.ColumnDetailsRebarGraphy.DetailGraphys
                        If bHoopingGraphy.orderId = Nothing Then
                            Continue For
                        End If
                        Dim bGraph As CadLib.GraphicsBlock = bHoopingGraphy.obj
                        If Not RebarCommClass.GroupGrphyIntersection(bGraph, ConcentText.GraphyList) Then
                            Continue For
                        End If
                        If Not hoopingTextDic.ContainsKey(bHoopingGraphy.orderId) Then
                            hoopingTextDic.Add(bHoopingGraphy.orderId, HoopingInfoLi(0))
                        End If
                    Next
                End If
            ElseIf ConcentText.type = DataTypeEnum.InSituLine Then  '没有搜索间距水环等信息的情况下，用实地
                ' For an in-situ annotation, each line is extended by three times the smallest bar
                ' radius and tested against each hoop; a smallest radius of 8, for example,
                ' extends the lines by 24. A hoop touched by any extended line gets
                ' HoopingInfoLi(0).
                Dim ZXGraphys As List(Of GraphyTableClass) = ColumnDetailsData.ColumnDetailsRebarGraphy.ZXSteelGraphys
                Dim ZxRMin As Double = Double.MaxValue
                For Each ZXGraphy As GraphyTableClass In ZXGraphys
                    Dim r1 As Double = GraphicsMathLib.ComponentMath.GetRadiusByMbr(ZXGraphy.obj.DblMbr)
                    If r1 < ZxRMin Then
                        ZxRMin = r1
                    End If
                Next
                For Each HoopingGraphy As GraphyTableClass In ColumnDetailsData.ColumnDetailsRebarGraphy.HoopingGraphys
                    Dim HoopingObj As CadLib.GraphicsBlock = HoopingGraphy.obj
                    Dim HoopingObj1 As CadLib.GraphicsBlock = Nothing   '存储和箍筋有交点的实地单线
                    Dim union1 As Boolean = False
                    For Each bGraph As CadLib.GraphicsBlock In ConcentText.GraphyList
                        HoopingObj1 = GraphicsMathLib.LayerObjectClass.GetExtendLineArc(bGraph, ZxRMin * 3)
                        If Not CADCommGraphyClass.TowGrapsIsIntersect(HoopingObj1, HoopingObj) Then
                            Continue For
                        End If
                        union1 = True
                        Exit For
                    Next
                    If union1 = False Then
                        Continue For
                    End If
                    If Not hoopingTextDic.ContainsKey(HoopingGraphy.orderId) Then
                        hoopingTextDic.Add(HoopingGraphy.orderId, HoopingInfoLi(0))
                    End If
                Next

            End If
        Next
        ' Returns as soon as the number of keys equals the number of hooping graphics. Keys taken
        ' from DetailGraphys count towards this total too.
        If hoopingTextDic.Count = ColumnDetailsData.ColumnDetailsRebarGraphy.HoopingGraphys.Count Then
            Return hoopingTextDic
        End If
        ' On "方" outlines, the hoop with the largest CalcArea becomes WHooping, chosen among hoops
        ' that are not Tiepiece, not ellipses (on a non-ellipse outline) and pass
        ' IsSameAreaGraphy2 against the outline; on a tie the first one keeps it. Every other
        ' non-Tiepiece hoop becomes NHooping, including those skipped by the filters. No hoop is
        ' retyped when none qualifies.
        If GraphicsMathLib.SameGraphyClass.GetJMType(PoleInfoData.PoleObj) = "方" Then
            Dim maxIdx As Integer = -1
            Dim maxArea As Double = Double.MinValue
            For idx As Integer = 0 To ColumnDetailsData.ColumnDetailsRebarGraphy.HoopingGraphys.Count - 1
                Dim HoopingGraphy As GraphyTableClass = ColumnDetailsData.ColumnDetailsRebarGraphy.HoopingGraphys(idx)
                If HoopingGraphy.type = DataTypeEnum.Tiepiece Then
                    Continue For
                End If
                If TypeOf PoleInfoData.PoleObj Is CadLib.EllipseBlock OrElse TypeOf HoopingGraphy.obj Is CadLib.EllipseBlock Then
                    Continue For
                End If
                If Not GraphicsMathLib.SameGraphyClass.IsSameAreaGraphy2(CType(PoleInfoData.PoleObj, CadLib.UnionBlock), CType(HoopingGraphy.obj, CadLib.UnionBlock)) Then
                    Continue For
                End If
                If HoopingGraphy.obj.CalcArea() > maxArea Then
                    maxArea = HoopingGraphy.obj.CalcArea()
                    maxIdx = idx
                End If
            Next
            If Not maxIdx = -1 Then
                For idx As Integer = 0 To ColumnDetailsData.ColumnDetailsRebarGraphy.HoopingGraphys.Count - 1
                    Dim HoopingGraphy As GraphyTableClass = ColumnDetailsData.ColumnDetailsRebarGraphy.HoopingGraphys(idx)
                    If HoopingGraphy.type = DataTypeEnum.Tiepiece Then
                        Continue For
                    End If
                    If idx = maxIdx Then
                        ColumnDetailsData.ColumnDetailsRebarGraphy.HoopingGraphys(maxIdx).type = DataTypeEnum.WHooping
                    Else
                        ColumnDetailsData.ColumnDetailsRebarGraphy.HoopingGraphys(idx).type = DataTypeEnum.NHooping
                    End If
                Next
            End If
        End If
        ' The list is rebuilt from the raw "+" segments of concentrated-line and positional
        ' hooping texts, dropping any segment that contains "Ⅰ" or "Ⅱ". Unlike the first stage,
        ' these segments are kept as raw text here; regularHGJ is applied only when a value is
        ' stored.
        HoopingInfoLi.Clear()

        '遍历杆件集中标注中的箍筋
        For Each ConcentText As ColumnDetailsConcentTextClass In ConcentTextList
            If ConcentText.ColumnDetailsText.HoopingTexts.Count = 0 OrElse
                Not ConcentText.type = DataTypeEnum.ConcentrateLine Then
                Continue For
            End If
            For Each zxinfoGraphy In ConcentText.ColumnDetailsText.HoopingTexts
                '获取箍筋的信息
                Dim ConcentTextStr1 As String() = CType(zxinfoGraphy.obj, CadLib.TextObjectBlock).TextStr.Split("+")
                For Each ConcentTextStr2 As String In ConcentTextStr1
                    If ConcentTextStr2.Contains("Ⅰ") OrElse ConcentTextStr2.Contains("Ⅱ") Then
                        Continue For
                    End If
                    HoopingInfoLi.Add(ConcentTextStr2)
                Next
            Next
        Next
        For Each zxinfoGraphy In ColumnDetailsData.ColumnDetailsPosText.HoopingTexts
            '获取箍筋的信息
            Dim ConcentTextStr1 As String() = CType(zxinfoGraphy.obj, CadLib.TextObjectBlock).TextStr.Split("+")
            For Each ConcentTextStr2 As String In ConcentTextStr1
                If ConcentTextStr2.Contains("Ⅰ") OrElse ConcentTextStr2.Contains("Ⅱ") Then
                    Continue For
                End If
                HoopingInfoLi.Add(ConcentTextStr2)
            Next
        Next

        ' Each type takes the first matching entry and applies regularHGJ before storing it.
        ' WHooping wants an ASCII or full-width opening parenthesis, and Tiepiece wants "工贴" or
        ' "烟道线". Hoops already labelled by the geometric stage keep their label.
        For Each HoopingGraphy As GraphyTableClass In ColumnDetailsData.ColumnDetailsRebarGraphy.HoopingGraphys
            Dim IsMatch As Boolean = False
            If HoopingGraphy.type = DataTypeEnum.WHooping Then '如果是W箍筋
                For Each hoopingStr1 As String In HoopingInfoLi
                    Dim hoopingStr2 As String = New System.Text.RegularExpressions.Regex("[ⅠⅡ]").Replace(hoopingStr1, "")
                    Dim hoopingStr3 As String = New System.Text.RegularExpressions.Regex("[ⅠⅡ]").Match(hoopingStr1).Value
                    If hoopingStr1.Contains("(") OrElse hoopingStr1.Contains("（") Then
                        If Not hoopingTextDic.ContainsKey(HoopingGraphy.orderId) Then
                            hoopingStr1 = RebarCommClass.regularHGJ.Match(hoopingStr1).Value
                            hoopingTextDic.Add(HoopingGraphy.orderId, hoopingStr1)
                            Exit For
                        Else
                            If Not String.IsNullOrEmpty(hoopingStr3) AndAlso RebarCommClass.regularHGJ.IsMatch(hoopingStr3) Then
                                If Not hoopingTextDic.ContainsKey(HoopingGraphy.orderId) Then
                                    hoopingStr2 = RebarCommClass.regularHGJ.Match(hoopingStr2).Value
                                    hoopingTextDic.Add(HoopingGraphy.orderId, hoopingStr2)
                                    Exit For
                                End If
                            End If
                        End If

                    End If
                Next
            ElseIf HoopingGraphy.type = DataTypeEnum.Tiepiece Then '如果是铁片烟道线,直接匹配工贴h
                For Each hoopingStr1 As String In HoopingInfoLi
                    If hoopingStr1.Contains("工贴") OrElse hoopingStr1.Contains("烟道线") Then
                        If Not hoopingTextDic.ContainsKey(HoopingGraphy.orderId) Then
                            hoopingStr1 = RebarCommClass.regularHGJ.Match(hoopingStr1).Value
                            hoopingTextDic.Add(HoopingGraphy.orderId, hoopingStr1)
                            IsMatch = True
                            Exit For
                        End If
                    End If
                Next
            End If
            ' Only NHooping hoops and a Tiepiece that found nothing use this rule, which wants "+"
            ' or "外箍". A WHooping hoop that matched nothing is left for the fallback.
            If HoopingGraphy.type = DataTypeEnum.NHooping OrElse
                (HoopingGraphy.type = DataTypeEnum.Tiepiece AndAlso IsMatch = False) Then  '如果是N箍筋或铁片烟道线没有被匹配到，匹配+h或外箍h
                For Each hoopingStr1 As String In HoopingInfoLi
                    Dim hoopingStr2 As String = New System.Text.RegularExpressions.Regex("[ⅠⅡ]").Replace(hoopingStr1, "")
                    Dim hoopingStr3 As String = New System.Text.RegularExpressions.Regex("[ⅠⅡ]").Match(hoopingStr1).Value
                    If hoopingStr1.Contains("+") OrElse hoopingStr1.Contains("外箍") Then
                        If Not hoopingTextDic.ContainsKey(HoopingGraphy.orderId) Then
                            hoopingStr1 = RebarCommClass.regularHGJ.Match(hoopingStr1).Value
                            hoopingTextDic.Add(HoopingGraphy.orderId, hoopingStr1)
                            Exit For
                        End If
                    Else
                        If Not String.IsNullOrEmpty(hoopingStr3) AndAlso RebarCommClass.regularHGJ.IsMatch(hoopingStr3) Then
                            If Not hoopingTextDic.ContainsKey(HoopingGraphy.orderId) Then
                                hoopingStr3 = RebarCommClass.regularHGJ.Match(hoopingStr3).Value
                                hoopingTextDic.Add(HoopingGraphy.orderId, hoopingStr3)
                                Exit For
                            End If
                        End If

                    End If
                Next
            End If
        Next
        ' When any label exists, entries whose regularHGJ match equals a stored label are removed.
        ' The scan runs from the end and stops once one entry is left, so the first entry survives
        ' even when every entry was used. For example, [X, Y, Z] with Y and Z used loses Z, then
        ' Y, and keeps X.
        If hoopingTextDic.Count > 0 Then  '如果已经有箍筋信息存在，那么删除箍筋信息中已有的信息
            For i As Integer = HoopingInfoLi.Count - 1 To 0 Step -1
                If HoopingInfoLi.Count = 1 Then
                    Exit For
                End If
                Dim HoopingInfoStr As String = HoopingInfoLi(i)
                For Each HoopingStr1 As String In hoopingTextDic.Values
                    HoopingInfoStr = RebarCommClass.regularHGJ.Match(HoopingInfoStr).Value
                    If Not HoopingStr1 = HoopingInfoStr Then
                        Continue For
                    End If
                    HoopingInfoLi.RemoveAt(i)
                    Exit For
                Next
            Next
        End If
        ' Remaining hoops get the match of the first unused entry, else the first stored label,
        ' else an empty string. After this loop every hooping graphic has a key in the returned
        ' dictionary.
        For Each HoopingGraphy In ColumnDetailsData.ColumnDetailsRebarGraphy.HoopingGraphys
            If hoopingTextDic.ContainsKey(HoopingGraphy.orderId) Then
                Continue For
            End If
            Dim HoopingStr As String = ""
            If HoopingInfoLi.Count > 0 Then
                HoopingStr = RebarCommClass.regularHGJ.Match(HoopingInfoLi(0)).Value
            ElseIf hoopingTextDic.Count > 0 Then
                HoopingStr = hoopingTextDic.ElementAt(0).Value
            End If

            hoopingTextDic.Add(HoopingGraphy.orderId, HoopingStr)
        Next
        Return hoopingTextDic
    End Function


End Class
