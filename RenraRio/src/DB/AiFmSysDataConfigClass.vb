' Holds the system configuration that is loaded from and saved to XML, and turns free-text floor
' descriptions from drawings into comma-separated floor numbers. ChangeStrFloor and
' ChangeStrFloorAndExSign pass text to GetFloors, which converts Chinese numerals with
' ChangeChineseNum, removes one recognised phrase pattern and then hands off to FuncGetBGFloor or
' FuncGetPTFloor. FuncGetBGFloor maps elevations in metres to floors, while FuncGetPTFloor splits
' the text and reads each piece with OrdinaryMatch. DeleZeroAndSamefloor then drops floor 0,
' applies parity and rejects duplicates. Floor lookups go through m_DbM.FloorManager, and a ByRef
' signFalse status (1 for an out-of-range floor, 2 for unrecognised text) is passed down the
' chain. DeSerialize builds an instance from a file and Serialize writes one back.
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Xml.Serialization
Imports BelneVia

Namespace DB
    ''' <summary>
    ''' 配置XML数据实体
    ''' </summary>
    <XmlRoot(ElementName:="AiFmSysDataConfig")>
    Partial Public Class AiFmSysDataConfig
        Inherits AiFmXmlSerialize


        ''' <summary>
        ''' Only UserlessTypeKey and SystemConfig are created here. Every other section stays
        ''' Nothing until deserialization sets it from a matching XML element, so methods that read
        ''' ComponentTypeMatchKeyWord or LayerManage need a deserialized instance.
        ''' </summary>
        Public Sub New()
            Me.UserlessTypeKey = New UserlessTypeKey
            Me.SystemConfig = New SystemConfig
        End Sub

        ''' <summary>
        ''' 获取配筋
        ''' </summary>
        ''' <param name="typeName"></param>
        ''' <returns></returns>
        Public Function GetRebarMatchItem(ByVal typeName As String) As RebarRegexClass
            ' The condition is true exactly for "板配筋", "多板配筋" and "条板配筋", and all three are looked
            ' up under "板负筋". "桩配筋" is looked up as "桩筋", and any other name passes through
            ' unchanged.
            If Not (typeName <> "板配筋" AndAlso typeName <> "多板配筋") OrElse typeName = "条板配筋" Then
                typeName = "板负筋"
            ElseIf typeName = "桩配筋" Then
                typeName = "桩筋"
            End If

            ' The returned element's Value and Explain attributes fill the result.
            ' XmlElement.GetAttribute gives an empty string for an attribute that is not present.
            Dim hRateItem As Xml.XmlElement = RegexLib.RegexClass.GeVerifyValue(typeName)
            Dim rebar = New RebarRegexClass()
            ' When no element is found, the caller still gets an object whose fields keep their
            ' empty defaults, so callers test Value rather than Nothing.
            If hRateItem IsNot Nothing Then
                rebar.Value = hRateItem.GetAttribute("Value")
                rebar.Explain = hRateItem.GetAttribute("Explain")
            End If
            Return rebar
        End Function

#Region "基础"
        ''' <summary>
        ''' 功能提示
        ''' </summary>
        <XmlElement(GetType(FunctionTip), DataType:="", ElementName:="FunctionTip")>
        Public Property FunctionTip As FunctionTip
        ''' <summary>
        ''' 功能热键
        ''' </summary>
        <XmlElement(GetType(FunctionHotKey), DataType:="", ElementName:="FunctionHotKey")>
        Public Property FunctionHotKey As FunctionHotKey
        ''' <summary>
        ''' 表格识别关键字配置
        ''' </summary>
        <XmlElement(GetType(TableMatchKeyWord), DataType:="", ElementName:="TableMatchKeyWord")>
        Public Property TableMatchKeyWord As TableMatchKeyWord
        ''' <summary>
        ''' 构件类型关键字匹配
        ''' </summary>
        <XmlElement(GetType(ComponentTypeMatchKeyWord), DataType:="", ElementName:="ComponentTypeMatchKeyWord")>
        Public Property ComponentTypeMatchKeyWord As ComponentTypeMatchKeyWord
        ''' <summary>
        ''' 图名识别
        ''' </summary>
        <XmlElement(GetType(TuMingMatchKeyWord), DataType:="", ElementName:="TuMingMatchKeyWord")>
        Public Property TuMingMatchKeyWord As TuMingMatchKeyWord
        '楼层别名
        <XmlElement(GetType(NumKeyWord), DataType:="", ElementName:="NumKeyWord")>
        Public Property LayerManage As NumKeyWord
        '无用组合

        <XmlElement(GetType(UserlessTypeKey), DataType:="", ElementName:="UserlessTypeKey")>
        Public Property UserlessTypeKey As UserlessTypeKey

        '全局系统设置
        <XmlElement(GetType(SystemConfig), DataType:="", ElementName:="SystemConfig")>
        Public Property SystemConfig As SystemConfig
        '构件类型
        <XmlElement(GetType(ComponentType), DataType:="", ElementName:="ComponentType")>
        Public Property ComponentType As ComponentType
        '钢筋替换表
        <XmlElement(GetType(RebarStringChange), DataType:="", ElementName:="RebarStringChange")>
        Public Property RebarStringChange As RebarStringChange
        '构件显隐配置文件
        <XmlElement(GetType(ComponentVisibleByType), DataType:="", ElementName:="ComponentVisibleByType")>
        Public Property ComponentVisibleByType As ComponentVisibleByType
        <XmlElement(GetType(GjColor), DataType:="", ElementName:="GjColor")>
        Public Property GjColor As GjColor
        ''' <summary>
        ''' Result type of GetRebarMatchItem. Both fields default to an empty string, so an
        ''' unmatched lookup still yields readable values.
        ''' </summary>
        Public Class RebarRegexClass
            Public Value As String = ""
            Public Explain As String = ""
        End Class

#End Region

        ''' <summary>
        ''' Builds a comma-separated list from the Name of every ComponentTypeMatchKeyWord.ListType
        ''' entry whose Regex is reported present by RegexClass.IsContain2 and whose UnRegex is
        ''' empty or not present. For example, take entries A and B whose Regex both match, where
        ''' B's UnRegex also matches: the value is "A". The key of the returned pair is an empty
        ''' string, and only the value carries a result.
        ''' </summary>
        Public Function GetFloorAndTypeByName(ByVal drawingName As String) As KeyValuePair(Of String, String)
            Dim strType = ""
            For Each item In Me.ComponentTypeMatchKeyWord.ListType
                If RegexClass.IsContain2(drawingName, item.Regex) Then
                    If item.UnRegex = "" OrElse Not RegexClass.IsContain2(drawingName, item.UnRegex) Then
                        strType &= "," & item.Name
                    End If
                End If
            Next
            Dim strFloor = 1.ToString()
            If strType <> "" Then
                ' Each name is added with a leading comma, so Mid from position 2 drops the first
                ' one. With no match the value stays empty.
                strType = Mid(strType, 2)
            End If
            Dim floorKey As String = ""
            Return New KeyValuePair(Of String, String)(floorKey, strType)
        End Function

#Region "层位换算"
        ''' <summary>
        ''' 层位换算（bool==true为楼层表，false为构件）
        ''' </summary>
        ''' <param name="strFloor"></param>
        ''' <returns></returns>
        Public Function ChangeStrFloor(ByVal strFloor As String, ByVal reduce As Boolean) As String
            Dim signFalse As Integer = 0       '1为实体层位号是否超出范围，2为正则，3为楼层ID是否符合范围
            Dim paritySign As Integer = 0      '奇偶标识
            If strFloor IsNot Nothing OrElse strFloor <> "" Then
                ' The full-width markers （奇数） and （偶数） become paritySign 1 or 2. They are read
                ' before GetFloors rewrites the text, and DeleZeroAndSamefloor later keeps only
                ' the odd or even floors accordingly.
                If strFloor.Contains("（奇数）") Then
                    paritySign = 1
                ElseIf strFloor.Contains("（偶数）") Then
                    paritySign = 2
                End If
                ' GetFloors runs with isTable False. The status it writes into the local signFalse
                ' is discarded here; ChangeStrFloorAndExSign is the variant that passes it back.
                strFloor = GetFloors(strFloor, reduce, False, signFalse)
            End If
            ' Runs even when no conversion happened. It returns "" for empty input, drops "0"
            ' entries, and returns "" if any floor repeats.
            strFloor = DeleZeroAndSamefloor(strFloor, paritySign, reduce)
            Return strFloor
        End Function

        ''' <summary>
        ''' Turns a comma-separated list of floor IDs into the floors' NumDisplay values, in the
        ''' same order. When floorStr contains 结构 or 核心筒 and there is more than one ID, the last ID
        ''' is dropped first, so "7,8,9" becomes "7,8". pFloorId must not be Nothing, since it is
        ''' split in every case.
        ''' </summary>
        Public Function ChangeFloorIdToNum(ByVal floorStr As String, pFloorId As String) As String


            If floorStr.Contains("结构") OrElse floorStr.Contains("核心筒") Then
                If pFloorId IsNot Nothing AndAlso pFloorId <> "" Then
                    Dim aryLayerId As String() = pFloorId.Split(CChar(","))
                    If aryLayerId.Count() > 1 Then
                        pFloorId = ""
                        For i = 0 To aryLayerId.Count() - 2
                            If aryLayerId(i) = "" Then Continue For
                            pFloorId &= "," & aryLayerId(i)
                        Next
                        pFloorId = Mid(pFloorId, 2)
                    End If
                End If
            End If
            Dim LayerNumString As String = ""
            Dim LayerIdgroup As String() = pFloorId.Split(CChar(","))
            If LayerIdgroup IsNot Nothing AndAlso LayerIdgroup.Count() > 0 Then
                For i = 0 To LayerIdgroup.Length - 1
                    If LayerIdgroup(i) = "" Then Continue For
                    ' Entries that already contain ^ are copied unchanged instead of being looked
                    ' up. Other entries must convert with CInt, and GetFloorLevelByFloorId must
                    ' return a floor for NumDisplay to be read.
                    If LayerIdgroup(i).Contains("^") Then
                        LayerNumString &= "," & LayerIdgroup(i)
                    Else
                        Dim floor = m_DbM.FloorManager.GetFloorLevelByFloorId(CInt(LayerIdgroup(i)))
                        LayerNumString &= "," & floor.NumDisplay
                    End If
                Next
                ' Drops the leading comma. If every entry was empty the result is "".
                LayerNumString = Mid(LayerNumString, 2)
                Return LayerNumString
            Else
                Return LayerNumString
            End If
        End Function

        ''' <summary>
        ''' 层位换算
        ''' </summary>
        ''' <param name="strFloor">需要转换的层位</param>
        ''' <returns>实体层位，string方式返回</returns>
        Public Function ChangeStrFloorAndExSign(ByVal strFloor As String, ByVal reduce As Boolean, ByVal isTable As Boolean, ByRef signFalse As Integer) As String
            ' Works like ChangeStrFloor, but passes isTable through, hands the status back in
            ' signFalse, ignores parity markers and treats foundation text separately. signFalse
            ' is never reset here, so a nonzero value passed in survives and, in the foundation
            ' branch, clears the result.
            If strFloor IsNot Nothing OrElse strFloor <> "" Then
                ' Text naming 基础, 桩承台 or 筏板 skips number parsing and keeps only the first such
                ' keyword. For example, "地下室筏板" becomes "筏板" and passes the checks below as a
                ' plain entry.
                If Not Regex.IsMatch(strFloor, "(基础|桩承台|筏板)") Then
                    strFloor = GetFloors(strFloor, reduce, isTable, signFalse)
                Else
                    Dim mats As Match = Regex.Match(strFloor, "(基础|桩承台|筏板)")
                    If mats.Success Then
                        strFloor = mats.Value
                    Else
                        signFalse = 2
                    End If

                    ' The keyword has no comma, so the list holds one entry here. An entry with ^
                    ' is turned into a floor ID by its display number; a result of 0 means unknown
                    ' and is skipped. The part before ^ must convert with CInt for the range check
                    ' against BottomFloor and TopSecondFloor.
                    Dim sameStr = strFloor.Split(CChar(","))
                    strFloor = ""
                    For i = 0 To sameStr.Length - 1
                        If sameStr(i).Contains("^") Then
                            Dim isLayerId As Integer = m_DbM.FloorManager.GetFloorIdByDisplayNum(sameStr(i))
                            If (isLayerId = 0) Then
                                Continue For
                            End If
                            strFloor &= "," & isLayerId
                            Dim strSameStr = sameStr(i).Split(CChar("^"))
                            If CInt(strSameStr(0)) < m_DbM.FloorManager.BottomFloor.Num OrElse CInt(strSameStr(0)) > m_DbM.FloorManager.TopSecondFloor.Num Then
                                signFalse = 1
                            End If
                        Else
                            strFloor &= "," & sameStr(i)
                            Dim floorNum As Integer
                            ' A non-numeric entry, such as the keyword, fails TryParse and is kept
                            ' without a range check. A numeric entry outside BottomFloor.Num to
                            ' TopSecondFloor.Num sets signFalse to 1.
                            If Integer.TryParse(sameStr(i), floorNum) AndAlso (floorNum < m_DbM.FloorManager.BottomFloor.Num OrElse floorNum > m_DbM.FloorManager.TopSecondFloor.Num) Then
                                signFalse = 1
                            End If
                        End If
                    Next
                    ' Any nonzero signFalse converts to True, so a range failure discards the
                    ' whole list instead of returning part of it.
                    If signFalse Then
                        strFloor = ""
                    Else
                        If strFloor <> "" Then
                            strFloor = Mid(strFloor, 2)
                        End If
                    End If
                End If
            End If
            ' Parity Nothing becomes 0, so only the zero removal and the duplicate check apply.
            strFloor = DeleZeroAndSamefloor(strFloor, Nothing, reduce)
            Return strFloor
        End Function

        ''' <summary>
        ''' 层位汉字数字转化为阿拉伯数字
        ''' </summary>
        ''' <param name="strFloor">算前层位</param>
        ''' <returns>（0，2）（0包括地下，多个）算后  </returns>
        Public Function GetFloors(ByVal strFloor As String, ByVal reduce As Boolean, ByVal isTable As Boolean, ByRef signFalse As Integer) As String
            Dim strFloors As String = ""
            '1更正层位（1）中文数字转阿拉伯数字
            strFloor = ChangeChineseNum(strFloor)
            '2删除常用词义避免误解
            If Regex.IsMatch(strFloor, "((地上)(\s?)(.+)?)?(裙楼)(\s?)(.+)?((夹层|层))") Then
                strFloor = Regex.Replace(strFloor, "((地上)(\s?)(.+)?)?(裙楼)(\s?)(.+)?((夹层|层))", "")
            ElseIf Regex.IsMatch(strFloor, "(((地上)(\s*)(.+)?)?((地下室|地下|基础)(\s*)(.+)?)?)?((地上)(\s?)(\S+)?)(，|、|和|及|與|。|;|、)((地上)(\s?)(.+)?)?((综合管沟|板负筋|电梯集水坑|垃圾仓|基础梁|集水坑|设备基础|电梯井坑|电梯顶层|客梯井|消防梯井|电梯井|消火栓梯井|消防梯|消火栓梯|消火栓梯步|消防梯步|消火栓梯集水坑|消防梯集水坑))") Then
                strFloor = Regex.Replace(strFloor, "(((地上)(\s*)(.+)?)?((地下室|地下|基础)(\s*)(.+)?)?)?((地上)(\s?)(\S+)?)(，|、|和|及|與|。|;|、)((地上)(\s?)(.+)?)?((综合管沟|板负筋|电梯集水坑|垃圾仓|基础梁|集水坑|设备基础|电梯井坑|电梯顶层|客梯井|消防梯井|电梯井|消火栓梯井|消防梯|消火栓梯|消火栓梯步|消防梯步|消火栓梯集水坑|消防梯集水坑))", "")
            ElseIf Regex.IsMatch(strFloor, "((地上)(\s?)(\S+)?)(，|、|和|及|與|。|;|、)((地上)(\s?)(.+)?)?((综合管沟|板负筋|电梯集水坑|垃圾仓|基础梁|集水坑|设备基础|电梯井坑|电梯顶层|客梯井|消防梯井|消火栓梯井|消火栓梯|消火栓梯步|消火栓梯顶|消火栓梯集水坑|消防梯|消防梯步|消防梯顶|消防梯集水坑))") Then
                strFloor = Regex.Replace(strFloor, "((地上)(\s?)(\S+)?)(，|、|和|及|與|。|;|、)((地上)(\s?)(.+)?)?((综合管沟|板负筋|电梯集水坑|垃圾仓|基础梁|集水坑|设备基础|电梯井坑|电梯顶层|客梯井|消防梯井|消火栓梯井|消火栓梯|消火栓梯步|消火栓梯顶|消火栓梯集水坑|消防梯|消防梯步|消防梯顶|消防梯集水坑))", "")
            ElseIf Regex.IsMatch(strFloor, "((地上)(\s?)(.+)?)?((裙楼|平台)(\s?)\S?)?((夹层|屋顶层|层|)部?分?)(，|、|和|及|与|。|;|、)(.+)?((综合管沟|板负筋|电梯集水坑|垃圾仓|基础梁|集水坑|设备基础|电梯井坑|电梯顶层|客梯井|消防梯井|消火栓梯井|消火栓梯|消火栓梯步|消火栓梯顶|消火栓梯集水坑|消防梯|消防梯步|消防梯顶|消防梯集水坑))") Then
                strFloor = Regex.Replace(strFloor, "((地上)(\s?)(.+)?)?((裙楼|平台)(\s?)\S?)?((夹层|屋顶层|层|)部?分?)(，|、|和|及|与|。|;|、)(.+)?((综合管沟|板负筋|电梯集水坑|垃圾仓|基础梁|集水坑|设备基础|电梯井坑|电梯顶层|客梯井|消防梯井|消火栓梯井|消火栓梯|消火栓梯步|消火栓梯顶|消火栓梯集水坑|消防梯|消防梯步|消防梯顶|消防梯集水坑))", "")
            ElseIf Regex.IsMatch(strFloor, "(.+)?(主楼|塔楼|核心筒)(.+)?(核心筒|塔楼|主楼|)!?(\s)?部?分??层?(\s)?(，|、|和|及|与|。|;|、)(.+)?((综合管沟|板负筋|电梯集水坑|垃圾仓|基础梁|集水坑|设备基础|电梯井坑|电梯顶层|客梯井|消防梯井|消火栓梯井|消火栓梯|消火栓梯步|消火栓梯顶|消火栓梯集水坑|消防梯|消防梯步|消防梯顶|消防梯集水坑))") Then
                strFloor = Regex.Replace(strFloor, "(.+)?(主楼|塔楼|核心筒)(.+)?(核心筒|塔楼|主楼|)!?(\s)?部?分??层?(\s)?(，|、|和|及|与|。|;|、)(.+)?((综合管沟|板负筋|电梯集水坑|垃圾仓|基础梁|集水坑|设备基础|电梯井坑|电梯顶层|客梯井|消防梯井|消火栓梯井|消火栓梯|消火栓梯步|消火栓梯顶|消火栓梯集水坑|消防梯|消防梯步|消防梯顶|消防梯集水坑))", "")
            ElseIf Regex.IsMatch(strFloor, "(.+)?(主楼|塔楼|核心筒)(.+)?(核心筒|塔楼|主楼|)(\s?)!?部?分的?(\s)?(基础|主楼|塔楼|核心筒|裙楼|平台|基础梁|设备基础)?(\s)?(，|、|和|及|与|。|;|、)(.+)?((综合管沟|板负筋|电梯集水坑|垃圾仓|基础梁|集水坑|设备基础|电梯井坑|电梯顶层|客梯井|消防梯井|消火栓梯井|消火栓梯|消火栓梯步|消火栓梯顶|消火栓梯集水坑|消防梯|消防梯步|消防梯顶|消防梯集水坑))") Then
                strFloor = Regex.Replace(strFloor, "(.+)?(主楼|塔楼|核心筒)(.+)?(核心筒|塔楼|主楼|)(\s?)!?部?分的?(\s)?(基础|主楼|塔楼|核心筒|裙楼|平台|基础梁|设备基础)?(\s)?(，|、|和|及|与|。|;|、)(.+)?((综合管沟|板负筋|电梯集水坑|垃圾仓|基础梁|集水坑|设备基础|电梯井坑|电梯顶层|客梯井|消防梯井|消火栓梯井|消火栓梯|消火栓梯步|消火栓梯顶|消火栓梯集水坑|消防梯|消防梯步|消防梯顶|消防梯集水坑))", "")
            ElseIf Regex.IsMatch(strFloor, "((地上)(\s*)(.+)?)?((地下室|地下|基础)(\s*)(.+)?)?((地上)(\s?)(.+)?)?((屋顶|顶层)(\s*)(.+)?)?(，|、|和|及|与|。|;|、)?(.+)?((综合管沟|板负筋|电梯集水坑|垃圾仓|基础梁|集水坑|设备基础|电梯井坑|电梯顶层|客梯井|消防梯井|消火栓梯井|消火栓梯|消火栓梯步|消火栓梯顶|消火栓梯集水坑|消防梯|消防梯步|消防梯顶|消防梯集水坑))") Then
                strFloor = Regex.Replace(strFloor, "((地上)(\s*)(.+)?)?((地下室|地下|基础)(\s*)(.+)?)?((地上)(\s?)(.+)?)?((屋顶|顶层)(\s*)(.+)?)?(，|、|和|及|与|。|;|、)?(.+)?((综合管沟|板负筋|电梯集水坑|垃圾仓|基础梁|集水坑|设备基础|电梯井坑|电梯顶层|客梯井|消防梯井|消火栓梯井|消火栓梯|消火栓梯步|消火栓梯顶|消火栓梯集水坑|消防梯|消防梯步|消防梯顶|消防梯集水坑))", "")
            ElseIf Regex.IsMatch(strFloor, "((地上)(\s*)(.+)?)?((地下室|地下|基础)(\s*)(.+)?)?((地上)(\s?)(.+)?)?((屋顶|顶层)(\s*)(.+)?)?(，|、|和|及|与|。|;|、)(.+)?((综合管沟|板负筋|电梯集水坑|垃圾仓|基础梁|集水坑|设备基础|电梯井坑|电梯顶层|客梯井|消防梯井|消火栓梯井|消火栓梯|消火栓梯步|消火栓梯顶|消火栓梯集水坑|消防梯|消防梯步|消防梯顶|消防梯集水坑))") Then
                strFloor = Regex.Replace(strFloor, "((地上)(\s*)(.+)?)?((地下室|地下|基础)(\s*)(.+)?)?((地上)(\s?)(.+)?)?((屋顶|顶层)(\s*)(.+)?)?(，|、|和|及|与|。|;|、)(.+)?((综合管沟|板负筋|电梯集水坑|垃圾仓|基础梁|集水坑|设备基础|电梯井坑|电梯顶层|客梯井|消防梯井|消火栓梯井|消火栓梯|消火栓梯步|消火栓梯顶|消火栓梯集水坑|消防梯|消防梯步|消防梯顶|消防梯集水坑))", "")
            End If

            ' Text naming a tower, core tube, main building or ATR楼 together with 机房层 is resolved
            ' by elevation in FuncGetBGFloor. All other text goes to FuncGetPTFloor. isAdd is 1
            ' unless reduce is True and, for FuncGetPTFloor, isTable is False. Passing Nothing to
            ' the Integer parameter gives 0.
            If Regex.IsMatch(strFloor, "(塔楼|核心筒|主楼|ATR楼)(.+)?(机房层)") Then
                If Not reduce Then
                    strFloors = FuncGetBGFloor(strFloor, 1, signFalse)
                Else
                    strFloors = FuncGetBGFloor(strFloor, Nothing, signFalse)
                End If
            Else
                If isTable Then
                    strFloors = FuncGetPTFloor(strFloor, 1, signFalse)
                Else
                    If Not reduce Then
                        strFloors = FuncGetPTFloor(strFloor, 1, signFalse)
                    Else
                        strFloors = FuncGetPTFloor(strFloor, Nothing, signFalse)
                    End If

                End If
            End If
            Return strFloors
        End Function

        ''' <summary>
        ''' 变更层的算法
        ''' </summary>
        ''' <param name="strFloor"> 变更层</param>
        ''' <param name="isAdd">向上加一层/不加</param>
        ''' <returns></returns>
        Private Function FuncGetBGFloor(ByVal strFloor As String, ByVal isAdd As Integer, ByRef signFalse As Integer) As String
            ' Resolves elevations in metres to floor numbers using DisPlayFloorList, whose entries
            ' carry Level, TopLevel and Num. Each fallback pattern is tried only when the one
            ' before it failed. The first group yields a range from the bottom floor upward, the
            ' second a range up to TopSecondFloor, and the third a range between two elevations.
            ' Floor 0 is never added, a failed floor lookup sets signFalse to 1, and text in no
            ' recognised form sets it to 2.
            Dim listLayer = m_DbM.FloorManager.DisPlayFloorList
            Dim strFloors As String = ""
            Dim DisPlayNum As New List(Of Integer)      '将层位号放在该列表中
            Dim result As Match = Regex.Match(strFloor, "(.+)(塔楼|核心筒|主楼|ATR楼)(.+)?((（(?<layerBegin>[-]?[0-9]+.?([0-9]+)?)~(?<layerEnd>[-]?[0-9]+.?([0-9]+)?)m?\)?))(层)")
            If Not result.Success Then
                result = Regex.Match(strFloor, "(.+)?((塔楼|核心筒|主楼|ATR楼)([^0-9]+))(（(?<layerBegin>[-]?[0-9]+.?([0-9]+)?)~(?<layerEnd>[-]?[0-9]+.?([0-9]+)?)m?\)?)([^0-9]+))")     '塔楼层（210~330m）= 塔楼210~330m
            End If
            If Not result.Success Then
                result = Regex.Match(strFloor, "((塔楼|核心筒|主楼|ATR楼)(.+)?)((（(?<layerBegin>[-]?[0-9]+.?([0-9]+)?)~(?<layerEnd>[-]?[0-9]+.?([0-9]+)?)m?\)?))")    '塔楼210~330m
            End If
            If Not result.Success Then
                result = Regex.Match(strFloor, "((塔楼|核心筒|主楼|ATR楼)(.+)?)(（((-|～)?[0-9]+层?-((-|～)?([0-9]+))层?)|((-|～)?[0-9]+-((-|～)?([0-9]+))层?)）)")    '塔楼层（13-15）
            End If

            If result.Success Then
                Dim beginNum = 0
                For Each keepValue In listLayer
                    ' A floor holds an elevation when the elevation is above its Level and at most
                    ' TopLevel + 0.1. A value exactly on a floor's Level therefore belongs to the
                    ' floor below, and a value up to 0.1 over TopLevel still counts. The first
                    ' such floor in list order wins.
                    If CDbl(result.Groups("layerEnd").Value) > keepValue.Level AndAlso CDbl(result.Groups("layerEnd").Value) <= keepValue.TopLevel + 0.1 Then
                        beginNum = keepValue.Num
                        Exit For
                    End If
                Next
                ' The range runs from the bottom floor up to the floor holding the upper
                ' elevation. With BottomFloor.Num -2 and a layerEnd of 12.0 inside floor 3 (Level
                ' 9.0, TopLevel 12.0), the numbers are -2, -1, 1, 2, 3. If the found floor lies
                ' below the bottom floor, the loop adds nothing.
                Dim endNum As Integer = m_DbM.FloorManager.BottomFloor.Num
                If endNum = 0 OrElse beginNum = 0 Then signFalse = 1
                If beginNum <> 0 Then
                    For i = endNum To beginNum
                        If i = 0 Then Continue For
                        DisPlayNum.Add(i)
                    Next
                End If
            Else
                ' Without a tower keyword, the text is searched for a starting elevation, either
                ' in a （a~b m…） range or as a lone （a m设备层） style value. Only layerBegin is used
                ' below.
                result = Regex.Match(strFloor, "((（)(?<layerBegin>[-]?[0-9]+.?([0-9]+)?)~(?<layerEnd>[-]?[0-9]+.?([0-9]+)?)(m则)?(）机房层?\)?)")
                If Not result.Success Then
                    result = Regex.Match(strFloor, "((（)(?<layerBegin>[-]?[0-9]+.?([0-9]+)?)~(?<layerEnd>[-]?[0-9]+.?([0-9]+)?)(m的|m至)的?(层位置)?(.+)?\)?)")
                End If
                If Not result.Success Then
                    result = Regex.Match(strFloor, "((（|\s)((标高)?)(?<layerBegin>[-]?[0-9]+.?([0-9]+)?)~((标高)?)(?<layerEnd>[-]?[0-9]+.?([0-9]+)?)(m的?|m以下到屋顶层至|m以下到屋顶)?(的?(范围|层)?|以下)\)?)")
                End If
                If Not result.Success Then
                    result = Regex.Match(strFloor, "((（)(?<layerBegin>[0-9]+.?([0-9]+)?)m设备层?\)?)")
                End If
                If Not result.Success Then
                    result = Regex.Match(strFloor, "((（|\s)(标高)?(?<layerBegin>[0-9]+.?([0-9]+)?)m的?(设备层|换热站层)?\)?)")
                End If
                If result.Success Then
                    Dim beginNum = 0
                    For Each keepValue In listLayer
                        If CDbl(result.Groups("layerBegin").Value) > keepValue.Level AndAlso CDbl(result.Groups("layerBegin").Value) <= keepValue.TopLevel + 0.1 Then
                            beginNum = keepValue.Num
                            Exit For
                        End If
                    Next

                    Dim endNum As Integer = m_DbM.FloorManager.TopSecondFloor.Num
                    If endNum = 0 OrElse beginNum = 0 Then
                        signFalse = 1
                    End If
                    If beginNum <> 0 Then
                        ' When isAdd is 1 the range starts one floor above the floor holding the
                        ' elevation. A layerBegin of 45.0 inside floor 15, with TopSecondFloor.Num
                        ' 30, gives 16 to 30; with isAdd 0 it gives 15 to 30.
                        For i = beginNum + isAdd To endNum
                            If i = 0 Then Continue For
                            DisPlayNum.Add(i)
                        Next
                    End If
                Else
                    ' Handles tower text with a （a-b层） range. Both numbers are still compared
                    ' against Level and TopLevel, so they are resolved as elevations rather than
                    ' taken as floor numbers.
                    result = Regex.Match(strFloor, "(塔楼|主楼|核心筒|ATR楼)([^0-9|（]+)(（(?<layerBegin>[0-9]+)[-~～](?<layerEnd>[0-9]+))层）")    '塔酒店层（13-15）
                    If result.Success Then
                        Dim beginNum = 0
                        Dim bFloorContainLayer As Boolean = False
                        ' When the start equals the first listed floor's Level exactly, that floor
                        ' starts the range and isAdd is not applied. The strict comparison below
                        ' would otherwise skip it. In all other cases the containing floor is
                        ' found and isAdd shifts the start upward.
                        If listLayer(0).Level = CDbl(result.Groups("layerBegin").Value) Then
                            beginNum = listLayer(0).Num
                            bFloorContainLayer = True
                        End If

                        If Not bFloorContainLayer Then
                            For Each keepValue In listLayer

                                If CDbl(result.Groups("layerBegin").Value) > keepValue.Level AndAlso CDbl(result.Groups("layerBegin").Value) <= keepValue.TopLevel + 0.1 Then
                                    beginNum = keepValue.Num
                                    Exit For
                                End If
                            Next
                        End If

                        Dim endNum = 0
                        For Each keepValue In listLayer

                            If CDbl(result.Groups("layerEnd").Value) > keepValue.Level AndAlso CDbl(result.Groups("layerEnd").Value) <= keepValue.TopLevel + 0.1 Then
                                endNum = keepValue.Num
                                Exit For
                            End If
                        Next
                        If endNum = 0 OrElse beginNum = 0 Then signFalse = 1
                        If endNum <> 0 AndAlso beginNum <> 0 Then
                            If bFloorContainLayer = True Then
                                For i = beginNum To endNum
                                    If i = 0 Then Continue For
                                    DisPlayNum.Add(i)
                                Next

                            Else
                                For i = beginNum + isAdd To endNum
                                    If i = 0 Then Continue For
                                    DisPlayNum.Add(i)
                                Next
                            End If
                        End If
                    Else
                        ' Fallback for plain lists. Only the first separator found among the ASCII
                        ' comma, the full-width comma and 、 is used to split. A piece that is
                        ' exactly one of the tower keywords sets bMatchCS, an empty DisPlayNum
                        ' then gives signFalse 1, and if no piece matches at all signFalse becomes
                        ' 2.
                        Dim subData() As String
                        If strFloor.Contains(",") Then
                            subData = strFloor.Split(CChar(","))
                        ElseIf strFloor.Contains("，") Then
                            subData = strFloor.Split(CChar("，"))
                        ElseIf strFloor.Contains("、") Then
                            subData = strFloor.Split(CChar("、"))
                        Else
                            ReDim subData(0)
                            subData(0) = strFloor
                        End If
                        Dim bMatchCS As Boolean = False
                        For i = 0 To subData.Length - 1
                            result = Regex.Match(subData(i), "^(塔楼|主楼|核心筒|ATR楼)$")
                            If result.Success Then
                                bMatchCS = True
                                For Each keepValue In listLayer

                                    If CDbl(result.Groups("layerBegin").Value) > keepValue.Level AndAlso CDbl(result.Groups("layerBegin").Value) <= keepValue.TopLevel + 0.1 Then
                                        DisPlayNum.Add(keepValue.Num)
                                        Exit For
                                    End If
                                Next
                                If DisPlayNum.Count = 0 Then
                                    signFalse = 1
                                End If
                            End If
                        Next
                        If Not bMatchCS Then signFalse = 2
                    End If

                End If
            End If

            ' Numbers are joined with commas in the order they were added. An empty list returns
            ' "".
            If DisPlayNum.Count > 0 Then
                For Each num In DisPlayNum
                    strFloors &= "," & num
                Next
                strFloors = Mid(strFloors, 2)
            End If
            Return strFloors
        End Function

        ''' <summary>
        '''  普通层的算法
        ''' </summary>
        ''' <param name="strFloor">普通层</param>
        ''' <param name="isAdd">向上加一层/不加</param>
        ''' <returns></returns>
        Private Function FuncGetPTFloor(ByVal strFloor As String, ByVal isAdd As Integer, ByRef signFalse As Integer) As String
            ' Parses ordinary floor-number text. It first rewrites open-ended phrases into plain
            ' floor references using the first and last keys of GetDicFloor, then splits the text
            ' and reads each piece with OrdinaryMatch. Every number found is checked against the
            ' floor table. The list is then shifted down by one unless isAdd is nonzero or the
            ' text names a standard floor.
            Dim DircFloor = m_DbM.FloorManager.GetDicFloor()        '获取字典
            Dim bIsContain As Boolean = False
            ' Recorded before the rewrites below, which can change the text, and used later to
            ' skip the downward shift.
            If strFloor.Contains("标准层") Or strFloor.Contains("通用层") Then
                bIsContain = True       '如果包含标准层
            End If
            ' Tower 机房层 phrases are removed so that only floor-number wording is left for the
            ' patterns below.
            strFloor = Regex.Replace(strFloor, "(塔楼|核心筒|主楼|ATR楼)(.+)?(机房层)", "")
            ' Phrases meaning "this floor and above" are reduced to the floor alone, so "5层及以上"
            ' becomes "5层". The third pattern handles only 层及以上 and 层到. Only the suffix is
            ' rewritten, so no floors above the named one are added here.
            If Regex.IsMatch(strFloor, "(((地上)(\s?)(\S+)?)?(老)?(有)?(七|8)(.+)?((层及以上)|(层以上)|(层到)\s?(阁楼|庑殿|塔楼|歇山|道楼)?))") Then
                strFloor = Regex.Replace(strFloor, "(层及以上|层以上)\s?(阁楼|庑殿|塔楼|歇山|道楼)?", "层")
            ElseIf Regex.IsMatch(strFloor, "(((地上)(\s?)(\S+)?)?(老)?(有)?(7|八)(.+)?((层及以上)|(层以上)|(层到)\s?(阁楼|庑殿|塔楼|歇山|道楼)?))") Then
                strFloor = Regex.Replace(strFloor, "(层及以上|层以上)\s?(阁楼|庑殿|塔楼|歇山|道楼)?", "层")
            ElseIf Regex.IsMatch(strFloor, "(((地上)(\s?)(\S+)?)?(老)?(有)?(\d+)(.+)?((层及以上)|(层到)\s?(阁楼|庑殿|塔楼|歇山|道楼)?))") Then
                strFloor = Regex.Replace(strFloor, "(层及以上|层到)\s?(阁楼|庑殿|塔楼|歇山|道楼)?", "层")
            End If

            If DircFloor.Count > 0 Then
                ' With a nonempty dictionary, "主楼…上/到顶" becomes the last key plus 层, and "夹层及以上…"
                ' becomes the first key plus 层. A 裙楼 or 平台 phrase becomes 从 plus the last key plus
                ' 层. With an empty dictionary these phrases stay as they are.
                strFloor = Regex.Replace(strFloor, "((地上)(\s?)(\S+)?)?(主楼|塔楼)(\s?)((\S+)?(上|到顶))\s?", DircFloor.Last().Key & "层")
                strFloor = Regex.Replace(strFloor, "((地上)(\s?)(\S+)?)?((夹层)(\s?)(及以上|以上到顶|以上|到))", DircFloor.First().Key & "层")

                strFloor = Regex.Replace(strFloor, "((地上)(\s?)(\S+)?)?(裙楼|平台)((\s?)(\S+)?)?(\S+)?", "从" & DircFloor.Last().Key & "层")
            End If


            Dim DisPlayNum As New List(Of Integer)              '将层位号放在该列表中
            ' Only the first separator found is used, in the order , ， 、 . ( （. Pieces joined by a
            ' different separator stay together, and OrdinaryMatch reads just one number or range
            ' from each piece.
            If strFloor.Contains(",") Then
                Dim subData As String() = strFloor.Split(CChar(",")) '根据关键词分解
                For s = 0 To subData.Length - 1
                    Dim num = OrdinaryMatch(subData(s))
                    If num IsNot Nothing Then
                        DisPlayNum.AddRange(num)
                    End If
                Next
            ElseIf strFloor.Contains("，") Then
                Dim subData As String() = strFloor.Split(CChar("，")) '根据关键词分解
                For s = 0 To subData.Length - 1
                    Dim num = OrdinaryMatch(subData(s))
                    If num IsNot Nothing Then
                        DisPlayNum.AddRange(num)
                    End If
                Next
            ElseIf strFloor.Contains("、") Then
                Dim subData As String() = strFloor.Split(CChar("、")) '根据关键词分解
                For s = 0 To subData.Length - 1
                    Dim num = OrdinaryMatch(subData(s))
                    If num IsNot Nothing Then
                        DisPlayNum.AddRange(num)
                    End If
                Next
            ElseIf strFloor.Contains(".") Then
                Dim subData As String() = strFloor.Split(CChar(".")) '根据关键词分解
                For s = 0 To subData.Length - 1
                    Dim num = OrdinaryMatch(subData(s))
                    If num IsNot Nothing Then
                        DisPlayNum.AddRange(num)
                    End If
                Next
            ElseIf strFloor.Contains("(") Then
                Dim subData As String() = strFloor.Split(CChar("(")) '根据关键词分解
                For s = 0 To subData.Length - 1
                    Dim num = OrdinaryMatch(subData(s))
                    If num IsNot Nothing Then
                        DisPlayNum.AddRange(num)
                    End If
                Next
            ElseIf strFloor.Contains("（") Then
                Dim subData As String() = strFloor.Split(CChar("（")) '根据关键词分解
                For s = 0 To subData.Length - 1
                    Dim num = OrdinaryMatch(subData(s))
                    If num IsNot Nothing Then
                        DisPlayNum.AddRange(num)
                    End If
                Next
            Else
                Dim num = OrdinaryMatch(strFloor)
                If num IsNot Nothing Then
                    DisPlayNum.AddRange(num)
                End If
            End If
            ' Text that yields no number at all is reported as unrecognised (2).
            If DisPlayNum.Count = 0 Then
                signFalse = 2
            End If
            '进行层位的有效性合法判断
            Dim cL As FloorLevel       '用于判断传入层位号是否属于目前楼层表中的范围
            ' Each nonzero number is looked up with GetFloorLevelByFloorId. A missing floor, or a
            ' Num outside BottomFloor.Num to TopSecondFloor.Num, sets signFalse to 1, which leaves
            ' the result below empty.
            For Each item In DisPlayNum
                If item = 0 Then
                    Continue For
                End If
                cL = m_DbM.FloorManager.GetFloorLevelByFloorId(item)
                If cL Is Nothing Then
                    signFalse = 1
                Else
                    If cL.Num < m_DbM.FloorManager.BottomFloor.Num OrElse cL.Num > m_DbM.FloorManager.TopSecondFloor.Num Then
                        signFalse = 1
                    End If
                End If
            Next

            Dim strFloors As String = ""
            If DisPlayNum.Count > 0 Then
                If signFalse <> 1 Then
                    If isAdd = 0 Then
                        ' With isAdd 0 and no standard-floor wording, a number is shifted down by
                        ' one when the shifted value still lies between the first and last
                        ' dictionary keys. With keys from -2 to 10, 3 and 4 become 2 and 3, -1
                        ' becomes -2, and 11 stays 11.
                        If strFloor.Contains("标准层") = False AndAlso strFloor.Contains("通用层") = False AndAlso bIsContain = False Then
                            For Each item In DisPlayNum
                                ' Floor 1 is kept as 1 only when the first dictionary key is
                                ' negative. Otherwise it is dropped rather than shifted.
                                If item = 1 Then
                                    If DircFloor.First().Key < 0 Then
                                        strFloors &= ",1"
                                    End If
                                ElseIf item - 1 >= DircFloor.First().Key AndAlso item <= DircFloor.Last().Key Then
                                    strFloors &= "," & (item - 1).ToString()
                                Else
                                    strFloors &= "," & item.ToString()
                                End If
                            Next
                        Else
                            For Each item In DisPlayNum
                                strFloors &= "," & item
                            Next
                        End If
                    Else
                        For Each item In DisPlayNum
                            strFloors &= "," & item
                        Next

                    End If
                    strFloors = Mid(strFloors, 2)
                End If
            Else
                ' When no number was found, 标准层 or 通用层 text resolves to the first dictionary key
                ' alone. Any other text returns "".
                If strFloor.Contains("标准层") AndAlso DircFloor.Count > 0 Then
                    strFloors = DircFloor.FirstOrDefault().Key.ToString()
                ElseIf strFloor.Contains("通用层") AndAlso DircFloor.Count > 0 Then
                    strFloors = DircFloor.FirstOrDefault().Key.ToString()
                End If
            End If
            Return strFloors
        End Function

        ''' <summary>
        ''' 普通层匹配
        ''' </summary>
        ''' <param name="newString"></param>
        Private Function OrdinaryMatch(ByVal newString As String) As List(Of Integer)
            ' Returns the floor numbers for one piece of text. When nothing matches it returns an
            ' empty list, never Nothing.
            Dim DisPlayNum As New List(Of Integer)      '将层位号放在该列表中
            Dim result As Match
            ' A ^ form is resolved through GetFloorIdByDisplayNum and returned alone. A result of
            ' 0 falls through to the numeric pattern.
            If newString.Contains("^") Then
                Dim isLayerId = m_DbM.FloorManager.GetFloorIdByDisplayNum(newString)
                If isLayerId <> 0 Then
                    DisPlayNum.Add(isLayerId)
                    Return DisPlayNum
                End If
            End If

            ' The pattern captures a start number and, after 层, ～, ~ or 、, an optional end number;
            ' it also accepts a start followed by 都有 or 更高. For example, "5层" yields 5 and "3~5"
            ' yields 3, 4, 5.
            result = Regex.Match(newString, "(.+)?((?<layerBegin>([-]?[0-9]+))和?(层|～|~|、)((没有)?(?<layerEnd>([-]?[0-9]+)))?((层\、?(轴)?)?)(\（不含夹层\）)?|((?<layerBegin>([-]?[0-9]+))和?(层|～|~)?(都有吗?|更高))层?\)?)")     '匹配层
            If result.Success Then
                If result.Groups("layerEnd").Value = "" Then
                    DisPlayNum.Add(CInt(result.Groups("layerBegin").Value))
                Else
                    ' When 不含夹层 is present and the end is above the start, the end itself is left
                    ' out, so "3~5（不含夹层）" gives 3 and 4. An end below the start makes the For loop
                    ' add nothing.
                    If newString.Contains("不含夹层") Then      '区分层位相连问题
                        If CInt(result.Groups("layerEnd").Value) - CInt(result.Groups("layerBegin").Value) >= 1 Then
                            For i = CInt(result.Groups("layerBegin").Value) To CInt(result.Groups("layerEnd").Value) - 1
                                DisPlayNum.Add(i)
                            Next
                        Else
                            For i = CInt(result.Groups("layerBegin").Value) To CInt(result.Groups("layerEnd").Value)
                                DisPlayNum.Add(i)
                            Next
                        End If
                    Else
                        For i = CInt(result.Groups("layerBegin").Value) To CInt(result.Groups("layerEnd").Value)
                            DisPlayNum.Add(i)
                        Next
                    End If

                End If
            End If
            Return DisPlayNum
        End Function

        ''' <summary>
        ''' 更正层位（1）中文数字转阿拉伯数字
        ''' </summary>
        ''' <param name="strFloor"></param>
        ''' <returns></returns>
        Private Function ChangeChineseNum(ByVal strFloor As String) As String
            ' Rebuilds the text one character at a time. Each character that
            ' LayerManage.GetNumMapping maps is replaced by its mapped value, 十 is handled by
            ' looking at its neighbours, and all other characters are copied. LayerManage must be
            ' loaded, because it is called for every character.
            Dim tempState As String = ""        '缓存计算结果
            Dim strc() As Char = strFloor.ToCharArray()
            ' len holds the index of the last mapped character. Starting at -2 keeps the first
            ' character from counting as adjacent, and a 十 in between breaks adjacency, so the
            ' digits on either side join without 、.
            Dim len = -2
            For t = 0 To strc.Length - 1
                Dim tempc = LayerManage.GetNumMapping(strc(t))
                If tempc <> Nothing Then
                    If t = len + 1 Then     '如果相邻 
                        tempState += "、" & tempc
                        len = t
                    Else                    '不相邻
                        tempState += tempc
                        len = t
                    End If
                Else
                    ' 十 adds nothing between two mapped characters, 0 after one, 1 before one, and
                    ' 10 on its own. If the mapping gives 2, 3 and 5 for 二, 三 and 五, then 二十三
                    ' becomes 23, 十五 becomes 15, 二十 becomes 20 and 三五 becomes 3、5.
                    If strc(t) = "十" Then
                        If t > 0 Then
                            If t = strc.Length - 1 Then         '符号在最后一位,因为前面已经判断是汉字，故不处理
                                If LayerManage.GetNumMapping(strc(t - 1)) <> Nothing Then

                                    tempState += "0"
                                Else
                                    tempState += "10"

                                End If
                            Else
                                If LayerManage.GetNumMapping(strc(t - 1)) <> Nothing AndAlso LayerManage.GetNumMapping(strc(t + 1)) <> Nothing Then
                                    tempState &= ""
                                ElseIf LayerManage.GetNumMapping(strc(t - 1)) <> Nothing Then
                                    tempState += "0"
                                ElseIf LayerManage.GetNumMapping(strc(t + 1)) <> Nothing Then
                                    tempState += "1"
                                Else
                                    tempState += "10"
                                End If
                            End If
                        Else
                            If t + 1 < strc.Length Then
                                If LayerManage.GetNumMapping(strc(t + 1)) <> Nothing Then
                                    tempState += "1"
                                Else
                                    tempState += "10"
                                End If
                            Else
                                tempState += "10"
                            End If
                        End If
                    Else
                        tempState += strc(t)
                    End If
                End If
            Next
            Return tempState

        End Function

        ''' <summary>
        ''' 删除 0层
        ''' </summary>
        ''' <param name="strFloor">删除前的层</param>
        ''' <param name="parity">奇偶标识</param>
        ''' <returns>删除后的层</returns>
        Public Function DeleZeroAndSamefloor(ByVal strFloor As String, ByVal parity As Integer, ByVal reduce As Boolean) As String
            If strFloor Is Nothing OrElse strFloor = "" Then Return ""
            Dim subData As String() = strFloor.Split(CChar(","))

            '1查看是否有相同层
            For i = 0 To subData.Count - 1
                ' Every pair of entries is compared as text, so a single repeated floor makes the
                ' whole result "". For example, "3,4,3" returns "" rather than "3,4".
                For j = 0 To subData.Count - 1
                    If i = j Then Continue For
                    If subData(i) = subData(j) Then
                        Return ""
                    End If
                Next
            Next

            '2删除0层同时进行奇偶层的筛选
            Dim resultFloor As String = ""
            ' Parity 1 keeps entries with a nonzero remainder, which includes negative odd floors
            ' because -3 Mod 2 is -1. Parity 2 keeps the even entries, and any other value keeps
            ' everything. In both parity modes every entry must convert with CInt. "0" is dropped
            ' in every mode, so "0,1,2,3" with parity 2 gives "2".
            If parity = 1 Then    '奇数
                If reduce = False Then
                    For Each keepString In subData
                        If keepString = "0" Then
                        ElseIf CInt(keepString) Mod 2 <> 0 Then
                            resultFloor &= "," & keepString
                        End If
                    Next
                Else
                    For Each keepString In subData
                        If keepString = "0" Then
                        ElseIf CInt(keepString) Mod 2 <> 0 Then
                            resultFloor &= "," & keepString
                        End If
                    Next
                End If
            ElseIf parity = 2 Then    '偶数
                If reduce = False Then
                    For Each keepString In subData
                        If keepString = "0" Then
                        ElseIf CInt(keepString) Mod 2 = 0 Then
                            resultFloor &= "," & keepString
                        End If
                    Next
                Else
                    For Each keepString In subData
                        If keepString = "0" Then
                        ElseIf CInt(keepString) Mod 2 = 0 Then
                            resultFloor &= "," & keepString
                        End If
                    Next
                End If
            Else
                For Each keepString In subData
                    If keepString = "0" Then
                    Else
                        resultFloor &= "," & keepString
                    End If
                Next
            End If
            ' Trims the leading comma left by the concatenation. If every entry was removed the
            ' result is "".
            Return resultFloor.Trim(CChar(","))
        End Function

#End Region

        ''' <summary>
        ''' Writes this object with XmlSerializer to the given path, creating or overwriting the
        ''' file through XmlWriter.Create. Any exception, such as one from an unwritable path, is
        ''' caught and reported as False.
        ''' </summary>
        Public Function Serialize(ByVal xmlSavePath As String) As Boolean
            Try
                Using writer As XmlWriter = XmlWriter.Create(xmlSavePath)
                    Dim namespaces As New XmlSerializerNamespaces()
                    namespaces.Add("", "")
                    Dim xml As New XmlSerializer(GetType(AiFmSysDataConfig))
                    xml.Serialize(writer, Me)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing when the file does not exist. Otherwise the file is read with
        ''' XmlSerializer, so sections absent from the XML keep whatever the constructor gave them.
        ''' Unlike Serialize, errors from malformed XML are not caught and reach the caller.
        ''' </summary>
        Public Shared Function DeSerialize(ByVal xmlDocPath As String) As AiFmSysDataConfig

            If Not File.Exists(xmlDocPath) Then
                Return Nothing
            End If

            Using reader As New StreamReader(xmlDocPath)
                Dim xml As New XmlSerializer(GetType(AiFmSysDataConfig))
                Dim doc As AiFmSysDataConfig = CType(xml.Deserialize(reader), AiFmSysDataConfig)
                ' Records the source path on the loaded object.
                doc.XmlPath = xmlDocPath
                Return doc

            End Using
        End Function
    End Class
End Namespace
