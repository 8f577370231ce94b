Imports RenraRio

''' <summary>
''' A row of the overlay window's tree: a category header (a text, no region) or a drawing region
''' under the header ParentID.
''' </summary>
Public Class DrawingOverlayData
    ''' <summary>The region of the row; Nothing for a header.</summary>
    Public mDrawingRegion As DrawingRegion

    Public Property ID As Long
    Public Property ParentID As Long
    Public Property DisplayName As String

    ''' <summary>A region row under the header parentId, shown by the region's name.</summary>
    Public Sub New(ByVal parentId As Long, ByVal region As DrawingRegion)
        mDrawingRegion = region
        Me.ID = region.Id
        Me.ParentID = parentId
        DisplayName = region.Name
    End Sub

    ''' <summary>A header row with the text text.</summary>
    Public Sub New(ByVal id As Long, ByVal parentId As Long, ByVal text As String)
        Me.ID = id
        Me.ParentID = parentId
        DisplayName = text
    End Sub
End Class
