''' <summary>
''' Collects the objects edited since the last Save or Cancel, for a 3-D view that redraws them.
''' </summary>
Public Class Info3D
    Private ReadOnly EditFids As New List(Of Integer)

    Public Sub AddEditFid(ByVal fid As Integer)
        If Not EditFids.Contains(fid) Then EditFids.Add(fid)
    End Sub

    ''' <summary>The edits are written; a new list starts.</summary>
    Public Sub Save()
        EditFids.Clear()
    End Sub

    ''' <summary>The edits are dropped; a new list starts.</summary>
    Public Sub Cancel()
        EditFids.Clear()
    End Sub
End Class
