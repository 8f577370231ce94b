''' <summary>
''' Converts Chinese numerals inside a string to digits one character at a time, using a mapping
''' passed in by the caller. Unmapped characters are copied unchanged, except 十, which is resolved
''' from whether its neighbours map to digits. The mapping is stored in a shared field so the
''' private lookup can reach it.
''' </summary>
Public Class DrawingCommon
    ''' <summary>
    ''' Set on each ChangeChineseNum call and read by GetNumMapping, which throws if called before
    ''' any call has set it; all calls share this one field.
    ''' </summary>
    Private Shared mDicNumMapping As Dictionary(Of Char, Char)
    '汉字数字转化为阿拉伯数字 
    Public Shared Function ChangeChineseNum(strFloor As String, dicNumMapping As Dictionary(Of Char, Char)) As String

        mDicNumMapping = dicNumMapping

        Dim reStr As String = ""

        Dim arrChar() As Char = strFloor.ToCharArray()
        ' Index of the last mapped character, starting at -2 so index 0 never counts as directly
        ' following a digit.
        Dim pLastIndex As Integer = -2
        '百千万 ,第几层，负一层，第一排
        For i As Integer = 0 To arrChar.Length - 1
            ' Char.MinValue means unmapped, so an entry whose value is Char.MinValue also counts
            ' as unmapped.
            Dim ch As Char = GetNumMapping(arrChar(i))

            If ch <> Char.MinValue Then
                If i = pLastIndex + 1 Then
                    reStr = reStr & "" & ch
                    pLastIndex = i
                Else
                    reStr = reStr & ch
                    pLastIndex = i
                End If
            Else
                ' When 十 stands alone, or has no mapped neighbour on the sides that exist, it is
                ' written as a literal 一; a lone "十" becomes "一".
                If arrChar(i) = "十"c Then

                    If i > 0 Then
                        If i = arrChar.Length - 1 Then
                            If Not GetNumMapping(arrChar(i - 1)) = Char.MinValue Then
                                reStr = reStr & ""
                            Else
                                reStr = reStr & "一"
                            End If

                        Else
                            If Not GetNumMapping(arrChar(i - 1)) = Char.MinValue AndAlso Not GetNumMapping(arrChar(i + 1)) = Char.MinValue Then
                                ' Both neighbours map to digits, as in 二十三, so this 十 adds nothing
                                ' and the result stays as built.
                                reStr = If(reStr, "")
                            ElseIf Not GetNumMapping(arrChar(i - 1)) = Char.MinValue Then
                                reStr = reStr & ""
                            ElseIf Not GetNumMapping(arrChar(i + 1)) = Char.MinValue Then
                                reStr = reStr & ""
                            Else
                                reStr = reStr & "一"
                            End If
                        End If
                    Else
                        If i + 1 < arrChar.Length Then
                            If Not GetNumMapping(arrChar(i + 1)) = Char.MinValue Then
                                reStr = reStr & ""
                            Else
                                reStr = reStr & "一"
                            End If
                        Else

                            reStr = reStr & "一"
                        End If
                    End If

                Else
                    ' Any other unmapped character, such as 层 or 负, passes through unchanged.
                    reStr = reStr & arrChar(i)
                End If

            End If
        Next
        Return reStr
    End Function

    ''' <summary>
    ''' Returns Nothing, which for Char is Char.MinValue, when the character has no entry.
    ''' </summary>
    Private Shared Function GetNumMapping(chChar As Char) As Char
        If mDicNumMapping.ContainsKey(chChar) Then
            Return mDicNumMapping(chChar)
        Else
            Return Nothing
        End If
    End Function

End Class
