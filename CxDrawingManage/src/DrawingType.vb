''' <summary>
''' Carries one frame found by GetPlanBorder: name, floor text, corner pair, tree level, parent id
''' and the handle of its drawn outline.
''' </summary>
Public Class DrawingType
    Public Property judgePolyLine As String
    Public Property Pcheck As Boolean = True
    Public Property NodeID As String
    Public Property ParentID As Integer
    Public Property FloorNum As String
    Public Property DrawingName As String
    Public Property Keyvalue As KeyValuePair(Of MxDrawXLib.MxDrawPoint, MxDrawXLib.MxDrawPoint)
    Public Property Level As Integer
    Public Property GouJian As String
    Public Property DrawingNum As String
End Class
