' Holds an id, a graphics block and its slab shape list.
Imports CadLib
Public Class FloorSlabShapeDataClass
    Public id As Integer
    Public slabShapeDatas As New List(Of SlabShapeDataClass)
    Public Obj As GraphicsBlock
End Class
