' Pairs a CadLib graphics block with a layer name, expansion joint name and color, all filled in
' by the constructor.
Imports CadLib
Imports System.Drawing

Public Class ExpansionJointGraphyDataClass
    Public Obj As GraphicsBlock
    Public LayerName As String
    Public ExpansionJointName As String
    Public color As Color

    Public Sub New(obj As GraphicsBlock, layerName As String, ExpansionJointName As String, color As Color)
        Me.Obj = obj
        Me.LayerName = layerName
        Me.ExpansionJointName = ExpansionJointName
        Me.color = color
    End Sub


End Class
