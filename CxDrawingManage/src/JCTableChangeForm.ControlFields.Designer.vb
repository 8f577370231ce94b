Partial Class JCTableChangeForm
    Inherits BelneVia.Command.ExcuteFormCmdBase
    Implements PickBoxChange1

    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents grdSrcData As System.Windows.Forms.DataGridView

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents SpbDeleteGrddestRow As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SpbAddGrddestRow As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SpbGridSet As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton5 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SpbSaveData As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SpbClear As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GridDest As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridDestView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents Type As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents JCName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BaseElevation As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TopElevation As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SectionSizeS1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents WidthA1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents HeightB1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ThicknessH1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SectionSizeS2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents WidthA2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents HeightB2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ThicknessH2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SectionSizeS3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents WidthA3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents HeightB3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ThicknessH3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents hxdj As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents zxdj As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BeType As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents ComboBoxJCType As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents CbbJCType As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents SplitContainerControl1 As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents RbZTable As System.Windows.Forms.RadioButton
    Friend WithEvents RbHTable As System.Windows.Forms.RadioButton
    Friend WithEvents SpbNumX2 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents jdhxmj As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents jdzxmj As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
End Class
