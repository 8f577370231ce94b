Imports BelneVia.Sort

Public Class SortTests
    <Fact>
    Public Sub NamesSortNaturally()
        Dim list As New List(Of String) From {"B1", "A10", "12", "A2", "A1B", "3", "A1"}
        Dim ret = SortObjClass.SortObject(list)
        Assert.Same(list, ret)
        Assert.Equal(New String() {"3", "12", "A1", "A1B", "A2", "A10", "B1"}, list.ToArray())
    End Sub

    <Fact>
    Public Sub FloorsSortByFloorThenInterFloor()
        ' 1012 is the second inter floor of floor 101; 1011 its first.
        Dim list As New List(Of Integer) From {1012, 3, -1, 1011, 101}
        SortObjClass.SortFloorObj(list)
        Assert.Equal(New Integer() {-1, 3, 101, 1011, 1012}, list.ToArray())
    End Sub
End Class
