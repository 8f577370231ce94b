''' <summary>
''' Child ids are -1 for none, and the shown code always sets all four together.
''' </summary>
Public Class QuadStruct

    Public id As Integer '唯一标识
    Public quadObj As QuadClass '当前四叉节点
    Public UpLeftId As Integer '左上区域四叉树节点id
    Public UpRightId As Integer '右上区域四叉树节点id
    Public DownLeftId As Integer '左下区域四叉树节点id
    Public DownRightId As Integer '右下区域四叉树节点id
    Public ObjIdList As List(Of Integer)    '四叉树节点包含列表

End Class
