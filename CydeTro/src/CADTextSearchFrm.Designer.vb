<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CADTextSearchFrm

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblFindText = New System.Windows.Forms.Label()
        Me.txtFindText = New System.Windows.Forms.TextBox()
        Me.chkFullWordMatch = New System.Windows.Forms.CheckBox()
        Me.chkCaseSensitive = New System.Windows.Forms.CheckBox()
        Me.chkBlockText = New System.Windows.Forms.CheckBox()
        Me.btnFind = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.lblFindText.Location = New System.Drawing.Point(12, 15)
        Me.lblFindText.Name = "lblFindText"
        Me.lblFindText.Size = New System.Drawing.Size(60, 20)
        Me.lblFindText.Text = "查找内容"
        Me.txtFindText.Location = New System.Drawing.Point(78, 12)
        Me.txtFindText.Name = "txtFindText"
        Me.txtFindText.Size = New System.Drawing.Size(220, 21)
        Me.txtFindText.TabIndex = 0
        Me.chkFullWordMatch.Location = New System.Drawing.Point(12, 44)
        Me.chkFullWordMatch.Name = "chkFullWordMatch"
        Me.chkFullWordMatch.Size = New System.Drawing.Size(90, 20)
        Me.chkFullWordMatch.Text = "全字匹配"
        Me.chkCaseSensitive.Location = New System.Drawing.Point(108, 44)
        Me.chkCaseSensitive.Name = "chkCaseSensitive"
        Me.chkCaseSensitive.Size = New System.Drawing.Size(90, 20)
        Me.chkCaseSensitive.Text = "区分大小写"
        Me.chkBlockText.Location = New System.Drawing.Point(204, 44)
        Me.chkBlockText.Name = "chkBlockText"
        Me.chkBlockText.Size = New System.Drawing.Size(100, 20)
        Me.chkBlockText.Text = "包含块内文字"
        Me.btnFind.Location = New System.Drawing.Point(142, 74)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(75, 23)
        Me.btnFind.TabIndex = 1
        Me.btnFind.Text = "查找"
        Me.btnClose.Location = New System.Drawing.Point(223, 74)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "关闭"
        Me.AcceptButton = Me.btnFind
        Me.ClientSize = New System.Drawing.Size(312, 108)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblFindText, Me.txtFindText, Me.chkFullWordMatch, Me.chkCaseSensitive, Me.chkBlockText, Me.btnFind, Me.btnClose})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CADTextSearchFrm"
        Me.ShowIcon = False
        Me.Text = "文字查找"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lblFindText As System.Windows.Forms.Label
    Friend WithEvents txtFindText As System.Windows.Forms.TextBox
    Friend WithEvents chkFullWordMatch As System.Windows.Forms.CheckBox
    Friend WithEvents chkCaseSensitive As System.Windows.Forms.CheckBox
    Friend WithEvents chkBlockText As System.Windows.Forms.CheckBox
    Friend WithEvents btnFind As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
