' Holds one table cell found in a drawing: its text, the union block whose bounding box gives its
' position, its text objects and its row and column indices. Each method compares this cell's box
' with another cell's box, allowing a slack of 1 drawing unit, so both cells need a non-null
' Union.
Imports CadLib

Public Class Cell
    Public Property Text As String
    Public Property Union As UnionBlock
    Public Property tObjs As TextObjectBlock()
    Public RowIndex As Integer = 0
    Public ColumnIndex As Integer = 0


    Public Function isSameColumn(c As Cell) As Boolean
        Dim bbox1 As MBRDoubleVar = Me.Union.DblMbr
        Dim bbox2 As MBRDoubleVar = c.Union.DblMbr
        ' Both left and right edges must lie within 1 unit, so XMin 10 against 10.6 and XMax 50
        ' against 50.9 match.
        If Math.Abs(bbox1.XMax - bbox2.XMax) < 1 AndAlso Math.Abs(bbox1.XMin - bbox2.XMin) < 1 Then
            Return True
        End If
        Return False
    End Function

    Public Function isSameRow(c As Cell) As Boolean
        Dim bbox1 As MBRDoubleVar = Me.Union.DblMbr
        Dim bbox2 As MBRDoubleVar = c.Union.DblMbr
        If Math.Abs(bbox1.YMax - bbox2.YMax) < 1 AndAlso Math.Abs(bbox1.YMin - bbox2.YMin) < 1 Then
            Return True
        End If
        Return False
    End Function

    Public Function isRowBelongTo(c As Cell) As Boolean
        Dim bbox1 As MBRDoubleVar = Me.Union.DblMbr
        Dim bbox2 As MBRDoubleVar = c.Union.DblMbr
        ' Matches when this cell's vertical span fits inside c's span, with 1 unit of slack: c
        ' spans 10 to 20 and this one 10.5 to 19.5 gives True.
        If bbox2.YMax >= bbox1.YMax - 1 AndAlso bbox1.YMin >= bbox2.YMin - 1 Then
            Return True
        End If
        Return False
    End Function

    Public Function IsOnRight(c As Cell) As Boolean
        Dim bbox1 As MBRDoubleVar = Me.Union.DblMbr
        Dim bbox2 As MBRDoubleVar = c.Union.DblMbr
        ' Edges that touch or overlap by less than 1 unit still count as being on the right.
        If bbox1.XMin > bbox2.XMax - 1 Then
            Return True
        End If
        Return False
    End Function

    Public Function IsOnTop(c As Cell) As Boolean
        Dim bbox1 As MBRDoubleVar = Me.Union.DblMbr
        Dim bbox2 As MBRDoubleVar = c.Union.DblMbr
        ' A box whose bottom sits up to 1 unit below c's top still counts as above it.
        If bbox1.YMin > bbox2.YMax - 1 Then
            Return True
        End If
        Return False
    End Function

End Class
