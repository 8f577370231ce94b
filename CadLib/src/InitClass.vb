' Sets PubModule.ProductName from the area configuration file found under a base path, either the
' executing assembly's directory or one given by the caller. SysConfig.ini in the Sys folder must
' exist with at least two lines, or reading or indexing it throws. ReadAreaConfig fills a
' Collection with key/value pairs, reading through a custom ReadLine. Both share the Shared reader
' sr, so ReadLine only works while ReadAreaConfig has it open. Init then looks up the area-code
' key, falling back to an empty string.
Imports System.IO

Public Class InitClass
    Private Shared sr As StreamReader

    ''' <summary>
    ''' 从程序目录下读取系统初始化文件和区域配置文件，初始化产品名称
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Init()
        Dim sysPath As String
        Dim txt() As String
        Dim col As Collection
        Dim S2, S3 As String

        ' The other overload concatenates sysPath directly, so callers must pass a path already
        ' ending in the separator.
        sysPath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + CADParam.PathSplit
        txt = File.ReadAllLines(sysPath & "Sys\SysConfig.ini")
        S2 = txt(0)
        S3 = txt(1)
        col = New Collection
        ReadAreaConfig(sysPath & CADParam.AreaConfigFile, col)
        S2 = ""
        If col.Contains(IniName.ITMS_AREACODE) Then S2 = col(IniName.ITMS_AREACODE).ToString
        PubModule.ProductName = S2
    End Sub

    Public Sub Init(ByVal sysPath As String)
        Dim txt() As String
        Dim col As Collection
        Dim S2, S3 As String

        txt = File.ReadAllLines(sysPath & "Sys\SysConfig.ini")
        S2 = txt(0)
        S3 = txt(1)
        col = New Collection
        ReadAreaConfig(sysPath & CADParam.AreaConfigFile, col)
        S2 = ""
        If col.Contains(IniName.ITMS_AREACODE) Then S2 = col(IniName.ITMS_AREACODE).ToString
        PubModule.ProductName = S2
    End Sub

    ''' <summary>
    ''' Each line is split on a full-width colon. The first field is the key and the second the
    ''' value; further fields are ignored, and lines without a colon are skipped. A repeated key
    ''' keeps its first value.
    ''' </summary>
    Private Sub ReadAreaConfig(ByVal path As String, ByRef col As Collection)
        Dim TmpStr As String
        Dim Temp() As String

        sr = New StreamReader(path, System.Text.Encoding.Default)
        ' The parameter is ByRef, so the caller receives this new Collection.
        col = New Collection
        Try
        Do
            TmpStr = ReadLine()
            ' In VB, comparing a string to Nothing matches the same cases as "". Reading therefore
            ' stops at end of file or at the first empty line, and lines after it are not read.
            If TmpStr = "" OrElse TmpStr = Nothing Then Exit Do
            Temp = TmpStr.Split("："c)
            If Temp.Length >= 2 Then
                If col.Contains(Temp(0)) Then
                Else
                    col.Add(Temp(1), Temp(0))
                End If
            End If
        Loop While Not sr Is Nothing
        Finally
            ' Closes the shared reader even if parsing throws.
            sr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads one character at a time so CR, LF and CRLF all end a line. It returns Nothing only at
    ''' end of file with no pending text, and "" for an empty line.
    ''' </summary>
    Private Function ReadLine() As String
        Dim intCurChr As Integer    '当前字符的整型表示（返回值）
        Dim sb As New System.Text.StringBuilder() '返回结果
        Do
            intCurChr = sr.Read()    '依次挨个读取字符
            Select Case intCurChr
                Case -1 '已经读完最后一个字符了
                    If sb.Length > 0 Then '还有之前的内容
                        Return sb.ToString()
                    Else '后面没有内容，返回Nothing
                        Return Nothing
                    End If
                Case 13 '遇到回车换行符
                    If sr.Peek() = 10 Then sr.Read() '如果下一个字符是换行符，则顺次读取掉
                    Return sb.ToString()
                Case 10 '遇到换行符（没有出现上面的情况）
                    Return sb.ToString()
                Case Else
                    sb.Append(ChrW(intCurChr))
            End Select
        Loop
    End Function

End Class
