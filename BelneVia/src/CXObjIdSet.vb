''' <summary>
''' Holds a set of 64-bit ids in which -1 is never stored. Add is the only filter, and AddRange goes
''' through it. UnionWith merges another set's ids into this one without that filter. UnionWithRe
''' does the opposite and copies this set into a caller's set.
''' </summary>
Public Class CXObjIdSet
    Private mSet As New HashSet(Of Int64)

    Public ReadOnly Property Count() As Integer
        Get
            Return mSet.Count
        End Get
    End Property

    Public Sub Add(ByVal id As Int64)
        ' -1 is dropped here, so it never enters the set through Add or AddRange.
        If id = -1 Then
            Return
        End If
        If mSet.Contains(id) Then
            Return
        End If
        mSet.Add(id)
    End Sub

    Public Sub AddRange(ByVal objs As IEnumerable(Of Int64))
        For Each item In objs
            Me.Add(item)
        Next
    End Sub

    Public Function Contains(ByVal id As Int64) As Boolean
        Return mSet.Contains(id)
    End Function

    Public Sub Remove(ByVal id As Int64)
        If mSet.Contains(id) Then
            mSet.Remove(id)
        End If
    End Sub

    Public Sub Clear()
        mSet.Clear()
    End Sub

    Public Sub UnionWith(ByVal objIdSet As CXObjIdSet)
        If objIdSet Is Nothing Then
            Return
        End If
        mSet.UnionWith(objIdSet.mSet)
    End Sub
    ''' <summary>
    ''' Writes this set's ids into the caller's set and leaves this set unchanged.
    ''' </summary>
    Public Sub UnionWithRe(ByRef objIdSet As HashSet(Of Int64))
        If objIdSet Is Nothing Then
            Return
        End If
        objIdSet.UnionWith(mSet)
    End Sub
End Class
