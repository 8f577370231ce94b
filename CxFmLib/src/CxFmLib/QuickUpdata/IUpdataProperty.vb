' Contract for types that report a component type string and refresh data from an XSymble.
Imports RenraRio.XDbSymble

Namespace CxFmLib.QuickUpdata
    Public Interface IUpdataProperty
        Function GetComponentType() As String
        Sub RefreshData(sy As XSymble, ByVal isXSymble As Boolean)
    End Interface
End Namespace
