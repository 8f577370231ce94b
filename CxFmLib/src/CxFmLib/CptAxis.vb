' Registers the axis component list with the shared menu setup, but the base constructor skips the
' axis table name, so no menu entries are added and a click does nothing.
Imports DevExpress.XtraBars
Imports RenraRio
Namespace CxFmLib
Public Class CptAxis
    Inherits CptListBase

    Public Sub New(pComponentList As ComponentList, cmTreeList As ContextMenuStrip, PopMenuCreate As PopupMenu)
        MyBase.New(pComponentList, cmTreeList, PopMenuCreate)
    End Sub
    Public Overrides Sub ItemClick(sendObj As Object, btnName As String)

    End Sub

    Public Overrides Function GetNewName(pId As Long) As String()
        Return {DbAxis.TableName}
    End Function

End Class
End Namespace
