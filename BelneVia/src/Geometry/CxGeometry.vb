' Classifies drawing polylines into rectangle, special-polygon or circle wrappers and provides the
' shared base types those wrappers inherit. CreateGeomety is the entry point: it picks a wrapper
' from the first segment's bulge and, for straight outlines, from a rectangle test on the merged
' outline. CxGeometry carries the layer, color, reference and tag state that callers set through
' chainable setters. CxCurve adds start/end, length and closest-point queries, each of which reads
' the subclass-supplied mEntity as an MxDrawCurve.
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxDraw
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase

Namespace Geometry
Public Class CxGeometryUtil
    Public Shared Function CreateGeomety(pl As MxDrawXLib.MxDrawPolyline) As CxGeometry
        ' Only the bulge of the first segment is inspected; a zero bulge sends the whole outline
        ' down the straight-edge path, any other value down the circle path.
        If pl.GetBulgeAt(0) = 0 Then
            ' Collinear vertices are merged first, passing 1 to the helper, so a side split into
            ' several pieces still counts as one edge in the rectangle test.
            Dim newpl As MxDrawXLib.MxDrawPolyline = RaldaZa.MxBase.MxMath.PolylineUtil.MergeColinearPoint(pl, 1)
            If IsRect(newpl) Then
                Return New CxRect(newpl)
            Else
                Return New CxSpecial(newpl)
            End If
        Else
            Dim bounding As MxDrawXLib.MxDrawPoints = pl.GetBoundingBox2
            ' Circle centre and radius come from the bounding box alone: a box from (0,0) to
            ' (200,200) gives centre (100,100) and radius 100, taken from the box width only.
            Dim center As MxDrawXLib.MxDrawPoint = RaldaZa.MxBase.MxMath.GeometryMath.GetCenterPoint(bounding.Item(0), bounding.Item(1))
            Dim radius As Double = (bounding.Item(1).x - bounding.Item(0).x) / 2.0
            Return New CxCircle(center, radius)
        End If
    End Function
    ''' <summary>
    ''' Accepts only outlines with exactly five points whose first three sides are each at least 100
    ''' long and whose consecutive sides are perpendicular.
    ''' </summary>
    Private Shared Function IsRect(pl As MxDrawXLib.MxDrawPolyline) As Boolean
        Dim ps As MxDrawXLib.MxDrawPoints = RaldaZa.MxBase.MxMath.PolylineUtil.ToPoints(pl)
        If ps.Count <> 5 Then Return False
        Dim result As Boolean = True
        ' With five points, i runs 1 to 3, checking the three corners at points 1, 2 and 3 and the
        ' length of the side ending at each.
        For i As Integer = 1 To ps.Count - 2
            Dim pt1 = ps.Item(i - 1)
            Dim pt2 = ps.Item(i)
            Dim pt3 = ps.Item(i + 1)
            If pt1.DistanceTo(pt2) < 100 Then Return False
            If Not GeometryMath.IsTwoLineVerticle(pt1, pt2, pt2, pt3) Then
                result = False
                Exit For
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' Splits the polyline into segments and stamps each with the polyline's layer, color index and
    ''' object id, so every piece can be traced back to its source.
    ''' </summary>
    Public Shared Function PolylineToCxLines(pl As MxDrawXLib.MxDrawPolyline) As List(Of CxLine)
        Dim lptlist As List(Of MxDrawXLib.MxDrawLine) = RaldaZa.MxBase.MxMath.PolylineUtil.ToLines(pl)
        Dim cxlList As New List(Of CxLine)
        For Each line In lptlist
            Dim cxl As CxLine = New CxLine(line)
            cxl.Layer = pl.Layer
            cxl.Color = CInt(pl.colorIndex)
            cxl.Reference = pl.ObjectID
            cxlList.Add(cxl)
        Next
        Return cxlList
    End Function
    Public Sub New()
    End Sub

End Class
Public MustInherit Class CxGeometry
    Inherits ApiObject
    ''' <summary>
    ''' Subclasses supply the underlying drawing entity; bounding-box and curve queries are all
    ''' answered by it.
    ''' </summary>
    Public MustOverride ReadOnly Property mEntity As MxDrawXLib.MxDrawEntity
    Protected Friend Overrides Function GetBoundingBox() As MxDrawXLib.MxDrawPoints
        Return mEntity.GetBoundingBox2
    End Function
    '颜色
    Public Property Color As Integer
    '层名
    Public Property Layer As String
    ''' <summary>
    ''' Holds the source object id (set by PolylineToCxLines), kept apart from the id that SetId
    ''' stores through SetApiObjctId.
    ''' </summary>
    Public Property Reference As Long
    ''' <summary>
    ''' Each setter returns the same instance so calls can be chained.
    ''' </summary>
    Public Function SetColor(v As Integer) As CxGeometry
        Me.Color = v
        Return Me
    End Function
    Public Function SetLayer(v As String) As CxGeometry
        Me.Layer = v
        Return Me
    End Function
    Public Function SetId(v As Long) As CxGeometry
        Me.SetApiObjctId(v)
        Return Me
    End Function
    Public Function SetParam(layer As String, id As Long, color As Integer) As CxGeometry
        Me.Color = color
        Me.SetId(id)
        Me.Layer = layer
        Return Me
    End Function
    Public Property Tag As Object
    '代表被使用过
    Public Property IsTageed As Boolean
    Public Overrides Function Copy(Optional isDeep As Boolean = False) As ApiObject
        Throw New NotImplementedException
    End Function
    Protected Sub New()
    End Sub
End Class
Public MustInherit Class CxCurve
    Inherits CxGeometry
    Protected Sub New()
    End Sub
    ''' <summary>
    ''' The DirectCast throws if a subclass's entity is not a curve, so every CxCurve subclass must
    ''' supply a curve entity.
    ''' </summary>
    Public Function GetStartPoint() As MxDrawXLib.MxDrawPoint
        Return DirectCast(Me.mEntity, MxDrawXLib.MxDrawCurve).GetStartPoint
    End Function
    Public Function GetEndPoint() As MxDrawXLib.MxDrawPoint
        Return DirectCast(Me.mEntity, MxDrawXLib.MxDrawCurve).GetEndPoint
    End Function
    Public Overridable Function Distance() As Double
        Return DirectCast(Me.mEntity, MxDrawXLib.MxDrawCurve).GetLength2
    End Function

    ' Left out, isExpand takes the foot on the extended curve: the perpendicular foot by which callers pair parallel edges.
    Public Function GetCloseLength(pt As MxDrawXLib.MxDrawPoint, Optional isExpand As Boolean = True) As Double
        Dim intersectPt As MxDrawXLib.MxDrawPoint = Me.GetClosePt(pt, isExpand)
        Return intersectPt.DistanceTo(pt)
    End Function
    Public Function GetClosePt(pt As MxDrawXLib.MxDrawPoint, Optional isExpand As Boolean = True) As MxDrawXLib.MxDrawPoint
        Return DirectCast(Me.mEntity, MxDrawXLib.MxDrawCurve).GetClosestPointTo2(pt, isExpand)
    End Function
    ''' <summary>
    ''' Projects onto the extended curve, then requires that foot to lie on the unextended curve
    ''' within 0.1, so this is true only when the perpendicular from pt lands inside the curve's own
    ''' extent.
    ''' </summary>
    Public Function IsProjectPtOnCurve(pt As MxDrawXLib.MxDrawPoint) As Boolean
        Dim intersectPt As MxDrawXLib.MxDrawPoint = DirectCast(Me.mEntity, MxDrawXLib.MxDrawCurve).GetClosestPointTo2(pt, True)
        Return Me.IsPtOnCurve(intersectPt)
    End Function
    ''' <summary>
    ''' Defaults to the unextended curve with a 0.1 tolerance, and compares pt with its own closest
    ''' point.
    ''' </summary>
    Public Function IsPtOnCurve(pt As MxDrawXLib.MxDrawPoint, Optional isExpand As Boolean = False, Optional precision As Double = 0.1) As Boolean
        Dim intersectPt As MxDrawXLib.MxDrawPoint = DirectCast(Me.mEntity, MxDrawXLib.MxDrawCurve).GetClosestPointTo2(pt, isExpand)
        Return intersectPt.IsEqualTo(pt, precision)
    End Function

End Class

End Namespace
