' Holds settings read from XML with XmlSerializer: function tip texts, hot key to function
' mappings, key words for matching table headers, regex rules for component types, and regex rules
' for drawing names. Each root class carries a Name attribute and a get-only List whose items come
' from repeated child elements; the serializer fills that existing list by adding to it, since the
' property has no setter. The lookup methods scan their list in order and return data from the
' first item whose name or key matches, so duplicate entries after the first are never reached.
Namespace DB
''' <summary>
''' 柜体功能文字提示信息
''' </summary>
<System.Xml.Serialization.XmlRoot("FunctionTip")>
Public Class FunctionTip
    ''' <summary>
    ''' Hidden from property-grid editors; the default value is kept unless the XML supplies a Name
    ''' attribute.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    <System.Xml.Serialization.XmlAttribute("Name")>
    Public Property Name As String = "FunctionTip"

    ''' <summary>
    ''' 提示信息集合
    ''' </summary>
    <System.Xml.Serialization.XmlElement("FunctionTipItem")>
    Public ReadOnly Property ListFunctionTipItem As List(Of FunctionTipItem) = New List(Of FunctionTipItem)

    ''' <summary>
    ''' 获取功能提示文字
    ''' </summary>
    ''' <param name="functionTipItemName">功能名</param>
    Public Function GetTipByName(ByVal functionTipItemName As String) As String
        ' Linear scan in list order, so with duplicate names the earliest item wins.
        For Each item As FunctionTipItem In Me.ListFunctionTipItem
            ' VB string equality is ordinal here and treats Nothing as equal to "", so an item
            ' with no Name attribute matches an empty query.
            If item.Name = functionTipItemName Then
                Return item.Tip
            End If
        Next

        ' An unknown name yields empty text rather than Nothing.
        Return ""
    End Function
End Class

''' <summary>
''' One tip entry, read entirely from attributes of a FunctionTipItem element.
''' </summary>
<System.Xml.Serialization.XmlRoot("FunctionTipItem")>
Public Class FunctionTipItem
    ''' <summary>
    ''' Lookup key compared by GetTipByName.
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute("Name")>
    Public Property Name As String
    ''' <summary>
    ''' Text returned to the caller when Name matches.
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute("Tip")>
    Public Property Tip As String
End Class

''' <summary>
''' 功能热键的映射
''' </summary>
<System.Xml.Serialization.XmlRoot("FunctionHotKey")>
Public Class FunctionHotKey
    ''' <summary>
    ''' Hidden from property-grid editors; defaults to the class's own tag name.
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute("Name")>
    <System.ComponentModel.Browsable(False)>
    Public Property Name As String = "FunctionHotKey"

    ''' <summary>
    ''' 热键集合
    ''' </summary>
    <System.Xml.Serialization.XmlElement("FunctionHotKeyItem")>
    Public ReadOnly Property ListFunctionHotKeyItem As List(Of FunctionHotKeyItem) = New List(Of FunctionHotKeyItem)

    ''' <summary>
    ''' 获取热键对应的功能名
    ''' </summary>
    Public Function GetHotKeyName(ByVal functionHotKey As String) As String
        ' Looks up which function a pressed key string belongs to, by exact string match against
        ' FhkItemHotKey.
        For Each item As FunctionHotKeyItem In Me.ListFunctionHotKeyItem
            ' Skips items without an assigned key; because VB treats Nothing as equal to "", items
            ' missing the attribute are skipped too, so an empty query never matches any item.
            If item.FhkItemHotKey = "" Then
                Continue For
            End If
            ' The first item carrying this key wins when several share it.
            If item.FhkItemHotKey = functionHotKey Then
                ' Returns the function name, not the tip; pair it with FunctionTip.GetTipByName to
                ' get display text.
                Return item.FhkItemName
            End If
        Next

        ' Nothing, unlike the empty string from GetTipByName, so callers must test for Nothing.
        Return Nothing
    End Function
End Class
''' <summary>
''' 功能热键
''' </summary>
<System.Xml.Serialization.XmlRoot("FunctionHotKeyItem")>
Public Class FunctionHotKeyItem
    ''' <summary>
    ''' 热键对应的名称
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute("FhkItemName")>
    Public Property FhkItemName As String


    ''' <summary>
    ''' 键盘热键
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute("FhkItemHotKey")>
    Public Property FhkItemHotKey As String

    ''' <summary>
    ''' 原热键
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute("FhkItemOriHotKey")>
    Public Property FhkItemOriHotKey As String
End Class

''' <summary>
''' 台账table的关键字
''' </summary>
<System.Xml.Serialization.XmlRoot("TableMatchKeyWord")>
Public Class TableMatchKeyWord
    ''' <summary>
    ''' 配置的名称
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute("Name")>
    <System.ComponentModel.Browsable(False)>
    Public Property Name As String = "TableMatchKeyword"

    ''' <summary>
    ''' 类型配置
    ''' </summary>
    <System.Xml.Serialization.XmlElement("TableMatchKeyWordItem")>
    Public ReadOnly Property ListType As List(Of TableMatchKeyWordItem) = New List(Of TableMatchKeyWordItem)

    ''' <summary>
    ''' 获取表头匹配关键字数组
    ''' </summary>
    Public Function GetHeaderByType(ByVal type As String) As String()
        ' Finds the first item whose Name equals the requested type.
        For Each item As TableMatchKeyWordItem In Me.ListType
            If item.Name = type Then
                ' Header holds several values joined by '|'; for example "A|B|C" becomes
                ' {"A","B","C"}, and "A||B" gives an empty middle entry.
                Return item.Header.Split("|"c)
            End If
        Next

        ' No matching type gives Nothing rather than an empty array.
        Return Nothing
    End Function

    ''' <summary>
    ''' 获取关键字的列表
    ''' </summary>
    Public Function GetKeyWordByType(ByVal type As String) As String()
        ' Same lookup as GetHeaderByType, but over the KeyWord attribute.
        For Each item As TableMatchKeyWordItem In Me.ListType
            If item.Name = type Then
                ' Splits on '|' exactly as the header lookup does, so both attributes share one
                ' format.
                Return item.KeyWord.Split("|"c)
            End If
        Next

        ' Callers must handle Nothing when the type is not configured.
        Return Nothing
    End Function
End Class

''' <summary>
''' table/前端列表的头的文本
''' </summary>
<System.Xml.Serialization.XmlRoot("TableMatchKeyWordItem")>
Public Class TableMatchKeyWordItem
    ''' <summary>
    ''' 配置的名称
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute("Name")>
    Public Property Name As String

    ''' <summary>
    ''' 表头匹配的数组,以|分隔
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute("Header")>
    Public Property Header As String

    ''' <summary>
    ''' 关键字
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute("KeyWord")>
    Public Property KeyWord As String
End Class


''' <summary>
''' 台账table的类型
''' </summary>
<System.Xml.Serialization.XmlRoot("ComponentTypeMatchKeyWord")>
Public Class ComponentTypeMatchKeyWord
    ''' <summary>
    ''' 配置的名称
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    <System.Xml.Serialization.XmlAttribute("Name")>
    Public Property Name As String = "ComponentTypeMatchKeyWord"

    ''' <summary>
    ''' 类型配置
    ''' </summary>
    <System.Xml.Serialization.XmlElement("ComponentTypeMatchKeyWordItem")>
    Public ReadOnly Property ListType As List(Of ComponentTypeMatchKeyWordItem) = New List(Of ComponentTypeMatchKeyWordItem)


End Class

''' <summary>
''' 台账table的类型
''' </summary>
<System.Xml.Serialization.XmlRoot("ComponentTypeMatchKeyWordItem")>
Public Class ComponentTypeMatchKeyWordItem
    ''' <summary>
    ''' 配置的名称
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute("Name")>
    Public Property Name As String

    ''' <summary>
    ''' 正则表达式
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute("Regex")>
    Public Property Regex As String

    ''' <summary>
    ''' 反向正则表达式
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute("UnRegex")>
    Public Property UnRegex As String

    ''' <summary>
    ''' 上下打折
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute("FloorDeduct")>
    Public Property FloorDeduct As Boolean
End Class

''' <summary>
''' 图名匹配关键字
''' </summary>
<System.Xml.Serialization.XmlRoot("TuMingMatchKeyWord")>
Public Class TuMingMatchKeyWord
    ''' <summary>
    ''' 配置的名称
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    <System.Xml.Serialization.XmlAttribute("Name")>
    Public Property Name As String = "TuMingMatchKeyWord"

    ''' <summary>
    ''' 类型配置
    ''' </summary>
    <System.Xml.Serialization.XmlElement("TuMingMatchKeyWordItem")>
    Public ReadOnly Property ListType As List(Of TuMingMatchKeyWordItem) = New List(Of TuMingMatchKeyWordItem)

    ''' <summary>
    ''' Returns the first item in ListType whose Name equals the fixed text tested below, or Nothing
    ''' when no item has that name.
    ''' </summary>
    Public Function GetTuMingMatchKeyWordItem(ByVal type As String) As TuMingMatchKeyWordItem
        For Each item As TuMingMatchKeyWordItem In Me.ListType
            ' The comparison is against a literal, so the result depends only on the list
            ' contents.
            If item.Name = "柜内接线图" Then
                Return item
            End If
        Next

        ' Reached when the list is empty or no item carries that name.
        Return Nothing
    End Function

End Class

''' <summary>
''' 图名匹配关键字
''' </summary>
<System.Xml.Serialization.XmlRoot("TuMingMatchKeyWordItem")>
Public Class TuMingMatchKeyWordItem
    ''' <summary>
    ''' 配置的名称
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute("Name")>
    Public Property Name As String

    ''' <summary>
    ''' 正则表达式
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute("Regex")>
    Public Property Regex As String
    ''' <summary>
    ''' 反向正则表达式
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute("UnRegex")>
    Public Property UnRegex As String
    ''' <summary>
    ''' 确定后可修改文件名
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute("Sure")>
    Public Property Sure As String
End Class


End Namespace
