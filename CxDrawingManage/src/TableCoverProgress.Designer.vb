<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TableCoverProgress
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SpbCancle = New DevExpress.XtraEditors.SimpleButton()
        Me.SpbTrue = New DevExpress.XtraEditors.SimpleButton()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'SpbCancle
        '
        Me.SpbCancle.Location = New System.Drawing.Point(195, 78)
        Me.SpbCancle.Name = "SpbCancle"
        Me.SpbCancle.Size = New System.Drawing.Size(75, 23)
        Me.SpbCancle.TabIndex = 12
        Me.SpbCancle.Text = "取消"
        '
        'SpbTrue
        '
        Me.SpbTrue.Location = New System.Drawing.Point(114, 78)
        Me.SpbTrue.Name = "SpbTrue"
        Me.SpbTrue.Size = New System.Drawing.Size(75, 23)
        Me.SpbTrue.TabIndex = 11
        Me.SpbTrue.Text = "确定"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(14, 56)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(168, 16)
        Me.CheckBox1.TabIndex = 10
        Me.CheckBox1.Text = "覆盖所有重复名称的构件"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(24, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(161, 12)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "名称为XXX的构件已存在"
        '
        'TableCoverProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 113)
        Me.Controls.Add(Me.SpbCancle)
        Me.Controls.Add(Me.SpbTrue)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TableCoverProgress"
        Me.ShowIcon = False
        Me.Text = "是否覆盖？"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents SpbCancle As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SpbTrue As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents Label1 As Label
End Class
