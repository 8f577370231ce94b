' Decides whether a short piece of annotation text consists only of one settlement-style label,
' such as "H=5" or "h1". IsSettlement first calls JudgeSettle as a gate, then strips
' non-breaking-space entities, then tries a fixed, ordered list of patterns. Only the first
' pattern found anywhere in the text is used. Every copy of its matched text is deleted, and the
' answer is True only when nothing is left. Both functions are Private Shared helpers of the
' partial CustomRebarFun class and keep no state between calls.
Imports System.Text.RegularExpressions
Imports BelneVia
Imports FenreNexDBDM
Imports FenreNexFunctionLibraryDM
Imports FenreNexToolDM
Imports FenreNexUIDM
Imports CxFmLib
Imports MxDrawXLib
Imports CadLib

Namespace CxFmLib
    Partial Public Class CustomRebarFun
        ''' <summary>
        ''' Returns True only when value passes JudgeSettle and is then wholly consumed by one
        ''' pattern. Worked example: "H=5" passes the gate because 5 is not above 10. It skips
        ''' "H[P0-9]+" because "=" follows H, and "H=[P0-9]+" then matches it. Removing "H=5" leaves
        ''' "", so the result is True. value must not be Nothing, since JudgeSettle calls Contains
        ''' on it.
        ''' </summary>
        Private Shared Function IsSettlement(ByVal value As String) As Boolean
            If JudgeSettle(value) = False Then Return False

            ' Together with the next line this turns each "&nbsp;" into one space. The order
            ' matters because "sp;" is only left over after "&nb" is removed. The space it leaves
            ' counts as extra text, so "H=5&nbsp;" becomes "H=5 " and the result is False.
            value = value.Replace("&nb", "")
            value = value.Replace("sp;", ChrW(32))
            ' These two replacements handle any "&nbs" or "p;" left after the first pair, and "p;"
            ' is deleted wherever it appears.
            value = value.Replace("&nbs", " ")
            value = value.Replace("p;", "")
            ' Holds what is left of value after the matched text is removed, and only an empty
            ' remainder counts as a settlement label.
            Dim NewStr As String = ""
            ' The ElseIf chain stops at the first pattern found anywhere in value. Once an earlier
            ' pattern matches, later patterns are never tried, and the text left over from that
            ' one match decides the result.
            If Regex.IsMatch(value, "∠[P0-9]+") Then
                Dim mc As Match = Regex.Match(value, "∠[P0-9]+")
                ' String.Replace removes every copy of the matched text, not just the first. In
                ' the H= branch, "H=5H=5" becomes "" and returns True, while "H=5H=6" leaves "H=6"
                ' and returns False.
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "tg\.a\=[0-9]+") Then
                Dim mc As Match = Regex.Match(value, "tg\.a\=[0-9]+")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "E[P0-9]+") Then
                Dim mc As Match = Regex.Match(value, "E[P0-9]+")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "R[P0-9]+") Then
                Dim mc As Match = Regex.Match(value, "R[P0-9]+")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "上交点半径[0-9]+") Then
                Dim mc As Match = Regex.Match(value, "上交点半径[0-9]+")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "下交点半径[0-9]+") Then
                Dim mc As Match = Regex.Match(value, "下交点半径[0-9]+")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "弦长[P0-9]+") Then
                Dim mc As Match = Regex.Match(value, "弦长[P0-9]+")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "地形角∠[P0-9]+") Then
                Dim mc As Match = Regex.Match(value, "地形角∠[P0-9]+")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "H[P0-9]+") Then
                Dim mc As Match = Regex.Match(value, "H[P0-9]+")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "h1/H=[P0-9]+/[P0-9]+") Then
                Dim mc As Match = Regex.Match(value, "h1/H=[P0-9]+/[P0-9]+")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "H=[P0-9]+") Then
                Dim mc As Match = Regex.Match(value, "H=[P0-9]+")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "L1=[P0-9]+") Then
                Dim mc As Match = Regex.Match(value, "L1=[P0-9]+")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "L2=[P0-9]+") Then
                Dim mc As Match = Regex.Match(value, "L2=[P0-9]+")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "B=[P0-9]+") Then
                Dim mc As Match = Regex.Match(value, "B=[P0-9]+")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "h/L=[P0-9]+/[P0-9]+") Then
                Dim mc As Match = Regex.Match(value, "h/L=[P0-9]+/[P0-9]+")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "为0") Then
                Dim mc As Match = Regex.Match(value, "为0")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "h1/H=h/L") Then
                Dim mc As Match = Regex.Match(value, "h1/H=h/L")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "h1,h2") Then
                Dim mc As Match = Regex.Match(value, "h1,h2")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "h1") Then
                Dim mc As Match = Regex.Match(value, "h1")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "沉降差固定") Then
                Dim mc As Match = Regex.Match(value, "沉降差固定")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "二次放坡起点") Then
                Dim mc As Match = Regex.Match(value, "二次放坡起点")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "arctan.a=h/L") Then
                Dim mc As Match = Regex.Match(value, "arctan.a=h/L")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "L=[0-9]+") Then
                Dim mc As Match = Regex.Match(value, "L=[0-9]+")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "at+") Then
                Dim mc As Match = Regex.Match(value, "at+")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "边坡=1:m1,1:m2") Then
                Dim mc As Match = Regex.Match(value, "边坡=1:m1,1:m2")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "1:m如下") Then
                Dim mc As Match = Regex.Match(value, "1:m如下")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "边坡=1:m，") Then
                Dim mc As Match = Regex.Match(value, "边坡=1:m，")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "边坡=1:m") Then
                Dim mc As Match = Regex.Match(value, "边坡=1:m")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "1:m如下,") Then
                Dim mc As Match = Regex.Match(value, "1:m如下,")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "1:m，") Then
                Dim mc As Match = Regex.Match(value, "1:m，")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "1:m+") Then
                Dim mc As Match = Regex.Match(value, "1:m+")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            ElseIf Regex.IsMatch(value, "BH") Then
                Dim mc As Match = Regex.Match(value, "BH")
                NewStr = value.Replace(mc.Value, "")
                If NewStr = "" Then
                    Return True
                End If
            End If

            ' Reached when no pattern matched, or when the first matching pattern left other text
            ' behind.
            Return False
        End Function

        ''' <summary>
        ''' Gate for IsSettlement: returns True when temp contains the literal text "H+", or when
        ''' its first "h" plus digits carries a number no greater than 10. Failing that, it applies
        ''' the same test to the first "H=" plus digits. Example: "h12" gives 12 &gt; 10, so False,
        ''' while "h10" gives True. "h12 H=5" is False because the h check decides before H= is
        ''' looked at.
        ''' </summary>
        Private Shared Function JudgeSettle(ByVal temp As String) As Boolean
            ' Contains tests plain text, so "+" here is a literal plus sign, not a regex
            ' quantifier.
            If temp.Contains("H+") Then
                Return True
            ElseIf Regex.IsMatch(temp, "h[0-9]+") Then
                Dim matchText As Match = Regex.Match(temp, "h[0-9]+")
                ' The digits come from the first match only and are converted with CDbl. The
                ' threshold of 10 is inclusive, so exactly 10 passes.
                If CDbl(Regex.Match(matchText.Value, "[0-9]+").Value) > 10 Then
                    Return False
                Else
                    Return True
                End If
            ElseIf Regex.IsMatch(temp, "H=[0-9]+") Then
                Dim matchText As Match = Regex.Match(temp, "H=[0-9]+")
                If CDbl(Regex.Match(matchText.Value, "[0-9]+").Value) > 10 Then
                    Return False
                Else
                    Return True
                End If
            Else
                ' Text with none of the three forms, including an empty string, is never treated
                ' as a settlement label.
                Return False
            End If
        End Function

    End Class
End Namespace
