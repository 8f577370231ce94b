' Sets the caption of the bar's first item, which is captured once at construction.
Imports DevExpress.XtraBars
Public Class GuidanceTool
    Private mBarLable As BarStaticItem
    Public Sub New(ByVal Bar3 As Bar)
        mBarLable = Bar3.ItemLinks(0).Item
    End Sub
    Public Sub SetInfo(ByVal info As String)
        If info Is Nothing Then Return
        ' Carriage returns and line feeds are stripped so the caption stays on a single line.
        info = info.Replace(vbCr, "").Replace(vbLf, "")
        mBarLable.Caption = info

    End Sub
    Public Sub SetDefault()
        mBarLable.Caption = "早上好，王芳！"
    End Sub
End Class
