' Splits a region into a fixed grid of cells, where each cell is a box that also holds a list of
' items of type T, so a query rectangle is tested only against the cells of rows whose combined
' box passes. Cells are placed through the default Item setter. InitQuiklyBox then unions the cell
' bounds into one box per row and one per column, and the lookup functions need those row boxes,
' so it must run first. InitMaxBouding calls the inherited InitMaxBouding on each non-empty cell,
' widens the row boxes with the result and flags empty cells IsErase so GetAllItems skips them.
Imports BelneVia.Box
Imports MxDrawXLib

''' <summary>
''' A grid cell: Add and Remove change only the item list, and the inherited CxBox bounds change
''' only through the inherited members.
''' </summary>
Public MustInherit Class BoxItemArray(Of T)
    Inherits CxBox

    Public Sub New(minPt As MxDrawPoint, maxPt As MxDrawPoint)
        MyBase.New(minPt, maxPt)
    End Sub

    ''' <summary>
    ''' Item and Remove throw ArgumentOutOfRangeException for an index outside 0 to Count - 1, as
    ''' List does.
    ''' </summary>
    Public mList As New List(Of T)

    Public ReadOnly Property Count As Integer
        Get
            Return mList.Count
        End Get
    End Property

    Public Function Item(index As Integer) As T
        Return mList.Item(index)
    End Function

    Public Sub Remove(index As Integer)
        mList.RemoveAt(index)
    End Sub

    Public Sub Add(arg As T)
        mList.Add(arg)
    End Sub

    Public MustOverride Function Clone() As T
End Class

Public Class BoxItemArrayArry(Of T)
    Implements IEnumerable

    '定义大矩形
    Dim mArrXBox As CxBox()
    Dim mArrYBox As CxBox()
    '定义小矩形数组
    Dim mAllBox(,) As BoxItemArray(Of T)

    '总的拆分链表
    '注意，只有当调用InitMaxBouding时，大矩形才会更新
    Dim mList As List(Of BoxItemArray(Of T))

    ''' <summary>
    ''' VB array sizes are upper indices, so New(2, 3) makes 3 rows by 4 columns, 12 cells, all
    ''' Nothing until set through Item; the other members dereference every cell, so all must be
    ''' assigned first.
    ''' </summary>
    Public Sub New(i As Integer, j As Integer)
        ReDim mAllBox(i, j)
    End Sub

    ''' <summary>
    ''' True when no cell holds items; For Each over a two-dimensional array visits every element,
    ''' so all cells are checked.
    ''' </summary>
    Public ReadOnly Property IsNothing As Boolean
        Get
            For Each item As BoxItemArray(Of T) In mAllBox
                If item.Count <> 0 Then
                    Return False
                End If
            Next
            Return True
        End Get
    End Property

    '仅仅设置小矩形，也调用该方法
    Public Sub InitQuiklyBox()
        Dim iRowCount As Integer = mAllBox.GetLength(0) - 1
        Dim iColCount As Integer = mAllBox.GetLength(1) - 1
        ReDim mArrXBox(iRowCount)
        For i As Integer = 0 To iRowCount
            Dim pXBox As New CxBox()
            For j As Integer = 0 To iColCount
                pXBox.UnionBox(mAllBox(i, j).mMinPt, mAllBox(i, j).mMaxPt)
            Next
            mArrXBox(i) = pXBox  '必须赋值
        Next
        ReDim mArrYBox(iColCount)
        For j As Integer = 0 To iColCount
            Dim pXBox As New CxBox()
            For i As Integer = 0 To iRowCount
                pXBox.UnionBox(mAllBox(i, j).mMinPt, mAllBox(i, j).mMaxPt)
            Next
            mArrYBox(j) = pXBox
        Next
    End Sub

    '寻找之前的房间是否有满足的
    Public Function OfInsertctFirst(minPt As MxDrawPoint, maxPt As MxDrawPoint) As BoxItemArray(Of T)
        For i As Integer = 0 To mArrXBox.Length - 1
            If mArrXBox(i).InsertctBox(minPt, maxPt) Then
                For j As Integer = 0 To mAllBox.GetLength(1) - 1
                    If mAllBox(i, j).InsertctBox(minPt, maxPt) Then
                        Return mAllBox(i, j)
                    End If
                Next
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Same row-then-cell filter, but every passing cell is collected in row-major order; an empty
    ''' list rather than Nothing when none passes.
    ''' </summary>
    Public Function OfInsertctAll(minPt As MxDrawPoint, maxPt As MxDrawPoint) As List(Of BoxItemArray(Of T))
        Dim reList As New List(Of BoxItemArray(Of T))
        For i As Integer = 0 To mArrXBox.Length - 1
            If mArrXBox(i).InsertctBox(minPt, maxPt) Then
                For j As Integer = 0 To mAllBox.GetLength(1) - 1
                    If mAllBox(i, j).InsertctBox(minPt, maxPt) Then
                        reList.Add(mAllBox(i, j))
                    End If
                Next
            End If
        Next
        Return reList
    End Function

    Public Function OfInsertctAll(pBox As CxBox) As List(Of BoxItemArray(Of T))
        Return OfInsertctAll(pBox.mMinPt, pBox.mMaxPt)
    End Function

    ''' <summary>
    ''' Write-only, used to place each cell after construction; cells are read back through the
    ''' lookups, GetAllItems or enumeration.
    ''' </summary>
    Default WriteOnly Property Item(i As Integer, j As Integer) As BoxItemArray(Of T)
        Set(value As BoxItemArray(Of T))
            mAllBox(i, j) = value
        End Set
    End Property

    ''' <summary>
    ''' Reuses and only widens the row boxes from InitQuiklyBox, so that call must come first;
    ''' mArrYBox is not updated here, and empty cells are flagged rather than unioned.
    ''' </summary>
    Public Sub InitMaxBouding()
        Dim iRowCount As Integer = mAllBox.GetLength(0) - 1
        Dim iColCount As Integer = mAllBox.GetLength(1) - 1

        For i As Integer = 0 To iRowCount
            Dim pNewBox = mArrXBox(i)
            For j As Integer = 0 To iColCount
                Dim pNewList = mAllBox(i, j)
                If pNewList.Count = 0 Then
                    pNewList.IsErase = True
                    Continue For
                End If
                pNewList.InitMaxBouding()
                pNewBox.UnionBox(pNewList.mMinPt, pNewList.mMaxPt)
            Next
        Next
    End Sub

    '获取所有节点
    Public Function GetAllItems() As List(Of T)
        ' Concatenates the items of every cell not flagged IsErase, walking mAllBox row-major, so
        ' items of cell (0,1) come before those of cell (1,0).
        Dim pRe As New List(Of T)
        For Each item As BoxItemArray(Of T) In mAllBox
            If item.IsErase Then
                Continue For
            End If
            For i As Integer = 0 To item.Count - 1
                pRe.Add(item.Item(i))
            Next
        Next
        Return pRe
    End Function

    ''' <summary>
    ''' For Each over the grid yields the cells themselves, not their items, in row-major order.
    ''' </summary>
    Private Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mAllBox.GetEnumerator()
    End Function
End Class
