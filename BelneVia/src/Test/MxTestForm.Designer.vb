Namespace Test
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MxTestForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MxTestForm))
        Me.CadObj = New AxMxDrawXLib.AxMxDrawX()
        CType(Me.CadObj, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CadObj
        '
        Me.CadObj.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CadObj.Enabled = True
        Me.CadObj.Location = New System.Drawing.Point(0, 0)
        Me.CadObj.Name = "CadObj"
        Me.CadObj.OcxState = CType(resources.GetObject("CadObj.OcxState"), System.Windows.Forms.AxHost.State)
        Me.CadObj.Size = New System.Drawing.Size(1012, 486)
        Me.CadObj.TabIndex = 0
        '
        'MxTestForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1012, 486)
        Me.Controls.Add(Me.CadObj)
        Me.Name = "MxTestForm"
        Me.Text = "MxTestForm"
        CType(Me.CadObj, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents CadObj As AxMxDrawXLib.AxMxDrawX
End Class
End Namespace
