' Holds settings objects that XmlSerializer reads from and writes to XML: per-type visibility
' lists for annotations, a named colour set whose items carry RGB, lock and transparency values,
' and three tables of text rewrites for rebar annotations. Each container class creates its lists
' in its constructor and exposes them through read-only properties, which the serializer fills by
' adding elements to the existing list. Lookups scan their lists in order and take the first
' match. Colour items turn their stored strings into System.Drawing and MxDraw colours and a
' numeric transparency when asked.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Drawing

Imports MxDrawXLib

Namespace DB

    <Xml.Serialization.XmlRoot("ComponentVisibleByType")>
    Public Class ComponentVisibleByType

        ''' <summary>
        ''' 类型设置   
        ''' 双扇平开、双扇内平开 
        ''' </summary>
        ''' 
        <Browsable(False)>
        <XmlAttribute("Name")>
        Public Property Name As String

        ''' <summary>
        ''' Created once in the constructor and never replaced, so callers and the serializer share
        ''' this one list.
        ''' </summary>
        Private _listComponentVisibleByTypeItem As List(Of ComponentVisibleByTypeItem)

        <XmlElement("ComponentVisibleByTypeItem")>
        Public ReadOnly Property ComponentVisibleByTypeItems As List(Of ComponentVisibleByTypeItem)
            Get
                Return _listComponentVisibleByTypeItem
            End Get
        End Property

        ''' <summary>
        ''' Only the first item whose Type equals pType is used; with no match the result is an
        ''' empty list, never Nothing.
        ''' </summary>
        Public Function GetComponentVisibleByTypeItem(pType As String) As List(Of String)
            Dim re As New List(Of String)
            For Each item In ComponentVisibleByTypeItems
                If item.Type = pType Then
                    ' Segments are not trimmed and empty ones are dropped, so "A,,B," yields A and
                    ' B while "A, B" yields A and " B"; VisibleTypes must not be Nothing for the
                    ' matching item.
                    Dim Strs() = item.VisibleTypes.Split(","c)
                    For Each str As String In Strs
                        If str = "" Then Continue For
                        re.Add(str)
                    Next
                    Exit For
                End If
            Next
            Return re
        End Function

        Public Sub New()
            Name = "门窗标注类型可见性"
            ' The list must exist before deserialization, because the serializer adds elements to
            ' it rather than assigning a new one.
            _listComponentVisibleByTypeItem = New List(Of ComponentVisibleByTypeItem)
        End Sub

    End Class

    <XmlRoot("ComponentVisibleByTypeItem")>
    Public Class ComponentVisibleByTypeItem
        ''' <summary>
        ''' 类型设置 Grid 
        ''' </summary>
        ''' 
        <XmlAttribute("Type")>
        Public Property Type As String


        ''' <summary>
        ''' 可见类型字符串   
        ''' "推拉,推拉向外,折叠,折叠向外"
        ''' </summary>
        ''' 
        <XmlAttribute("VisibleTypes")>
        Public Property VisibleTypes As String

    End Class

    ''' <summary>
    ''' 颜色体系，每个颜色体系内包含颜色
    ''' </summary>
    ''' 
    <XmlRoot("GjColor")>
    Public Class GjColor

        <XmlAttribute("Name")>
        <Browsable(False)>
        Public Property Name As String
        Private _listGjColor As List(Of GjColorItem)

        ''' <summary>
        ''' 颜色列表
        ''' </summary>
        ''' 
        <XmlElement("GjColorItem")>
        Public ReadOnly Property GjColorItems As List(Of GjColorItem)
            Get
                Return _listGjColor
            End Get
        End Property

        Public Sub AddGjColorItem(pGjColorItem As GjColorItem)
            _listGjColor.Add(pGjColorItem)
        End Sub

        Public Function GetListColor() As List(Of GjColorItem)
            Return _listGjColor
        End Function

        ''' <summary>
        ''' 通过Type 属性值获取颜色 item
        ''' </summary>
        '''   
        Public Function GetGjColorItemByType(value As String) As GjColorItem
            ' Matches on Name, not on any Type property, with a case-sensitive comparison; the
            ' first match wins and Nothing is returned when none matches.
            For Each item In _listGjColor
                If item.Name = value Then Return item
            Next
            Return Nothing
        End Function

        Public Sub New()
            Name = "GjColor"
            _listGjColor = New List(Of GjColorItem)
        End Sub
    End Class

    ''' <summary>
    ''' 颜色
    ''' </summary>
    '''   
    <XmlRoot("GjColorItem")>
    Public Class GjColorItem

        ''' <summary>
        ''' 1.固定值构件、3.属性化构件 不会变
        ''' 2.幕墙构件 一体化构根据 幕墙基线 铝窗体 判断
        ''' </summary>
        ''' 
        <XmlAttribute("ID")>
        Public Property ID As Integer


        ''' <summary>
        ''' 父ID
        ''' </summary>
        ''' 
        <XmlAttribute("ParentID")>
        Public Property ParentID As Integer

        ''' <summary>
        ''' 类型 名称
        ''' </summary>
        '''
        <XmlAttribute("Name")>
        Public Property Name As String

        ''' <summary>
        ''' 颜色
        ''' "255,0,0"
        ''' </summary>
        ''' 
        <XmlAttribute("pColor")>
        Public Property pColor As String

        ''' <summary>
        ''' 是否锁定
        ''' </summary>
        ''' 
        <XmlAttribute("IsLocked")>
        Public Property IsLocked As Boolean
        Public IsLastLocked As Boolean


        ''' <summary>
        ''' 透明度
        ''' </summary>
        ''' 
        <XmlAttribute("pGjTransparency")>
        Public Property pGjTransparency As String
            Get
                If pGjTransparencyNum IsNot Nothing Then Return pGjTransparencyNum
                Return pGjTransparencyNum
            End Get
            Set(value As String)
                ' For this one Name the stored value is always an empty string, whatever is
                ' assigned.
                If Name = "内部指示线" Then
                    pGjTransparencyNum = ""
                    Return
                End If
                ' A non-numeric value, or a number outside 0 to 100, is replaced by a default
                ' chosen by Name: four names get "可视10" and all others get "50", so assigning
                ' "150" to an item of another name stores "50".
                If Not IsNumeric(value) Then
                    If Name = "可视" OrElse Name = "不可视" Then
                        value = "可视10"
                    ElseIf Name = "虚线" OrElse Name = "实线" Then
                        value = "可视10"
                    Else
                        value = "50"
                    End If
                Else
                    Dim num = CDbl(value)
                    If num < 0 OrElse num > 100 Then
                        If Name = "可视" OrElse Name = "不可视" Then
                            value = "可视10"
                        ElseIf Name = "虚线" OrElse Name = "实线" Then
                            value = "可视10"
                        Else
                            value = "50"
                        End If
                    End If
                End If
                ' Name is read at the moment of assignment, so changing Name afterwards does not
                ' revalidate the stored value.
                pGjTransparencyNum = value
            End Set
        End Property

        Private pGjTransparencyNum As String


        Public Function GetColor() As Color

            ' A Nothing pColor also takes this branch, because VB treats Nothing as equal to "".
            ' The result is an empty Color, whose R, G and B are all 0.
            If pColor = "" Then Return New Color
            Dim color1 = New Color
            Dim strs = pColor.Split(","c)
            ' Exactly three comma-separated parts are required; "255,0" or "255,0,0,0" both give
            ' an empty Color.
            If strs.Count <> 3 Then Return New Color
            If IsNumeric(strs(0)) AndAlso IsNumeric(strs(1)) AndAlso IsNumeric(strs(2)) Then
                ' The result is fully opaque. CInt rounds fractional parts, and a part outside 0
                ' to 255 makes Color.FromArgb throw ArgumentException.
                color1 = Color.FromArgb(CInt(strs(0)), CInt(strs(1)), CInt(strs(2)))
            Else
                Return New Color
            End If
            Return color1
        End Function

        Public Sub SetColor(value As Color)
            ' Alpha is dropped, so a colour read back through GetColor is always opaque.
            pColor = $"{value.R},{value.G},{value.B}"
        End Sub

        ''' <summary>
        ''' 获取透明度 50 => 125
        ''' </summary>
        ''' <returns></returns>
        '''   
        Public Function GetTransparency() As Double
            ' Scales a 0 to 100 percentage to 0 to 250, for example 50 becomes 50 / 100 * 250 =
            ' 125; non-numeric defaults such as "可视10" give 0.
            If pGjTransparency = "" Then Return 0
            If IsNumeric(pGjTransparency) Then
                Return CDbl(pGjTransparency) / 100 * 250

            End If
            Return 0
        End Function


        Public Function GetMxColor() As MxDrawMcCmColor
            ' An unset or malformed pColor gives R, G and B of 0 here, so the MxDraw colour
            ' becomes black.
            Dim color1 As Color = GetColor()
            Dim addColor As New MxDrawMcCmColor()
            addColor.SetRGB(color1.R, color1.G, color1.B)
            Return addColor
        End Function

        Public Sub New()

        End Sub

    End Class

    ''' <summary>
    ''' 钢筋标注替换文字
    ''' </summary>
    ''' 
    <XmlRoot("RebarStringChange")>
    Public Class RebarStringChange
        <XmlAttribute("Name")>
        <Browsable(False)>
        Public Property Name As String

        Private _listRebarString1 As List(Of RebarString1)
        <XmlElement("RebarString1")>
        Public ReadOnly Property RebarString1Item As List(Of RebarString1)
            Get
                Return _listRebarString1
            End Get
        End Property

        Private _listRebarString2 As List(Of RebarString2)

        <XmlElement("RebarString2")>
        Public ReadOnly Property RebarString2Item As List(Of RebarString2)
            Get
                Return _listRebarString2
            End Get
        End Property


        Private _listRebarString3 As List(Of RebarString3)

        <XmlElement("RebarString3")>
        Public ReadOnly Property RebarString3Item As List(Of RebarString3)
            Get
                Return _listRebarString3
            End Get
        End Property


        ''' <summary>
        ''' Rewrites the caller's string in place through ByRef, in a fixed order: one removal from
        ''' RebarString3, superscript normalisation, every RebarString1 replacement, trimming, then
        ''' one leading replacement from RebarString2.
        ''' </summary>
        Public Sub RebarStringChangeSub(ByRef value As String)
            For Each item In RebarString3Item
                ' Only the first RebarString3 entry found anywhere in the text is used, and every
                ' occurrence of its OriStr is deleted; its ChangeStr is not read. OriStr values
                ' must be non-empty, because Contains is then true for any text and Replace
                ' throws.
                If value.Contains(item.OriStr) Then
                    value = value.Replace(item.OriStr, "")
                    Exit For
                End If
            Next
            ' Superscript minus and the digits one to three become plain characters before the
            ' RebarString1 table runs, so its OriStr values can be written with ordinary digits.
            value = value.Replace("⁻", "-")
            value = value.Replace("¹", "1")
            value = value.Replace("²", "2")
            value = value.Replace("³", "3")
            ' Entries are applied in list order and each sees the previous entries' output, so
            ' with "a"→"b" followed by "b"→"c", the text "a" ends as "c".
            For Each item In RebarString1Item
                If value.Contains(item.OriStr) Then
                    value = value.Replace(item.OriStr, item.ChangeStr)
                End If
            Next
            ' Trimming comes before the prefix check, so leading spaces left by the removals above
            ' do not stop a RebarString2 match.
            value = value.Trim
            ' Only the first RebarString2 entry that begins the trimmed text is applied, and it
            ' replaces only that leading OriStr.
            For Each item In RebarString2Item
                If value.StartsWith(item.OriStr, StringComparison.Ordinal) Then
                    value = item.ChangeStr & value.Substring(item.OriStr.Length)
                    Exit For
                End If
            Next

        End Sub

        ''' <summary>
        ''' All three lists must exist before deserialization fills them and before
        ''' RebarStringChangeSub walks them.
        ''' </summary>
        Public Sub New()
            Name = "钢筋标注标号不可修改"
            _listRebarString1 = New List(Of RebarString1)
            _listRebarString2 = New List(Of RebarString2)
            _listRebarString3 = New List(Of RebarString3)
        End Sub
    End Class


    <XmlRoot("RebarString1")>
    Public Class RebarString1

        ''' <summary>
        ''' n →
        ''' </summary>
        ''' 
        <XmlAttribute("OriStr")>
        Public Property OriStr As String

        ''' <summary>
        ''' 替换为
        ''' </summary>
        ''' 
        <XmlAttribute("ChangeStr")>
        Public Property ChangeStr As String

        Public Sub New()

        End Sub

    End Class

    <XmlRoot("RebarString2")>
    Public Class RebarString2
        ''' <summary>
        ''' 最开头 需要替换的字符串
        ''' </summary>
        ''' 
        <XmlAttribute("OriStr")>
        Public Property OriStr As String

        ''' <summary>
        ''' 替换为
        ''' </summary>
        ''' 
        <XmlAttribute("ChangeStr")>
        Public Property ChangeStr As String


        Public Sub New()

        End Sub
    End Class


    <XmlRoot("RebarString3")>
    Public Class RebarString3

        ''' <summary>
        ''' n →
        ''' </summary>
        ''' 
        <XmlAttribute("OriStr")>
        Public Property OriStr As String

        ''' <summary>
        ''' 替换为
        ''' </summary>
        ''' 
        <XmlAttribute("ChangeStr")>
        Public Property ChangeStr As String

        Public Sub New()

        End Sub

    End Class

End Namespace
