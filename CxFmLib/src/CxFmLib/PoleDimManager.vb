' Holds the pole labels and size texts, and separately the PoleDim objects already used;
' AddRecedPoleDim appends these without removing duplicates.
Imports CxFmCommon.Constant
Imports BelneVia.Geometry
Imports DorroVio.BeamInfo

Namespace CxFmLib
Public Class PoleDimManager
    Public PoleDims As New List(Of PoleDim)
    Public PoleSizes As New List(Of MxDrawXLib.MxDrawText)
    Public RecedPoleDims As New List(Of PoleDim)

    Public Sub AddRecedPoleDim(pPoleDim As PoleDim)
        RecedPoleDims.Add(pPoleDim)
    End Sub
End Class
End Namespace
