' Holds one FBeam's span rebar entries for XML serialization. Each SpanRebar item is written as
' its own repeated SpanRebars element, with no wrapper element.
Imports System.Xml.Serialization

Namespace DB
<XmlRoot("FBeamRebar")>
Public Class FBeamRebar
    Private _listSpanRebar As New List(Of SpanRebar)

    ''' <summary>
    '''SpanRebars
    ''' </summary> 
    <XmlElement("SpanRebars")> Public ReadOnly Property SpanRebars As List(Of SpanRebar)
        Get
            Return _listSpanRebar
        End Get
    End Property

End Class

End Namespace
