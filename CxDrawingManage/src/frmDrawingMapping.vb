' Declares a form class whose constructor only builds its designer-defined controls.
Imports DevExpress.XtraTreeList.Nodes
Imports MxDrawXLib

Public Class frmDrawingMapping

    ''' <summary>
    ''' 初始化
    ''' </summary>
    Sub New()
        ' 此调用是设计器所必需的。
        InitializeComponent()
    End Sub


End Class
