''' <summary>
''' Tally of the layers met during a recognition: each AddLayer counts one entity on that layer.
''' Readers ask for the share of a layer (its count over the total) to tell the layers that
''' really carry a component from those that carry a stray line. Layer lists are joined with ","
''' as the drawing filters take them, the most counted first.
''' </summary>
Public Class CalLayerColor
    Private mCounts As New Dictionary(Of String, Integer)

    Public Sub AddLayer(ByVal layer As String)
        If layer Is Nothing Then layer = ""
        Dim n As Integer
        mCounts.TryGetValue(layer, n)
        mCounts(layer) = n + 1
    End Sub

    Public Sub AddLayers(ByVal layer As String)
        AddLayer(layer)
    End Sub

    ''' <summary>
    ''' Counts the layer of an entity; its colour does not enter the tally.
    ''' </summary>
    Public Sub AddLayerColor(ByVal layer As String, ByVal color As Integer)
        AddLayer(layer)
    End Sub

    ''' <summary>
    ''' Adds the counts of another tally to this one.
    ''' </summary>
    Public Sub AddLayerColor(ByVal other As CalLayerColor)
        If other Is Nothing Then Return
        For Each kv In other.mCounts
            Dim n As Integer
            mCounts.TryGetValue(kv.Key, n)
            mCounts(kv.Key) = n + kv.Value
        Next
    End Sub

    ''' <summary>
    ''' Number of entities counted, over all layers.
    ''' </summary>
    Public ReadOnly Property LayerCount As Integer
        Get
            Return mCounts.Values.Sum()
        End Get
    End Property

    ''' <summary>
    ''' Share of the layer in the tally, from 0 to 1.
    ''' </summary>
    Public Function GetMLayerPercent(ByVal layer As String) As Double
        Dim total = LayerCount
        If total = 0 OrElse layer Is Nothing Then Return 0
        Dim n As Integer
        mCounts.TryGetValue(layer, n)
        Return n / total
    End Function

    ''' <summary>
    ''' True when the layer's share is above percent (by default: when it was counted at all).
    ''' </summary>
    Public Function IsContainsLayer(ByVal layer As String, Optional ByVal percent As Double = 0) As Boolean
        Return GetMLayerPercent(layer) > percent
    End Function

    ''' <summary>
    ''' Layers whose share is above percent, the most counted first.
    ''' </summary>
    Public Function GetLayerByMoreThenAsList(ByVal percent As Double) As List(Of String)
        Dim total = LayerCount
        Return mCounts.Where(Function(kv) total > 0 AndAlso kv.Value / total > percent).
            OrderByDescending(Function(kv) kv.Value).Select(Function(kv) kv.Key).ToList()
    End Function

    ''' <summary>
    ''' GetLayerByMoreThenAsList joined with ","; Nothing when no layer passes.
    ''' </summary>
    Public Function GetLayerByMoreThenAsString(ByVal percent As Double) As String
        Dim list = GetLayerByMoreThenAsList(percent)
        If list.Count = 0 Then Return Nothing
        Return String.Join(",", list)
    End Function

    ''' <summary>
    ''' Every layer counted, joined with ","; Nothing before anything was counted.
    ''' </summary>
    Public Function GetLayer() As String
        Return GetLayerByMoreThenAsString(-1)
    End Function

    ''' <summary>
    ''' Layers counted whose name holds part (layer names compare without case), the most counted first.
    ''' </summary>
    Public Function GetContains(ByVal part As String) As List(Of String)
        If String.IsNullOrEmpty(part) Then Return New List(Of String)
        Return mCounts.Where(Function(kv) kv.Key.IndexOf(part, StringComparison.OrdinalIgnoreCase) >= 0).
            OrderByDescending(Function(kv) kv.Value).Select(Function(kv) kv.Key).ToList()
    End Function

    ''' <summary>
    ''' Drops from the tally every layer that is not in layers, so only those count on.
    ''' </summary>
    Public Sub RemoveNoContains(ByVal layers As IEnumerable(Of String))
        Dim keep As New HashSet(Of String)(layers)
        For Each layer In mCounts.Keys.ToList()
            If Not keep.Contains(layer) Then mCounts.Remove(layer)
        Next
    End Sub
End Class
