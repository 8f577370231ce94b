' Holds an id, a graphics block and a point-to-double dictionary.
Imports CadLib
Public Class SlabShapeDataClass
    Public id As Integer
    Public obj As GraphicsBlock
    Public ptDataDic As New Dictionary(Of PointDouble, Double)
End Class
