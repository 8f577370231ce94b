''' <summary>
''' Keeps distinct integer widths and tracks their largest and smallest values as they are added.
''' Double inputs are rounded to integers first. Contains can also match a stored width that is near
''' the requested one.
''' </summary>
Public Class WidthArray
    Private mHasWidth As New HashSet(Of Integer)
    ''' <summary>
    ''' Max and Min start at opposite extremes, so the first Add replaces both through the
    ''' comparisons below.
    ''' </summary>
    Public Property Max As Integer = Int32.MinValue
    Public Property Min As Integer = Int32.MaxValue

    Public ReadOnly Property Count As Integer
        Get
            Return mHasWidth.Count
        End Get
    End Property

    Public Sub Add(ByVal arg As Integer)
        If mHasWidth.Contains(arg) Then
            Return
        End If
        mHasWidth.Add(arg)
        If mHasWidth.Count = 0 Then
            Max = arg
            Min = arg
        Else
            If arg > Max Then
                Max = arg
            End If
            If arg < Min Then
                Min = arg
            End If
        End If
    End Sub

    Public Sub Add(ByVal arg As Double)
        ' CType rounds to the nearest integer, with halves going to the even neighbour, so 2.5
        ' becomes 2 and 3.7 becomes 4.
        Add(CType(arg, Integer))
    End Sub

    ''' <summary>
    ''' When this returns False, reWidth is left unchanged.
    ''' </summary>
    Public Function Contains(ByVal arg As Integer, Optional ByRef reWidth As Integer = Nothing, Optional precision As Integer = 5) As Boolean
        If mHasWidth.Contains(arg) Then
            reWidth = arg
            Return True
        End If

        ' After an exact lookup fails, each stored width is checked in the set's iteration order.
        ' The first one strictly within precision is returned: for arg 102, a stored 100 and
        ' precision 5, the difference is 2, so reWidth becomes 100.
        For Each item In mHasWidth
            If Math.Abs(item - arg) < precision Then
                reWidth = item
                Return True
            End If
        Next
        Return False
    End Function

    Public Function Contains(ByVal arg As Double, Optional ByRef reWidth As Integer = Nothing, Optional precision As Integer = 5) As Boolean
        Return Contains(CType(arg, Integer), reWidth, precision)

    End Function

    Public Function ToList() As List(Of Double)
        Dim list As New List(Of Double)
        For Each item In mHasWidth
            list.Add(item)
        Next
        Return list
    End Function
End Class
