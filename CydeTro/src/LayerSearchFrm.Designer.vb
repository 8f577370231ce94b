<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LayerSearchFrm

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblFindText = New System.Windows.Forms.Label()
        Me.txtFindText = New System.Windows.Forms.TextBox()
        Me.btnFind = New System.Windows.Forms.Button()
        Me.lstLayer = New System.Windows.Forms.ListBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.lblFindText.Location = New System.Drawing.Point(12, 15)
        Me.lblFindText.Name = "lblFindText"
        Me.lblFindText.Size = New System.Drawing.Size(60, 20)
        Me.lblFindText.Text = "查找内容"
        Me.txtFindText.Location = New System.Drawing.Point(78, 12)
        Me.txtFindText.Name = "txtFindText"
        Me.txtFindText.Size = New System.Drawing.Size(139, 21)
        Me.txtFindText.TabIndex = 0
        Me.btnFind.Location = New System.Drawing.Point(223, 11)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(75, 23)
        Me.btnFind.TabIndex = 1
        Me.btnFind.Text = "查找"
        Me.lstLayer.Location = New System.Drawing.Point(12, 42)
        Me.lstLayer.Name = "lstLayer"
        Me.lstLayer.Size = New System.Drawing.Size(286, 220)
        Me.lstLayer.TabIndex = 2
        Me.btnClose.Location = New System.Drawing.Point(223, 270)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 3
        Me.btnClose.Text = "关闭"
        Me.AcceptButton = Me.btnFind
        Me.ClientSize = New System.Drawing.Size(312, 302)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblFindText, Me.txtFindText, Me.btnFind, Me.lstLayer, Me.btnClose})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LayerSearchFrm"
        Me.ShowIcon = False
        Me.Text = "图层查找"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lblFindText As System.Windows.Forms.Label
    Friend WithEvents txtFindText As System.Windows.Forms.TextBox
    Friend WithEvents btnFind As System.Windows.Forms.Button
    Friend WithEvents lstLayer As System.Windows.Forms.ListBox
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
