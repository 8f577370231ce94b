Namespace Global.RaldaZa.NetExtension.ControlEx

    ''' <summary>
    ''' A TreeView that can make the node under a right click the selected one, so a context menu
    ''' opened by that click acts on the node it was opened over.
    ''' </summary>
    Public Class TreeViewEx
        Inherits TreeView

        ''' <summary>When True, a right click on a node selects it before the click is reported.</summary>
        Public Property IsSelectNodeOnRightClick As Boolean = False

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            If IsSelectNodeOnRightClick AndAlso e.Button = MouseButtons.Right Then
                Dim node = Me.GetNodeAt(e.X, e.Y)
                If node IsNot Nothing AndAlso Me.SelectedNode IsNot node Then Me.SelectedNode = node
            End If
            MyBase.OnMouseDown(e)
        End Sub
    End Class
End Namespace
