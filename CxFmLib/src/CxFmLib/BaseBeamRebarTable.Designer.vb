Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Docking
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraVerticalGrid
Imports DevExpress.XtraVerticalGrid.Rows

Namespace CxFmLib
Partial Class BaseBeamRebarTable
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents SbApplicationSameName As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SbDeleteColumn As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SpPutSpanData As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SbCopySpanData As SimpleButton
    Friend WithEvents GridControl1 As GridControl
    Friend WithEvents BandedGridColumn1 As BandedGridColumn
    Friend WithEvents BandedGridColumn2 As BandedGridColumn
    Friend WithEvents BandedGridColumn3 As BandedGridColumn
    Friend WithEvents BandedGridColumn4 As BandedGridColumn
    Friend WithEvents BandedGridColumn5 As BandedGridColumn
    Friend WithEvents BandedGridColumn6 As BandedGridColumn
    Friend WithEvents BandedGridColumn7 As BandedGridColumn
    Friend WithEvents BandedGridColumn8 As BandedGridColumn
    Friend WithEvents BandedGridColumn9 As BandedGridColumn
    Friend WithEvents BandedGridColumn10 As BandedGridColumn
    Friend WithEvents BandedGridColumn11 As BandedGridColumn
    Friend WithEvents BandedGridColumn12 As BandedGridColumn
    Friend WithEvents BandedGridColumn13 As BandedGridColumn
    Friend WithEvents BandedGridColumn14 As BandedGridColumn
    Friend WithEvents BandedGridColumn15 As BandedGridColumn
    Friend WithEvents BandedGridColumn16 As BandedGridColumn
    Friend WithEvents SbApplicationColumn As SimpleButton
    Friend WithEvents PanelControl1 As PanelControl
    Friend WithEvents BandedGridColumn17 As BandedGridColumn
    Friend WithEvents Label1 As Label
    Friend WithEvents CEAllVisible As CheckEdit
    Friend WithEvents CEShowBeamRebarEdit As CheckEdit
    Friend WithEvents BtnCheckRebarText As SimpleButton
    Friend WithEvents BtnRecoOriRebar As SimpleButton
End Class
End Namespace
