' Recognises reinforcement-bar annotation text in a drawing, normalises it and colours and tags
' the matching text entities. GetAllText collects text and multiline-text entities from the whole
' drawing or from inside a polyline. It sends each piece of text through IsRebarText. IsRebarText
' tries each rebar field in turn through matchRebarValue. matchRebarValue reads the active floor
' node and the system database rebar patterns, and it returns its result through the ByRef mStr
' argument. GetAllText uses the xdata keys "CxOldRebar" and "CxTagNumber" on each entity to decide
' across calls what gets recoloured and returned.
Imports System.Text.RegularExpressions
Imports RaldaZa.MxBase.MxGraphic
Imports BelneVia
Imports System.Windows.Forms
Imports MxDrawXLib
Imports CxFmUI.MainFm
Imports ZenriRen.ChangeLib.ChangeFun
Imports RaldaZa.MxBase
Imports BelneVia.RegexClass
Imports RaldaZa.MxBase.Layer

Namespace CxFmLib
    Partial Public Class CustomRebarFun
        ''' <summary>
        ''' Returns True when value fits the field named by rebarName, and puts the normalised match
        ''' in mStr. When isTip is True, a failed match also shows a message box. pH is used only
        ''' for the "板顶" elevation case, and isFb picks FloorLevel.Level instead of TopLevel as the
        ''' reference.
        ''' </summary>
        Public Shared Function matchRebarValue(ByVal rebarName As String, ByVal value As String, ByVal isTip As Boolean, ByRef mStr As String, Optional pH As Integer = 0, Optional isFb As Boolean = False) As Boolean
            ' An empty value counts as a valid "钢筋标高" with mStr "无". Every other field rejects it
            ' with an empty mStr.
            If String.IsNullOrEmpty(value) OrElse value = "" Then
                If rebarName = "钢筋标高" Then
                    mStr = "无"
                    Return True
                Else
                    mStr = ""
                    Return False
                End If
            End If
            ' Uppercasing comes first so that a lowercase c is also turned into "@". Cyrillic Ф is
            ' mapped to Greek Φ so that the later patterns and replacements see one symbol.
            value = value.ToUpper()
            value = value.Replace("C", "@")
            value = value.Replace("Ф", "Φ")
            If rebarName = "钢筋标高" OrElse rebarName = "三维标高" Then
                Dim levelText As String
                Dim levelRegex As New Regex("标高")
                ' Text that still contains the word "标高" is rejected, with mStr set to "无".
                If levelRegex.IsMatch(value) Then
                    If isTip Then
                        MsgBox(CustomRebarFun.LevelSymbol & "如：" & CustomRebarFun.LevelValue, , CustomRebarFun.TipMessageStr)
                    End If
                    mStr = "无"
                    Return False
                End If
                If IsSettlement(value) = False Then
                    If isTip Then
                        MsgBox(CustomRebarFun.LevelSymbol & "如：" & CustomRebarFun.LevelValue, , CustomRebarFun.TipMessageStr)
                    End If
                    mStr = value
                    Return False
                End If
                ' LevelValue is tried first and LevelValuePlus second. Both branches convert the
                ' matched text the same way.
                Dim matched = Regex.Match(value, CustomRebarFun.LevelValue)
                If matched.Success Then
                    levelText = matched.Value
                    ' Beam-top text is made relative to the active floor by subtracting the floor
                    ' level and rounding to 3 decimals. For example, a matched "3.250" with
                    ' TopLevel 3.0 gives 0.25. With no active floor or FloorLevel, the absolute
                    ' value is kept.
                    If value.Contains("梁顶") OrElse value.Contains("梁面") Then
                        If Not m_UiM.ActivityFloorNode Is Nothing AndAlso Not m_UiM.ActivityFloorNode.FloorLevel Is Nothing Then
                            If isFb Then
                                mStr = Math.Round(CDbl(levelText) - m_UiM.ActivityFloorNode.FloorLevel.Level, 3)
                            Else
                                mStr = Math.Round(CDbl(levelText) - m_UiM.ActivityFloorNode.FloorLevel.TopLevel, 3)
                            End If
                        Else
                            mStr = CDbl(levelText)
                        End If
                    ElseIf value.Contains("板顶") Then
                        If Not m_UiM.ActivityFloorNode Is Nothing AndAlso Not m_UiM.ActivityFloorNode.FloorLevel Is Nothing Then
                            If isFb Then
                                mStr = Math.Round(CDbl(levelText) + pH / 1000 - m_UiM.ActivityFloorNode.FloorLevel.Level, 3)
                            Else
                                mStr = Math.Round(CDbl(levelText) + pH / 1000 - m_UiM.ActivityFloorNode.FloorLevel.TopLevel, 3)
                            End If
                        Else
                            mStr = CDbl(levelText)
                        End If
                    Else
                        mStr = CDbl(levelText)
                    End If
                    Return True
                End If
                ' This is the same conversion as above, applied to the alternative LevelValuePlus
                ' pattern.
                matched = Regex.Match(value, CustomRebarFun.LevelValuePlus)
                If matched.Success Then
                    levelText = matched.Value
                    If value.Contains("梁顶") OrElse value.Contains("梁面") Then
                        If Not m_UiM.ActivityFloorNode Is Nothing AndAlso Not m_UiM.ActivityFloorNode.FloorLevel Is Nothing Then
                            If isFb Then
                                mStr = Math.Round(CDbl(levelText) - m_UiM.ActivityFloorNode.FloorLevel.Level, 3)
                            Else
                                mStr = Math.Round(CDbl(levelText) - m_UiM.ActivityFloorNode.FloorLevel.TopLevel, 3)
                            End If
                        Else
                            mStr = CDbl(levelText)
                        End If
                    ElseIf value.Contains("板顶") Then
                        If Not m_UiM.ActivityFloorNode Is Nothing AndAlso Not m_UiM.ActivityFloorNode.FloorLevel Is Nothing Then
                            If isFb Then
                                mStr = Math.Round(CDbl(levelText) + pH / 1000 - m_UiM.ActivityFloorNode.FloorLevel.Level, 3)
                            Else
                                mStr = Math.Round(CDbl(levelText) + pH / 1000 - m_UiM.ActivityFloorNode.FloorLevel.TopLevel, 3)
                            End If
                        Else
                            mStr = CDbl(levelText)
                        End If
                    Else
                        mStr = CDbl(levelText)
                    End If
                    Return True
                End If
                ' Neither level pattern matched, so the normalised text is handed back in mStr for
                ' the caller to show.
                If isTip Then
                    MsgBox(CustomRebarFun.LevelSymbol & "如：" & CustomRebarFun.LevelValue, , CustomRebarFun.TipMessageStr)
                End If
                mStr = value
                Return False
            ElseIf rebarName = "说明文字" Then
                Dim noteRegex As New Regex("标高")
                If noteRegex.IsMatch(value) Then
                    mStr = value
                    Return True
                Else
                    mStr = ""
                    Return False
                End If
            Else
                ' All multiplication-sign variants become "X" so that the retry below and the
                ' database patterns see one separator.
                value = value.Replace("*", "X")
                value = value.Replace("╳", "X")
                ' Name matching ignores the "@" and "Φ" symbols, including any "@" that came from
                ' a "C".
                If rebarName = "钢筋名称" Then
                    value = value.Replace("@", "")
                    value = value.Replace("Φ", "")
                End If
                ' The regex and its explanatory text come from the system database, keyed by the
                ' field name. regexStringNumber is the row count appended for "排数", and it
                ' defaults to 2.
                Dim regexClass As RenraRio.DB.AiFmSysDataConfig.RebarRegexClass = m_DbM.SystemDb.GetRebarMatchItem(rebarName)
                Dim regexStringNumber As Integer = 2
                m_DbM.SystemDb.RebarStringChange.RebarStringChangeSub(value)
                If rebarName = "排数" Then
                    Dim chars As List(Of Char) = value.ToList
                    ' Row-count text longer than two characters that starts with a digit followed
                    ' by a non-digit is rejected outright.
                    If chars.Count > 2 Then
                        If IsNumeric(chars(0)) Then
                            If Not IsNumeric(chars(1)) Then
                                If isTip = True Then
                                    MsgBox(regexClass.Explain, , CustomRebarFun.TipMessageStr)
                                End If
                                mStr = ""
                                Return False
                            End If
                        End If
                    End If

                    ' Trailing digits are cut off, and their first non-zero digit becomes the row
                    ' count. For example, "ABC03" leaves "ABC" with count 3. Text made only of
                    ' digits, such as "22", is left empty and is rejected below.
                    Dim pinumbermatch As Match = Regex.Match(value, "\d+$")
                    If pinumbermatch.Success Then
                        Dim ss As String = pinumbermatch.Value
                        value = value.Substring(0, pinumbermatch.Index)
                        Dim pinumber As Match = Regex.Match(ss, "[1-9]")
                        If pinumber.Success Then
                            regexStringNumber = CInt(pinumber.Value)
                        End If
                    End If
                ElseIf rebarName = "钢筋间距" Then
                    Dim chars As List(Of Char) = CType(value.ToArray, Char()).ToList
                    ' A spacing written as a symbol followed directly by a digit gets an "@"
                    ' inserted after the symbol. For example, "Φ10200" becomes "Φ@10200".
                    If chars.Count > 2 Then
                        If chars(0) = "⊙" OrElse chars(0) = "Φ" Then
                            If IsNumeric(chars(1)) Then
                                Dim withAt As String = chars(0) & "@"
                                If chars.Count > 1 Then
                                    For svi As Integer = 1 To chars.Count - 1
                                        withAt = withAt & chars(svi)
                                    Next
                                    value = withAt
                                End If
                            End If
                        End If
                    End If
                End If
                ' This check catches text emptied by the replacements or by the trailing-digit cut
                ' above.
                If value = "" Then
                    mStr = ""
                    Return False
                End If
                ' The first match, not the whole text, is returned. For "排数" it is suffixed with
                ' "*", the row count and "排". For example, "ABC" with count 3 becomes "ABC*3排".
                Dim match3 As Match = Regex.Match(value, regexClass.Value)
                If match3.Success Then
                    mStr = match3.Value
                    If rebarName = "排数" Then
                        mStr = mStr & "*" & CStr(regexStringNumber) & "排"
                    End If
                    Return True
                Else
                    ' Text with an "X" gets one retry with a leading "Φ" added before the field is
                    ' rejected.
                    If value.Contains("X") Then
                        value = "Φ" & value
                        match3 = Regex.Match(value, regexClass.Value)
                        If match3.Success Then
                            mStr = match3.Value
                            If rebarName = "排数" Then
                                mStr = mStr & "*" & CStr(regexStringNumber) & "排"
                            End If
                            Return True
                        Else
                            If isTip = True Then
                                MsgBox(regexClass.Explain, , TipMessageStr)
                            End If
                            mStr = ""
                            Return False
                        End If
                    Else
                        If isTip Then
                            MsgBox(regexClass.Explain, , TipMessageStr)
                        End If
                        mStr = ""
                        Return False
                    End If
                End If
            End If
        End Function
        ''' <summary>
        ''' Returns a box for each rebar-like text found in the whole drawing extent, or inside
        ''' selPolyline when one is given, and recolours the text it accepts. Text accepted through
        ''' the name filter or size check gets the first colour, and other rebar text gets the
        ''' second. isNeedRefresh and isNeedJz control how the two xdata tags are reset, read and
        ''' used to skip entities.
        ''' </summary>
        Public Shared Function GetAllText(isNeedRefresh As Boolean, ByVal fileter As RenraRio.FilterClass, ByVal isNeedNameOrSize As Boolean, ByVal isNeedJz As Boolean, selPolyline As MxDrawPolyline) As List(Of BoxTextRebar)

            Dim cx与正确文字的颜色 As MxDrawMcCmColor = LayerOperate.ConstructMxColor(0, 255, 255)
            Dim cx特殊识别的颜色 As MxDrawMcCmColor = LayerOperate.ConstructMxColor(128, 0, 255)

            Dim textList As New List(Of BoxTextRebar)
            ' This selection filter string is passed unchanged to GraphicFilter together with the
            ' entity lookup.
            Dim filtername As String = "<or and or<and TEXT <or 钢筋 Φ or@ or<and ͳһ 标注 or 说明 or 图 or and < or ; or 其它 or and u or S or and 标高 or <and or 标准 or 层 or <and or 楼顶 or 板 or and or 排 or 面 or and or 层 or 顶 or and or 面 or 底"

            Dim ents As List(Of MxDrawEntity) = New List(Of MxDrawEntity)
            If selPolyline Is Nothing Then
                Dim pts As MxDrawPoints = MxCustomMethod.GetMxDbBound(m_DbM.CptCadObj)
                ents = GraphicFilter.GetEntityOfRect(pts.Item(0), pts.Item(1), "", filtername, True, False)
            Else
                ents = MxGraphic.GraphicFilter.GetEntityOfPl(selPolyline, "", filtername, True, False)
            End If
            ' A failed entity lookup gives an empty list, not Nothing.
            If ents Is Nothing Then
                Return textList
            End If
            For Each ent In ents
                If TypeOf ent Is MxDrawText Then
                    Dim text As MxDrawText = ent
                    Dim isName As Boolean = False
                    If Not IsRebarText(text, text.TextString, fileter, isNeedNameOrSize, isName) Then
                        Continue For
                    End If
                    Dim w As Integer = 0
                    ' With a full refresh (isNeedJz), every matched text is reset to "CxOldRebar"
                    ' 0 and tag 1, then recoloured. A plain refresh reads "CxOldRebar" into w and
                    ' only touches text whose value is 0.
                    If isNeedRefresh = True Then
                        If isNeedJz Then
                            text.SetxDataLong("CxOldRebar", 0, 0)
                            text.SetxDataLong("CxTagNumber", 0, 1)
                            If isName Then
                                text.TrueColor = cx与正确文字的颜色
                            Else
                                text.TrueColor = cx特殊识别的颜色
                            End If
                        Else
                            text.GetxDataLong("CxOldRebar", 0, w)
                            If w = 0 Then
                                text.SetxDataLong("CxTagNumber", 0, 1)
                                If isName Then
                                    text.TrueColor = cx与正确文字的颜色
                                Else
                                    text.TrueColor = cx特殊识别的颜色
                                End If
                            End If
                        End If
                    Else
                        ' Without a refresh, text whose "CxTagNumber" is 0 is tagged 1 and
                        ' coloured. Text already tagged 1 is only recoloured when it is a name or
                        ' size text. Other tag values keep their colour.
                        Dim s As Integer = 0
                        text.GetxDataLong("CxTagNumber", 0, s)
                        If s = 0 Then
                            text.SetxDataLong("CxTagNumber", 0, 1)
                            If isName Then
                                text.TrueColor = cx与正确文字的颜色
                            Else
                                text.TrueColor = cx特殊识别的颜色
                            End If
                        ElseIf s = 1 Then
                            If isName Then
                                text.TrueColor = cx与正确文字的颜色
                            End If
                        End If
                    End If
                    ' w stays 0 outside the plain-refresh path. The only texts left out of the
                    ' result are those a plain refresh found with a non-zero "CxOldRebar".
                    If isNeedJz Then
                        Dim pt1 As MxDrawPoint = New MxDrawPoint
                        Dim pt2 As MxDrawPoint = New MxDrawPoint
                        text.GetBoundingBox(pt1, pt2)
                        Dim bt As BoxTextRebar = New BoxTextRebar(pt1, pt2)
                        bt.meText = text
                        textList.Add(bt)
                    Else
                        If w = 0 Then
                            Dim pt1 As MxDrawPoint = New MxDrawPoint
                            Dim pt2 As MxDrawPoint = New MxDrawPoint
                            text.GetBoundingBox(pt1, pt2)
                            Dim bt As BoxTextRebar = New BoxTextRebar(pt1, pt2)
                            bt.meText = text
                            textList.Add(bt)
                        End If
                    End If
                ElseIf TypeOf ent Is MxDrawMText Then
                    Dim ents2 As List(Of MxDrawEntity) = GraphicParameter.ExplodeEntity(m_DbM.CptCadObj, ent, True)
                    For Each ent2 In ents2
                        If TypeOf ent2 Is MxDrawText Then
                            Dim text As MxDrawText = ent2
                            Dim isName As Boolean = False
                            If Not IsRebarText(text, text.TextString, fileter, isNeedNameOrSize, isName) Then
                                Continue For
                            End If
                            Dim w As Integer = 0
                            If isNeedRefresh = True Then
                                If isNeedJz Then
                                    text.SetxDataLong("CxOldRebar", 0, 0)
                                    text.SetxDataLong("CxTagNumber", 0, 1)
                                    If isName Then
                                        text.TrueColor = cx与正确文字的颜色
                                    Else
                                        text.TrueColor = cx特殊识别的颜色
                                    End If
                                Else
                                    text.GetxDataLong("CxOldRebar", 0, w)
                                    If w = 0 Then
                                        text.SetxDataLong("CxTagNumber", 0, 1)
                                        If isName Then
                                            text.TrueColor = cx与正确文字的颜色
                                        Else
                                            text.TrueColor = cx特殊识别的颜色
                                        End If
                                    End If
                                End If
                            Else
                                Dim s As Integer = 0
                                text.GetxDataLong("CxTagNumber", 0, s)
                                If s = 0 Then
                                    text.SetxDataLong("CxTagNumber", 0, 1)
                                    If isName Then
                                        text.TrueColor = cx与正确文字的颜色
                                    Else
                                        text.TrueColor = cx特殊识别的颜色
                                    End If
                                ElseIf s = 1 Then
                                    If isName Then
                                        text.TrueColor = cx与正确文字的颜色
                                    End If
                                End If
                            End If
                            If isNeedJz Then
                                Dim pt1 As MxDrawPoint = New MxDrawPoint
                                Dim pt2 As MxDrawPoint = New MxDrawPoint
                                text.GetBoundingBox(pt1, pt2)
                                Dim bt As BoxTextRebar = New BoxTextRebar(pt1, pt2)
                                bt.meText = text
                                textList.Add(bt)
                            Else
                                If w = 0 Then
                                    Dim pt1 As MxDrawPoint = New MxDrawPoint
                                    Dim pt2 As MxDrawPoint = New MxDrawPoint
                                    text.GetBoundingBox(pt1, pt2)
                                    Dim bt As BoxTextRebar = New BoxTextRebar(pt1, pt2)
                                    bt.meText = text
                                    textList.Add(bt)
                                End If
                            End If

                        End If
                    Next
                End If
            Next
            Return textList
        End Function
        ''' <summary>
        ''' Returns True on the first field that recognises pStr or one of its two
        ''' semicolon-separated parts. isNameOrSize is set only when the acceptance came from the
        ''' filter or size check with isNeedNameOrSize on. All matchRebarValue calls pass isTip
        ''' False, so no message boxes appear here.
        ''' </summary>
        Public Shared Function IsRebarText(ByVal pText As MxDrawText, pStr As String, ByVal fileter As RenraRio.FilterClass, ByVal isNeedNameOrSize As Boolean, ByRef isNameOrSize As Boolean) As Boolean
            Dim listStr As List(Of String) = New List(Of String)
            ' An ASCII or full-width semicolon must split the text into exactly two parts. Any
            ' other count, such as "a;b;c", leaves the list empty, and the function returns False.
            If pStr.Contains(";") Then
                Dim strs As String() = pStr.Split(";")
                If strs.Count = 2 Then
                    listStr.Add(strs(0))
                    listStr.Add(strs(1))
                End If
            ElseIf pStr.Contains("；") Then
                Dim strs As String() = pStr.Split("；")
                If strs.Count = 2 Then
                    listStr.Add(strs(0))
                    listStr.Add(strs(1))
                End If
            Else
                listStr.Add(pStr)
            End If
            ' The fields are tried in a fixed order, and the first that matches decides.
            For Each subText As String In listStr
                If matchRebarValue("钢筋名称", subText, False, "") Then
                    Return True
                End If
                If matchRebarValue("排数", subText, False, "") Then
                    Return True
                End If
                If matchRebarValue("钢筋级别", subText, False, "") Then
                    Return True
                End If
                If matchRebarValue("钢筋直径", subText, False, "") Then
                    Return True
                End If
                If matchRebarValue("钢筋间距", subText, False, "") Then
                    Return True
                End If
                If matchRebarValue("钢筋根数", subText, False, "") Then
                    Return True
                End If
                ' An elevation match, which includes an empty part such as the second half of
                ' "A;", is accepted only if JudgeIsSettlement accepts the entity. Otherwise the
                ' loop moves to the next part without trying the filter.
                If matchRebarValue("钢筋标高", subText, False, "") Then
                    If JudgeIsSettlement(pText) Then
                        Return True
                    End If
                Else
                    ' Text that fits none of the fields is accepted through the name filter or the
                    ' size check, and only when the caller asked for names or sizes.
                    Dim isHave As Boolean = fileter.Contains(subText, Nothing)
                    If isHave Then
                        If isNeedNameOrSize Then
                            isNameOrSize = True
                            Return True
                        End If
                    Else
                        If IsContainsSizeStr(subText) Then
                            If isNeedNameOrSize Then
                                isNameOrSize = True
                                Return True
                            End If
                        End If
                    End If
                End If

            Next

            Return False
        End Function
    End Class
End Namespace
