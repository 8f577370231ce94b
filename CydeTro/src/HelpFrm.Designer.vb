<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HelpFrm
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
        Me.gcColorSetting = New DevExpress.XtraGrid.GridControl()
        Me.gvwColorSetting = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.gdcChar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemTextEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.gdcDefinition = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemTextEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.ColorPickEdit = New DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit()
        Me.ComboBox = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.btnRangeSearch = New System.Windows.Forms.Button()
        CType(Me.gcColorSetting, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvwColorSetting, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColorPickEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gcColorSetting
        '
        Me.gcColorSetting.Location = New System.Drawing.Point(0, -1)
        Me.gcColorSetting.MainView = Me.gvwColorSetting
        Me.gcColorSetting.Name = "gcColorSetting"
        Me.gcColorSetting.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.ColorPickEdit, Me.ComboBox, Me.RepositoryItemTextEdit1, Me.RepositoryItemTextEdit2})
        Me.gcColorSetting.Size = New System.Drawing.Size(452, 411)
        Me.gcColorSetting.TabIndex = 7
        Me.gcColorSetting.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvwColorSetting})
        '
        'gvwColorSetting
        '
        Me.gvwColorSetting.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.gdcChar, Me.gdcDefinition})
        Me.gvwColorSetting.GridControl = Me.gcColorSetting
        Me.gvwColorSetting.Name = "gvwColorSetting"
        Me.gvwColorSetting.OptionsBehavior.Editable = False
        Me.gvwColorSetting.OptionsCustomization.AllowColumnMoving = False
        Me.gvwColorSetting.OptionsCustomization.AllowFilter = False
        Me.gvwColorSetting.OptionsSelection.MultiSelect = True
        Me.gvwColorSetting.OptionsView.ShowGroupPanel = False
        Me.gvwColorSetting.OptionsView.ShowIndicator = False
        '
        'gdcChar
        '
        Me.gdcChar.Caption = "字符"
        Me.gdcChar.ColumnEdit = Me.RepositoryItemTextEdit1
        Me.gdcChar.FieldName = "pChar"
        Me.gdcChar.Name = "gdcChar"
        Me.gdcChar.SortMode = DevExpress.XtraGrid.ColumnSortMode.Custom
        Me.gdcChar.Visible = True
        Me.gdcChar.VisibleIndex = 0
        Me.gdcChar.Width = 80
        '
        'RepositoryItemTextEdit1
        '
        Me.RepositoryItemTextEdit1.AutoHeight = False
        Me.RepositoryItemTextEdit1.Name = "RepositoryItemTextEdit1"
        '
        'gdcDefinition
        '
        Me.gdcDefinition.Caption = "释义"
        Me.gdcDefinition.ColumnEdit = Me.RepositoryItemTextEdit2
        Me.gdcDefinition.FieldName = "pDefinition"
        Me.gdcDefinition.Name = "gdcDefinition"
        Me.gdcDefinition.Visible = True
        Me.gdcDefinition.VisibleIndex = 1
        Me.gdcDefinition.Width = 327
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
        Me.ComboBox.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        '
        'btnRangeSearch
        '
        Me.btnRangeSearch.Location = New System.Drawing.Point(367, 416)
        Me.btnRangeSearch.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnRangeSearch.Name = "btnRangeSearch"
        Me.btnRangeSearch.Size = New System.Drawing.Size(74, 23)
        Me.btnRangeSearch.TabIndex = 14
        Me.btnRangeSearch.Text = "关闭"
        Me.btnRangeSearch.UseVisualStyleBackColor = True
        '
        'HelpFrm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(452, 451)
        Me.Controls.Add(Me.btnRangeSearch)
        Me.Controls.Add(Me.gcColorSetting)
        Me.Font = New System.Drawing.Font("宋体", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(134, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "HelpFrm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "提示："
        CType(Me.gcColorSetting, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvwColorSetting, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColorPickEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gcColorSetting As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvwColorSetting As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents gdcChar As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemTextEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents gdcDefinition As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemTextEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents ColorPickEdit As DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit
    Friend WithEvents ComboBox As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents btnRangeSearch As System.Windows.Forms.Button
End Class
