''' <summary>
''' The plan information of the drawing frames, one row per frame, in the order they were added.
''' </summary>
Public Class DrawingListTable
    Inherits List(Of DrawingListData)

    ''' <summary>Adds a row for the frame with this id and name and returns it to be filled in.</summary>
    Public Function AddData(id As Integer, name As String) As DrawingListData
        Dim row As New DrawingListData With {.ID = id, .Name = name}
        Me.Add(row)
        Return row
    End Function
End Class

''' <summary>One frame's row: its floors and component types (comma-separated), its extent and its drawing.</summary>
Public Class DrawingListData
    Public Property ID As Integer
    Public Property Name As String
    Public Property FloorNum As String = ""
    Public Property ComponentType As String = ""
    Public Property xMin As Double
    Public Property yMin As Double
    Public Property xMax As Double
    Public Property yMax As Double
    Public Property ParentDrawingName As String = ""
End Class
