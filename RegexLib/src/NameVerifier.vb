''' <summary>
''' Checks a name one character at a time to decide whether it holds a steel designation that is not
''' in a fixed exclusion table. DiamVerify runs the scan. ExtractName builds an uppercase and digit
''' prefix in str1 and a lowercase and dot suffix after it in str2. At each break, VerifyName uses
''' DiamList to pick a table from the prefix and checks the suffix against it. str1 and str2 are
''' passed ByRef through all these calls and are cleared only when a suffix matches a table entry,
''' so until then later characters keep extending the same buffers.
''' </summary>
Public Class NameVerifier
    Public TargetName As String
#Region "验证"

    ''' <summary>
    ''' Returns True at the first break point where VerifyName passes. An empty string skips the
    ''' loop and returns False.
    ''' </summary>
    Public Shared Function DiamVerify(gjname As String, sign As Integer) As Boolean
        Dim str1 As String = ""
        Dim str2 As String = ""
        For i = 0 To gjname.Count - 1
            ' Both flags are reset for each character. The end flag forces a check on the last
            ' character even when no delimiter follows it.
            Dim Namebreak As Boolean = False
            Dim NameEndbreak As Boolean = False
            If i = gjname.Count - 1 Then
                NameEndbreak = True
            End If
            'str1 + str2 名称
            ExtractName(gjname(i), str1, str2, Namebreak)

            If Namebreak = True Or NameEndbreak = True Then
                '验证名称
                Dim str1Old As String = str1
                If VerifyName(gjname(i), sign, str1, str2) = True Then
                    Return True
                End If
                ' No character follows the last one, so the plus-sign lookahead below would index
                ' past the end.
                If i = gjname.Count - 1 Then
                    Continue For
                End If

                ' A plus between two lowercase letters, as in "ab+c$", continues the name. If a
                ' "$" follows before "(", the saved prefix is restored for the next segment. `And`
                ' evaluates every operand, and each index stays in range because the last index
                ' was skipped above and a break on "+" needs a suffix built from earlier
                ' characters.
                If gjname(i) = "+" And gjname(i - 1) Like "[a-z]" And gjname(i + 1) Like "[a-z]" Then
                    For M = i To gjname.Count - 1
                        If gjname(M) = "$" Then
                            str1 = str1Old
                        ElseIf gjname(M) = "(" OrElse gjname(M) = "(" Then
                            Exit For
                        End If
                    Next
                End If
            End If
        Next
        Return False
    End Function
#End Region

    ' str1 结构钢名称   str2  钢种、材料牌号

    Public Shared Sub ExtractName(ByVal name As Char, ByRef str1 As String, ByRef str2 As String, ByRef F1 As Boolean)
        If name Like "[A-Z]" Or name Like "[0-9]" Then
            str1 = str1 + name
        ElseIf str1 <> "" Then
            If name Like "[a-z]" Or name = "." Then
                str2 = str2 + name
            ElseIf str2 <> "" Or name = "$" Then
                F1 = True
            End If
        Else
        End If
    End Sub
#Region "ExtractName_N 钢名称包含N 验证"

    ''' <summary>
    ''' Uppercase letters and digits are appended to str2 and return False. Any other character ends
    ''' the token: if str2 is in the list, both buffers are cleared and False is returned; otherwise
    ''' True is returned.
    ''' </summary>
    Public Shared Function ExtractName_N(ByVal name As Char, ZJlist As List(Of String), ByRef str1 As String, ByRef str2 As String) As Boolean
        If name Like "[0-9]" Or name Like "[A-Z]" Then
            str2 = str2 + name

        Else
            If ZJlist.Contains(str2) = True Then

                str1 = ""
                str2 = ""
                Return False
            Else
                Return True
            End If
        End If
        Return False
    End Function

#End Region
#Region "YJ+字母钢名称"
    ''' <summary>
    ''' Works like ExtractName_N, except that only digits and "E" extend the token, and extending it
    ''' returns True instead of False.
    ''' </summary>
    Public Shared Function ExtractName_YJ(ByVal name As Char, ZJlist As List(Of String), ByRef str1 As String, ByRef str2 As String) As Boolean
        If name Like "[0-9]" Or name Like "[E]" Then
            str2 = str2 + name
        Else
            If ZJlist.Contains(str2) = True Then

                str1 = ""
                str2 = ""
                Return False
            Else
                Return True
            End If
        End If
        Return True
    End Function
#End Region
#Region "验证钢种"
    ''' <summary>
    ''' True means the segment passes. False means both buffers were empty, or the suffix was found
    ''' in the chosen table, in which case both buffers are cleared so the next segment starts
    ''' fresh.
    ''' </summary>
    Public Shared Function VerifyName(ByVal name As Char, sign As Integer, ByRef str1 As String, ByRef str2 As String) As Boolean
        If str1 = "" And str2 = "" Then
            Return False
        End If

        ' When sign is 1, a lone "-" or "+" prefix with no suffix is discarded, and Return Nothing
        ' becomes False. A longer prefix that contains either sign loses its first character, so
        ' "-YL" becomes "YL".
        If sign = 1 Then
            If (str1 = "-" Or str1 = "+") And str2 = "" Then
                str1 = ""
                Return Nothing
            End If
            If str1.Count > 1 And (str1.Contains("-") Or str1.Contains("+")) Then
                str1 = str1.Remove(0, 1)
            End If
        End If
        Dim GJZL As String = ""  '需要验证的钢种类型
        Dim ZJlist As New List(Of String)
        ' A prefix not listed here leaves GJZL empty, so DiamList fills nothing and the final Else
        ' returns True.
        Select Case str1
            Case "C", "G", "Z", "D", "J", "L", "U", "Q", "HXB", "I", "Y", "+YL",
                "YH", "H"
                GJZL = "S"
            Case "-YL"
                GJZL = "-YL"
            Case "-"
                GJZL = "+YLN"
            Case "+YJ"
                GJZL = "+YJ"
            Case "+YLS"
                GJZL = "+YLS"
        End Select

        DiamList(GJZL, ZJlist)   '获取对应钢种
        If GJZL = "S" Or GJZL = "-YL" Or GJZL = "+YLS" Then       '以一定字符开头的钢类对照表
            ' Contains compares whole entries, so str2 must equal an entire stored string, commas
            ' included, to be excluded.
            If ZJlist.Contains(str2) = True Then
                str1 = ""
                str2 = ""
                Return False
            Else
                Return True
            End If
        ElseIf GJZL = "+YLN" Then      '钢名称包含N的对照表
            Return ExtractName_N(name, ZJlist, str1, str2)

        ElseIf GJZL = "+YJ" Then
            Return ExtractName_YJ(name, ZJlist, str1, str2)
        Else


            Return True

        End If
    End Function

    ''' <summary>
    ''' Replaces ZJlist with a new list for the given category. For any other value ZJlist is left
    ''' as passed, and GJZL is never changed even though it is ByRef.
    ''' </summary>
    Public Shared Sub DiamList(ByRef GJZL As String, ByRef ZJlist As List(Of String))
        Select Case GJZL
            Case "S"
                Dim b As New List(Of String)    'Q AQ EQ 开头
                b.Add("Q")
                b.Add("JLQ,JEQ,JJQ,JRQ,Jaaay")
                b.Add("AQAAAAY,JQAAAY")
                b.Add("EQAAAAY,JQBAAY")
                b.Add("DQAAAAY,JQCAAY")
                b.Add("JRR")
                b.Add("GLQ,GEQ,GJQ,GRQ,GaaaY")
                b.Add("JRZ")
                b.Add("JOR")
                b.Add("BLQ,BEQ,BJQ,BRQ")
                b.Add("JJF")
                b.Add("GYQ,GYQAAAY")
                b.Add("HPBQ,HPBQAAAY")
                b.Add("GNQ,GNQAAAY")
                b.Add("GQQ,GQQAAAY")
                b.Add("AQLQ")
                b.Add("AQLQAAAY")
                b.Add("GYREQAAY")
                b.Add("GYHPB,GYHPBQAAY")
                b.Add("GNBQ,GNBQAAAY")
                b.Add("GMEQQ")
                b.Add("GRSQ,GRSQAAAY")
                b.Add("GYQgg0")
                b.Add("HPBQgg0")
                b.Add("GNQgg0")
                b.Add("GQQgg0")
                b.Add("GZPQgg0")
                b.Add("GYRgg0")
                b.Add("JSY")

                ZJlist = b
                Exit Sub
                '以下为-YL钢名称查询
            Case "-YL"
                Dim b As New List(Of String)
                b.Add("JLQ,JEQ,JJQ,JRQ,Jaaay")
                b.Add("JLQL,JEQL,JJQL,JRQL,Jaaay")
                b.Add("AQAAAAY,JQAAAY")
                b.Add("BJJAQNY")
                b.Add("EQAAAAY,JQBAAY")
                b.Add("DQAAAAY,JQCAAY")
                b.Add("JRR")
                b.Add("JLJAQNY")
                b.Add("GLQ,GEQ,GJQ,GRQ,GaaaY")
                b.Add("JEJAQNY")
                b.Add("JRZ")
                b.Add("JLZAQNY")
                b.Add("JOR")
                b.Add("JEZAQNY")
                b.Add("JRZAQNY")
                b.Add("GLQL,GEQL,GJQL,GRQL,GaaaY")
                b.Add("BLQ,BEQ,BJQ,BRQ")

                ZJlist = b
                Exit Sub
                '以下为钢名称中间包含N的钢钾查询
            Case "+YLN"
                Dim b As New List(Of String)
                b.Add("DQAAAAY,JQCAAY")
                b.Add("GLQ,GEQ,GJQ,GRQ,GaaaY")
                b.Add("JOR")
                b.Add("BLQ,BEQ,BJQ,BRQ")
                b.Add("JLQN")
                b.Add("JJF")

                ZJlist = b
                Exit Sub
                '以下为钢名称开头包含+YJ的查询
            Case "+YJ"
                Dim b As New List(Of String)
                b.Add("YLW")
                b.Add("YLWF")
                b.Add("YLWQ")
                b.Add("YLWJ")
                b.Add("YLWJF")
                b.Add("YLWJQ")
                b.Add("YLWR")
                b.Add("YLWRF")
                b.Add("YLWRQ")
                ZJlist = b
                Exit Sub
                '以下为钢+YLS的查询
            Case "+YLS"
                Dim b As New List(Of String)
                b.Add("JLQ,JEQ,JJQ,JRQ,Jaaay")
                b.Add("AQAAAAY,JQAAAY")
                b.Add("EQAAAAY,JQBAAY")
                b.Add("JRR")
                b.Add("GLQ,GEQ,GJQ,GRQ,GaaaY")
                b.Add("JRZ")
                ZJlist = b
                Exit Sub
        End Select

    End Sub

#End Region
End Class
