Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace DB
''' <summary>
''' Every field is an XML attribute. A Nothing string is left out and reads back as Nothing. A
''' missing RevitId reads back as 0, and non-numeric text makes deserialization throw.
''' </summary>
<XmlRoot("CoreWallRebar")>
Public Class CoreWallRebar
    ''' <summary>
    '''标识
    ''' </summary> 
    <XmlAttribute("Name"), DisplayName("Name")> Public Property Name As String

    ''' <summary>
    '''水平筋排法
    ''' </summary> 
    <XmlAttribute("spfb"), DisplayName("spfb")> Public Property spfb As String


    ''' <summary>
    '''垂直筋排法
    ''' </summary> 
    <XmlAttribute("czfb"), DisplayName("czfb")> Public Property czfb As String

    ''' <summary>
    '''其它拉结筋
    ''' </summary> 
    <XmlAttribute("qtljj"), DisplayName("qtljj")> Public Property qtljj As String

    ''' <summary>
    '''楼层
    ''' </summary> 
    <XmlAttribute("pFloor"), DisplayName("楼层")> Public Property pFloor As String

    ''' <summary>
    '''RevitId
    ''' </summary> 
    <XmlAttribute("RevitId"), DisplayName("RevitId")> Public Property RevitId As Integer

    ''' <summary>
    '''StructureType
    ''' </summary> 
    <XmlAttribute("StructureType"), DisplayName("StructureType")> Public Property StructureType As String
End Class

End Namespace
