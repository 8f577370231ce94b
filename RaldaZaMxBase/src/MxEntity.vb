Imports MxDrawXLib

''' <summary>A picked entity together with the drawing it was picked in.</summary>
Public Class MxEntity

    Public Sub New(cadObj As MxCadDraw, entity As MxDrawEntity)
        Me.CadObj = cadObj
        Me.Entity = entity
    End Sub

    Public ReadOnly Property CadObj As MxCadDraw
    Public ReadOnly Property Entity As MxDrawEntity

End Class
