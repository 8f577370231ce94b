Namespace XDbSymble
''' <summary>
''' 构件数组
'''    例:XSymbleArray
''' </summary>
Public Class XSymbleArray
    Private ListXSymble As List(Of XSymble)

    Sub New()
        ListXSymble = New List(Of XSymble)
    End Sub

    ''' <summary>
    ''' 增加一个构件
    ''' </summary>
    ''' <param name="pXSymble"></param>
    Public Sub Add(ByVal pXSymble As XSymble)
        ListXSymble.Add(pXSymble)
    End Sub

    ''' <summary>
    ''' 通过标识名获取构件
    ''' </summary>
    ''' <param name="fullName">标识名</param>
    ''' <returns></returns>
    Public Function GetXSymble(fullName As String) As XSymble
        ' This is a linear scan where the first equal FullName wins. Nothing comes back when no
        ' symbol matches.
        For Each symble As XSymble In ListXSymble
            If symble.FullName = fullName Then
                Return symble
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' 构件数量
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Count As Integer
        Get
            Return ListXSymble.Count
        End Get
    End Property

    ''' <summary>
    ''' 返回对应索引的对象
    ''' </summary>
    ''' <param name="index">索引</param>
    ''' <returns></returns>
    Public Function Item(ByVal index As Integer) As XSymble
        ' Index must be in 0 to Count - 1, otherwise the list throws ArgumentOutOfRangeException.
        Return ListXSymble.Item(index)
    End Function

    ''' <summary>
    ''' 移除对应索引的对象
    ''' </summary>
    ''' <param name="index">索引</param>
    Public Sub RemoveAt(ByVal index As Integer)
        ListXSymble.RemoveAt(index)
    End Sub

    ''' <summary>
    ''' 删除符号名为fullName的对象
    ''' </summary>
    ''' <param name="fullName">构件标识名</param>
    Public Sub Delete(ByVal fullName As String)
        ' Only the first match is removed. Exiting right after RemoveAt also keeps the loop from
        ' indexing past the now shorter list.
        For i As Integer = 0 To ListXSymble.Count - 1
            If ListXSymble.Item(i).FullName = fullName Then
                ListXSymble.RemoveAt(i)
                Exit Sub
            End If
        Next i
    End Sub

    ''' <summary>
    ''' 返回一个列表集合 List(Of XSymble)
    ''' </summary>
    ''' <returns></returns>
    Public Function ToList() As List(Of XSymble)
        ' Returns a new list. Adding to it or removing from it leaves this array unchanged, but
        ' the XSymble objects are the same ones.
        Return ListXSymble.ToList()
    End Function

End Class

End Namespace
