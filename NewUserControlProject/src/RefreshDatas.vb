Imports Autodesk.Revit.UI

''' <summary>
''' Handler of the external event made in InitClass.Init: when Revit runs it, the load list and the
''' two category lists are read again.
''' </summary>
Public Class RefreshDatas
    Implements IExternalEventHandler

    Public Sub Execute(app As UIApplication) Implements IExternalEventHandler.Execute
        Dim init As New InitClass()
        init.InitLoadData()
        init.ReadTjOstXml()
        init.ReadJzOstXml()
    End Sub

    Public Function GetName() As String Implements IExternalEventHandler.GetName
        Return "RefreshDatas"
    End Function
End Class
