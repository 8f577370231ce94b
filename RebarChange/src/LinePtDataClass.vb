' Holds an id, graphics block, point list, joint name and color.
Imports CadLib
Public Class LinePtDataClass
    Public id As Integer
    Public obj As CadLib.GraphicsBlock
    Public points As New List(Of CadLib.PointDouble)
    Friend ExpansionJointName As String
    Friend color As Drawing.Color
End Class
