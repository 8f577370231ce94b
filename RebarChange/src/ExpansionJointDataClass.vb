''' <summary>
''' Groups an id, slab shape list, type name and color.
''' </summary>
Public Class ExpansionJointDataClass
    Public id As Integer
    Public slabShapeDatas As New List(Of SlabShapeDataClass)
    Public typeName As String
    Public color As Drawing.Color
End Class
