Imports DevExpress.XtraTreeList.Nodes

''' <summary>
''' The frame (border) node chosen in the drawing catalogue; its data record is the frame.
''' </summary>
Public Class ActivityBorderNode
    Public Sub New(pDevNode As TreeListNode)
        DevNode = pDevNode
    End Sub

    Public Property DevNode As TreeListNode
End Class
