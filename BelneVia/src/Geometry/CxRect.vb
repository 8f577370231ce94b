' Wraps a four-corner polyline as a rectangle. It first brings the polyline to one rotation
' direction, then sorts its corners to derive the center, the side lengths and the angle.
Imports RaldaZa.MxBase.MxMath
Imports BelneVia.Sort
Imports MxDrawXLib
Imports System.Math
Namespace Geometry
    Public Class CxRect
        Inherits CxGeometry
        Public Sub New(pl As MxDrawPolyline)
            MyBase.New()
            ' When GetRatateDirection returns True, the polyline is reversed, so every stored
            ' outline runs the same way round.
            If Not PolylineUtil.GetRatateDirection(pl) Then
                mPl = pl
            Else
                mPl = PolylineUtil.Reverse(pl)
            End If

            Init()
        End Sub
        Private Sub Init()
            Dim pts = PolylineUtil.ToPoints(mPl)
            Dim ptsSorted = OrderClass.TransOrderPs(pts)

            ' The center is where the diagonals cross, corner 0 to corner 2 and corner 1 to corner
            ' 3.
            Dim insert = GeometryMath.GetTwoLineIntersectPoint(ptsSorted(0), ptsSorted(2), ptsSorted(1), ptsSorted(3))
            InsertPt = insert

            Dim len = ptsSorted(0).DistanceTo(ptsSorted(1))
            Dim wid = ptsSorted(1).DistanceTo(ptsSorted(2))
            Angle = GeometryMath.GetLineAngle(ptsSorted(2), ptsSorted(1))

            ' Angles within 1 of 0 or 180 snap to 0. A near-horizontal rectangle at 179.5
            ' therefore reports 0.
            If GeometryMath.IsSameAngle(Angle, 180, 1) OrElse GeometryMath.IsSameAngle(Angle, 0, 1) Then
                Angle = 0
            End If

            Length = len
            Width = wid
        End Sub
        Private mPl As MxDrawPolyline
        Property Length As Double
        Property Width As Double
        Property InsertPt As MxDrawPoint
        Property Angle As Double
        Public Overrides ReadOnly Property mEntity As MxDrawEntity
            Get
                Return mPl
            End Get
        End Property
    End Class
End Namespace
