Imports RaldaZa.MxBase.Layer

''' <summary>
''' Entity-type filters (group code 5020, comma lists) and a layer name that the axis recognition
''' selects with.
''' </summary>
Friend NotInheritable Class CxDxfStr
    ''' <summary>
    ''' Straight curves an axis or a leader is drawn with. Hits are read as MxDrawLine unless they
    ''' are polylines, so arcs are not in the list.
    ''' </summary>
    Public Const CLINE As String = DxfTypeName.Line & "," & DxfTypeName.Polyline
    Public Const BLOCKREFERCE As String = DxfTypeName.BlockReference
    Public Const MTEXT As String = DxfTypeName.MText
    ''' <summary>
    ''' Every kind of dimension (the DXF name the aligned and rotated ones share).
    ''' </summary>
    Public Const AXIS_Dim As String = "DIMENSION"
    ''' <summary>
    ''' Layer of dimension lines: a curve on it next to a marker is a dimension line, not the axis.
    ''' </summary>
    Public Const [DIM] As String = "DIM"

    Private Sub New()
    End Sub
End Class

''' <summary>
''' Entity types AiRecoAxis selects round a marker circle.
''' </summary>
Friend NotInheritable Class DxfName
    Public Const Circle As String = DxfTypeName.Circle
    ''' <summary>
    ''' Curves that may meet ("insert" into) the circle: the leader candidates. Every hit is read as
    ''' an MxDrawCurve, so block references are not among them (Explode has broken them up).
    ''' </summary>
    Public Const Insert As String = CxDxfStr.CLINE

    Private Sub New()
    End Sub
End Class
