Imports MxDrawXLib

Namespace Geometry
    Partial Public Class CxLine
        ''' <summary>
        ''' Wraps a copy of a drawing line, flattened to z = 0 like New(spt, ept). The id, layer and
        ''' colour come from the line; a line with no ObjectID gets a default id, as TalteTro does.
        ''' </summary>
        Public Sub New(ByVal line As MxDrawLine)
            Me.New(line.StartPoint, line.EndPoint)
            If line.ObjectID = 0 Then
                SetApiObjctDefautId()
            Else
                SetApiObjctId(line.ObjectID)
            End If
            Layer = line.Layer
            Color = line.colorIndex
        End Sub
    End Class
End Namespace
