Imports MxDrawXLib
Imports BelneVia.Geometry

Namespace Box
    ''' <summary>
    ''' Spatial grid of ApiObjects over the cells of a CxBox(,) (as CxBoxUtity.GetSplitBoxs3 builds
    ''' it: first index along y, second along x). An object is kept in every cell its box meets, so a
    ''' query only scans the cells around it. Erased objects (ApiObject.Erased) stay stored but are
    ''' left out of the results until UndoDel restores them.
    ''' </summary>
    Public Class BoxManager
        Private mBoxs As CxBox(,)
        ''' <summary>
        ''' Objects per cell, same shape as mBoxs.
        ''' </summary>
        Private mCells As List(Of ApiObject)(,)
        ''' <summary>
        ''' Every object in the order added; GetAll returns this order.
        ''' </summary>
        Private mAll As New List(Of ApiObject)
        ''' <summary>
        ''' Objects whose box meets no cell. Every query checks them too.
        ''' </summary>
        Private mOutside As New List(Of ApiObject)

        Public Sub New(ByVal boxs As CxBox(,))
            mBoxs = boxs
            ReDim mCells(boxs.GetLength(0) - 1, boxs.GetLength(1) - 1)
            For i As Integer = 0 To boxs.GetLength(0) - 1
                For j As Integer = 0 To boxs.GetLength(1) - 1
                    mCells(i, j) = New List(Of ApiObject)
                Next
            Next
        End Sub

        ''' <summary>
        ''' A new manager on the same cells holding the same objects; adding to one does not add to
        ''' the other.
        ''' </summary>
        Public Sub New(ByVal other As BoxManager)
            Me.New(other.mBoxs)
            For Each obj In other.mAll
                Add(obj)
            Next
        End Sub

        ''' <summary>
        ''' Number of columns (cells along x) of the grid.
        ''' </summary>
        Public ReadOnly Property ColumnLength As Integer
            Get
                Return mBoxs.GetLength(1)
            End Get
        End Property

        ''' <summary>
        ''' True when nothing was added.
        ''' </summary>
        Public ReadOnly Property IsNothing As Boolean
            Get
                Return mAll.Count = 0
            End Get
        End Property

        Public Sub Add(ByVal obj As ApiObject)
            Dim box = obj.GetCxBox()
            Dim isIn As Boolean = False
            For i As Integer = 0 To mBoxs.GetLength(0) - 1
                For j As Integer = 0 To mBoxs.GetLength(1) - 1
                    If mBoxs(i, j).InsertctBox(box) Then
                        mCells(i, j).Add(obj)
                        isIn = True
                    End If
                Next
            Next
            If Not isIn Then mOutside.Add(obj)
            mAll.Add(obj)
        End Sub

        ''' <summary>
        ''' Objects not erased whose box meets the box minPt-maxPt, each once, in the order added.
        ''' </summary>
        Public Function FiltleByBox(ByVal minPt As MxDrawPoint, ByVal maxPt As MxDrawPoint) As List(Of ApiObject)
            Dim found As New HashSet(Of ApiObject)
            For i As Integer = 0 To mBoxs.GetLength(0) - 1
                For j As Integer = 0 To mBoxs.GetLength(1) - 1
                    If Not mBoxs(i, j).InsertctBox(minPt, maxPt) Then Continue For
                    For Each obj In mCells(i, j)
                        If Not obj.IsErased AndAlso Not found.Contains(obj) AndAlso obj.GetCxBox().InsertctBox(minPt, maxPt) Then found.Add(obj)
                    Next
                Next
            Next
            For Each obj In mOutside
                If Not obj.IsErased AndAlso obj.GetCxBox().InsertctBox(minPt, maxPt) Then found.Add(obj)
            Next
            Return mAll.Where(Function(o) found.Contains(o)).ToList()
        End Function

        Public Function FiltleByBox(ByVal box As CxBox) As List(Of ApiObject)
            Return FiltleByBox(box.mMinPt, box.mMaxPt)
        End Function

        ''' <summary>
        ''' As FiltleByBox(minPt, maxPt), only the objects of the given type (or derived from it).
        ''' </summary>
        Public Function FiltleByBox(ByVal minPt As MxDrawPoint, ByVal maxPt As MxDrawPoint, ByVal type As Type) As List(Of ApiObject)
            Return FiltleByBox(minPt, maxPt).Where(Function(o) type.IsInstanceOfType(o)).ToList()
        End Function

        ''' <summary>
        ''' Objects not erased of the given type (or derived from it), in the order added.
        ''' </summary>
        Public Function GetAll(ByVal type As Type) As List(Of ApiObject)
            Return mAll.Where(Function(o) Not o.IsErased AndAlso type.IsInstanceOfType(o)).ToList()
        End Function

        ''' <summary>
        ''' Drops every object, erased or not; the cells stay for new ones.
        ''' </summary>
        Public Sub ClearData()
            For Each cell In mCells
                cell.Clear()
            Next
            mOutside.Clear()
            mAll.Clear()
        End Sub

        ''' <summary>
        ''' All objects in the order added; erased ones only when isContainErased.
        ''' </summary>
        Public Function GetAll(ByVal isContainErased As Boolean) As List(Of ApiObject)
            If isContainErased Then Return New List(Of ApiObject)(mAll)
            Return mAll.Where(Function(o) Not o.IsErased).ToList()
        End Function

        ''' <summary>
        ''' Brings back the erased objects with this id.
        ''' </summary>
        Public Sub UndoDel(ByVal id As Long)
            For Each obj In mAll
                If obj.Id = id AndAlso obj.IsErased Then obj.UnErased()
            Next
        End Sub

        ''' <summary>
        ''' A manager on the same cells holding deep copies (ApiObject.Copy(True)) of the objects not
        ''' erased.
        ''' </summary>
        Public Function Copy() As BoxManager
            Dim ret As New BoxManager(mBoxs)
            For Each obj In mAll
                If obj.IsErased Then Continue For
                ret.Add(obj.Copy(True))
            Next
            Return ret
        End Function
    End Class
End Namespace
