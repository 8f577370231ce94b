Partial Public Class MyPickSelect

    ''' <summary>Start of the names of the layers the picked table regions are outlined on.</summary>
    Private Const ExcelDataLayerName As String = "ExcelData"
End Class
