' Builds component type filters from the project's recognition rules, adds the system's configured
' exclusion keys for each category, and reads wall thickness lists from project parameters. Every
' category method goes through GetTypeFilter, which reads keyword parameters for a type key from
' the global project default database. It also records the default table reported back through a
' ByRef argument. Door, window and hole exclusions are regex-escaped before use, and the two
' string getters return a filter's text form.
Imports FenreNexCommon
Imports RenraRio.DB
Imports NetExtension

Public Class FilterClassUtil

    Public Shared Function GetTypeFilter(ByVal Cpttype As String, Optional isGetValue2 As Boolean = True) As FilterClass
        Dim pTypeClass = New FilterClass()
        Dim defaultTable = ""
        ' GetKeywordParameters fills defaultTable by reference, so it must run before
        ' SetDefaultType reads it; each parameter contributes its name and merged value, with
        ' isGetValue2 passed through to GetMergeValue.
        Dim Parameters = m_DbM.ProjectDefaultDb.DefaultRecoRule.GetKeywordParameters(Cpttype, defaultTable)
        For Each param In Parameters
            pTypeClass.Add(param.Parameter.Name, param.GetMergeValue(isGetValue2))
        Next
        pTypeClass.SetDefaultType(defaultTable)
        Return pTypeClass
    End Function
    ''' <summary>
    ''' Same steps as GetTypeFilter, reading rules from the given database rather than the global
    ''' project default.
    ''' </summary>
    Public Shared Function GetTypeFilterBySpecifiedDb(pDdb As ProjectDefaultDb, ByVal Cpttype As String, Optional isGetValue2 As Boolean = True) As FilterClass
        Dim pTypeClass = New FilterClass()
        Dim defaultTable = ""
        Dim Parameters = pDdb.DefaultRecoRule.GetKeywordParameters(Cpttype, defaultTable)
        For Each param In Parameters
            pTypeClass.Add(param.Parameter.Name, param.GetMergeValue(isGetValue2))
        Next
        pTypeClass.SetDefaultType(defaultTable)
        Return pTypeClass
    End Function
    ''' <summary>
    ''' 获取所有梁FB构件
    ''' </summary>
    Public Shared Function GetFBTypeFilter(Optional isGetValue2 As Boolean = True) As FilterClass
        Dim mPTFC = GetTypeFilter(TypeKey.CptTypeFB, isGetValue2)
        mPTFC.AddUserless(m_DbM.SystemDb.UserlessTypeKey.UselessFB)
        Return mPTFC
    End Function
    ''' <summary>
    ''' 获取可能属于梁的构件  
    ''' </summary>
    Public Shared Function GetBeamTypeFilter(Optional isGetValue2 As Boolean = True) As FilterClass
        Dim mPTFC = GetTypeFilter(TypeKey.CptTypeBeam, isGetValue2)
        mPTFC.AddUserless(m_DbM.SystemDb.UserlessTypeKey.UselessBeam)
        Return mPTFC
    End Function
    ''' <summary>
    ''' 获取可能属于柱的构件  
    ''' </summary>
    Public Shared Function GetColumnTypeFilter(Optional isGetValue2 As Boolean = True) As FilterClass
        Dim mPTFC = GetTypeFilter(TypeKey.ObjTypeColumn, isGetValue2)
        mPTFC.AddUserless(m_DbM.SystemDb.UserlessTypeKey.UselessColumn)
        Return mPTFC
    End Function

    ''' <summary>
    ''' 获取可能属于装饰面的直段构件  
    ''' </summary>
    Public Shared Function GetIFTypeFilter(Optional isGetValue2 As Boolean = True) As FilterClass
        Dim mPTFC = GetTypeFilter(TypeKey.ObjTypeIF, isGetValue2)
        mPTFC.AddUserless(m_DbM.SystemDb.UserlessTypeKey.UselessIF)
        Return mPTFC
    End Function

    Public Shared Function GetMCDTypeFilter(Optional isGetValue2 As Boolean = True) As FilterClass
        Dim mPTFC = GetTypeFilter(TypeKey.ObjTypeMCD, isGetValue2)
        ' The exclusion key is escaped so its regex metacharacters match literally.
        Dim UselessDoorWindowHole As String = TransferRegex(m_DbM.SystemDb.UserlessTypeKey.UselessDoorWindowHole)
        mPTFC.AddUserless(UselessDoorWindowHole)
        Return mPTFC
    End Function
    ''' <summary>
    ''' 把IF_gettype里配置的系统识别和type用户转换成正则表达式格式，使其可以过滤掉正则开头结尾的IF体系
    ''' </summary>
    Private Shared Function TransferRegex(sourceString As String) As String
        ' Each character in this set gets a backslash before it, e.g. "a.b*" becomes "a\.b\*";
        ' other characters are copied unchanged.
        Dim hashSet As New HashSet(Of Char) From {"*"c, "\"c, "["c, "]"c, "("c, ")"c, "^"c, "$"c, "+"c, "?"c, "."c, "|"c}
        ' Starts as Nothing, so an empty source returns Nothing rather than an empty string.
        Dim Result As String = Nothing
        For Each charr In sourceString.ToCharArray()
            If hashSet.Contains(charr) Then
                Result &= "\" & charr
            Else
                Result &= charr
            End If
        Next
        Return Result
    End Function
    ''' <summary>
    ''' 一段有限长度的地面向上延长得到的，有厚的墙体
    ''' </summary>
    Public Shared Function GetCoreWallTypeFilter(Optional isGetValue2 As Boolean = True) As FilterClass

        Dim mPTFC = GetTypeFilter(TypeKey.ObjTypeCoreWall, isGetValue2)
        mPTFC.AddUserless(m_DbM.SystemDb.UserlessTypeKey.UselessCoreWall)
        Return mPTFC
    End Function

    Public Shared Function GetBoardTypeFilter(Optional isGetValue2 As Boolean = True) As FilterClass
        Dim mPTFC = GetTypeFilter(TypeKey.ObjTypeBoard, isGetValue2)
        ' Unlike the other categories, the brick wall exclusion is added as a plain keyed entry
        ' under the Gwall type key instead of through AddUserless.
        mPTFC.Add(TypeKey.CptTypeGwall, TypeKey.UselessBrickWall)
        Return mPTFC
    End Function

    Public Shared Function GetBrickWallTypeFilter(Optional isGetValue2 As Boolean = True) As FilterClass
        Dim mPTFC = GetTypeFilter(TypeKey.ObjTypeBrickWall, isGetValue2)
        Dim UselessDoorWindowHole As String = TransferRegex(m_DbM.SystemDb.UserlessTypeKey.UselessDoorWindowHole)
        mPTFC.AddUserless(UselessDoorWindowHole)
        Return mPTFC
    End Function

    ''' <summary>
    ''' 获取设定的核心墙的厚度值
    ''' </summary>
    Public Shared Function GetCoreWallWith() As WidthArray
        Dim thickness As New WidthArray
        ' The parameter is a comma-separated list; non-numeric items are skipped and CInt rounds
        ' decimals to even, e.g. "200,x,250.5" yields 200 and 250.
        Dim sWidth = m_DbM.ProjectDefaultDb.Parameter(BuildParameter.CoreWall_Keyword_Width).AsString()
        If Not String.IsNullOrWhiteSpace(sWidth) Then
            Dim items = sWidth.Split(","c)
            For i = 0 To items.Length - 1
                If IsNumeric(items(i)) Then
                    thickness.Add(CInt(items(i)))
                End If
            Next
        End If
        Return thickness
    End Function
    ''' <summary>
    ''' 获取设定的砌体墙厚度值
    ''' </summary>
    Public Shared Function GetBrickWallWith() As WidthArray
        Dim thickness As New WidthArray
        ' Parsed exactly like the core wall widths, but from the brick wall width parameter.
        Dim sWidth = m_DbM.ProjectDefaultDb.Parameter(BuildParameter.BrickWall_Keyword_Width).AsString()
        If Not String.IsNullOrWhiteSpace(sWidth) Then
            Dim items = sWidth.Split(","c)
            For i = 0 To items.Length - 1
                If IsNumeric(items(i)) Then
                    thickness.Add(CInt(items(i)))
                End If
            Next
        End If
        Return thickness
    End Function

    Public Shared Function GetPoleTypeKey() As String
        ' Both string getters build the full filter with default arguments and return its text
        ' form.
        Return GetColumnTypeFilter().ToString
    End Function

    Public Shared Function GetDLJCTypeKey() As String
        Return GetIFTypeFilter().ToString
    End Function
End Class
