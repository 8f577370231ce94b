Imports CadLib

Partial Public Class GraphicsBlockDataClass
    ''' <summary>Draws a line of type 0 and width 0, breaking it and the stored pieces where they cross.</summary>
    Public Sub DrawLine(pt1 As PointDouble, pt2 As PointDouble)
        DrawLine(pt1, pt2, 0)
    End Sub

    ''' <summary>Draws one line, arc, ellipse, polyline or union with type 0 and width 0.</summary>
    Public Sub DrawObj(Obj As GraphicsBlock)
        DrawObj(Obj, 0)
    End Sub
End Class
