' Tracks the selected tree-list node and caches the data record behind it, along with that
' record's symbol. The cache is re-read only when a different node is passed in.
Imports DevExpress.XtraTreeList.Nodes
Imports RenraRio.XDbSymble
Imports RenraRio
Public Class ActivityCheckNode
    Public Sub New()

    End Sub
    Public Property DevNode As TreeListNode
    Public Property Sy As XSymble
    Public Property NewXSymbleOfType As RenraRio.GJListBdData.NewXSymbleOfType
    Public Sub RefreshCptNode(pDevNode As TreeListNode)
        If Me.DevNode Is Nothing Then
            Me.DevNode = pDevNode
        Else
            ' The same node was passed again, so the cached record and symbol are kept as they
            ' are.
            If Me.DevNode.Equals(pDevNode) Then Return
            Me.DevNode = pDevNode
        End If
        NewXSymbleOfType = pDevNode.TreeList.GetDataRecordByNode(pDevNode)
        Sy = NewXSymbleOfType.myXSymble
    End Sub
End Class
