Imports System.Xml.Serialization

Namespace DB
''' <summary>
''' Every field is a value type, so each attribute is always written, zeros included. An attribute
''' missing from the XML reads back as 0.
''' </summary>
<XmlRoot("BoardRebarRange")>
Public Class BoardRebarRange
    ''' <summary>
    '''是直线
    ''' </summary> 
    <XmlAttribute("isLine")> Public Property isLine As Integer

    ''' <summary>
    '''x1
    ''' </summary> 
    <XmlAttribute("x1")> Public Property x1 As Double

    ''' <summary>
    '''y1
    ''' </summary> 
    <XmlAttribute("y1")> Public Property y1 As Double

    ''' <summary>
    '''x2
    ''' </summary> 
    <XmlAttribute("x2")> Public Property x2 As Double

    ''' <summary>
    '''y2
    ''' </summary> 
    <XmlAttribute("y2")> Public Property y2 As Double

    ''' <summary>
    '''x3
    ''' </summary> 
    <XmlAttribute("x3")> Public Property x3 As Double

    ''' <summary>
    '''y3
    ''' </summary> 
    <XmlAttribute("y3")> Public Property y3 As Double
End Class

End Namespace
