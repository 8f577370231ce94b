' Regex helpers that test strings and return matched text, letter-class checks for rebar labels,
' and a two-stage clean-up of CAD text. Replaced(TextObjectBlock) first runs the string overload,
' which strips underscores and maps several diameter-like symbols to D, and then StrToABC, which
' maps D to x and x to w. For example, "Φ12-200" becomes "D12 200" and then "w12 200".
Imports System.Text.RegularExpressions
Imports GraphicsMathLib
Imports CadLib
Public Class RegexFM
    ''' <summary>
    ''' 匹配正则表达式
    ''' </summary>
    ''' <param name="regexParam">正则表达式</param>
    ''' <param name="reStr">匹配到的第一个字符串</param>
    Public Shared Function IsMatch(ByVal value As String, ByVal regexParam As String, Optional ByRef reStr As String = Nothing) As Boolean
        Dim reg As Regex = New Regex(regexParam)
        ' reStr is set before the match test, so when nothing matches it comes back as an empty
        ' string rather than Nothing.
        reStr = reg.Match(value).Value
        Return reg.IsMatch(value)
    End Function
    Public Shared Function IsMatchs(ByVal value As String, ByVal regexParam As String, Optional ByRef list As List(Of String) = Nothing) As Boolean
        Dim reg As Regex = New Regex(regexParam)
        Return IsMatchs(value, reg, list)
    End Function
    ''' <summary>
    ''' 匹配所有
    ''' </summary>
    Public Shared Function IsMatchs(ByVal value As String, ByVal regex As Regex, Optional ByRef list As List(Of String) = Nothing) As Boolean
        ' When there is no match, list is left as the caller passed it. When there is a match,
        ' list is replaced by a new list, so anything the caller put in it is dropped.
        If regex.IsMatch(value) = False Then
            Return False
        End If
        list = New List(Of String)
        Dim RestultsColl As MatchCollection = regex.Matches(value)
        For Each resgMatch As Match In RestultsColl
            list.Add(resgMatch.Value)
        Next
        Return True
    End Function
    ''' <summary>
    ''' 只截取汉字
    ''' </summary>
    Public Shared Function DisChinese(ByVal value As String) As String
        ' Only the first run of CJK ideographs is returned. For example, "梁KL1箍筋" gives "梁". Text
        ' with no ideographs is returned unchanged.
        Dim rev As Regex = New Regex("[\u4e00-\u9fa5]+")
        If rev.IsMatch(value) = False Then
            Return value
        End If
        value = rev.Match(value).Value
        Return value
    End Function

    Public Shared Function GetNumber(ByVal str As String) As String
        ' Every digit group is joined into one string. For example, "D12@200" gives "12200".
        Return Regex.Replace(str, "[^0-9]", "")
    End Function
    ''' <summary>
    ''' Regex.Split拆分
    ''' </summary>
    Public Shared Function Split(ByVal inStr As String, ByVal regexParam As String) As String()
        Dim rev As Regex = New Regex(regexParam)
        ' The static Regex.Split is called with the pattern string.
        Return Regex.Split(inStr, regexParam)
    End Function
    ''' <summary>
    ''' 箍筋
    ''' </summary>
    Public Shared Function IsGuJin(ByVal value As String, Optional ByRef reV As String = Nothing) As Boolean
        ' The class accepts every uppercase ASCII letter except T, plus lowercase s through z. For
        ' example, "A8@100" matches with "A", while "12T8" does not match.
        Dim reg As Regex = New Regex("[A-SU-Zs-z]")
        If reg.IsMatch(value) = False Then
            Return False
        End If
        reV = reg.Match(value).Value
        Return True
    End Function
    ''' <summary>
    ''' 腰筋
    ''' </summary>
    Public Shared Function IsYaoJin(ByVal name As String, Optional ByRef reV As String = Nothing) As Boolean
        Dim reg As Regex = New Regex("[N|n|G|g]")
        If reg.IsMatch(name) = False Then
            Return False
        End If
        reV = reg.Match(name).Value
        Return True
    End Function
    ''' <summary>
    ''' 纵筋
    ''' </summary>
    Public Shared Function IsZongJin(ByVal name As String, Optional ByRef reV As String = Nothing) As Boolean
        ' A label such as "N4" passes this check, IsGuJin and IsYaoJin alike.
        Dim reg As Regex = New Regex("[A-Z]")
        If reg.IsMatch(name) = False Then
            Return False
        End If
        reV = reg.Match(name).Value
        Return True
    End Function
    ''' <summary>
    ''' 判断是否含有括号
    ''' </summary>
    Public Shared Function IsContainsBracket(ByVal value As String, Optional ByRef list As List(Of String) = Nothing) As Boolean
        ' Either bracket may be full-width or ASCII, e.g. "（12)" or "（12）"
        ' adds "12" and "()" adds "".
        Dim rev As Regex = New Regex("(\(|（)[0-9]*(\)|）)")
        If rev.IsMatch(value) = False Then Return False
        Dim matches = rev.Matches(value)
        ' Results are added only to a list the caller has already created; unlike IsMatchs, no
        ' list is created here.
        If list IsNot Nothing Then
            For Each mm As Match In matches
                Dim bb = Regex.Replace(mm.Value, "[\(\)（）]", "")
                list.Add(bb)
            Next
        End If
        Return True
    End Function
    ''' <summary>
    ''' 更换特殊字符 用于AutoCAD里面
    ''' </summary>
    Public Shared Sub Replaced(ByRef text As TextObjectBlock)
        ' The symbol replacement must run first, because StrToABC then turns the D it produces
        ' into x and then into w.
        Replaced(text.TextStr)
        text.TextStr = StrToABC(text.TextStr)
    End Sub
    Public Shared Sub Replaced(ByRef str As String)
        str = str.Replace("_", "")
        str = str.Replace("Φ", "D")
        str = str.Replace("¢", "D")
        ' An uppercase letter O is also rewritten to D.
        str = str.Replace("O", "D")
        str = str.Replace("Ф", "D")
        ' A hyphen becomes a space, which the later Trim calls remove only at the ends of the
        ' string.
        str = str.Replace("-", " ")
        str = str.Replace("–", "D")
        str = str.Replace("φ", "D")
        str = str.Replace("<?1>", "x")
        str = str.Replace("<?2>", "D")
        str = str.Replace("Ø", "D").Trim
        str = str.Replace("<?3>", "D")
        ' "<?4>" first becomes full-width ｘ, which the next line turns into ASCII x.
        str = str.Replace("<?4>", "ｘ").Trim
        str = str.Replace("ｘ", "x").Trim
    End Sub
    Public Shared Function StrToABC(ByVal str As String) As String
        ' Full-width ｘ is removed here, but text that has already passed through Replaced no
        ' longer contains it.
        If str.Contains("ｘ") Then
            str = str.Replace("ｘ", "")
        End If
        If str.Contains("Ｎ") Then
            str = str.Replace("Ｎ", "N")
        End If
        ' D is turned into x before x is turned into w, so both original D and x end up as w.
        ' Reversing these two steps would leave D as x.
        If str.Contains("D") Then
            str = str.Replace("D", "x")
        End If
        If str.Contains("x") Then
            str = str.Replace("x", "w")
        End If
        Return str
    End Function
End Class
