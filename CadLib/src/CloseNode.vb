''' <summary>
''' One directed edge of CloseArea's network: it leads to ToPoint from the vertex that holds it,
''' comes from the shape fno/fid, and runs at Angle (degrees) from that vertex to ToPoint.
''' LeftHand and RightHand mark the sides already walked.
''' </summary>
Public Class ClosePoint
    Public fno As Integer
    Public fid As Integer
    Public ToPoint As Point
    Public Angle As Double
    Public LeftHand As Boolean
    Public RightHand As Boolean
End Class

''' <summary>A vertex of CloseArea's network (key) and its outgoing edges, keyed by the "X,Y" of their ends.</summary>
Public Class CloseLine
    Public key As Point
    Public value As New Collection
End Class

''' <summary>The shapes bounding one closed area: edge i came from layer FNOs(i), object FIDs(i).</summary>
Public Class CloseFnoFid
    Public FNOs() As Integer
    Public FIDs() As Integer
End Class
