' Describes one beam record for XML. Scalar identifiers (structure type, name, Revit id, floor and
' floor display text) are written as attributes. A JzInfo child element and a list of BeamRebar
' entries, each holding span rebar, complete the record.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace DB
<XmlRoot("BeamXsymbleRebar")>
Public Class BeamXsymbleRebar

    ''' <summary>
    ''' The list is created with the object, so the read-only property never returns Nothing.
    ''' XmlSerializer fills it on load by adding items to this same list.
    ''' </summary>
    Private _listBeamRebar As New List(Of BeamRebar)

    ''' <summary>
    '''BeamRebars
    ''' </summary> 
    <XmlElement("BeamRebars")> Public ReadOnly Property BeamRebars As List(Of BeamRebar)
        Get
            Return _listBeamRebar
        End Get
    End Property

    Public Sub New()
        ' JzInfo is assigned up front, so a new object, or one loaded from XML without a JzInfo
        ' element, still has a non-Nothing instance.
        Me.JzInfo = New JzInfo
    End Sub
    ''' <summary>
    '''StructureType
    ''' </summary> 
    <XmlAttribute("StructureType"), DisplayName("StructureType")> Public Property StructureType As String

    ''' <summary>
    '''Name
    ''' </summary> 
    <XmlAttribute("Name"), DisplayName("Name")> Public Property Name As String

    ''' <summary>
    '''RevitId
    ''' </summary> 
    <XmlAttribute("RevitId"), DisplayName("RevitId")> Public Property RevitId As Integer

    ''' <summary>
    '''pFloor
    ''' </summary> 
    <XmlAttribute("pFloor"), DisplayName("pFloor")> Public Property pFloor As String

    ''' <summary>
    '''pFloorNumDisplay
    ''' </summary> 
    <XmlAttribute("pFloorNumDisplay"), DisplayName("pFloorNumDisplay")> Public Property pFloorNumDisplay As String

    ''' <summary>
    '''JzInfo
    ''' </summary> 
    <XmlElement("JzInfo")> Public Property JzInfo As JzInfo
End Class

End Namespace
