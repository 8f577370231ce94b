''' <summary>
''' Holds NewXSymbleOfType, a record that pairs an XSymble with the ID, parent ID, name and image
''' index its constructor is given.
''' </summary>
Public Class GJListBdData

    Public Class NewXSymbleOfType
        Public Sub New(Id As Long, ParentId As Long, pStrName As String, ImageIndex As Integer, pXSymble As XDbSymble.XSymble)
            Me.ID = Id
            Me.ParentID = ParentId
            Me.StrName = pStrName
            Me.ImageIndex = ImageIndex
            Me.myXSymble = pXSymble
        End Sub
        Public Property StrName As String
        Public Property ID As Long
        Public Property ParentID As Long
        Public Property ImageIndex As Integer
        Public Property myXSymble As XDbSymble.XSymble

    End Class

End Class
