''' <summary>
''' One row of a tree list bound by key and parent: ID and ParentID place the row in the tree,
''' Value is the text the column "Value" shows and the caller reads back.
''' </summary>
Public Class NodeBindEx
    Public Sub New(id As Integer, parentId As Integer, value As String)
        Me.ID = id
        Me.ParentID = parentId
        Me.Value = value
    End Sub

    Public Property ID As Integer
    Public Property ParentID As Integer
    Public Property Value As String
End Class
