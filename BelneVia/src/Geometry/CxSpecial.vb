' Wraps an arbitrary polyline as a CxGeometry. It brings the polyline to the same rotation
' direction as CxRect and uses the middle of its bounding box as InsertPt.
Imports RaldaZa.MxBase.MxMath
Imports MxDrawXLib
Imports System.Math
Namespace Geometry
    Public Class CxSpecial
        Inherits CxGeometry
        Public Sub New(pl As MxDrawPolyline)
            MyBase.New()
            If Not PolylineUtil.GetRatateDirection(pl) Then
                mPl = pl
            Else
                mPl = PolylineUtil.Reverse(pl)
            End If

            Init()
        End Sub
        Private Sub Init()
            Dim boundPt = mPl.GetBoundingBox2
            ' The insert point is the midpoint of the two bounding-box corners.
            InsertPt = GeometryMath.GetCenterPoint(boundPt(0), boundPt(1))

        End Sub
        Private mPl As MxDrawPolyline
        Property InsertPt As MxDrawPoint

        Public Overrides ReadOnly Property mEntity As MxDrawEntity
            Get
                Return mPl
            End Get
        End Property
    End Class
End Namespace
