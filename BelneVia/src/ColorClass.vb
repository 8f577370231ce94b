' Resolves an entity's effective color index, following by-layer colors to their layer, and
' converts a .NET Color into an MxDraw color.
Imports MxDrawXLib

Public Class ColorClass
    Public Shared Function GetEntityColor(ByVal pEntity As MxDrawCurve) As Integer
        Dim iColr As Integer = pEntity.colorIndex
        If iColr = 256 Then  'bylayer
            Dim pLayer As MxDrawLayerTableRecord
            Dim pColr As Integer = 0
            ' Looks the layer up by name in the entity's own database and returns that layer's
            ' color index unchanged.
            pLayer = pEntity.Database.GetLayerTable().GetAt(pEntity.Layer, True)
            pColr = pLayer.Color.colorIndex
            Return pColr
        Else
            Return iColr
        End If
    End Function
    Public Shared Function GetMxColorByColor(ByVal color As System.Drawing.Color) As MxDrawMcCmColor
        Dim reColor As MxDrawMcCmColor = New MxDrawMcCmColorClass()
        reColor.SetRGB(color.R, color.G, color.B)
        Return reColor
    End Function
End Class
