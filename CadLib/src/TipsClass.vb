''' <summary>
''' Drives the on-screen input tip used while tracing geometry. It passes the tip label, the values
''' and the mouse position to the core drawing object, reads back the current values and where the
''' edit box should sit, and shows a Windows Forms text box when the user types. KeyPress handles
''' keys on the canvas, and Text_KeyPress filters keys typed into the box itself. On Return, both
''' paths write the last point of CadObj's TraceReal, TraceOri and TraceSrc arrays and hand the
''' entered text to EnterTextValue. Init must run before the members that use CadObj or CoreObj, and
''' TextValue must be assigned from outside.
''' </summary>
Public Class TipsClass
    Public CurType As TipType
    Private CurLabel As String
    Private Value1 As String
    ''' <summary>
    ''' Value2 can hold a degree sign, which EnterKeyPress strips before converting it to an
    ''' integer.
    ''' </summary>
    Private Value2 As String
    ''' <summary>
    ''' Numeric second value returned by GetTipValue; Text_KeyPress uses it negated instead of
    ''' parsing Value2.
    ''' </summary>
    Private dValue2 As Double
    Private InputBox As Integer = 1 '1为第一个值 2为第二个值 0为禁止编辑
    Public CurMousePT As Point
    ''' <summary>
    ''' Screen position returned by GetTipValue, used to place TextValue.
    ''' </summary>
    Private TextBoxPT As Point
    Private CadObj As CadCore
    Private CoreObj As MapFileCoreLib.MIGraphy
    Public TextValue As System.Windows.Forms.TextBox

    Private chsText As String

    Public Sub Init(ByRef objCad As CadCore, ByRef objCore As MapFileCoreLib.MIGraphy)
        CadObj = objCad
        CoreObj = objCore
    End Sub

    Public Sub SetTipInfo(ByVal UserTip As TipType, ByVal TipLabel As String, ByVal TipValue As String)
        CurType = UserTip
        CurLabel = TipLabel
        Value1 = TipValue
        ' Only non-position tips reset to the first field, so a position tip keeps whichever field
        ' was active across calls.
        If CurType <> TipType.CurPosTip Then InputBox = 1
    End Sub
    Public Sub GetInputValue(ByRef val1 As String, ByRef val2 As String)
        ' While the box is visible, its text stands in for the value being edited; non-position
        ' tips always report an empty second value.
        If TextValue.Visible Then
            If CurType = TipType.CurPosTip Then
                If InputBox = 1 Then
                    val1 = TextValue.Text
                    val2 = Value2
                Else
                    val1 = Value1
                    val2 = TextValue.Text
                End If
            Else
                val1 = TextValue.Text
                val2 = ""
            End If
        Else
            val1 = Value1
            If CurType = TipType.CurPosTip Then
                val2 = Value2
            Else
                val2 = ""
            End If
        End If
    End Sub
    Public Sub MouseMoving(ByRef e As Point)
        CoreObj.SetTipInfo(CurType, CurLabel, Value1, Value2, InputBox, e.X, e.Y)
        CoreObj.MouseMove(0, e.X, e.Y)
        CurMousePT.X = e.X
        CurMousePT.Y = e.Y
        ' GetTipValue is called last, after SetTipInfo and MouseMove have run for this position.
        CoreObj.GetTipValue(Value1, Value2, dValue2, TextBoxPT.X, TextBoxPT.Y)
    End Sub
    Public Sub TabKeyPress()
        TextValue.Visible = False
        ' Stores the typed text in the active value, then loads the other field's text. For
        ' example, with InputBox 1, text "120" and Value2 "45", Value1 becomes "120", InputBox
        ' becomes 2 and the box shows "45". With InputBox 0, only the box text is reselected.
        If InputBox = 1 Then
            Value1 = TextValue.Text
            InputBox = 2
            TextValue.Text = Value2
        ElseIf InputBox = 2 Then
            Value2 = TextValue.Text
            InputBox = 1
            TextValue.Text = Value1
        End If
        TextValue.SelectAll()
        CoreObj.SetTipInfo(5, CurLabel, Value1, Value2, InputBox, CurMousePT.X, CurMousePT.Y)
        CoreObj.MouseMove(5, CurMousePT.X, CurMousePT.Y)
        CoreObj.GetTipValue(Value1, Value2, dValue2, TextBoxPT.X, TextBoxPT.Y)
        TextValue.Left = TextBoxPT.X
        TextValue.Top = TextBoxPT.Y
        TextValue.Visible = True
    End Sub
    Private Sub EnterKeyPress()
        If CurType = TipType.NextPosTip Then
            ' The last entry is the point being placed, and Index - 1 is read, so at least two
            ' trace points must exist.
            Dim Index As Integer = CadObj.TraceReal.Length - 1
            ' CInt throws on non-numeric text and rounds decimals, so "12.5" becomes 12.
            CadObj.TraceReal(Index) = MathClass.GetEndPoint(CadObj.TraceReal(Index - 1), -CInt(Value2.Replace("°", "")), CInt(Value1))
            CadObj.TraceOri(Index) = CadObj.RealToFile(CadObj.TraceReal(Index))
            CadObj.TraceSrc(Index) = CadObj.RealToSrcInt(CadObj.TraceReal(Index))
            ' For polylines the point is sent to the core, and then every trace array shrinks by
            ' one, for example from 3 entries to 2.
            If CadObj.CurTool = ToolInfo.PLineTool Then
                CoreObj.AddTracePt(CadObj.TraceSrc(Index).X, CadObj.TraceSrc(Index).Y, CadObj.TraceOri(Index).X, CadObj.TraceOri(Index).Y)
                CadObj.GetTracePS(False)
                ReDim Preserve CadObj.TraceSrc(CadObj.TraceSrc.Length - 2)
                ReDim Preserve CadObj.TraceOri(CadObj.TraceOri.Length - 2)
                ReDim Preserve CadObj.TraceReal(CadObj.TraceReal.Length - 2)
            End If
            CadObj.EnterTextValue(Value1, "")
        ElseIf CurType = TipType.CurPosTip Then
            Dim Index As Integer = CadObj.TraceReal.Length - 1
            ' A position tip sets the coordinates directly from the two values as integers.
            CadObj.TraceReal(Index).X = CInt(Value1)
            CadObj.TraceReal(Index).Y = CInt(Value2)
            CadObj.TraceOri(Index) = CadObj.RealToFile(CadObj.TraceReal(Index))
            CadObj.TraceSrc(Index) = CadObj.RealToSrcInt(CadObj.TraceReal(Index))
            CadObj.EnterTextValue(Value1, Value2)
        ElseIf CurType = TipType.InputTip Then
            CadObj.EnterTextValue(Value1, "")
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the key was consumed, so the caller can skip its own handling.
    ''' </summary>
    Public Function KeyPress(keyChar As Char) As Boolean
        Select Case keyChar
            Case Chr(Keys.Return)
                ' Return is acted on only for tip types whose enum value is at least NextPosTip;
                ' other types fall through to return False.
                If CurType >= TipType.NextPosTip Then
                    EnterKeyPress()
                    Return True
                End If
            Case Chr(Keys.Tab)
                ' Unlike TabKeyPress, this only switches the active field in the core tip and does
                ' not show the text box.
                If CurType = TipType.CurPosTip Then
                    If InputBox = 1 Then
                        InputBox = 2
                    ElseIf InputBox = 2 Then
                        InputBox = 1
                    End If
                    CoreObj.SetTipInfo(CurType, CurLabel, Value1, Value2, InputBox, CurMousePT.X, CurMousePT.Y)
                    CoreObj.MouseMove(0, CurMousePT.X, CurMousePT.Y)
                    CoreObj.GetTipValue(Value1, Value2, dValue2, TextBoxPT.X, TextBoxPT.Y)
                    Return True
                End If
            Case Else
                ' InputBox 0 means editing is disabled, so every other key returns False.
                If InputBox <> 0 Then
                    Select Case AscW(keyChar)
                        ' These codes skip the character filter and are treated below as
                        ' edit-navigation keys.
                        Case Keys.None, Keys.Left, Keys.Right
                        Case Else
                            ' Rejects characters with codes of 256 or less unless they are a dot,
                            ' a digit, or in the ranges '+' to '_' or "'" to 'z'. Higher codes
                            ' always pass.
                            If keyChar <> "." AndAlso (keyChar < "0" OrElse keyChar > "9") AndAlso (keyChar < "+" OrElse keyChar > "_") AndAlso (keyChar < "'" OrElse keyChar > "z") AndAlso AscW(keyChar) <= 256 Then Return False
                    End Select
                    TextValue.Left = TextBoxPT.X
                    TextValue.Top = TextBoxPT.Y
                    Dim value As String
                    If InputBox = 1 Then
                        value = Value1
                    Else
                        value = Value2
                    End If
                    ' Left restores the stored value, Right also puts the caret after the first
                    ' character, and None selects the whole value.
                    If AscW(keyChar) = Keys.Left Then
                        TextValue.Text = value
                    ElseIf AscW(keyChar) = Keys.Right Then
                        TextValue.Text = value
                        TextValue.SelectionStart = 1
                    ElseIf AscW(keyChar) = Keys.None Then
                        TextValue.Text = value
                        TextValue.SelectAll()
                    ElseIf (keyChar >= "0" AndAlso keyChar <= "9") OrElse keyChar = "." Then
                        TextValue.Text = keyChar
                        TextValue.SelectionStart = 1
                    ElseIf (keyChar >= "+" AndAlso keyChar <= "_") OrElse (keyChar >= "'" AndAlso keyChar <= "z") OrElse AscW(keyChar) > 256 Then
                        ' Other printable keys are accepted only for plain input tips.
                        If CurType <> TipType.InputTip Then
                            Return False
                        ElseIf AscW(keyChar) > 256 Then
                            ' Wide characters collect in chsText, and when its length is even the
                            ' box shows the first half. For example, two keys c1 then c2 give
                            ' chsText "c1c2" and box text "c1".
                            If TextValue.Text.Length = 0 Then chsText = "" : TextValue.Text = keyChar
                            chsText &= keyChar
                            If chsText.Length Mod 2 = 0 Then
                                TextValue.Text = chsText.Substring(0, chsText.Length / 2)
                                TextValue.SelectionStart = TextValue.Text.Length
                            End If
                        Else
                            TextValue.Text = keyChar
                            TextValue.SelectionStart = 1
                        End If
                    End If
                    ' Focusing the box sends later keys to Text_KeyPress.
                    TextValue.Visible = True
                    TextValue.Focus()
                    Return True
                End If
        End Select
        Return False
    End Function

    Public Sub Text_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Escape or Return hides the box and refocuses its parent; the code below still runs, so
        ' Return also commits the value.
        If e.KeyChar = Chr(Keys.Escape) OrElse e.KeyChar = Chr(Keys.Return) Then TextValue.Visible = False : TextValue.Parent.Focus()
        If CurType = TipType.NextPosTip Then
            If e.KeyChar = Chr(Keys.Return) Then
                Dim Index As Integer = CadObj.TraceReal.Length - 1
                ' Uses the core's numeric dValue2 instead of the text of Value2, together with the
                ' box text as an integer.
                CadObj.TraceReal(Index) = MathClass.GetEndPoint(CadObj.TraceReal(Index - 1), -dValue2, CInt(TextValue.Text))
                CadObj.TraceOri(Index) = CadObj.RealToFile(CadObj.TraceReal(Index))
                CadObj.TraceSrc(Index) = CadObj.RealToSrcInt(CadObj.TraceReal(Index))
                If CadObj.CurTool = ToolInfo.PLineTool Then
                    CoreObj.AddTracePt(CadObj.TraceSrc(Index).X, CadObj.TraceSrc(Index).Y, CadObj.TraceOri(Index).X, CadObj.TraceOri(Index).Y)
                    CadObj.GetTracePS(False)
                    ReDim Preserve CadObj.TraceSrc(CadObj.TraceSrc.Length - 2)
                    ReDim Preserve CadObj.TraceOri(CadObj.TraceOri.Length - 2)
                    ReDim Preserve CadObj.TraceReal(CadObj.TraceReal.Length - 2)
                End If
                CadObj.EnterTextValue(TextValue.Text, "")
            ElseIf (e.KeyChar < "0" OrElse e.KeyChar > "9") AndAlso e.KeyChar <> Chr(Keys.Back) Then
                e.KeyChar = Chr(0)
            End If
        ElseIf CurType = TipType.CurPosTip Then
            If e.KeyChar = Chr(Keys.Return) Then
                ' The box text goes into the active field first, so both values are current before
                ' conversion.
                If InputBox = 1 Then
                    Value1 = TextValue.Text
                Else
                    Value2 = TextValue.Text
                End If
                Dim Index As Integer = CadObj.TraceReal.Length - 1
                CadObj.TraceReal(Index).X = CInt(Value1)
                CadObj.TraceReal(Index).Y = CInt(Value2)
                CadObj.TraceOri(Index) = CadObj.RealToFile(CadObj.TraceReal(Index))
                CadObj.TraceSrc(Index) = CadObj.RealToSrcInt(CadObj.TraceReal(Index))
                CadObj.EnterTextValue(Value1, Value2)
            ElseIf e.KeyChar = "." Then
                ' A dot is allowed only when the caret is at the start and the text has no dot
                ' yet.
                If TextValue.SelectionStart > 0 OrElse TextValue.Text.IndexOf(".") >= 0 Then e.KeyChar = Chr(0)
            ElseIf e.KeyChar = "-" Then
                ' A minus is rejected if one is already present, if the box is empty, or if the
                ' box holds only ".".
                If TextValue.Text.IndexOf("-") >= 0 OrElse TextValue.Text.Length = 0 OrElse (TextValue.Text.Substring(0, 1) = "." AndAlso TextValue.Text.Length = 1) Then e.KeyChar = Chr(0)
            ElseIf (e.KeyChar < "0" OrElse e.KeyChar > "9") AndAlso e.KeyChar <> Chr(Keys.Back) Then
                e.KeyChar = Chr(0)
            End If
        ElseIf CurType = TipType.InputTip AndAlso e.KeyChar = Chr(Keys.Return) Then
            CadObj.EnterTextValue(TextValue.Text, "")
        End If
    End Sub
End Class
