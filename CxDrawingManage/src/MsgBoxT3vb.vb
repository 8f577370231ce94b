''' <summary>
''' Shown, without blocking, after a drawing was imported that holds proxy entities of an
''' architecture add-on (GraphicFilter.GetTzEntity), which this CAD control can't show: it tells
''' how many there are and that the drawing should be exported to the add-on's T3 format and
''' imported again. When it closes, the next file of the import queue is imported.
''' </summary>
Public Class MsgBoxT3vb
    Inherits Form

    ''' <summary>How many such entities the drawing holds.</summary>
    Public lisTzEntityCount As Integer
    ''' <summary>The tree node of the imported drawing.</summary>
    Public nodeDrawing As TreeNode

    Private ReadOnly lblMessage As New Label
    Private WithEvents btnOK As New Button

    Public Sub New()
        Me.Text = "提示"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(360, 110)
        lblMessage.SetBounds(12, 12, 336, 56)
        btnOK.Text = "确定"
        btnOK.SetBounds(273, 76, 75, 26)
        Me.Controls.Add(lblMessage)
        Me.Controls.Add(btnOK)
        Me.AcceptButton = btnOK
    End Sub

    Private Sub MsgBoxT3vb_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim drawingName = If(nodeDrawing Is Nothing, "", nodeDrawing.Text)
        lblMessage.Text = "图纸“" & drawingName & "”中有" & lisTzEntityCount & "个无法显示的代理对象，" &
                          "请在原建筑软件中将图纸导出为T3格式后重新导入。"
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub MsgBoxT3vb_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If projDBManage IsNot Nothing Then projDBManage.RaiseImportDwg()
    End Sub
End Class
