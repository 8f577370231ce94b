' Wraps a property grid so callers can remove all of its rows.
Imports DevExpress.XtraVerticalGrid
Public Class PropertyControl
    Private pGrid As PropertyGridControl
    Public Sub New(ByVal grid As PropertyGridControl)
        pGrid = grid
    End Sub
    Public Sub ClearRows()
        pGrid.Rows.Clear()
    End Sub
End Class
