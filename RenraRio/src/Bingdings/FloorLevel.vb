' Wraps floor records in bindable rows that carry an ID and a parent ID, and builds lists of such
' rows. A list can optionally start with a generated default floor whose ID is 0, while the listed
' floors keep their own FloorId.
Namespace Bingdings
Public Class BoundFloorLevel
    Public Property ID As Integer
    Public Property ParentID As Integer
    Public ReadOnly Property FloorNum As String
        Get
            ' A floor numbered 0 shows its name instead of its numeric display text.
            If mFloor.Num = 0 Then
                Return mFloor.Name
            Else
                Return mFloor.NumDisplay
            End If
        End Get
    End Property
    Public ReadOnly Property NavigationTreeFloorNum As String
        Get
            Return "F" & mFloor.NumDisplay & "   层底m" & mFloor.Level & " 层顶m" & mFloor.TopLevel &
                "|"
        End Get
    End Property
    Public mFloor As FloorLevel
    Sub New(ByVal id As Integer, ByVal parentId As Integer, mFloor As FloorLevel)
        Me.ID = id
        Me.ParentID = parentId
        Me.mFloor = mFloor
    End Sub
End Class

Public Class ArrayBoundFloorLevel
    Inherits List(Of BoundFloorLevel)
    Sub New(ByVal list As List(Of FloorLevel), ByVal firstName As String)
        '默认生成一个标准层
        Dim defaultF As FloorLevel = FloorLevel.CreateFloorLevel(0, firstName, 0, 0, False)
        ' The default row's ParentID is the new floor's FloorId, whereas every listed floor gets
        ' ParentID 0.
        Me.Add(New BoundFloorLevel(0, defaultF.FloorId, defaultF))
        For Each f In list
            Me.Add(New BoundFloorLevel(f.FloorId, 0, f))
        Next
    End Sub
    Sub New(ByVal list As List(Of FloorLevel))
        For Each f In list
            Me.Add(New BoundFloorLevel(f.FloorId, 0, f))
        Next
    End Sub
End Class
End Namespace
