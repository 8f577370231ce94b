''' <summary>
''' Indexes XSymble objects first by drawing id and then by component type, with each type holding
''' an XSymbleArray that finds or deletes symbols by full name. ArrayXSymble.Add creates a type's
''' array the first time a symbol of that type arrives. Lookups and deletions for an unknown drawing
''' id or type do nothing or return Nothing or an empty list instead of throwing. The type-only
''' GetXSymbles walks a snapshot of the drawing ids and joins each drawing's list for that type into
''' one new list.
''' </summary>
Public Class XSymbleManager

    Private mSyDic As New Dictionary(Of String, ArrayXSymble)

    Public Sub New()
    End Sub

    Public Sub DeleteXSmyble(drawingSyId As String, componentType As String, pFullname As String)
        If mSyDic.ContainsKey(drawingSyId) Then
            mSyDic(drawingSyId).Delete(componentType, pFullname)
        End If
    End Sub

    Public Function GetXSymble(drawingId As String, componentType As String, fullname As String) As XDbSymble.XSymble
        If mSyDic.ContainsKey(drawingId) Then
            Return mSyDic(drawingId).GetXSymble(componentType, fullname)
        End If
        Return Nothing
    End Function

    Public Function GetXSymbles(componentType As String) As List(Of XDbSymble.XSymble)
        Dim Keys As New List(Of String)(mSyDic.Keys)
        Dim List As New List(Of XDbSymble.XSymble)
        For Each key In Keys
            List.AddRange(Me.GetXSymbles(key, componentType))
        Next
        Return List
    End Function

    Public Function GetXSymbles(drawingSyId As String, componentType As String) As List(Of XDbSymble.XSymble)
        If mSyDic.ContainsKey(drawingSyId) Then
            Return mSyDic(drawingSyId).GetXSymbles(componentType)
        End If
        Return New List(Of XDbSymble.XSymble)
    End Function

    Private Class ArrayXSymble
        Public DrawingSyId As String
        Private mDicType As New Dictionary(Of String, XDbSymble.XSymbleArray)

        Public Sub New(pDrawingSyId As String)
            DrawingSyId = pDrawingSyId
        End Sub

        Public Sub Add(sy As XDbSymble.XSymble)
            If mDicType.ContainsKey(sy.ComponentType) Then
                mDicType(sy.ComponentType).Add(sy)
            Else
                Dim mArray = New XDbSymble.XSymbleArray
                mArray.Add(sy)
                mDicType.Add(sy.ComponentType, mArray)
            End If
        End Sub

        Public Sub Delete(sy As XDbSymble.XSymble)
            Delete(sy.ComponentType, sy.FullName)
        End Sub

        Public Sub Delete(type As String, pFullName As String)
            If mDicType.ContainsKey(type) Then
                mDicType(type).Delete(pFullName)
            End If
        End Sub

        Public Function GetXSymble(type As String, pFullName As String) As XDbSymble.XSymble
            If mDicType.ContainsKey(type) Then
                Return mDicType(type).GetXSymble(pFullName)
            End If
            Return Nothing
        End Function

        Public Function GetXSymbles(type As String) As List(Of XDbSymble.XSymble)
            If mDicType.ContainsKey(type) Then
                Return mDicType(type).ToList
            End If
            Return New List(Of XDbSymble.XSymble)
        End Function
    End Class
End Class
