' Validates rebar specification strings for girder steel fields and reports problems as Chinese
' messages. The two NewVerifyGirderSteel overloads first run a RegexClass check on the upper-cased
' value: VerifyOrdinary for key "TZ" and Verify for any other key. For some keys they then run
' count checks. CompareGriderNum compares bar totals, CompareUpJRib checks where a parenthesised
' part may sit, and "LJJSCZ" needs matching "/" segment counts. One overload shows a message box
' and the other returns the text through a ByRef string. SplitCjInfo is the shared parser that
' reads the bar count from a "+"-joined part such as "2N16"; CompareNum and GetSizeName stand
' alone, and no state is shared.
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization
Imports LogLib
Public Class CommonFunction
    ''' <summary>
    ''' Returns True when value passes the regex and count checks for key. With ShowMsgbox False the
    ''' caller gets only the Boolean, because the messages are built and then dropped.
    ''' </summary>
    Public Shared Function NewVerifyGirderSteel(ByVal value As String, ByVal key As String, Optional ByVal ShowMsgbox As Boolean = True) As Boolean
        Dim msgVal As String = ""

        ' A null or blank value skips the regex check and goes straight to the key checks. Regex
        ' messages come back "&"-separated; any "null" text is removed and they are shown one per
        ' line.
        If Not String.IsNullOrWhiteSpace(value) AndAlso (Not IIf(key = "TZ", RegexClass.VerifyOrdinary(key, value.ToUpper(), msgVal), RegexClass.Verify(key, value.ToUpper(), msgVal))) Then
            Dim msg = msgVal.Replace("null", "").Split("&").ToList()
            Dim listMsg As String = ""
            For i = 0 To msg.Count - 1
                listMsg &= msg(i) + vbCrLf
            Next
            If ShowMsgbox Then
                MsgBox(listMsg, MsgBoxStyle.OkOnly, "提示")
            End If
            Return False
        Else
            ' Keys not listed here pass once the regex check has passed.
            Select Case key
                Case "WG", "ZYG", "ZBG"
                    Dim msgStr As String = "钢筋数量对应有误：" & vbCrLf
                    ' CompareGriderNum returns False for an empty string, so the value = "" test
                    ' is what lets an empty value through. On failure the text shown is the one
                    ' CompareGriderNum wrote over msgStr's starting text.
                    If CompareGriderNum(value, msgStr) OrElse value = "" Then
                        ' For "WG" values with a parenthesised part, CompareUpJRib also requires
                        ' the parenthesis to sit on the last "+" part, and it replaces msgStr with
                        ' its own message.
                        If key.Equals("WG") Then
                            If value.Contains("(") Then
                                If Not CompareUpJRib(value, msgStr) Then
                                    If ShowMsgbox Then
                                        MsgBox(msgStr, MsgBoxStyle.Information, "提示")
                                    End If
                                    Return False
                                End If
                            End If
                        End If
                        Return True
                    Else
                        If ShowMsgbox Then
                            MsgBox(msgStr, MsgBoxStyle.Information, "提示")
                        End If
                        Return False
                    End If
                Case "LJJSCZ"
                    Dim sJINum As String = value, sJIInfo As String = ""
                    ' Splits at the last "(": "2C16/3C12(1/2)" gives sJINum "2C16/3C12" and
                    ' sJIInfo "(1/2)". When the character before that "(" is another "(", the
                    ' whole value stays in sJINum and sJIInfo stays empty.
                    If value.Contains("(") Then
                        Dim valueArr = value.ToArray()
                        Dim leftIndex As Integer = value.LastIndexOf("(")
                        Dim leftStr As Char = valueArr(leftIndex - 1)
                        If Not leftStr.Equals("("c) Then
                            sJINum = value.Substring(0, leftIndex)
                            sJIInfo = value.Replace(sJINum, "")
                        End If
                    End If
                    If Not String.IsNullOrWhiteSpace(sJINum) Then
                        Dim errMsg = "筋号加密：钢筋编号不一致"
                        ' errMsg is only a default here; when CompareGriderNum fails on a
                        ' non-empty string it writes its own message into errMsg.
                        If Not CompareGriderNum(sJINum, errMsg) Then
                            If ShowMsgbox Then
                                MsgBox(errMsg, MsgBoxStyle.Information, "提示")
                            End If
                            Return False
                        Else
                            errMsg = "筋号加密：筋号抽象加密与筋号实体加密不对应！"
                            If Not String.IsNullOrWhiteSpace(sJIInfo) Then
                                Dim sjiArr = sJINum.Split("/")
                                Dim infoArr = sJIInfo.Split("/")
                                ' The plain part and the parenthesised part need the same number
                                ' of "/" segments. In the example above both split into two, so it
                                ' passes.
                                If sjiArr.Length <> infoArr.Length Then
                                    If ShowMsgbox Then
                                        MsgBox(errMsg, MsgBoxStyle.Information, "提示")
                                    End If
                                    Return False
                                End If
                            End If
                        End If
                    End If
            End Select
        End If

        Return True
    End Function

    ''' <summary>
    ''' Runs the same checks as the overload above but returns the message through msgVal instead of
    ''' showing it. Regex failures are appended to whatever msgVal already holds, while count
    ''' failures replace it.
    ''' </summary>
    Public Shared Function NewVerifyGirderSteel(ByVal value As String, ByVal key As String, ByRef msgVal As String) As Boolean
        Dim msg As String = ""
        If Not String.IsNullOrWhiteSpace(value) AndAlso (Not IIf(key = "TZ", RegexClass.VerifyOrdinary(key, value.ToUpper(), msg), RegexClass.Verify(key, value.ToUpper(), msg))) Then
            Dim msgArray = msg.Replace("null", "").Split("&").ToList()
            For i = 0 To msgArray.Count - 1
                msgVal &= msgArray(i) + vbCrLf
            Next
            Return False
        Else
            Select Case key
                Case "WG", "ZYG", "ZBG"
                    Dim msgArray = "钢筋数量对应有误：" & vbCrLf
                    ' As in the other overload, an empty value passes, and on failure msgArray
                    ' holds CompareGriderNum's or CompareUpJRib's message.
                    If CompareGriderNum(value, msgArray) OrElse value = "" Then
                        If key.Equals("WG") Then
                            If value.Contains("(") Then
                                If Not CompareUpJRib(value, msgArray) Then
                                    msgVal = msgArray
                                    Return False
                                End If
                            End If
                        End If
                        Return True
                    Else
                        msgVal = msgArray
                        Return False
                    End If
                Case "LJJSCZ"
                    Dim sJINum As String = value, sJIInfo As String = ""
                    If value.Contains("(") Then
                        Dim valueArr = value.ToArray()
                        Dim leftIndex As Integer = value.LastIndexOf("(")
                        Dim leftStr As Char = valueArr(leftIndex - 1)
                        If Not leftStr.Equals("("c) Then
                            sJINum = value.Substring(0, leftIndex)
                            sJIInfo = value.Replace(sJINum, "")
                        End If
                    End If
                    If Not String.IsNullOrWhiteSpace(sJINum) Then
                        Dim errMsg = "筋号加密：钢筋编号不一致"
                        If Not CompareGriderNum(sJINum, errMsg) Then
                            msgVal = errMsg
                            Return False
                        Else
                            errMsg = "筋号加密：筋号抽象加密与筋号实体加密不对应！"
                            If Not String.IsNullOrWhiteSpace(sJIInfo) Then
                                Dim sjiArr = sJINum.Split("/")
                                Dim infoArr = sJIInfo.Split("/")
                                If sjiArr.Length <> infoArr.Length Then
                                    msgVal = errMsg
                                    Return False
                                End If
                            End If
                        End If
                    End If
            End Select
        End If

        Return True
    End Function


    ''' <summary>
    ''' Checks that the bar counts in a specification add up, and puts a failure message in msg.
    ''' Three layouts are handled: "top list, space, slash list" when the last "/" group is all
    ''' letters or the value contains "N"; other "/"-separated groups; and a plain "+" list.
    ''' </summary>
    Public Shared Function CompareGriderNum(ByVal value As String, Optional ByRef msg As String = "") As Boolean
        ' An empty value always fails, and msg is left unchanged.
        If String.IsNullOrEmpty(value) Then Return False
        If value.Contains("/") Then
            Dim valueArr As String() = value.Split("/")
            If Regex.IsMatch(valueArr(valueArr.Length - 1), "^[A-Za-z]+$") OrElse value.Contains("N") Then
                ' The text before the first space is the top bar list. Its total count from
                ' SplitCjInfo is the figure that the slash list after the space must match
                ' exactly.
                Dim leftStr As String = value.Substring(0, value.IndexOf(" "c))
                Dim leftBoundary As Integer = 0
                SplitCjInfo(leftStr, leftBoundary, Nothing)
                Dim rightStr = value.Substring(value.IndexOf(" "c) + 1)
                Dim rightArr As String() = rightStr.Split("/")
                Dim rightNum As Integer = 0
                Dim rightBoundary As Integer = 0
                ' Set in advance so that the early False returns inside the loop carry this
                ' message.
                msg = "型号：" & value & "：加腋分布钢筋数必小于或等于顶部钢筋数和。"
                For Each item In rightArr
                    ' A plain number adds to the total. Otherwise the item is "count(n)" or "(n)".
                    ' n is converted implicitly, so non-numeric text between the parentheses
                    ' throws. n must be nonzero and no larger than the count written before it.
                    If IsNumeric(item) Then
                        rightBoundary = rightBoundary + CType(item, Integer)
                    Else
                        If item.Replace("N", "").Length = 0 Then Return False
                        Dim leftReplace = item.IndexOf("("c)
                        Dim rightReplace = item.IndexOf(")"c)
                        Dim jynum As Integer = item.Substring(leftReplace + 1, rightReplace - leftReplace - 1)
                        If Math.Abs(jynum) = 0 Then Return False
                        rightNum += Math.Abs(jynum)
                        ' Example: "4N16+2N12 4/2(1)" gives leftBoundary 6, rightBoundary 4+2 = 6
                        ' and rightNum 1, so it passes. "4N16+2N12 3/2(1)" totals 5 and fails the
                        ' equality check below.
                        If leftReplace <> 0 Then
                            Dim num As Integer = item.Substring(0, leftReplace)
                            rightBoundary += num
                            If num < Math.Abs(jynum) Then Return False
                        Else
                            rightBoundary += Math.Abs(jynum)
                        End If
                    End If
                Next
                If leftBoundary <= 0 Then
                    msg = "型号：" & value & "：桥面板钢筋数和必须大于0"
                    Return False
                End If
                If rightBoundary <> leftBoundary Then
                    msg = "型号：" & value & "：加腋分布钢筋数必小于或等于顶部钢筋数和。"
                    Return False
                End If
                ' The parenthesised numbers together must stay strictly below the top total.
                If rightNum >= leftBoundary Then
                    msg = "型号：" & value & "：加密筋数：加密范围内筋数，必小于顶部筋数和。"
                    Return False
                End If
                Return True
            Else
                ' Slash groups without "N": SplitCjInfo counts every "+" part in every group and
                ' the counts are totalled. A parenthesised n in a part must be nonzero and at most
                ' that part's own count.
                Dim rightBoundary As Integer = 0
                Dim rightNum As Integer = 0
                For Each item In valueArr
                    Dim itemArr = item.Split("+")
                    If itemArr.Length = 0 Then Return False
                    For Each obj In itemArr
                        Dim leftBoundary As Integer = 0
                        SplitCjInfo(obj, leftBoundary, Nothing)
                        rightBoundary += leftBoundary
                        If obj.Contains("(") Then
                            Dim leftReplace = obj.IndexOf("("c)
                            Dim rightReplace = obj.IndexOf(")"c)
                            Dim jynum As Integer = obj.Substring(leftReplace + 1, rightReplace - leftReplace - 1)
                            ' Example: "2C16(1)/3C12" totals 5 with rightNum 1 and passes, while
                            ' "2C16(3)" fails here because 3 exceeds its count of 2.
                            If Math.Abs(jynum) > leftBoundary OrElse Math.Abs(jynum) = 0 Then
                                msg = "型号：" & value & "：加腋分布钢筋数必小于或等于顶部钢筋数和。"
                                Return False
                            End If
                            rightNum += Math.Abs(jynum)
                        End If
                    Next
                Next
                If rightBoundary <= 0 Then
                    msg = "型号：" & value & "：桥面板钢筋数和必须大于0"
                    Return False
                End If
                ' Fails when the parenthesised numbers reach the total; with a total of 5,
                ' rightNum must be at most 4.
                If rightNum >= rightBoundary Then
                    msg = "型号：" & value & "：加密筋数：加密范围内筋数，必小于顶部筋数和。"
                    Return False
                End If
            End If
        Else
            ' Without "/" the same per-part rules apply to the "+" parts of the whole value.
            Dim valueArr As String() = value.Split("+")
            Dim rightBoundary As Integer = 0
            Dim rightNum As Integer = 0
            For Each obj In valueArr
                Dim leftBoundary As Integer = 0
                SplitCjInfo(obj, leftBoundary, Nothing)
                rightBoundary += leftBoundary
                If obj.Contains("(") Then
                    Dim leftReplace = obj.IndexOf("("c)
                    Dim rightReplace = obj.IndexOf(")"c)
                    Dim jynum As Integer = obj.Substring(leftReplace + 1, rightReplace - leftReplace - 1)
                    If Math.Abs(jynum) > leftBoundary OrElse Math.Abs(jynum) = 0 Then
                        msg = "型号：" & value & "：加腋分布钢筋数必小于或等于顶部钢筋数和。"
                        Return False
                    End If
                    rightNum += Math.Abs(jynum)
                End If
            Next
            If rightBoundary <= 0 Then
                msg = "型号：" & value & "：桥面板钢筋数和必须大于0"
                Return False
            End If
            If rightNum >= rightBoundary Then
                msg = "型号：" & value & "：加密筋数：加密范围内筋数，必小于顶部筋数和。"
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Adds the leading integer of each "+" part to gs and sets info to the text after it.
    ''' "4N16+2N12" adds 4 and then 2 and leaves info as "N12". gs accumulates, so callers start it
    ''' at 0. A part that starts with a non-digit sets gs to 1 and info to the whole part. An
    ''' all-digit part such as "12" never finds a non-numeric prefix, so it adds nothing.
    ''' </summary>
    Public Shared Sub SplitCjInfo(cjInfo As String, ByRef gs As Integer, ByRef info As String)
        If cjInfo = "" Then Return
        Dim valuelist = cjInfo.Split("+").ToList()
        If valuelist.Count = 0 Then Return
        For Each value In valuelist
            value.Replace("(", "")
            value.Replace(")", "")
            ' Grows the prefix one character at a time until IsNumeric rejects it. The prefix one
            ' character shorter is the count.
            For i = 0 To value.Length - 1
                If Not IsNumeric(value.Substring(0, i + 1)) Then
                    If i = 0 Then
                        gs = 1
                        info = value
                        Exit For
                    Else
                        gs += CInt(value.Substring(0, i))
                        info = value.Substring(i, value.Length - i)
                        Exit For
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Checks a "top list, space, slash list" string. The Grade values that
    ''' RegexClass.GetRebarParam returns for the "+" parts left of the space are summed. That sum
    ''' must exceed the parenthesised numbers on the right and equal the right-hand counts. Returns
    ''' True when no rule applies.
    ''' </summary>
    Public Shared Function CompareNum(ByVal value As String, Optional ByRef mesg As String = "") As Boolean
        If value = "" Then Return False
        Dim values = value.Split("/")
        ' With "/" but no space, or with both sides empty, nothing is checked and True is
        ' returned.
        If values.Length > 1 Then
            Dim values1 = value.Split(" "c)
            If values1.Length > 1 Then
                Dim valuesList1 = values1(0)
                Dim valuesList2 = values1(1)
                If (valuesList1 = "") And (valuesList2 = "") Then
                Else
                    Dim valuesArr1 = valuesList1.Split("+"c)
                    Dim valuesArr2 = valuesList2.Split("/"c)
                    Dim leftNum As Integer = 0
                    If Not (valuesArr1 Is Nothing And valuesArr2 Is Nothing) Then

                        Dim listData = RegexClass.GetRebarParam(valuesArr1)
                        Dim rightnum1 As Integer = 0
                        Dim rightnum2 As Integer = 0
                        Dim icoll As Integer = listData.Count
                        ' GetRebarParam's result is read as a 1-based collection, from index 1 to
                        ' Count.
                        For i = 1 To icoll
                            Dim mm As MainSteelModel = listData(i)
                            leftNum += mm.Grade
                        Next
                        For i = 0 To valuesArr2.Length - 1
                            ' Each right item is a plain count or "count(n)". "4/2(1)" gives
                            ' rightnum1 4+2 = 6 and rightnum2 1. When no number precedes the
                            ' parentheses, n itself counts toward rightnum1, and "N" is stripped
                            ' from n first.
                            If valuesArr2(i).Contains("(") AndAlso valuesArr2(i).Contains(")") Then
                                Dim leftIndex As Integer = valuesArr2(i).IndexOf("(")
                                Dim rightIndex As Integer = valuesArr2(i).LastIndexOf(")")
                                Dim leftStr As String = valuesArr2(i).Substring(leftIndex, rightIndex - leftIndex + 1)
                                Dim rightStr As String = valuesArr2(i).Replace(leftStr, "")
                                If IsNumeric(rightStr) Then
                                    rightnum1 = rightnum1 + CInt(rightStr)
                                End If

                                leftStr = leftStr.Replace("(", "").Replace(")", "").Replace("N", "")
                                If IsNumeric(leftStr) Then
                                    rightnum2 = rightnum2 + CInt(leftStr)
                                End If
                                If Not IsNumeric(rightStr) Then
                                    rightnum1 = rightnum1 + CInt(leftStr)
                                End If
                            Else
                                rightnum1 = rightnum1 + CInt(valuesArr2(i))
                            End If
                        Next
                        If leftNum <= rightnum2 Then
                            mesg = "筋加密：抽象加密和实体加密之和大于钢筋股数"
                            Return False
                        Else
                            ' A mismatch between leftNum and rightnum1 returns False without
                            ' setting mesg.
                            If leftNum = rightnum1 Then
                                Return True
                            Else
                                Return False
                            End If
                        End If
                    End If
                End If
            End If
        Else
            ' Without "/", the text between the first "(" and the last ")" is the pressed-bar
            ' number. Non-numeric text there skips the check and returns True.
            If value.Contains("(") AndAlso value.Contains(")") Then
                Dim leftIndex As Integer = value.IndexOf("(")
                Dim rightIndex As Integer = value.LastIndexOf(")")
                Dim JJNum As String = value.Substring(leftIndex + 1, rightIndex - leftIndex - 1)
                If IsNumeric(JJNum) Then
                    If Math.Abs(CInt(JJNum)) > 0 Then
                        Dim jj As String = value.Substring(0, leftIndex)
                        Dim beforNum = jj.Split("+"c)
                        Dim listData = RegexClass.GetRebarParam(beforNum)
                        Dim leftNum As Integer = 0
                        Dim icoll As Integer = listData.Count
                        For i = 1 To icoll
                            Dim mm As MainSteelModel = listData(i)
                            leftNum += mm.Grade
                        Next
                        ' The Grade total of the "+" parts before "(" must be strictly greater
                        ' than the pressed-bar number.
                        If leftNum <= Math.Abs(CInt(JJNum)) Then
                            mesg = "压筋数大于或等于顶部筋数和 '" + value + "' "
                            Return False
                        End If
                    Else
                        mesg = "压筋数必须大于0"
                        Return False
                    End If
                End If
            End If
        End If
        Return True
    End Function


    ''' <summary>
    ''' Maps a layer name and section code to a Collection of codes, each added with a descriptive
    ''' label as its Collection key, so the labels must stay unique within one result. "桥面板" ignores
    ''' section, and any other combination returns an empty collection.
    ''' </summary>
    Public Shared Function GetSizeName(layname As String, section As String) As Collection
        Dim li As New Collection()
        If layname = "支座" Then
            If section = "H" Then
                li.Add("H1", "H(a)端部加强")
                li.Add("H2", "H(b)端部加腋加强")
                Return li
            ElseIf section = "P" Then
                li.Add("HP", "H(a)端部加强")
                Return li
            End If
        ElseIf layname = "加腋" Then
            If section = "H" Then

                li.Add("BHasH", "H(a)端部加强")
                li.Add("BHasHP", "H(b)端部加腋加强")
                li.Add("H2", "H(c)加腋加强")
                Return li
            End If
        ElseIf layname = "悬挑" Then
            If section = "XT" Then
                li.Add("BHasXT", "H(a)端部加强")
                Return li
            End If
        ElseIf layname = "装饰线" Then
            If section = "ZX" Then
                li.Add("BHasZX", "H(a)端部加强")
                Return li
            End If
        ElseIf layname = "桥面板" Then
            li.Add("H1", "H(a)端部加强")
            li.Add("H2", "H(b)端部加腋加强")
            Return li
        End If
        Return li
    End Function

    ''' <summary>
    ''' Returns True when a parenthesised part appears only as the last "+" part of its group.
    ''' "3C12+2C16(1)" passes and "2C16(1)+3C12" fails. msg is set before any check, so it holds the
    ''' failure text even when True is returned.
    ''' </summary>
    Public Shared Function CompareUpJRib(value As String, ByRef msg As String) As Boolean
        msg = "筋加密：上下部钢筋股数不一致"
        If value.Contains("/") Then
            Dim valueArr As String() = value.Split("/")
            ' Values whose last "/" group is a plain number, or that contain "N", pass without
            ' further checks.
            If IsNumeric(valueArr(valueArr.Length - 1)) OrElse value.Contains("N") Then
                Return True
            Else
                For Each item As String In valueArr
                    Dim itemArr = item.Split("+")
                    If itemArr.Length = 0 Then Return False
                    ' A group with a single part cannot have a parenthesis in the wrong place, so
                    ' it is skipped.
                    If itemArr.Length = 1 Then
                        Continue For
                    Else
                        For i As Integer = 0 To itemArr.Count - 1
                            Dim obj As String = itemArr(i)
                            If obj.Contains("(") AndAlso obj.Contains(")") Then
                                If i <= itemArr.Count - 2 Then
                                    Return False
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        Else
            Dim valueArr As String() = value.Split("+")
            If valueArr.Length = 1 Then
                Return True
            Else
                For i As Integer = 0 To valueArr.Count - 1
                    Dim obj As String = valueArr(i)
                    If obj.Contains("(") AndAlso obj.Contains(")") Then
                        If i <= valueArr.Count - 2 Then
                            Return False
                        End If
                    End If
                Next
            End If
        End If
        Return True
    End Function


End Class
