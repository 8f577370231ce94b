' Plain XML-serializable record of an independent foundation's rebar data with no behaviour of its
' own; every value is a string attribute except the integer RevitId.
Namespace DB

    ''' <summary>
    ''' Serialized under the root element IndependentFoundationRebar; the DisplayName attributes set
    ''' the labels shown in a property grid.
    ''' </summary>
    <System.Xml.Serialization.XmlRoot("IndependentFoundationRebar")>
    Public Class IndependentFoundationRebar

        <ComponentModel.DisplayName("Name")>
        <System.Xml.Serialization.XmlAttribute("Name")>
        Public Property Name As String

        ''' <summary>
        ''' These four values are kept as raw strings; nothing in this class parses or validates
        ''' them.
        ''' </summary>
        <ComponentModel.DisplayName("zxdj")>
        <System.Xml.Serialization.XmlAttribute("zxdj")>
        Public Property zxdj As String

        <ComponentModel.DisplayName("hxdj")>
        <System.Xml.Serialization.XmlAttribute("hxdj")>
        Public Property hxdj As String

        <ComponentModel.DisplayName("jdzxmj")>
        <System.Xml.Serialization.XmlAttribute("jdzxmj")>
        Public Property jdzxmj As String

        <ComponentModel.DisplayName("jdhxmj")>
        <System.Xml.Serialization.XmlAttribute("jdhxmj")>
        Public Property jdhxmj As String

        <System.Xml.Serialization.XmlAttribute("pFloor")>
        <ComponentModel.DisplayName("楼层")>
        Public Property pFloor As String

        <ComponentModel.DisplayName("RevitId")>
        <System.Xml.Serialization.XmlAttribute("RevitId")>
        Public Property RevitId As Integer

        <System.Xml.Serialization.XmlAttribute("StructureType")>
        <System.ComponentModel.DisplayName("StructureType")>
        Public Property StructureType As String

    End Class

End Namespace
