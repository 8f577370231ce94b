' Written for 008: the names the beam pick form reads unqualified: the "not chosen" entries of its
' size and span lists, the cantilever marks of a span count ("3A": one end, "3B": both ends), and the
' entity types of beam edges and of column fills.
Namespace CxFmLib
    Partial Public Class PickBeamForm
        Private Const BjNone As String = "无"
        Private Const FzNoneSpan As String = "无"
        Private Const FzMLSpan As String = "A"
        Private Const FzMRSpan As String = "B"
        Private Const BeamLayerName As String = "LINE,ARC,LWPOLYLINE"
        Private Const PoleFillName As String = "HATCH"
    End Class
End Namespace
