' Records one board rebar for XML: its Revit id, floor and left point coordinates as attributes,
' plus a list of BoardRebarRange items written as repeated ListBoardRebarRange elements. The
' DisplayName attributes supply labels for display.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace DB
<XmlRoot("BoardRebar")>
Public Class BoardRebar
    ''' <summary>
    '''RevitId
    ''' </summary> 
    <XmlAttribute("RevitId"), DisplayName("RevitId")> Public Property RevitId As Integer

    ''' <summary>
    '''楼层
    ''' </summary> 
    <XmlAttribute("pFloor"), DisplayName("楼层")> Public Property pFloor As String

    ''' <summary>
    '''板筋左点x
    ''' </summary> 
    <XmlAttribute("pLeftPtx"), DisplayName("板筋左点x")> Public Property pLeftPtx As Double

    ''' <summary>
    '''板筋左点y
    ''' </summary> 
    <XmlAttribute("pLeftPty"), DisplayName("板筋左点y")> Public Property pLeftPty As Double

    ''' <summary>
    '''板筋范围
    ''' </summary> 
    <XmlElement("ListBoardRebarRange")> Public Property ListBoardRebarRange As New List(Of BoardRebarRange)
End Class
End Namespace
