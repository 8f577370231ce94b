Partial Class JCTableChangeForm
    Inherits BelneVia.Command.ExcuteFormCmdBase
    Implements PickBoxChange1

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim SimpleContextButton1 As DevExpress.Utils.SimpleContextButton = New DevExpress.Utils.SimpleContextButton()
        Dim SimpleContextButton2 As DevExpress.Utils.SimpleContextButton = New DevExpress.Utils.SimpleContextButton()
        Dim SimpleContextButton3 As DevExpress.Utils.SimpleContextButton = New DevExpress.Utils.SimpleContextButton()
        Dim SimpleContextButton4 As DevExpress.Utils.SimpleContextButton = New DevExpress.Utils.SimpleContextButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.grdSrcData = New System.Windows.Forms.DataGridView()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GridDest = New DevExpress.XtraGrid.GridControl()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripComboBox1 = New System.Windows.Forms.ToolStripComboBox()
        Me.GridDestView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.Type = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.CbbJCType = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.JCName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BaseElevation = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TopElevation = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SectionSizeS1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.WidthA1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.HeightB1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ThicknessH1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SectionSizeS2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.WidthA2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.HeightB2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ThicknessH2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SectionSizeS3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.WidthA3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.HeightB3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ThicknessH3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.hxdj = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.zxdj = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.jdhxmj = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.jdzxmj = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BeType = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.ComboBoxJCType = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.SpbClear = New DevExpress.XtraEditors.SimpleButton()
        Me.SpbSaveData = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton5 = New DevExpress.XtraEditors.SimpleButton()
        Me.SpbDeleteGrddestRow = New DevExpress.XtraEditors.SimpleButton()
        Me.SpbAddGrddestRow = New DevExpress.XtraEditors.SimpleButton()
        Me.SpbGridSet = New DevExpress.XtraEditors.SimpleButton()
        Me.SplitContainerControl1 = New DevExpress.XtraEditors.SplitContainerControl()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.RbZTable = New System.Windows.Forms.RadioButton()
        Me.RbHTable = New System.Windows.Forms.RadioButton()
        Me.SpbNumX2 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupBox2.SuspendLayout()
        CType(Me.grdSrcData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.GridDest, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        CType(Me.GridDestView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CbbJCType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BeType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxJCType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.grdSrcData)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox2.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(4050)
        Me.GroupBox2.Size = New System.Drawing.Size(563, 287)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18358)
        '
        'grdSrcData
        '
        Me.grdSrcData.AllowUserToAddRows = False
        Me.grdSrcData.AllowUserToDeleteRows = False
        Me.grdSrcData.AllowUserToResizeColumns = False
        Me.grdSrcData.AllowUserToResizeRows = False
        Me.grdSrcData.BackgroundColor = System.Drawing.SystemColors.Window
        Me.grdSrcData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdSrcData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdSrcData.Location = New System.Drawing.Point(3, 18)
        Me.grdSrcData.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(15926)
        Me.grdSrcData.RowHeadersVisible = False
        Me.grdSrcData.RowTemplate.Height = 23
        Me.grdSrcData.Size = New System.Drawing.Size(557, 266)
        Me.grdSrcData.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GridDest)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(394)
        Me.GroupBox1.Size = New System.Drawing.Size(563, 310)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18406)
        '
        'GridDest
        '
        Me.GridDest.ContextMenuStrip = Me.ContextMenuStrip1
        Me.GridDest.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridDest.Location = New System.Drawing.Point(3, 18)
        Me.GridDest.MainView = Me.GridDestView
        Me.GridDest.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(15974)
        Me.GridDest.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.BeType, Me.ComboBoxJCType, Me.CbbJCType})
        Me.GridDest.Size = New System.Drawing.Size(557, 289)
        Me.GridDest.TabIndex = 0
        Me.GridDest.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridDestView})
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripComboBox1})
        Me.ContextMenuStrip1.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18454)
        Me.ContextMenuStrip1.ShowImageMargin = False
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(157, 33)
        '
        'ToolStripComboBox1
        '
        Me.ToolStripComboBox1.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18492)
        Me.ToolStripComboBox1.Size = New System.Drawing.Size(121, 25)
        '
        'GridDestView
        '
        Me.GridDestView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.Type, Me.JCName, Me.BaseElevation, Me.TopElevation, Me.SectionSizeS1, Me.WidthA1, Me.HeightB1, Me.ThicknessH1, Me.SectionSizeS2, Me.WidthA2, Me.HeightB2, Me.ThicknessH2, Me.SectionSizeS3, Me.WidthA3, Me.HeightB3, Me.ThicknessH3, Me.hxdj, Me.zxdj, Me.jdhxmj, Me.jdzxmj})
        Me.GridDestView.GridControl = Me.GridDest
        Me.GridDestView.IndicatorWidth = 35
        Me.GridDestView.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(15994)
        Me.GridDestView.OptionsCustomization.AllowColumnMoving = False
        Me.GridDestView.OptionsCustomization.AllowFilter = False
        Me.GridDestView.OptionsCustomization.AllowSort = False
        Me.GridDestView.OptionsMenu.EnableColumnMenu = False
        Me.GridDestView.OptionsSelection.MultiSelect = True
        Me.GridDestView.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CellSelect
        Me.GridDestView.OptionsView.ShowGroupPanel = False
        '
        'Type
        '
        Me.Type.Caption = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18532)
        Me.Type.ColumnEdit = Me.CbbJCType
        Me.Type.FieldName = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18544)
        Me.Type.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18544)
        Me.Type.Visible = True
        Me.Type.VisibleIndex = 0
        '
        'CbbJCType
        '
        Me.CbbJCType.AutoHeight = False
        Me.CbbJCType.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CbbJCType.Items.AddRange(New Object() {Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18556), Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18564), Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18572), Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18580), Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18588)})
        Me.CbbJCType.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18598)
        '
        'JCName
        '
        Me.JCName.Caption = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18620)
        Me.JCName.FieldName = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18632)
        Me.JCName.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18632)
        Me.JCName.Visible = True
        Me.JCName.VisibleIndex = 1
        '
        'BaseElevation
        '
        Me.BaseElevation.Caption = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18648)
        Me.BaseElevation.FieldName = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18662)
        Me.BaseElevation.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18662)
        Me.BaseElevation.Visible = True
        Me.BaseElevation.VisibleIndex = 2
        '
        'TopElevation
        '
        Me.TopElevation.Caption = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18692)
        Me.TopElevation.FieldName = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18706)
        Me.TopElevation.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18706)
        Me.TopElevation.Visible = True
        Me.TopElevation.VisibleIndex = 3
        '
        'SectionSizeS1
        '
        Me.SectionSizeS1.Caption = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18734)
        Me.SectionSizeS1.FieldName = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18750)
        Me.SectionSizeS1.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18750)
        Me.SectionSizeS1.Visible = True
        Me.SectionSizeS1.VisibleIndex = 4
        '
        'WidthA1
        '
        Me.WidthA1.Caption = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18780)
        Me.WidthA1.FieldName = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18794)
        Me.WidthA1.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18794)
        Me.WidthA1.Visible = True
        Me.WidthA1.VisibleIndex = 5
        '
        'HeightB1
        '
        Me.HeightB1.Caption = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18812)
        Me.HeightB1.FieldName = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18826)
        Me.HeightB1.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18826)
        Me.HeightB1.Visible = True
        Me.HeightB1.VisibleIndex = 6
        '
        'ThicknessH1
        '
        Me.ThicknessH1.Caption = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18846)
        Me.ThicknessH1.FieldName = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18858)
        Me.ThicknessH1.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18858)
        Me.ThicknessH1.Visible = True
        Me.ThicknessH1.VisibleIndex = 7
        '
        'SectionSizeS2
        '
        Me.SectionSizeS2.Caption = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18884)
        Me.SectionSizeS2.FieldName = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18900)
        Me.SectionSizeS2.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18900)
        Me.SectionSizeS2.Visible = True
        Me.SectionSizeS2.VisibleIndex = 8
        '
        'WidthA2
        '
        Me.WidthA2.Caption = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18930)
        Me.WidthA2.FieldName = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18944)
        Me.WidthA2.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18944)
        Me.WidthA2.Visible = True
        Me.WidthA2.VisibleIndex = 9
        '
        'HeightB2
        '
        Me.HeightB2.Caption = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18962)
        Me.HeightB2.FieldName = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18976)
        Me.HeightB2.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18976)
        Me.HeightB2.Visible = True
        Me.HeightB2.VisibleIndex = 10
        '
        'ThicknessH2
        '
        Me.ThicknessH2.Caption = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18996)
        Me.ThicknessH2.FieldName = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19008)
        Me.ThicknessH2.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19008)
        Me.ThicknessH2.Visible = True
        Me.ThicknessH2.VisibleIndex = 11
        '
        'SectionSizeS3
        '
        Me.SectionSizeS3.Caption = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19034)
        Me.SectionSizeS3.FieldName = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19050)
        Me.SectionSizeS3.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19050)
        Me.SectionSizeS3.Visible = True
        Me.SectionSizeS3.VisibleIndex = 12
        '
        'WidthA3
        '
        Me.WidthA3.Caption = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19080)
        Me.WidthA3.FieldName = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19094)
        Me.WidthA3.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19094)
        Me.WidthA3.Visible = True
        Me.WidthA3.VisibleIndex = 13
        '
        'HeightB3
        '
        Me.HeightB3.Caption = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19112)
        Me.HeightB3.FieldName = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19126)
        Me.HeightB3.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19126)
        Me.HeightB3.Visible = True
        Me.HeightB3.VisibleIndex = 14
        '
        'ThicknessH3
        '
        Me.ThicknessH3.Caption = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19146)
        Me.ThicknessH3.FieldName = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19158)
        Me.ThicknessH3.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19158)
        Me.ThicknessH3.Visible = True
        Me.ThicknessH3.VisibleIndex = 15
        '
        'hxdj
        '
        Me.hxdj.Caption = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19184)
        Me.hxdj.FieldName = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19196)
        Me.hxdj.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19196)
        Me.hxdj.Visible = True
        Me.hxdj.VisibleIndex = 16
        '
        'zxdj
        '
        Me.zxdj.Caption = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19208)
        Me.zxdj.FieldName = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19220)
        Me.zxdj.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19220)
        Me.zxdj.Visible = True
        Me.zxdj.VisibleIndex = 17
        '
        'jdhxmj
        '
        Me.jdhxmj.Caption = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19232)
        Me.jdhxmj.FieldName = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19244)
        Me.jdhxmj.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19244)
        Me.jdhxmj.Visible = True
        Me.jdhxmj.VisibleIndex = 18
        '
        'jdzxmj
        '
        Me.jdzxmj.Caption = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19260)
        Me.jdzxmj.FieldName = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19272)
        Me.jdzxmj.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19272)
        Me.jdzxmj.Visible = True
        Me.jdzxmj.VisibleIndex = 19
        '
        'BeType
        '
        Me.BeType.AutoHeight = False
        Me.BeType.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.BeType.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19288)
        '
        'ComboBoxJCType
        '
        Me.ComboBoxJCType.AutoHeight = False
        Me.ComboBoxJCType.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        SimpleContextButton1.AlignmentOptions.Panel = DevExpress.Utils.ContextItemPanel.Bottom
        SimpleContextButton1.AlignmentOptions.Position = DevExpress.Utils.ContextItemPosition.Far
        SimpleContextButton1.Id = New System.Guid(Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19304))
        SimpleContextButton1.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18556)
        SimpleContextButton2.AlignmentOptions.Panel = DevExpress.Utils.ContextItemPanel.Bottom
        SimpleContextButton2.AlignmentOptions.Position = DevExpress.Utils.ContextItemPosition.Far
        SimpleContextButton2.Id = New System.Guid(Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19380))
        SimpleContextButton2.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18564)
        SimpleContextButton3.AlignmentOptions.Panel = DevExpress.Utils.ContextItemPanel.Bottom
        SimpleContextButton3.AlignmentOptions.Position = DevExpress.Utils.ContextItemPosition.Far
        SimpleContextButton3.Id = New System.Guid(Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19456))
        SimpleContextButton3.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18572)
        SimpleContextButton4.AlignmentOptions.Panel = DevExpress.Utils.ContextItemPanel.Bottom
        SimpleContextButton4.AlignmentOptions.Position = DevExpress.Utils.ContextItemPosition.Far
        SimpleContextButton4.Id = New System.Guid(Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19532))
        SimpleContextButton4.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(18580)
        Me.ComboBoxJCType.ContextButtons.Add(SimpleContextButton1)
        Me.ComboBoxJCType.ContextButtons.Add(SimpleContextButton2)
        Me.ComboBoxJCType.ContextButtons.Add(SimpleContextButton3)
        Me.ComboBoxJCType.ContextButtons.Add(SimpleContextButton4)
        Me.ComboBoxJCType.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19608)
        '
        'SpbClear
        '
        Me.SpbClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SpbClear.Location = New System.Drawing.Point(389, 641)
        Me.SpbClear.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(10260)
        Me.SpbClear.Size = New System.Drawing.Size(85, 23)
        Me.SpbClear.TabIndex = 11
        Me.SpbClear.Text = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(16448)
        '
        'SpbSaveData
        '
        Me.SpbSaveData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SpbSaveData.Location = New System.Drawing.Point(480, 641)
        Me.SpbSaveData.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(16460)
        Me.SpbSaveData.Size = New System.Drawing.Size(85, 23)
        Me.SpbSaveData.TabIndex = 10
        Me.SpbSaveData.Text = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(16486)
        '
        'SimpleButton5
        '
        Me.SimpleButton5.Location = New System.Drawing.Point(5, 5)
        Me.SimpleButton5.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(1506)
        Me.SimpleButton5.Size = New System.Drawing.Size(107, 23)
        Me.SimpleButton5.TabIndex = 9
        Me.SimpleButton5.Text = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(16502)
        '
        'SpbDeleteGrddestRow
        '
        Me.SpbDeleteGrddestRow.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SpbDeleteGrddestRow.Location = New System.Drawing.Point(298, 641)
        Me.SpbDeleteGrddestRow.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(16522)
        Me.SpbDeleteGrddestRow.Size = New System.Drawing.Size(85, 23)
        Me.SpbDeleteGrddestRow.TabIndex = 8
        Me.SpbDeleteGrddestRow.Text = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(4802)
        '
        'SpbAddGrddestRow
        '
        Me.SpbAddGrddestRow.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SpbAddGrddestRow.Location = New System.Drawing.Point(207, 641)
        Me.SpbAddGrddestRow.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(16564)
        Me.SpbAddGrddestRow.Size = New System.Drawing.Size(85, 23)
        Me.SpbAddGrddestRow.TabIndex = 7
        Me.SpbAddGrddestRow.Text = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(16600)
        '
        'SpbGridSet
        '
        Me.SpbGridSet.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SpbGridSet.Location = New System.Drawing.Point(116, 641)
        Me.SpbGridSet.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(16608)
        Me.SpbGridSet.Size = New System.Drawing.Size(85, 23)
        Me.SpbGridSet.TabIndex = 5
        Me.SpbGridSet.Text = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(16632)
        '
        'SplitContainerControl1
        '
        Me.SplitContainerControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainerControl1.Horizontal = False
        Me.SplitContainerControl1.Location = New System.Drawing.Point(5, 34)
        Me.SplitContainerControl1.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(16644)
        '
        'SplitContainerControl1.Panel1
        '
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.GroupBox2)
        Me.SplitContainerControl1.Panel1.Text = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(256)
        '
        'SplitContainerControl1.Panel2
        '
        Me.SplitContainerControl1.Panel2.Controls.Add(Me.GroupBox1)
        Me.SplitContainerControl1.Panel2.Text = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(16692)
        Me.SplitContainerControl1.Size = New System.Drawing.Size(563, 602)
        Me.SplitContainerControl1.SplitterPosition = 287
        Me.SplitContainerControl1.TabIndex = 1
        Me.SplitContainerControl1.Text = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(16644)
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Location = New System.Drawing.Point(572, 6)
        Me.Panel1.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(256)
        Me.Panel1.Size = New System.Drawing.Size(305, 659)
        Me.Panel1.TabIndex = 12
        '
        'RbZTable
        '
        Me.RbZTable.AutoSize = True
        Me.RbZTable.Checked = True
        Me.RbZTable.Location = New System.Drawing.Point(123, 9)
        Me.RbZTable.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(16744)
        Me.RbZTable.Size = New System.Drawing.Size(95, 16)
        Me.RbZTable.TabIndex = 14
        Me.RbZTable.TabStop = True
        Me.RbZTable.Text = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(16764)
        Me.RbZTable.UseVisualStyleBackColor = True
        '
        'RbHTable
        '
        Me.RbHTable.AutoSize = True
        Me.RbHTable.Location = New System.Drawing.Point(227, 9)
        Me.RbHTable.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(16708)
        Me.RbHTable.Size = New System.Drawing.Size(95, 16)
        Me.RbHTable.TabIndex = 15
        Me.RbHTable.Text = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(16728)
        Me.RbHTable.UseVisualStyleBackColor = True
        '
        'SpbNumX2
        '
        Me.SpbNumX2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SpbNumX2.Location = New System.Drawing.Point(25, 641)
        Me.SpbNumX2.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19640)
        Me.SpbNumX2.Size = New System.Drawing.Size(85, 23)
        Me.SpbNumX2.TabIndex = 16
        Me.SpbNumX2.Text = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19660)
        '
        'SimpleButton1
        '
        Me.SimpleButton1.Location = New System.Drawing.Point(328, 5)
        Me.SimpleButton1.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(184)
        Me.SimpleButton1.Size = New System.Drawing.Size(75, 23)
        Me.SimpleButton1.TabIndex = 17
        Me.SimpleButton1.Text = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(16780)
        '
        'JCTableChangeForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(883, 671)
        Me.Controls.Add(Me.SimpleButton1)
        Me.Controls.Add(Me.SpbNumX2)
        Me.Controls.Add(Me.RbHTable)
        Me.Controls.Add(Me.RbZTable)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.SplitContainerControl1)
        Me.Controls.Add(Me.SpbDeleteGrddestRow)
        Me.Controls.Add(Me.SimpleButton5)
        Me.Controls.Add(Me.SpbAddGrddestRow)
        Me.Controls.Add(Me.SpbClear)
        Me.Controls.Add(Me.SpbGridSet)
        Me.Controls.Add(Me.SpbSaveData)
        Me.Location = New System.Drawing.Point(206, 168)
        Me.Name = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19672)
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = Global.btFy13pd5uf4WC4h18.kgbOBx7BanbFa22Hp9.ol99ukmDA(19710)
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.grdSrcData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.GridDest, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        CType(Me.GridDestView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CbbJCType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BeType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxJCType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
