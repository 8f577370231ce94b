' Plain data classes that XmlSerializer maps to and from XML for beam rebar by span, concrete
' grades and raft board settings. Scalar values are written as attributes except in BoardProperty,
' whose unmarked properties become child elements. SpanRebar nests one SituInfo, and ProjectSet
' nests one ConcreteStrengthGrade and one BoardProperty. BoardProperty also carries property-grid
' attributes and filters its setting items by floor.
Imports RenraRio.TypeConverterEx
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace DB

    ''' <summary>
    ''' One span of a beam element: RevitId and SpanNum sit on the root element, and the rebar
    ''' details sit in a nested SituInfo element, which is created up front so it is never Nothing
    ''' after construction.
    ''' </summary>
    <XmlRoot("SpanRebar")>
    Public Class SpanRebar
        ''' <summary>
        ''' 图元ID
        ''' </summary>
        <DisplayName("RevitId")>
        <XmlAttribute("RevitId")>
        Public Property RevitId As Integer '图元id
        ''' <summary>
        ''' 跨号
        ''' </summary>
        <XmlAttribute("SpanNum")>
        <DisplayName("SpanNum")>
        Public Property SpanNum As Integer
        ''' <summary>
        ''' 基础梁钢筋集合
        ''' </summary>
        <XmlElement("SituInfo")>
        Public Property SituInfo As New SituInfo
    End Class
    ''' <summary>
    ''' Rebar specifications are kept as raw strings and nothing here parses them; attributes absent
    ''' from the XML leave strings Nothing and StirrupsNum 0.
    ''' </summary>
    <XmlRoot("JzInfo")>
    Public Class JzInfo
        ''' <summary>
        ''' 上部纵筋
        ''' </summary>
        <XmlAttribute("JzUp")>
        Public Property JzUp As String
        ''' <summary>
        ''' 下部纵筋
        ''' </summary>
        <XmlAttribute("JzDown")>
        Public Property JzDown As String
        ''' <summary>
        ''' 侧面钢筋
        ''' </summary>
        <XmlAttribute("Sidesteel")>
        Public Property Sidesteel As String
        ''' <summary>
        ''' 吊筋
        ''' </summary>
        <XmlAttribute("Hooppj")>
        Public Property Hooppj As String
        ''' <summary>
        ''' 帮扎
        ''' </summary>
        <XmlAttribute("Brace")>
        Public Property Brace As String
        ''' <summary>
        ''' Shares the attribute name StirrupsNum with SituInfo.
        ''' </summary>
        <XmlAttribute("StirrupsNum")>
        Public Property StirrupsNum As Integer
    End Class
    ''' <summary>
    ''' LeftZzRevitId and RightZzRevitId are plain integers, so a missing attribute reads back as 0,
    ''' not as an absent value.
    ''' </summary>
    <XmlRoot("SituInfo")>
    Public Class SituInfo
        ''' <summary>
        ''' 左上部钢筋
        ''' </summary>
        <XmlAttribute("Leftsteel")>
        Public Property Leftsteel As String
        ''' <summary>
        ''' 右上部钢筋
        ''' </summary>
        <XmlAttribute("Rightsteel")>
        Public Property Rightsteel As String
        ''' <summary>
        ''' 上部跨中钢筋
        ''' </summary>
        <XmlAttribute("Centersteel")>
        Public Property Centersteel As String
        ''' <summary>
        ''' 下部钢筋
        ''' </summary>
        <XmlAttribute("Bottomsteel")>
        Public Property Bottomsteel As String
        ''' <summary>
        ''' 侧面钢筋
        ''' </summary>
        <XmlAttribute("Sidesteel")>
        Public Property Sidesteel As String
        ''' <summary>
        ''' 吊筋
        ''' </summary>
        <XmlAttribute("Hooppj")>
        Public Property Hooppj As String
        ''' <summary>
        ''' 帮扎
        ''' </summary>
        <XmlAttribute("Brace")>
        Public Property Brace As String
        ''' <summary>
        ''' 左侧支座暗梁编号
        ''' </summary>
        <XmlAttribute("LeftZzRevitId")>
        Public Property LeftZzRevitId As Integer
        ''' <summary>
        ''' 右侧支座暗梁编号
        ''' </summary>
        <XmlAttribute("RightZzRevitId")>
        Public Property RightZzRevitId As Integer
        ''' <summary>
        ''' 箍筋条数
        ''' </summary>
        <XmlAttribute("StirrupsNum")>
        Public Property StirrupsNum As Integer
    End Class
    ''' <summary>
    ''' ConcreteStrengthGrade is created with the object, but BoardProperty stays Nothing until it
    ''' is assigned or read from XML.
    ''' </summary>
    <XmlRoot("ProjectSet")>
    Public Class ProjectSet
        ''' <summary>
        ''' The element name matches the property name.
        ''' </summary>
        <XmlElement(GetType(ConcreteStrengthGrade), DataType:="", ElementName:="ConcreteStrengthGrade")>
        Public Property ConcreteStrengthGrade As New ConcreteStrengthGrade
        <XmlElement(GetType(BoardProperty), DataType:="", ElementName:="BoardProperty")>
        Public Property BoardProperty As BoardProperty
    End Class
    ''' <summary>
    ''' The deserializer constructs the object before reading attributes, so each default call runs
    ''' and any attribute present in the XML then overwrites its result.
    ''' </summary>
    <XmlRoot("ConcreteStrengthGrade")>
    Public Class ConcreteStrengthGrade
        ''' <summary>
        ''' 筏板基础主梁
        ''' </summary>
        <XmlAttribute("RaftFoundationBoard")>
        Public Property RaftFoundationBoard As String = RegexLib.GetLibRegex.GetConcreteStrengthGrade()
        ''' <summary>
        ''' 独立基础
        ''' </summary>
        <XmlAttribute("IndependentFoundation")>
        Public Property IndependentFoundation As String = RegexLib.GetLibRegex.GetConcreteStrengthGrade()
        ''' <summary>
        ''' 基础联系梁
        ''' </summary>
        <XmlAttribute("FoundationBeam")>
        Public Property FoundationBeam As String = RegexLib.GetLibRegex.GetConcreteStrengthGrade()
    End Class
    ''' <summary>
    ''' Only Name is an XML attribute; the other public read/write properties are written as child
    ''' elements named after the property.
    ''' </summary>
    <XmlRoot("BoardProperty")>
    Public Class BoardProperty
        ''' <summary>
        ''' Hidden from the property grid but still serialized, defaulting to the raft foundation
        ''' label.
        ''' </summary>
        <XmlAttribute("Name")>
        <Browsable(False)>
        Public Property Name As String = "筏板基础"
        <Category("标识符")>
        <DisplayName("标识符")>
        Public Property Keyword As String = ""
        <Category("属性")>
        <DisplayName("厚度(mm)")>
        Public Property Thick As Integer
        ''' <summary>
        ''' The default is the first of the three listed choices.
        ''' </summary>
        <Category("属性")>
        <DisplayName("生成板规则")>
        <TypeConverter(GetType(RenraRio.TypeConverterEx.ComboListConverter))>
        <ComboList("中心线", "外围一圈按外边线其余按中心线", "内边线")>
        Public Property CreateBoardRule As String = "中心线"
        ''' <summary>
        ''' Defaults to 10 mm when never set or absent from the XML.
        ''' </summary>
        <Category("属性")>
        <DisplayName("闭合误差(mm)")>
        Public Property ClosingError As Integer = 10
        ''' <summary>
        ''' Hidden from the grid; serialized as a ListBoardSettingItem element holding one
        ''' BoardSettingItem element per entry.
        ''' </summary>
        <Browsable(False)>
        Public Property ListBoardSettingItem As New List(Of BoardSettingItem)
        ''' <summary>
        ''' 根据楼层获取对应的筏板参数设置项
        ''' </summary>
        ''' <param name="floor"></param>
        ''' <returns></returns>
        Public Function GetBoardSettingItem(floor As Integer) As List(Of BoardSettingItem)
            Dim list As New List(Of BoardSettingItem)
            ' Reads the list of the BoardProperty inside the shared m_DbM project, not this
            ' instance's list, so that project and its BoardProperty must exist.
            For Each item In m_DbM.ProjectDb.ProjectSet.BoardProperty.ListBoardSettingItem
                ' An item matching several floors is returned for each floor asked; list order is
                ' kept.
                If item.IsContainsFloor(floor) Then
                    list.Add(item)
                End If
            Next

            ' An empty list, never Nothing, when no item contains the floor.
            Return list
        End Function


    End Class


End Namespace
