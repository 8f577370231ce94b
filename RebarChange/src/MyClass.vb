''' <summary>
''' CAD楼层定义
''' </summary>
Public Class CADFloorDefinition
    ''' <summary>
    ''' 楼层标高
    ''' </summary>
    Public mElevation As Double
    ''' <summary>
    ''' 楼层名称
    ''' </summary>
    Public mName As String
    ''' <summary>
    ''' 自然层号
    ''' </summary>
    Public Number As String = Nothing
    ''' <summary>
    ''' 楼层名称对应的ID
    ''' </summary>
    Public mElementId As Integer
    ''' <summary>
    ''' Ordinary method, not a constructor, so the fields are cleared back to zero or Nothing only
    ''' when a caller invokes it explicitly.
    ''' </summary>
    Public Sub FloorDefinition()
        mElevation = 0
        mName = Nothing
        Number = Nothing
        mElementId = 0
    End Sub
End Class

Public Class ComText
    Public fno As Integer '取是否添加到引用
    Public fid As Integer '对应的标识

    Public str As String '钢筋描述信息
    Public MBR As CadLib.MBRVar '包围矩形
    Public angle As Integer '角度
    Public pt As CadLib.PointDouble
    Public mbrpt As CadLib.PointDouble '包围矩形就近点
    Public textObj As CadLib.TextObjectBlock '附加的图元数据
    ''' <summary>
    ''' Created with each instance, so the list starts empty rather than Nothing.
    ''' </summary>
    Public textObjList As New List(Of CadLib.TextObjectBlock)
End Class

Public Class ComTextComparper
    Implements IComparer

    ''' <summary>
    ''' Only the first item's angle picks the axis: text within 2 degrees of 90 or 270 is treated as
    ''' vertical and ordered by Y, anything else by X; for example angle 89 gives 1 and sorts by Y,
    ''' while angle 88 gives 2 and sorts by X.
    ''' </summary>
    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Dim p1, p2 As ComText
        p1 = x
        p2 = y
        If Math.Abs(p1.angle - 90) < 2 OrElse Math.Abs(p1.angle - 270) < 2 Then
            If p1.pt.Y < p2.pt.Y Then
                Return -1
            ElseIf p1.pt.Y > p2.pt.Y Then
                Return 1
            Else
                ' Equal coordinates on the chosen axis rank as equal, leaving their order to the
                ' sort.
                Return 0
            End If
        Else
            If p1.pt.X < p2.pt.X Then
                Return -1
            ElseIf p1.pt.X > p2.pt.X Then
                Return 1
            Else
                Return 0
            End If
        End If
    End Function
End Class
