Imports CadLib

''' <summary>
''' Closed-area work on the CadCore canvas: turns a traced point collection into a union of its
''' line and arc pieces.
''' </summary>
Public Interface ICloseCADo
    Sub UnionPsToUnion(ByVal CadObj As CadCore, ByVal Ps As Collection, ByRef Union As UnionBlock)
End Interface

Partial Public Class MXCloseClass
    Implements ICloseCADo
End Class
