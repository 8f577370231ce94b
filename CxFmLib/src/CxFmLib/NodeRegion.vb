' Pairs one drawing region with the floor numbers collected for it, and exposes the region's id as
' an Integer and the first collected floor.
Imports BelneVia
Imports RenraRio
Imports MxDrawXLib

Namespace CxFmLib
    Public Class NodeRegion
        Public ReadOnly Property Dr As DrawingRegion
        Public Sub New(pDr As DrawingRegion)
            _Dr = pDr
        End Sub
        Public Property Floors As New List(Of Integer)
        ''' <summary>
        ''' Floors(0) throws on an empty list, so read this only after at least one floor has been
        ''' added.
        ''' </summary>
        Public ReadOnly Property FirstFloorId As Integer
            Get
                Return Floors(0)
            End Get
        End Property
        Public ReadOnly Property Id As Integer
            Get
                Return CInt(_Dr.Id)
            End Get
        End Property
    End Class
End Namespace
