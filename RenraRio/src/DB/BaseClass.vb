' Gives derived data nodes a Name that is serialized as an XML attribute.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace DB
Public Class BaseClass
    Inherits AiFmXmlBase
    <XmlAttribute("Name")>
    <DisplayName("节点名称")>
    Public Property Name As String
End Class
End Namespace
