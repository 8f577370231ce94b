Partial Class DrawingProperty
    Inherits DevExpress.XtraEditors.XtraUserControl

    Friend WithEvents FileProperty As DevExpress.XtraVerticalGrid.PropertyGridControl
    Friend WithEvents PictureEdit1 As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents AxMxDrawX1 As AxMxDrawXLib.AxMxDrawX
    Friend WithEvents SuiteProperty As DevExpress.XtraVerticalGrid.PropertyGridControl

End Class
