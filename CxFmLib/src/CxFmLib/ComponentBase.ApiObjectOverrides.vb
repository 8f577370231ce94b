' Written for 008: what ComponentBase (ffErrrorUpdataTool.vb) owes its base BelneVia.Geometry.ApiObject.
' A component has no shape of its own; those that have one (Beam) override GetBoundingBox.
Imports MxDrawXLib

Namespace CxFmLib
    Partial Public Class ComponentBase

        ''' <summary>No shape: ApiObject.GetCxBox then gives an empty box.</summary>
        Protected Overrides Function GetBoundingBox() As MxDrawPoints
            Return Nothing
        End Function

        ''' <summary>A copy with its own error list; other fields are shared.</summary>
        Public Overrides Function Copy(Optional isDeep As Boolean = False) As BelneVia.Geometry.ApiObject
            Dim c As ComponentBase = CType(MemberwiseClone(), ComponentBase)
            c.Err = New ErrorClass()
            For Each e In Err.GetErrors()
                c.Err.Add(e)
            Next
            Return c
        End Function
    End Class
End Namespace
