<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TextResultFrm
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.gcColorSetting = New DevExpress.XtraGrid.GridControl()
        Me.gvwColorSetting = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.gdcClass = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemTextEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.gdcWord = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemTextEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.ColorPickEdit = New DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit()
        Me.ComboBox = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.btnRangeSearch = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        CType(Me.gcColorSetting, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvwColorSetting, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColorPickEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.gcColorSetting)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 13)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(421, 388)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "查询结果"
        '
        'gcColorSetting
        '
        Me.gcColorSetting.Location = New System.Drawing.Point(6, 20)
        Me.gcColorSetting.MainView = Me.gvwColorSetting
        Me.gcColorSetting.Name = "gcColorSetting"
        Me.gcColorSetting.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.ColorPickEdit, Me.ComboBox, Me.RepositoryItemTextEdit1, Me.RepositoryItemTextEdit2})
        Me.gcColorSetting.Size = New System.Drawing.Size(409, 362)
        Me.gcColorSetting.TabIndex = 6
        Me.gcColorSetting.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvwColorSetting})
        '
        'gvwColorSetting
        '
        Me.gvwColorSetting.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.gdcClass, Me.gdcWord})
        Me.gvwColorSetting.GridControl = Me.gcColorSetting
        Me.gvwColorSetting.Name = "gvwColorSetting"
        Me.gvwColorSetting.OptionsBehavior.Editable = False
        Me.gvwColorSetting.OptionsCustomization.AllowColumnMoving = False
        Me.gvwColorSetting.OptionsCustomization.AllowFilter = False
        Me.gvwColorSetting.OptionsSelection.MultiSelect = True
        Me.gvwColorSetting.OptionsView.ShowGroupPanel = False
        Me.gvwColorSetting.OptionsView.ShowIndicator = False
        '
        'gdcClass
        '
        Me.gdcClass.Caption = "大类"
        Me.gdcClass.ColumnEdit = Me.RepositoryItemTextEdit1
        Me.gdcClass.FieldName = "pClass"
        Me.gdcClass.Name = "gdcClass"
        Me.gdcClass.SortMode = DevExpress.XtraGrid.ColumnSortMode.Custom
        Me.gdcClass.Visible = True
        Me.gdcClass.VisibleIndex = 0
        Me.gdcClass.Width = 80
        '
        'RepositoryItemTextEdit1
        '
        Me.RepositoryItemTextEdit1.AutoHeight = False
        Me.RepositoryItemTextEdit1.Name = "RepositoryItemTextEdit1"
        '
        'gdcWord
        '
        Me.gdcWord.Caption = "文字"
        Me.gdcWord.ColumnEdit = Me.RepositoryItemTextEdit2
        Me.gdcWord.FieldName = "pWord"
        Me.gdcWord.Name = "gdcWord"
        Me.gdcWord.Visible = True
        Me.gdcWord.VisibleIndex = 1
        Me.gdcWord.Width = 327
        '
        'RepositoryItemTextEdit2
        '
        Me.RepositoryItemTextEdit2.AutoHeight = False
        Me.RepositoryItemTextEdit2.Name = "RepositoryItemTextEdit2"
        Me.RepositoryItemTextEdit2.ReadOnly = True
        '
        'ColorPickEdit
        '
        Me.ColorPickEdit.AutoHeight = False
        Me.ColorPickEdit.AutomaticColor = System.Drawing.Color.Black
        Me.ColorPickEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ColorPickEdit.Name = "ColorPickEdit"
        '
        'ComboBox
        '
        Me.ComboBox.AutoHeight = False
        Me.ComboBox.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBox.DropDownRows = 10
        Me.ComboBox.Name = "ComboBox"
        Me.ComboBox.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'btnRangeSearch
        '
        Me.btnRangeSearch.Location = New System.Drawing.Point(361, 407)
        Me.btnRangeSearch.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnRangeSearch.Name = "btnRangeSearch"
        Me.btnRangeSearch.Size = New System.Drawing.Size(74, 23)
        Me.btnRangeSearch.TabIndex = 13
        Me.btnRangeSearch.Text = "关闭"
        Me.btnRangeSearch.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(13, 407)
        Me.Button1.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(74, 23)
        Me.Button1.TabIndex = 14
        Me.Button1.Text = "导出"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'TextResultFrm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(446, 439)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.btnRangeSearch)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("Arial Unicode MS", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(134, Byte))
        Me.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TextResultFrm"
        Me.ShowIcon = False
        Me.Text = "查询结果"
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.gcColorSetting, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvwColorSetting, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColorPickEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnRangeSearch As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents gcColorSetting As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvwColorSetting As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents gdcClass As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents gdcWord As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColorPickEdit As DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit
    Friend WithEvents ComboBox As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents RepositoryItemTextEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents RepositoryItemTextEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
End Class
