<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DrawingFrameSplitFrm
    Inherits BelneVia.Command.ExcuteFormCmdBase

    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnLayer = New System.Windows.Forms.Button()
        Me.btnBlock = New System.Windows.Forms.Button()
        Me.cbLayer = New System.Windows.Forms.ComboBox()
        Me.cbBlock = New System.Windows.Forms.ComboBox()
        Me.rbLayer = New System.Windows.Forms.RadioButton()
        Me.rbBlock = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnAll = New System.Windows.Forms.Button()
        Me.btnKX = New System.Windows.Forms.Button()
        Me.lbDrawingNum = New System.Windows.Forms.Label()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnLayer)
        Me.GroupBox1.Controls.Add(Me.btnBlock)
        Me.GroupBox1.Controls.Add(Me.cbLayer)
        Me.GroupBox1.Controls.Add(Me.cbBlock)
        Me.GroupBox1.Controls.Add(Me.rbLayer)
        Me.GroupBox1.Controls.Add(Me.rbBlock)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 13)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(353, 90)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "选择图框方式"
        '
        'btnLayer
        '
        Me.btnLayer.Location = New System.Drawing.Point(290, 52)
        Me.btnLayer.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnLayer.Name = "btnLayer"
        Me.btnLayer.Size = New System.Drawing.Size(58, 23)
        Me.btnLayer.TabIndex = 20
        Me.btnLayer.Text = "选择"
        Me.btnLayer.UseVisualStyleBackColor = True
        '
        'btnBlock
        '
        Me.btnBlock.Location = New System.Drawing.Point(290, 20)
        Me.btnBlock.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnBlock.Name = "btnBlock"
        Me.btnBlock.Size = New System.Drawing.Size(58, 23)
        Me.btnBlock.TabIndex = 19
        Me.btnBlock.Text = "选择"
        Me.btnBlock.UseVisualStyleBackColor = True
        '
        'cbLayer
        '
        Me.cbLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbLayer.FormattingEnabled = True
        Me.cbLayer.Location = New System.Drawing.Point(98, 54)
        Me.cbLayer.Name = "cbLayer"
        Me.cbLayer.Size = New System.Drawing.Size(187, 20)
        Me.cbLayer.TabIndex = 3
        '
        'cbBlock
        '
        Me.cbBlock.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbBlock.FormattingEnabled = True
        Me.cbBlock.Location = New System.Drawing.Point(98, 23)
        Me.cbBlock.Name = "cbBlock"
        Me.cbBlock.Size = New System.Drawing.Size(187, 20)
        Me.cbBlock.TabIndex = 2
        '
        'rbLayer
        '
        Me.rbLayer.AutoSize = True
        Me.rbLayer.Location = New System.Drawing.Point(9, 55)
        Me.rbLayer.Name = "rbLayer"
        Me.rbLayer.Size = New System.Drawing.Size(83, 16)
        Me.rbLayer.TabIndex = 1
        Me.rbLayer.TabStop = True
        Me.rbLayer.Text = "选择图层："
        Me.rbLayer.UseVisualStyleBackColor = True
        '
        'rbBlock
        '
        Me.rbBlock.AutoSize = True
        Me.rbBlock.Location = New System.Drawing.Point(9, 24)
        Me.rbBlock.Name = "rbBlock"
        Me.rbBlock.Size = New System.Drawing.Size(47, 16)
        Me.rbBlock.TabIndex = 0
        Me.rbBlock.TabStop = True
        Me.rbBlock.Text = "块："
        Me.rbBlock.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnAll)
        Me.GroupBox2.Controls.Add(Me.btnKX)
        Me.GroupBox2.Controls.Add(Me.lbDrawingNum)
        Me.GroupBox2.Location = New System.Drawing.Point(13, 109)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(353, 54)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "选择图框"
        '
        'btnAll
        '
        Me.btnAll.Location = New System.Drawing.Point(290, 18)
        Me.btnAll.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnAll.Name = "btnAll"
        Me.btnAll.Size = New System.Drawing.Size(58, 23)
        Me.btnAll.TabIndex = 21
        Me.btnAll.Text = "全部框选"
        Me.btnAll.UseVisualStyleBackColor = True
        '
        'btnKX
        '
        Me.btnKX.Location = New System.Drawing.Point(228, 18)
        Me.btnKX.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnKX.Name = "btnKX"
        Me.btnKX.Size = New System.Drawing.Size(58, 23)
        Me.btnKX.TabIndex = 21
        Me.btnKX.Text = "手动框选"
        Me.btnKX.UseVisualStyleBackColor = True
        '
        'lbDrawingNum
        '
        Me.lbDrawingNum.AutoSize = True
        Me.lbDrawingNum.Location = New System.Drawing.Point(15, 23)
        Me.lbDrawingNum.Name = "lbDrawingNum"
        Me.lbDrawingNum.Size = New System.Drawing.Size(71, 12)
        Me.lbDrawingNum.TabIndex = 0
        Me.lbDrawingNum.Text = "图框数量：0"
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(287, 167)
        Me.btnStart.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(74, 23)
        Me.btnStart.TabIndex = 18
        Me.btnStart.Text = "开始拆分"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'DrawingFrameSplitFrm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(378, 202)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("宋体", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(134, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DrawingFrameSplitFrm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "图框拆分"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents btnStart As Button
    Friend WithEvents cbBlock As ComboBox
    Friend WithEvents rbLayer As RadioButton
    Friend WithEvents rbBlock As RadioButton
    Friend WithEvents btnLayer As Button
    Friend WithEvents btnBlock As Button
    Friend WithEvents cbLayer As ComboBox
    Friend WithEvents btnAll As Button
    Friend WithEvents btnKX As Button
    Friend WithEvents lbDrawingNum As Label
End Class
