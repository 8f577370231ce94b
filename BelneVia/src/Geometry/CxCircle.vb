' Wraps an MxDraw circle as a CxGeometry, keeping its center as InsertPt and its radius. One
' constructor reads them from an existing circle; the other builds a new circle from a point and a
' radius.
Imports RaldaZa.MxBase.MxMath
Imports MxDrawXLib
Imports System.Math
Namespace Geometry
    Public Class CxCircle
        Inherits CxGeometry
        Public Sub New(pl As MxDrawCircle)
            MyBase.New()
            mPl = pl
            Init()
        End Sub

        Friend Sub New(pInsertPt As MxDrawPoint, pRadius As Double)
            MyBase.New
            ' InsertPt and Radius are plain auto-properties, so setting them later does not move
            ' or resize the wrapped circle.
            InsertPt = pInsertPt
            Radius = pRadius
            mPl = New MxDrawCircleClass
            mPl.Center = pInsertPt
            mPl.Radius = pRadius
        End Sub

        Private Sub Init()

            InsertPt = mPl.Center
            Radius = mPl.Radius
        End Sub
        Private mPl As MxDrawCircle
        Property InsertPt As MxDrawPoint
        Property Radius As Double
        Public Overrides ReadOnly Property mEntity As MxDrawEntity
            Get
                Return mPl
            End Get
        End Property
    End Class
End Namespace
