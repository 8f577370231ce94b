' Groups the database's drawing regions by component type, for a chosen set of types and floors.
' The constructor keeps only regions that share at least one floor and one type with the filters.
' SetData then creates one NodeRegion per kept region and wanted type, records the matching floors
' on it and files it under that type. Keys follow the order of the system type list, and each
' type's node list is reordered by Sord at the end.
Imports RenraRio
Namespace CxFmLib
    Public Class RecoSord

        ''' <summary>
        ''' Keyed by type name and ordered by MyComparer, so every key must appear in the system
        ''' type list.
        ''' </summary>
        Private mList As SortedList(Of String, TypeOfDrawingRegions)
        Public ReadOnly Property TypeOfDrawingRegions As IList(Of TypeOfDrawingRegions)
            Get
                Return mList.Values
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return mList.Count
            End Get
        End Property

        Public Sub New(pDbm As DbManager, types As List(Of String), floors As List(Of Integer))
            Dim listDR As New List(Of RenraRio.DrawingRegion)
            For Each v In pDbm.LayerManage.DrawingRegionDic.Values
                ' A region qualifies only if both intersections are non-empty; for example, filter
                ' floors {1,3} against region floors {2,3} leaves {3}.
                Dim l As List(Of Integer) = (From i In v.Floors Where floors.Contains(i) Select i).ToList
                Dim t As List(Of String) = (From i In v.GetListType Where types.Contains(i) Select i).ToList
                If l.Count > 0 AndAlso t.Count > 0 Then
                    listDR.Add(v)
                End If
            Next
            SetData(pDbm, types, floors, listDR)
        End Sub

        Private Sub SetData(pDbm As DbManager, types As List(Of String), floors As List(Of Integer), listDR As List(Of DrawingRegion))
            Dim listAllType = pDbm.SystemDb.ComponentType.GetListType()
            mList = New SortedList(Of String, TypeOfDrawingRegions)(New MyComparer(listAllType))

            ' With types as the outer loop, a region that carries two wanted types becomes two
            ' separate NodeRegion objects, one under each type.
            For Each interest In types

                For Each v In listDR
                    If v.GetListType.Contains(interest) = False Then
                        Continue For
                    End If
                    '把当前的楼层添加到类型的自己的列表下。
                    Dim n = Add(interest, v)
                    Dim l As List(Of Integer) = (From i In v.Floors Where floors.Contains(i) Select i).ToList
                    n.Floors.AddRange(l)
                Next
            Next
            SordDr()
        End Sub

        Private Function Add(type As String, pDR As DrawingRegion) As NodeRegion
            Dim result As NodeRegion = Nothing
            If mList.ContainsKey(type) Then
                result = mList.Item(type).Add(pDR)
            Else
                Dim temp As New TypeOfDrawingRegions(type)
                result = temp.Add(pDR)
                mList.Add(type, temp)
            End If
            Return result
        End Function

        Private Sub SordDr()
            For Each item As KeyValuePair(Of String, TypeOfDrawingRegions) In mList
                item.Value.Sord()
            Next
        End Sub


        Private Class MyComparer
            Implements IComparer(Of String)
            Private dic As Dictionary(Of String, Integer)
            Public Sub New(list As List(Of String))
                dic = New Dictionary(Of String, Integer)
                For i As Integer = 0 To list.Count - 1
                    dic.Add(list(i), i)
                Next
            End Sub
            Public Function Compare(x As String, y As String) As Integer Implements IComparer(Of String).Compare
                ' Positions come from the constructor list, so "A","B" gives A=0 and B=1 and A
                ' sorts first; a name outside the list throws KeyNotFoundException.
                Dim indexX = dic(x)
                Dim indexY = dic(y)
                If indexX = indexY Then
                    Return 0
                ElseIf indexX > indexY Then
                    Return 1
                Else
                    Return -1
                End If
            End Function
        End Class

    End Class
End Namespace
