Imports RenraRio

''' <summary>
''' Floor picker of the drawing-list and table forms: the floors given, those already chosen ticked.
''' OK gives the ticked floors, in list order, as display numbers joined by commas: "n" for storey n,
''' "n^m" for mezzanine m of storey n (the form FloorManager.GetFloorIdByDisplayNum reads).
''' </summary>
Public Class frmFloorSet

    Private mFloors As New List(Of FloorLevel)

    ''' <summary>
    ''' Shows the picker as a dialog. Returns False, leaving floorString as it was, when it is
    ''' cancelled; selectedFloors may be Nothing (none ticked).
    ''' </summary>
    Public Function ShowFrom(floors As List(Of FloorLevel), selectedFloors As List(Of FloorLevel), ByRef floorString As String) As Boolean
        mFloors = floors
        clbFloor.Items.Clear()
        For Each floor In floors
            Dim isChecked = selectedFloors IsNot Nothing AndAlso selectedFloors.Any(Function(f) f.FloorId = floor.FloorId)
            clbFloor.Items.Add(floor.FullName, isChecked)
        Next
        If Me.ShowDialog() <> DialogResult.OK Then Return False
        floorString = GetFloorString()
        Return True
    End Function

    Private Function GetFloorString() As String
        Dim parts As New List(Of String)
        For Each index As Integer In clbFloor.CheckedIndices
            Dim floor = mFloors(index)
            If floor.IsInterFloor Then
                parts.Add(floor.Num & "^" & floor.InterFloorNum)
            Else
                parts.Add(CStr(floor.Num))
            End If
        Next
        Return String.Join(",", parts)
    End Function
End Class
