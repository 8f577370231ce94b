Imports MxDrawXLib

Namespace Box
    ''' <summary>
    ''' Axis-aligned box of the spatial grid. The geometry (corners, intersection, union, polyline)
    ''' is RaldaZa.MxBase.MxBox's; this class gives it the name and constructors 003's callers use.
    ''' </summary>
    Public Class CxBox
        Inherits RaldaZa.MxBase.MxBox

        ''' <summary>
        ''' Empty box, ready to grow through UnionBox.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Square around pt with half-size prisent.
        ''' </summary>
        Public Sub New(ByVal pt As MxDrawPoint, ByVal prisent As Double)
            MyBase.New(pt, prisent)
        End Sub

        ''' <summary>
        ''' Box around all the points.
        ''' </summary>
        Public Sub New(ByVal ps As MxDrawPoints)
            MyBase.New(ps)
        End Sub

        ''' <summary>
        ''' Box around the points of the array.
        ''' </summary>
        Public Sub New(ByVal ps As MxDrawPoint())
            MyBase.New(ps)
        End Sub

        ''' <summary>
        ''' Corners as given, min first.
        ''' </summary>
        Public Sub New(ByVal minPt As MxDrawPoint, ByVal maxPt As MxDrawPoint)
            MyBase.New(minPt, maxPt)
        End Sub

        ''' <summary>
        ''' Set on a box that holds nothing, so that walks over a grid of boxes skip it.
        ''' </summary>
        Public Property IsErase As Boolean

        ''' <summary>
        ''' Grows the box to take in pt.
        ''' </summary>
        Public Sub GetMaxBounding(ByVal pt As MxDrawPoint)
            UnionBox(pt, pt)
        End Sub
    End Class
End Namespace
