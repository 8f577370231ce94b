' Holds project settings serialized to XML as ProjectParameter: drawing mirror records, an axis
' component copy item, and a mirror axis given by a border id and start and end points.
Imports System.Xml.Serialization

<XmlRoot("ProjectParameter")>
Public Class ProjectParameter
    Private _axisComponentCopyItem As New AxisComponentCopyItem

    <XmlArray("DrawingMirrorItem")>
    Property DrawingMirrorItem As New List(Of DrawingMirrorData)

    ''' <summary>
    ''' Linear scan that returns True at the first matching DrawingId and False for an empty list.
    ''' </summary>
    Public Function ContainsDrawingMirrorId(drawingId As Integer) As Boolean
        For Each itm As DrawingMirrorData In DrawingMirrorItem
            If itm.DrawingId = drawingId Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Backed by a field created at construction, so reads return an instance unless Nothing is
    ''' assigned.
    ''' </summary>
    <XmlElement(GetType(AxisComponentCopyItem), DataType:="", ElementName:="AxisComponentCopyItem")>
    Property AxisComponentCopyItem As AxisComponentCopyItem
        Get
            Return _axisComponentCopyItem
        End Get
        Set(Value As AxisComponentCopyItem)
            _axisComponentCopyItem = Value
        End Set
    End Property


    <XmlElement(GetType(Long), DataType:="", ElementName:="MirrorAxisBorderId")>
    Property MirrorAxisBorderId As Long

    <XmlElement(GetType(CADPoint), DataType:="", ElementName:="MirrorAxisStarPoint")>
    Property MirrorAxisStarPoint As New CADPoint

    <XmlElement(GetType(CADPoint), DataType:="", ElementName:="MirrorAxisEndPoint")>
    Property MirrorAxisEndPoint As New CADPoint

End Class
