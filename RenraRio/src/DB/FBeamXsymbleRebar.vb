' Describes one FBeam record for XML. Scalar identifiers (structure type, name, Revit id, floor
' and floor display text) are written as attributes. A JzInfo child element and a list of
' FBeamRebar entries, each holding span rebar, complete the record.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace DB
<XmlRoot("FBeamXsymbleRebar")>
Public Class FBeamXsymbleRebar

    ''' <summary>
    ''' The list is created with the object, so the read-only property never returns Nothing.
    ''' XmlSerializer fills it on load by adding items to this same list.
    ''' </summary>
    Private _listFBeamRebar As New List(Of FBeamRebar)

    ''' <summary>
    '''FBeamRebars
    ''' </summary> 
    <XmlElement("FBeamRebars")> Public ReadOnly Property FBeamRebars As List(Of FBeamRebar)
        Get
            Return _listFBeamRebar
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
    <DisplayName("pFloor"), XmlAttribute("pFloor")> Public Property pFloor As String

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
