Imports GraphicsMathLib
''' <summary>
''' Shared helpers for numeric text entry: two functions validate finished text and report each
''' rejection with a message box, and one sub filters single key presses and turns Enter into Tab.
''' </summary>
Public Class InputTextDecideClass

    ''' <summary>
    ''' Chooses the key filter in InputTextlimited; zero has no branch there, so with it only the
    ''' Enter handling applies.
    ''' </summary>
    Public Enum InputType As Integer
        number
        minus
        zero
        positive
        noSpecial
        moreNumber
    End Enum

    ''' <summary>
    ''' Returns False after showing a message box, so callers only need to stop on False.
    ''' </summary>
    Public Shared Function FloatNumberMatch(text As String, Optional MaxLen As Integer = 999, Optional minus As Boolean = True, Optional zero As Boolean = False) As Boolean
        ' Null, empty and non-numeric text stop here, so the later checks that call text.First()
        ' and text.Last() always see at least one character.
        If Not (Not String.IsNullOrEmpty(text) AndAlso IsNumeric(text)) Then
            MsgBox("请输入有效数字(小数)", vbInformation, "提示")
            Return False
        ElseIf Not zero AndAlso text = "0" OrElse (text.Length > 1 AndAlso text.First() = "0") Then
            MsgBox("不能以0开头", vbInformation, "提示")
            Return False
        ElseIf Not minus AndAlso text.Contains("-") Then
            MsgBox("请输入有效数字(小数)", vbInformation, "提示")
            Return False
        ElseIf text.Contains("-") AndAlso (text.First() <> "-" OrElse text.Last() = "-") Then
            MsgBox("请输入有效数字(小数)", vbInformation, "提示")
            Return False
        ElseIf MaxLen <> 999 Then
            ' Minus signs are removed before the length check, so "-123" passes with MaxLen 3.
            text = System.Text.RegularExpressions.Regex.Replace(text, "[\-]", "")
            ' The text length is counted after sign removal, including any decimal point, so with
            ' MaxLen 3 the text "1.5" has length 3 and passes while "12.5" has length 4 and fails.
            If text.Length > MaxLen Then
                ' Builds the largest number with MaxLen digits for the message, e.g. MaxLen 3
                ' gives 999.
                Dim num As Integer = 9
                For i As Integer = 1 To MaxLen - 1
                    num = num * 10 + 9
                Next
                If Not minus Then
                    MsgBox("输入的数字不能大于" & num & "！", vbInformation, "提示")
                Else
                    MsgBox("输入的数字不能大于" & num & "且不能小于-" & num & "！", vbInformation, "提示")
                End If
                Return False
            End If
            ' All checks passed within the length limit.
            Return True
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Same contract as FloatNumberMatch; 999 for MaxLen means no length limit.
    ''' </summary>
    Public Shared Function NumberMatch(text As String, Optional MaxLen As Integer = 999, Optional minus As Boolean = True, Optional zero As Boolean = False) As Boolean
        ' An empty value gets its own branch so that IsNumeric and text.First() are never reached
        ' with null or empty text.
        If String.IsNullOrEmpty(text) Then
            MsgBox("请输入有效数字", vbInformation, "提示")
            Return False
        ElseIf Not IsNumeric(text) OrElse text.Contains(".") OrElse (text.Contains("-") AndAlso text.First() <> "-") Then
            MsgBox("请输入有效数字", vbInformation, "提示")
            Return False
        ElseIf Not minus AndAlso text.Contains("-") Then
            MsgBox("请输入有效数字", vbInformation, "提示")
            Return False
        ElseIf Not zero AndAlso text = "0" OrElse (text.Length > 1 AndAlso text.First() = "0") Then
            MsgBox("请输入有效数字", vbInformation, "提示")
            Return False
        ElseIf MaxLen <> 999 Then
            text = System.Text.RegularExpressions.Regex.Replace(text, "[\-]", "")
            If text.Length > MaxLen Then
                ' With MaxLen 2 the loop runs once, giving 9 * 10 + 9 = 99 as the bound shown.
                Dim num As Integer = 9
                For i As Integer = 1 To MaxLen - 1
                    num = num * 10 + 9
                Next
                If Not minus Then
                    MsgBox("输入的数字不能大于" & num & "！", vbInformation, "提示")
                Else
                    MsgBox("输入的数字不能大于" & num & "且不能小于-" & num & "！", vbInformation, "提示")
                End If
                Return False
            End If
            Return True
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Setting e.Handled drops the key; Chr(8) (Backspace) is always let through.
    ''' </summary>
    Public Shared Sub InputTextlimited(e As System.Windows.Forms.KeyPressEventArgs, Optional type As InputType = InputType.number)
        If type = InputType.number Then
            ' Each key is judged alone, so repeated dots or a dot in any position still get
            ' through; the full text has to be checked separately.
            If e.KeyChar <> Chr(8) AndAlso Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar.ToString <> "." Then
                e.Handled = True
            End If
        ElseIf type = InputType.minus Then
            ' Like number, but a minus key is also allowed anywhere in the text.
            If e.KeyChar <> Chr(8) AndAlso Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar.ToString <> "-" AndAlso e.KeyChar.ToString <> "." Then
                e.Handled = True
            End If
        ElseIf type = InputType.positive Then
            ' Digits only, so neither a sign nor a decimal point can be typed.
            If e.KeyChar <> Chr(8) AndAlso Not Char.IsDigit(e.KeyChar) Then
                e.Handled = True
            End If
        ElseIf type = InputType.noSpecial Then
            ' Keys that match this pattern are dropped.
            If e.KeyChar <> Chr(8) AndAlso RegexFM.IsMatch(e.KeyChar.ToString, "[^(\s)！!@#￥$%……^&*()（）【】{}+=-~`<《》?？,.，。'’‘:：”“;；/、]$", Nothing) = True Then
                e.Handled = True
            End If
        ElseIf type = InputType.moreNumber Then '数组类型（数字、逗号）
            ' Digits, commas and minus signs are allowed, so lists such as "1,-2,3" can be typed.
            If e.KeyChar <> Chr(8) AndAlso Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar.ToString <> "," AndAlso e.KeyChar.ToString <> "-" Then
                e.Handled = True
            End If
        End If

        ' Enter moves focus to the next control; this runs for every type, even when the key was
        ' dropped above.
        If e.KeyChar = vbCr Then
            ' SendWait waits until the Tab key has been processed before returning, so focus has
            ' already moved when the handler ends.
            System.Windows.Forms.SendKeys.SendWait("{Tab}")
        End If
    End Sub

End Class
