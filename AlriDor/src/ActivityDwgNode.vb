' Holds the selected drawing tree node and resolves it to a project drawing by the node's text,
' looking it up again on every query. With no node set, or no drawing of that name, the queries
' return an empty list, Nothing, an empty string or zero.
Imports RenraRio.DB
Imports RenraRio.CxEvent
Imports CxFmCommon.UtilMessage
Public Class ActivityDwgNode
    Public Sub New()

    End Sub
    Public Property NetNode As System.Windows.Forms.TreeNode
    Public Sub SetDwgNode(pNetNode As System.Windows.Forms.TreeNode)
        NetNode = pNetNode
        ' NetNode is set before listeners are notified, so handlers that query the current drawing
        ' see the new node.
        m_DbM.RaiseSelectDwgNodeChanged(Me, New SelectDwgNodeChangedArgs)
    End Sub

    Public Function GetCurrentAllBorder() As List(Of Border)

        If NetNode Is Nothing Then Return New List(Of Border)
        Dim pDwg = m_DbM.ProjectDb.GetDrawingByName(NetNode.Text)
        If pDwg Is Nothing Then Return New List(Of Border)
        Return pDwg.DrawingBorders
    End Function
    Public Function GetCurrentDrawing() As RenraRio.DB.Drawing
        If NetNode Is Nothing Then Return Nothing
        Return m_DbM.ProjectDb.GetDrawingByName(NetNode.Text)
    End Function
    Public Function GetCurrentDrawingName() As String
        If NetNode Is Nothing Then Return ""
        Dim pDwg = m_DbM.ProjectDb.GetDrawingByName(NetNode.Text)
        If pDwg Is Nothing Then Return "" Else Return pDwg.Name
    End Function
    Public Function GetCurrentDrawingId() As Long
        Dim pDwg = GetCurrentDrawing()
        If pDwg Is Nothing Then Return 0 Else Return pDwg.ID
    End Function
End Class
