Imports DevExpress.XtraEditors

''' <summary>
''' 常用操作窗体
''' </summary>
Public Class CommonOpForm


End Class
