''' <summary>
''' Holds the product name, which InitClass.Init sets from the area-code entry.
''' </summary>
Friend Module PubModule
    Public ProductName As String = ""
End Module
