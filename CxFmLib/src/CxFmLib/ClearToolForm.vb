' Defines a form whose constructor only builds its designer-laid controls, with no further setup.
Imports CxFmFunctionLibraryDM.RebarBaseData
Imports CxFmFunctionLibraryDM.RebarDrawingGeneral
Imports CxFmFunctionLibraryDM.RebarCalculate
Imports CxFmFunctionLibraryDM.SmartDimension
Imports CxFmFunctionLibraryDM.RebarFrameSplit
Namespace CxFmLib
Public Class ClearToolForm
    ''' <summary>
    ''' Controls exist only after InitializeComponent returns, so any added setup code must come
    ''' after it.
    ''' </summary>
    Public Sub New()
        ' 此调用是设计器所必需的。
        InitializeComponent()

    End Sub

End Class
End Namespace
