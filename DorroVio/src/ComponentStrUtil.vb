''' <summary>
''' Parses drawing label text into dimension records. RecoSpanAndSize first cleans a beam label: it
''' drops a short bracketed code, converts full-width brackets and cuts the text at the first
''' asterisk. It then tries the four RegexClass patterns in turn and fills the name, span and size
''' of the ByRef BeamDim. A missing span bracket fails the call, but a size that does not split is
''' only left unrecognised. GetMcdSize reads width and height from a two-pair suffix of a name,
''' multiplying each pair by 100.
''' </summary>
Public Class ComponentStrUtil
    Public Shared Function RecoSpanAndSize(value As String, ByRef beamDim As BeamInfo.BeamDim) As Boolean
        value = value.Trim()

        If value = "" OrElse value = "" Then
            Return False
        End If
        ' Captures bracket content of one or two letters from the listed half- and full-width set,
        ' optionally followed by digits, such as "(XL2)"; that whole bracket is removed so it
        ' cannot later be read as the span bracket. This happens before bracket conversion, so
        ' only ASCII brackets are matched here.
        Dim pWord As String = System.Text.RegularExpressions.Regex.Match(value, "(?<=\()(?:[ＥｅEXLxL]{1,2}\d{0,}|[ＥｅEX]{1,2})(?=\))").Value

        If pWord <> "" Then
            value = value.Replace("(" & pWord & ")", "")
        End If

        ' Converts full-width brackets to ASCII ones; the later IndexOf("("c) calls depend on
        ' this.
        value = BelneVia.RegexClass.Replace(value, {"（", "）"}, {"(", ")"})

        ' Everything from the first asterisk on is dropped, so "L1(2)*x" becomes "L1(2)".
        If System.Text.RegularExpressions.Regex.IsMatch(value, "\*") Then
            Dim pChar As Char = CChar(System.Text.RegularExpressions.Regex.Match(value, "\*").Value)
            Dim pIndex As Integer = value.IndexOf(pChar)
            value = value.Substring(0, pIndex)
        End If

        Dim pRegexClass As New BelneVia.RegexClass()
        ' Regex1 to Regex4 are tried in order, so a label matching several patterns is handled by
        ' the first; the first, third and fallback branches share the same span, name and size
        ' steps.
        If pRegexClass.Regex1.IsMatch(value) Then
            ' The span number and text come from the bracket, and a failure here returns False
            ' before Name or size is written.
            If Not pRegexClass.GetBracketContentByBeam(value, beamDim.SpanNum, beamDim.SpanStr) Then
                Return False
            End If
            '开始名称
            Dim pInt As Integer = value.IndexOf("("c)
            ' The name is the trimmed text before the first bracket, and a label with no bracket
            ' is rejected.
            If pInt = -1 Then
                pInt = value.IndexOf("（"c)
            End If

            If pInt = -1 Then
                Return False
            End If
            Dim pName As String = value.Substring(0, pInt).Trim()
            beamDim.Name = pName

            Dim pXyStr As String = pRegexClass.GetSizeStr(value)
            Dim pWidth As Double, pHeight As Double
            ' A size that does not split leaves IsRecoSize, Width and Height as passed in, but the
            ' call still succeeds; CInt rounds halves to even, so 300.5 gives 300 and 301.5 gives
            ' 302.
            If BelneVia.RegexClass.SplitSizeStr(pXyStr, pWidth, pHeight) Then
                beamDim.IsRecoSize = True
                beamDim.Width = CInt(pWidth)
                beamDim.Height = CInt(pHeight)

            End If
        ElseIf pRegexClass.Regex2.IsMatch(value) Then
            ' In this branch the size is read first, the name is whatever remains once the size
            ' text is removed, and no span is read.
            Dim pXyStr As String = pRegexClass.GetSizeStr(value)


            Dim pWidth As Double, pHeight As Double
            If BelneVia.RegexClass.SplitSizeStr(pXyStr, pWidth, pHeight) Then
                beamDim.IsRecoSize = True
                beamDim.Width = CInt(pWidth)
                beamDim.Height = CInt(pHeight)

            End If

            Dim pName As String = value.Replace(pXyStr, "").Trim()
            beamDim.Name = pName

        ElseIf pRegexClass.Regex3.IsMatch(value) Then
            If Not pRegexClass.GetBracketContentByBeam(value, beamDim.SpanNum, beamDim.SpanStr) Then
                Return False
            End If
            '开始名称
            Dim pInt As Integer = value.IndexOf("("c)
            If pInt = -1 Then
                pInt = value.IndexOf("（"c)
            End If

            If pInt = -1 Then
                Return False
            End If
            Dim pName As String = value.Substring(0, pInt).Trim()
            beamDim.Name = pName

            Dim pXyStr As String = pRegexClass.GetSizeStr(value)


            Dim pWidth As Double, pHeight As Double
            If BelneVia.RegexClass.SplitSizeStr(pXyStr, pWidth, pHeight) Then
                beamDim.IsRecoSize = True
                beamDim.Width = CInt(pWidth)
                beamDim.Height = CInt(pHeight)

            End If
        ElseIf pRegexClass.Regex4.IsMatch(value) Then
            ' Only the name is taken; if it contains the XL member name of ECantileverBeam, the
            ' span is forced to one, otherwise span and size keep the values the caller passed.
            Dim pName As String = value.Trim()
            beamDim.Name = pName
            If pName.Contains(BeamInfo.ECantileverBeam.XL.ToString()) Then
                beamDim.SpanNum = 1
                beamDim.SpanStr = "=1"
            End If
        Else
            ' The fallback needs a digit directly followed by '@', otherwise the label is
            ' rejected; after that the steps are the same as in the first branch.
            Dim pRegex As New System.Text.RegularExpressions.Regex("\d\@")
            If Not pRegex.IsMatch(value) Then
                Return False
            End If
            If Not pRegexClass.GetBracketContentByBeam(value, beamDim.SpanNum, beamDim.SpanStr) Then
                Return False
            End If

            '开始名称
            Dim pInt As Integer = value.IndexOf("("c)
            If pInt = -1 Then
                pInt = value.IndexOf("（"c)
            End If

            If pInt = -1 Then
                Return False
            End If
            Dim pName As String = value.Substring(0, pInt).Trim()
            beamDim.Name = pName

            '数字*数字
            Dim pXyStr As String = pRegexClass.GetSizeStr(value)

            Dim pWidth As Double, pHeight As Double
            If BelneVia.RegexClass.SplitSizeStr(pXyStr, pWidth, pHeight) Then
                beamDim.IsRecoSize = True
                beamDim.Width = CInt(pWidth)
                beamDim.Height = CInt(pHeight)

            End If
        End If

        ' Reached by every branch that did not return False, even when no size was recognised.
        Return True
    End Function

    ''' <summary>
    ''' Leaves pDim unchanged and returns False unless the name passes the IsMappingSize check and
    ''' the suffix pattern with positive sizes; for "W-12_h08" the match "-12_h08" gives digits
    ''' "1208", width "1200" = 1200 and height "0800" = 800.
    ''' </summary>
    Public Shared Function GetMcdSize(name As String, ByRef pDim As McdDim) As Boolean
        Dim pWidthInt As Integer
        Dim pHeightInt As Integer
        Dim pText As String = Nothing
        Dim pRegex As New System.Text.RegularExpressions.Regex("[-_][\dZ]{2}[-_][hH][\dZ]{2}")

        ' Names for which IsMappingSize returns True are refused before any parsing.
        If BelneVia.RegexClass.IsMappingSize(name) Then
            Return False
        End If
        If pRegex.IsMatch(name) Then
            '将名字变成纯数字 
            '-XX-hXX
            Dim ms = pRegex.Matches(name)
            ' When the pattern occurs more than once, only the last match is used.
            Dim pValue As String = ms(ms.Count - 1).Value
            pValue = System.Text.RegularExpressions.Regex.Replace(pValue, "\D", "")
            ' Each pair is two characters of digit or Z, so there are exactly four digits only
            ' when no Z appears; "-Z2-h34" gives "234" and is rejected.
            If pValue.Length < 4 Then
                Return False
            End If
            ' The width takes the first two digits and the height the remaining two, each with two
            ' zeros appended.
            Dim pWidth As String = pValue.ElementAt(0) & pValue.ElementAt(1) & "00"
            Dim pHeight As String = pValue.Substring(2) & "00"


            pWidthInt = CInt(pWidth)
            pHeightInt = CInt(pHeight)
            pText = name
        End If
        If pText Is Nothing Then
            Return False
        End If

        ' A "00" pair gives 0 and is rejected here.
        If pWidthInt <= 0 OrElse pHeightInt <= 0 Then
            Return False
        End If


        pDim.Width = pWidthInt
        pDim.Height = pHeightInt
        pDim.IsDefault = False
        pDim.Text = pText
        Return True
    End Function
End Class
