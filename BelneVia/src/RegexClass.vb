' Parses annotation text from structural drawings: beam labels of the form name(span) with a
' width-by-height size, floor ids that pack an inter-floor digit, file-name character filtering,
' edit-distance similarity and multi-pattern matching. Most helpers are shared.
' GetBeamConcentratioMark creates a new instance so that the constructor builds Regex1 to Regex4.
' It tries them in order, then reads the bracket through GetBracketContentByBeam and the size
' through GetSizeStr and SplitSizeStr. The floor helpers all treat ids from -999 to 999 as plain
' floors and split larger ids into a parent part and a last-digit inter-floor number.
Imports System.Text.RegularExpressions

Public Class RegexClass
    ''' <summary>
    ''' Regex1 to Regex4 are set only by the instance constructor. GetBeamConcentratioMark tests
    ''' them in this order, so the first pattern that matches decides how a mark is split.
    ''' </summary>
    Public Regex1 As Regex
    Public Regex2 As Regex
    Public Regex3 As Regex
    Public Regex4 As Regex

    ''' <summary>
    ''' Set once by the shared constructor before any shared member is used. It is unanchored, so it
    ''' finds a size such as "300x600" or "250 * 500" anywhere in the text.
    ''' </summary>
    Public Shared Property RegexSize As Regex

#Region "梁"

    ''' <summary>
    ''' PATH: 文件名或文件路径中非法字符(多了可以)
    ''' </summary>
    Public Const RvtUserlessChars As String = "" + _
        "|" + _
        "\" + _
        ":" + _
        "{" + _
        "}" + _
        ";" + _
        "<" + _
        ">" + _
        "?" + _
        "`" + _
        "~" + _
        "[" + _
        "]"

    Shared Sub New()

        ' Two to five digits on each side of a "*", "x" or "X" separator, with optional spaces
        ' around the separator.
        RegexSize = New Regex("\d{2,5}\s*[*xX]\s*\d{2,5}")

    End Sub

    Public Sub New()
        ' The pattern is anchored and needs a non-empty name before ASCII parentheses. Inside the
        ' brackets it allows an optional 滑梁, optional digits or letters, and then a beam code (KL,
        ' L, WKL, JL, TZ and so on) with an optional b/W/N/JN/P suffix, or BK, SJ or SC. For
        ' example "2(KL1)" matches, but "KL1(2)" does not because its bracket holds no code.
        Regex1 = New Regex("^((.)+)\(((滑梁)?(\d+|([A-Za-z]+))?((B|KL(XB)?|L|LL|WKL|z?L|JLL|JZL|JL|TZ(-?\w*)?|JZ|BZ)(b|W|N|JN|P)?|BK|S(J(XB)?|C(XB)?)).*)\)((.)*)?$")
        ' Matches any text that contains a size anywhere, with brackets or without them.
        Regex2 = New Regex("^((.)*)(\d{2,5}(\s+)?[*xX](\s+)?\d{2,5})((.)*)$")
        ' A name followed by ASCII parentheses whose content ends in b, W, N, JN or P, e.g.
        ' "L1(2W)".
        Regex3 = New Regex("^((.)+)\((((.)*)(b|W|N|JN|P))\)((.)*)$")
        ' The negated class holds "(", ")", the full-width "（" and the literal "|", so text
        ' containing any of these fails.
        Regex4 = New Regex("^[^\(|（|\)|（]+$")
    End Sub
    ''' <summary>
    ''' 构件标号
    ''' </summary>
    ''' <param name="v"></param>
    ''' <returns></returns>
    Public Shared Function IsBeamSpanStr(ByVal v As String) As Boolean
        ' Nothing or empty input is rejected before Trim is called on it.
        If v Is Nothing OrElse v = "" Then Return False
        Dim str1 As String = v.Trim
        '对实心梁标号会出现(数字)的情况，所以都要匹配
        If Regex.IsMatch(str1, GetBeamSpanRegex) Then
            Return True
        End If
        ' The second pattern is tried only when the first one fails; a match on either pattern is
        ' enough.
        If Regex.IsMatch(str1, GetBeamSpanRegex2) Then
            Return True
        End If

        Return False
    End Function

    Public Shared Function GetStandardBeamSpanStr(ByVal v As String) As String
        If (v Is Nothing OrElse v = "") Then
            Return v
        End If

        ' Full-width "（", "）" and "＋" are changed to ASCII. The bracket patterns in this class
        ' mostly expect the ASCII forms. Nothing or empty input is returned unchanged.
        v = v.Trim()
        v = v.Replace(ChrW(&HFF08), "(")
        v = v.Replace(ChrW(&HFF09), ")")
        v = v.Replace(ChrW(&HFF0B), "+")
        GetStandardBeamSpanStr = v
    End Function
    Public Shared Function GetBracketNum(value As String) As Integer
        Dim regexBracket As New Regex("\(([\dAB]*)\)|\B（([\dAB]*)）")
        If Not regexBracket.IsMatch(value) Then
            Return 0
        End If
        ' Only the first match is read, through group 1. Empty or non-integer content gives 0:
        ' "L1(3)" gives 3, and "L1(2A)" gives 0 because TryParse fails and leaves num at 0.
        Dim strBracket = regexBracket.Match(value).Groups(1).Value.Trim
        If strBracket Is Nothing OrElse strBracket = "" Then
            Return 0
        End If
        Dim num As Integer
        Integer.TryParse(strBracket, num)
        Return num
    End Function
    ''' <summary>
    ''' 替换括号内容
    ''' </summary>
    ''' <param name="input"></param>
    ''' <param name="content"></param>
    ''' <returns></returns>
    Public Shared Function ReplaceBracketContent(input As String, content As String) As String
        Dim regexBracket As New Regex("\(([\dAB]*)\)|\B（([\dAB]*)）")
        If Not regexBracket.IsMatch(input) Then
            Return input
        End If
        ' Every matched bracket group, brackets included, is replaced. content is treated as a
        ' replacement pattern, so "$" sequences in it are expanded. For example "L1(3)" with "(5)"
        ' becomes "L1(5)".
        Return regexBracket.Replace(input, content)
    End Function
    Public Shared Function GetSpanNum(ByVal v As String) As Integer
        If v Is Nothing OrElse v = "" Then
            Return -1
        End If
        ' The pattern strips every character that is not a letter, digit, underscore, "+", "-" or
        ' "~", so "(3)" becomes "3" and returns 3, and "(3+)" becomes "3+" and returns 4.
        ' IsNumeric takes a trailing sign, so a "+" or "-" is looked for first.
        Dim reg As New Regex("[^\w+\-~]")
        Dim str1 As String = reg.Replace(v, "").Trim
        If IsNumeric(str1) AndAlso Not str1.Contains("+") AndAlso Not str1.Contains("-") Then
            Return CInt(str1)
        Else
            ' A lone non-numeric character such as "+" gives -1 here. GetBracketContentByBeam maps
            ' "+" to 1 instead.
            If str1.Length = 1 Then Return -1
            Dim prefex As Integer = 0
            Dim prefexStr As String
            ' The sign is checked in this order. "+" adds 1, "-" adds 2 and "~" adds 1 to the
            ' number left when the sign is removed. For example "2-" gives 4 and "3~" gives 4.
            If str1.Contains("+") Then
                prefex = 1
                prefexStr = "+"
            ElseIf str1.Contains("-") Then
                prefex = 2
                prefexStr = "-"
            ElseIf str1.Contains("~") Then
                prefex = 1
                prefexStr = "~"
            Else
                Return -1
            End If
            Dim sufStr As String = str1.Replace(prefexStr, "")
            ' The suffix is empty only when the string is made of a repeated sign, e.g. "++" gives
            ' 1.
            If sufStr = "" Then Return prefex
            If Not IsNumeric(sufStr) Then Return -1
            Return CInt(sufStr) + prefex
        End If
    End Function
    Public Function GetBracketContentByBeam(value As String, ByRef reSpanNum As Integer, ByRef reSpanStr As String) As Boolean
        Dim regexBracket As New Regex("\(([\dAB]*)\)|\B（([\dAB]*)）")
        If Not regexBracket.IsMatch(value) Then
            Return False
        End If
        ' As in GetBracketNum, the bracket content is restricted to digits, "A" and "B", and only
        ' group 1 of the first match is used.
        Dim strBracket = regexBracket.Match(value).Groups(1).Value.Trim
        If strBracket Is Nothing OrElse strBracket = "" Then
            Return False
        End If

        ' reSpanStr is written before the numeric test, so the caller's variable is overwritten
        ' even when False is returned later.
        reSpanStr = strBracket.ToUpper
        Dim str1 As String = reSpanStr.Trim

        ' Numeric content gives its value: "KL1(3)" sets reSpanNum to 3 and reSpanStr to "3".
        If IsNumeric(str1) Then
            reSpanNum = CInt(str1)
            Return True
        Else
            If str1.Length = 1 Then
                If str1 = "+" Then
                    reSpanNum = 1 : Return True
                ElseIf str1 = "-" Then
                    reSpanNum = 2 : Return True
                Else
                    Return False
                End If
            End If
            ' The suffix rules follow GetSpanNum, with "D" also counted as 1 and reported in
            ' reSpanStr as "~". Content such as "2A" finds no sign and returns False.
            Dim prefex As Integer = 0
            Dim prefexStr As String
            If str1.Contains("+") Then
                prefex = 1
                prefexStr = "+"
            ElseIf str1.Contains("-") Then
                prefex = 2
                prefexStr = "-"
            ElseIf str1.Contains("~") Then
                prefex = 1
                prefexStr = "~"
            ElseIf str1.Contains("D") Then
                prefex = 1
                reSpanStr = "~"
                prefexStr = "D"
            Else
                Return False
            End If
            Dim sufStr As String = str1.Replace(prefexStr, "")
            If sufStr = "" Then
                reSpanNum = prefex
                Return True
            End If
            If Not IsNumeric(sufStr) Then
                Return False
            End If
            reSpanNum = CInt(sufStr) + prefex

            Return True
        End If
    End Function
    ''' <summary>
    ''' 标高
    ''' </summary>
    ''' <param name="v"></param>
    ''' <returns></returns>
    Public Function GetSizeStr(ByVal v As String) As String
        ' Returns the first substring that matches the GetSizeRegexStr pattern, or Nothing when
        ' there is none. GetBeamConcentratioMark passes the result straight to SplitSizeStr.
        Dim reg As New Regex(GetSizeRegexStr)
        If Not reg.IsMatch(v) Then
            Return Nothing
        End If
        Dim strSize As String = reg.Match(v).Value
        Return strSize
    End Function
    ''' <summary>
    ''' 标高拆分为长宽
    ''' </summary>
    ''' <param name="v"></param>
    ''' <param name="reWidth"></param>
    ''' <param name="reHeight"></param>
    ''' <returns></returns>
    Public Shared Function SplitSizeStr(v As String, ByRef reWidth As Double, ByRef reHeight As Double) As Boolean
        If v Is Nothing OrElse v = "" Then Return False
        Dim regSize As New Regex(GetSizeSplitRegexStr)
        If Not regSize.IsMatch(v) Then
            Return False
        End If
        ' Success needs exactly two pieces around the GetSizeSplitRegexStr separator, and both
        ' must be numeric. CInt rounds each piece to a whole number before it is stored in the
        ' Double outputs. On False, reWidth and reHeight are left untouched.
        Dim arrSplit As String() = regSize.Split(v)

        If arrSplit Is Nothing OrElse arrSplit.Length <> 2 Then Return False
        If IsNumeric(arrSplit(0)) AndAlso IsNumeric(arrSplit(1)) Then
            reWidth = CInt(arrSplit(0))
            reHeight = CInt(arrSplit(1))
            Return True
        Else
            Return False
        End If
    End Function
    Public Shared Function IsContainsSizeStr(v As String) As Boolean
        Dim ss As Double = 0
        Dim tt As Double = 0
        ' The outputs are thrown away. True here means the whole string splits into two numeric
        ' pieces, so non-numeric text on either side of the separator gives False.
        Return SplitSizeStr(v, ss, tt)
    End Function
    Public Shared Function IsMappingSize(v As String) As Boolean
        Dim reg As New Regex(GetSizeRegexStr)
        ' True when the size pattern matches anywhere in v, with no check that the match can be
        ' split.
        Return reg.IsMatch(v)
    End Function
    ''' <summary>
    ''' 获取标高
    ''' </summary>
    ''' <param name="v">名字</param>
    ''' <param name="w">宽</param>
    ''' <param name="h">高</param>
    ''' <returns></returns>
    Public Shared Function GetMappingSize(v As String, ByRef w As Integer, ByRef h As Integer) As Boolean
        Dim reg As New Regex(GetSizeRegexStr)
        Dim strSize As String = reg.Match(v).Value
        If String.IsNullOrEmpty(strSize) Then
            Return False
        End If
        ' The ByRef Integer arguments are copied into Double temporaries and back after the call.
        ' The result of SplitSizeStr is not checked: True only means a size substring was found,
        ' and w and h keep their incoming values when it cannot be split.
        SplitSizeStr(strSize, w, h)
        Return True
    End Function
    ''' <summary>
    ''' 获取构件前置名称
    ''' </summary>
    ''' <param name="v"></param>
    ''' <returns></returns>
    Public Shared Function GetMappingSizePreName(v As String) As String
        Dim reg As New Regex(GetSizeRegexStr)
        Dim matchStr As String = reg.Match(v).Value
        If String.IsNullOrEmpty(matchStr) Then
            Return Nothing
        End If
        ' Everything before the first size match is returned as is, without trimming, so a
        ' separating space stays at the end. The result is Nothing when the size starts the
        ' string.
        Dim arrStr As String() = reg.Split(v)
        If String.IsNullOrEmpty(arrStr(0)) Then
            Return Nothing
        End If
        Return arrStr(0)
    End Function
#End Region
#Region "替换和过滤非法字符"
    ''' <summary>
    ''' PATH: 过滤文件名中非法字符(这个比下面ReplaceRvtUserlessChar有更方便的中文 )
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns></returns>
    Public Shared Function FilterFileNameChar(name As String) As String
        ' Deletes every match of the GetFilterFileSavePathChar pattern. There is no empty check
        ' here, unlike ReplaceRvtUserlessChar, which returns "" for Nothing or empty input.
        Dim str As String = Regex.Replace(name, GetFilterFileSavePathChar, "")
        Return str
    End Function
    ''' <summary>
    ''' PATH: 替换文件名中非法字符
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="replace"></param>
    ''' <returns></returns>
    Public Shared Function ReplaceRvtUserlessChar(name As String, Optional replace As String = "") As String
        If String.IsNullOrEmpty(name) Then Return ""
        ' With the default replace value, each match of the GetFileSavePathChar pattern is
        ' deleted.
        Return Regex.Replace(name, GetFileSavePathChar, replace)
    End Function
    ''' <summary>
    ''' PATH: 名称是否包含非法字符
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns></returns>
    Public Shared Function IsCantainsRvtUserlessChar(name As String) As Boolean
        If String.IsNullOrEmpty(name) Then Return False
        Return Regex.IsMatch(name, GetFileSavePathChar)
    End Function


    ''' <summary>
    ''' 替换
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="args"></param>
    ''' <returns></returns>
    Public Shared Function Replace(name As String, ParamArray args As String()) As String
        ' args holds the patterns in its first half and their replacements in its second half,
        ' paired by i and i + count. For example, Replace(s, "a", "b", "1", "2") replaces "a" with
        ' "1" and then "b" with "2". The replacements run in sequence, so each pattern sees the
        ' output of the ones before it.
        If args.Length Mod 2 <> 0 Then Throw New Exception("ReplaceChars（）参数个数错误")
        Dim reStr As String = name
        ' The length is even at this point, so the "/" division converts to Integer exactly.
        Dim count As Integer = args.Length / 2
        For i As Integer = 0 To count - 1
            reStr = Regex.Replace(reStr, args(i), args(i + count))
        Next
        Return reStr
    End Function
    ''' <summary>
    ''' 替换
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="odlValues"></param>
    ''' <param name="newValues"></param>
    ''' <returns></returns>
    Public Shared Function Replace(value As String, odlValues As String(), newValues As String()) As String
        Dim count As Integer = odlValues.Length
        For i As Integer = 0 To count - 1
            ' These are literal replacements, not regex ones. newValues needs at least as many
            ' items as odlValues, and String.Replace throws on an empty old value. Only the final
            ' result is trimmed.
            value = value.Replace(odlValues(i), newValues(i))
        Next
        Return value.Trim()
    End Function
#End Region
#Region "楼层"
    Public Shared Function GetFloorDisplay(floorNum As Integer) As String
        Dim strFloor As String = floorNum
        ' Ids from -999 to 999 are plain floors. Larger ids keep the parent floor in every digit
        ' but the last, and the inter-floor number in the last digit, so 1023 becomes "102^3" and
        ' -1023 becomes "-102^3".
        If floorNum < 1000 AndAlso floorNum > -1000 Then
            Return strFloor
        End If
        strFloor = strFloor.Replace("_", "")
        Dim parentFloor As String = strFloor.Substring(0, strFloor.Length - 1)
        Dim interFloor As String = strFloor.Substring(strFloor.Length - 1, 1)
        Return parentFloor & "^" & interFloor
    End Function
    Public Shared Function GetFloorIdByDisplay(floorNum As String) As Integer
        Dim reInterFloor As Integer = 0
        ' A plain integer is returned as it is. Otherwise "102^3" is joined back into "1023". A
        ' string that cannot be parsed gives 0.
        If Integer.TryParse(floorNum, reInterFloor) Then
            Return reInterFloor
        End If
        'B1^1
        If floorNum.Contains("^") Then
            Dim arrFloor As String() = floorNum.Split("^")
            If arrFloor.Length = 2 Then
                Dim strFloorId As String = arrFloor(0) & arrFloor(1)
                Integer.TryParse(strFloorId, reInterFloor)
            End If
        End If
        Return reInterFloor
    End Function

    ''' <summary>
    ''' 获取层号
    ''' </summary>
    ''' <param name="floorNum"></param>
    ''' <returns></returns>
    Public Shared Function GetFloorNum(floorNum As Integer) As Integer
        Dim strFloor As String = floorNum
        If floorNum < 1000 AndAlso floorNum > -1000 Then
            Return floorNum
        End If
        strFloor = strFloor.Replace("_", "")
        ' The last digit is converted back to Integer on return, so 1023 gives 3. Ids from -999 to
        ' 999 are returned unchanged.
        Return strFloor.Substring(strFloor.Length - 1, 1)
    End Function
    ''' <summary>
    ''' 根据楼层ID获取父图纸楼层号
    ''' </summary>
    ''' <param name="InterFloorId"></param>
    ''' <returns></returns>
    Public Shared Function GetParentFloorNum(InterFloorId As Integer) As Integer
        Dim strFloor As String = InterFloorId
        If InterFloorId < 1000 AndAlso InterFloorId > -1000 Then
            Return InterFloorId
        End If
        strFloor = strFloor.Replace("_", "")
        ' All digits but the last are returned, so 1023 gives 102 and -1023 gives -102.
        Return strFloor.Substring(0, strFloor.Length - 1)
    End Function
    ''' <summary>
    ''' 获取层号
    ''' </summary>
    ''' <param name="floorId">楼层ID </param>
    ''' <param name="pareantfloor"></param>
    ''' <param name="interfloor"></param>
    Public Shared Sub GetFloorNum(floorId As Integer, ByRef pareantfloor As Integer, ByRef interfloor As Integer)
        If floorId < 1000 AndAlso floorId > -1000 Then
            pareantfloor = floorId
            ' -1 marks a plain floor that has no inter-floor part. A larger id such as 1023 gives
            ' 102 and 3.
            interfloor = -1
            Return
        End If
        Dim strFloor As String = floorId
        strFloor = strFloor.Replace("_", "")
        Dim sparent As String = strFloor.Substring(0, strFloor.Length - 1)
        Dim sinter As String = strFloor.Substring(strFloor.Length - 1, 1)
        pareantfloor = CInt(sparent)
        interfloor = CInt(sinter)
    End Sub

#End Region

    ''' <summary>
    ''' 查找框选文字
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns></returns>
    Public Shared Function GetEscapeCharacter(name As String) As String
        ' The lazy group makes each "{Q_;...}" block end at its own closing brace, so
        ' "{Q_;A}B{Q_;C}" becomes "[A]B[C]".
        name = Regex.Replace(name, "{Q_;(?<text>.*?)}", "[${text}]")
        Return name.Trim
    End Function
    Public Shared Function GetStringSimilarityValue(stringSorce As String, stringTarget As String, Optional isCaseSensitive As Boolean = True) As Double
        Dim similarityValue As Double = 0.0            '返回的相似度  
        ' When one side is empty, the length of the other side is returned (e.g. "" against "abc"
        ' gives 3). When both are empty, the result is 0.
        If String.IsNullOrEmpty(stringSorce) Then
            If String.IsNullOrEmpty(stringTarget) Then
                Return similarityValue
            Else
                Return stringTarget.Length
            End If
        End If
        If String.IsNullOrEmpty(stringTarget) Then
            Return stringSorce.Length
        End If

        If Not isCaseSensitive Then          '不区分大小写  
            stringSorce = stringSorce.ToLower()
            stringTarget = stringTarget.ToLower()
        End If

        Dim sourceLength As Integer = stringSorce.Length
        Dim targetLength As Integer = stringTarget.Length
        ' temp(i, j) holds the edit distance between the first i characters of the source and the
        ' first j characters of the target. Row 0 and column 0 hold the cost of building from
        ' nothing.
        Dim temp(sourceLength + 1, targetLength + 1) As Integer
        Dim sourceChar As Char
        Dim targetChar As Char
        For i As Integer = 0 To sourceLength
            temp(i, 0) = i
        Next
        For j As Integer = 0 To targetLength
            temp(0, j) = j
        Next
        sourceChar = ChrW(0)
        For i As Integer = 1 To sourceLength
            sourceChar = stringSorce(i - 1)
            For j As Integer = 1 To targetLength
                targetChar = stringTarget(j - 1)
                If sourceChar = targetChar Then
                    temp(i, j) = temp(i - 1, j - 1)
                Else
                    ' Equal characters cost nothing. Otherwise the cheapest of a substitution, a
                    ' deletion or an insertion is taken, plus 1.
                    temp(i, j) = Math.Min(temp(i - 1, j - 1), Math.Min(temp(i - 1, j), temp(i, j - 1))) + 1
                End If
            Next
        Next
        If sourceLength > targetLength Then
            ' The similarity is 1 minus the distance divided by the longer length. For "kitten"
            ' against "sitting" the distance is 3 and the longer length is 7, so the result is
            ' 4/7, about 0.571.
            similarityValue = (sourceLength - temp(sourceLength, targetLength)) / sourceLength
        Else
            similarityValue = (targetLength - temp(sourceLength, targetLength)) / targetLength
        End If
        Return similarityValue
    End Function

    Public Shared Function IsContain2(sourceString As String, matchString As String) As Boolean
        ' "|" separates alternatives and ";" separates regexes that must all match within one
        ' alternative. For example, "KL;\d|WKL" is True for "KL2" and for any text containing
        ' "WKL". An empty piece matches anything.
        Dim allConditon() = matchString.Split("|")
        For Each strCondition In allConditon
            Dim bContain As Boolean = True
            Dim Conditions = strCondition.Split(";")
            For Each str As String In Conditions
                If Not Regex.IsMatch(sourceString, str) Then
                    bContain = False
                    Exit For
                End If
            Next
            If bContain Then
                Return bContain
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' 判断是否为混凝土梁标注
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="name"></param>
    ''' <param name="width"></param>
    ''' <param name="height"></param>
    ''' <returns></returns>
    Public Shared Function GetBeamConcentratioMark(value As String, ByRef name As String, ByRef width As Integer, ByRef height As Integer, ByRef spanStr As String) As Boolean
        ' Trim is called first, so Nothing input throws. A bare "L" or "KL" counts as no mark.
        value = value.Trim()
        If value = "L" OrElse value = "KL" Then
            Return False
        End If
        ' Only the first "{Q_;...}" text is looked up, but every copy of that exact text is
        ' removed.
        Dim strName As String = Regex.Match(value, "{Q_;(?<text>.*?)}").Value
        If strName <> "" Then
            value = value.Replace(strName, "")
        End If
        If Regex.IsMatch(value, "\+ ?\d+.\d") Then
            ' Assigning the match to a Char keeps only its first character, "+". The value is then
            ' cut at the first "+" it contains, so "KL1(2) 300x600 +3.250" becomes "KL1(2) 300x600
            ' ".
            Dim firstChar As Char = Regex.Match(value, "\+ ?\d+.\d").Value
            Dim index As Integer = value.IndexOf(firstChar)
            value = value.Substring(0, index)
        End If
        Dim beamRegex As New RegexClass
        If beamRegex.Regex1.IsMatch(value) Then
            '编号代表宽，标高代表高
            If Not beamRegex.GetBracketContentByBeam(value, 0, spanStr) Then
                Return False
            Else
                Dim astart As Integer = value.IndexOf("(")
                If astart = -1 Then
                    astart = value.IndexOf("（")
                End If
                If astart = -1 Then
                    Return False
                Else
                    ' The name is the text before the first ASCII or full-width opening bracket.
                    ' Width and height come from the first size found and keep their incoming
                    ' values when none can be split.
                    name = value.Substring(0, astart).Trim
                    Dim reSize As String = beamRegex.GetSizeStr(value)
                    Dim ww As Double, hh As Double
                    If SplitSizeStr(reSize, ww, hh) Then
                        width = ww
                        height = hh
                    End If
                End If
            End If
        ElseIf beamRegex.Regex2.IsMatch(value) Then
            Dim size As String = beamRegex.GetSizeStr(value)
            Dim ww As Double, hh As Double
            If SplitSizeStr(size, ww, hh) Then
                width = ww
                height = hh
            End If
            ' This branch needs no bracket. "KL1(2) 300x600" ends up here because its bracket
            ' holds no beam code, so the name keeps the bracket and spanStr is not set.
            name = value.Replace(size, "").Trim()
        ElseIf beamRegex.Regex3.IsMatch(value) Then
            '编号代表宽，标高代表高
            If Not beamRegex.GetBracketContentByBeam(value, 0, spanStr) Then
                Return False
            Else
                Dim astart As Integer = value.IndexOf("(")
                If astart = -1 Then
                    astart = value.IndexOf("（")
                End If
                If astart = -1 Then
                    Return False
                Else
                    name = value.Substring(0, astart).Trim
                    Dim reSize As String = beamRegex.GetSizeStr(value)
                    Dim ww As Double, hh As Double
                    If SplitSizeStr(reSize, ww, hh) Then
                        width = ww
                        height = hh
                    End If
                End If
            End If
        ElseIf beamRegex.Regex4.IsMatch(value) Then
            ' Text with no brackets is taken whole as the name, and width, height and spanStr are
            ' left unchanged.
            name = value.Trim()
        Else
            ' The last fallback accepts only text ending in 托 or 托梁 and handles its bracket as in
            ' the Regex1 branch.
            Dim regSpVar As New Regex("托梁?$")
            If regSpVar.IsMatch(value) Then
                If Not beamRegex.GetBracketContentByBeam(value, 0, spanStr) Then
                    Return False
                End If
                Dim astart As Integer = value.IndexOf("(")
                If astart = -1 Then
                    astart = value.IndexOf("（")
                End If
                If astart = -1 Then
                    Return False
                Else
                    name = value.Substring(0, astart).Trim
                    Dim reSize As String = beamRegex.GetSizeStr(value)
                    Dim ww As Double, hh As Double
                    If SplitSizeStr(reSize, ww, hh) Then
                        width = ww
                        height = hh
                    End If
                End If
            Else
                Return False
            End If
        End If

        ' True means the mark was recognised. Outputs that the chosen branch did not set keep the
        ' values the caller passed in.
        Return True
    End Function
End Class
