' Sorts strings into named types using regular expressions built from comma-separated pattern
' lists, with a separate set of exclusion patterns that can veto a match. Callers register types
' with Add and exclusions with AddUserless, and can set a fallback with SetDefaultType before
' querying with Contains or GetClassType.
Imports System.Text.RegularExpressions

Public Class FilterClass

    Private mDicSign As Dictionary(Of String, Regex)

    Private mUserlessSignRegex As HashSet(Of Regex)

    Private mDefaultType As String

    Public Sub New()
        mDicSign = New Dictionary(Of String, Regex)
        mUserlessSignRegex = New HashSet(Of Regex)()
    End Sub

    Friend Sub SetDefaultType(defaultType As String)
        mDefaultType = defaultType
    End Sub

    Public Sub AddUserless(inv As String)
        If inv Is Nothing OrElse inv = "" Then
            Exit Sub
        End If
        inv = inv.Trim(","c)
        inv = inv.Replace(",", "|")
        mUserlessSignRegex.Add(New Regex(inv))
    End Sub

    Public Sub Add(pType As String, filter As String)
        If (String.IsNullOrWhiteSpace(filter?.Trim(","c))) Then
            Exit Sub
        End If
        ' A list such as ",a,b," loses its outer commas and becomes the alternation "a|b". Only
        ' the first pattern registered for a type is kept.
        filter = filter.Trim(","c).Replace(",", "|")
        If (mDicSign.ContainsKey(pType)) Then
            Exit Sub
        End If
        mDicSign.Add(pType, New Regex(filter))
    End Sub

    ''' <summary>
    ''' Tests types in dictionary enumeration order, matching the stored pattern text without regard
    ''' to case. On the first type that matches, any matching exclusion makes the result False at
    ''' once, without trying later types and leaving reType unchanged.
    ''' </summary>
    Public Function Contains(value As String, Optional ByRef reType As String = Nothing) As Boolean
        For Each item In mDicSign
            If (Regex.IsMatch(value, item.Value.ToString, RegexOptions.IgnoreCase)) Then
                If (mUserlessSignRegex.Count <> 0) Then
                    For Each itemUserLess In mUserlessSignRegex
                        If (Regex.IsMatch(value, itemUserLess.ToString, RegexOptions.IgnoreCase)) Then
                            Return False
                        End If
                    Next
                End If
                reType = item.Key
                Return True
            End If
        Next
        Return False
    End Function

    Public Function GetClassType(value As String) As String
        ' Seeded with the default, so that when Contains finds no type the ByRef argument keeps it
        ' and the default is returned.
        Dim retTpye = mDefaultType
        Contains(value, retTpye)
        Return retTpye
    End Function


    Public Function ToTypeArray() As String()
        Return mDicSign.Keys.ToArray
    End Function

    Public Overrides Function ToString() As String
        ' Stays Nothing when no type is registered. Otherwise the patterns "a|b" and "c" give
        ' "a,b,c".
        Dim strRet As String = Nothing
        For Each item In mDicSign
            Dim curStr As String = item.Value.ToString
            curStr = curStr.Replace("|"c, ","c)
            If (strRet Is Nothing) Then
                strRet = curStr
            Else
                strRet = strRet & "," & curStr
            End If
        Next
        Return strRet
    End Function

End Class
