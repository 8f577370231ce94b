' Orders MxDraw points left to right, with tolerances deciding when two X values count as the same
' column. Within a column, Y breaks the tie, ascending or descending depending on the method. The
' pairwise helpers swap their ByRef arguments and return True on a swap, so a caller's loop can
' repeat until nothing moves. TransOrderPs rotates a point ring so it starts at a chosen extreme
' point. SordObject and SordObjectData sort points and carry attached data along through the
' SordPoint pairs.
Imports MxDrawXLib

''' <summary>
'''  排序
''' </summary>
''' <remarks></remarks>
Public Class SordClass

    ''' <summary>
    ''' Pairs a point with arbitrary data, so sorting by the point carries the data along.
    ''' </summary>
    Public Class SordPoint
        Public Pt As MxDrawXLib.MxDrawPoint
        Public Data As Object
    End Class

    ''' <summary>
    '''排序原则：先按X值从小到大排序，当X的值相等时，按Y值从小到大排序。
    ''' </summary>
    ''' <param name="pt1">点1</param>
    ''' <param name="pt2">点2</param>
    ''' <param name="precision">精度</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function PtOrder(ByRef pt1 As MxDrawXLib.MxDrawPoint, ByRef pt2 As MxDrawXLib.MxDrawPoint, Optional ByVal precision As Double = 2) As Boolean
        ' X values closer than precision count as equal. Example with precision 2: pt1 (5,10) and
        ' pt2 (6,3) differ by 1 in X, so Y decides; 10 > 3, so they swap and the result is True.
        If Math.Abs(pt1.X - pt2.X) < precision Then
            If pt1.Y > pt2.Y Then
                Dim PtTemp As MxDrawXLib.MxDrawPoint = pt1
                pt1 = pt2
                pt2 = PtTemp
                Return True
            End If
        Else
            If pt1.X > pt2.X Then
                Dim PtTemp As MxDrawXLib.MxDrawPoint = pt1
                pt1 = pt2
                pt2 = PtTemp
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' 判断是不是最大点
    ''' </summary>
    ''' <param name="maxPt">最大点</param>
    ''' <param name="minPt">最小点</param>
    ''' <param name="precision">精度</param>
    ''' <returns></returns>
    Public Shared Function IsMaxPt(ByVal maxPt As MxDrawXLib.MxDrawPoint, ByVal minPt As MxDrawXLib.MxDrawPoint, Optional ByVal precision As Double = 2) As Boolean
        ' Same tolerance rule as PtOrder. True means maxPt would sort after minPt.
        If Math.Abs(maxPt.X - minPt.X) < precision Then
            Return maxPt.Y > minPt.Y
        Else
            Return maxPt.X > minPt.X
        End If
    End Function
    Public Shared Function IsMaxLoopPt(ByVal maxPt As MxDrawXLib.MxDrawPoint, ByVal minPt As MxDrawXLib.MxDrawPoint) As Boolean
        ' Uses a fixed tolerance of 2. Within a column, the point with the smaller Y counts as
        ' "max", which matches the descending-Y order of LoopPtOrder.
        If Math.Abs(maxPt.X - minPt.X) < 2 Then
            Return maxPt.Y < minPt.Y
        Else
            Return maxPt.X > minPt.X
        End If
    End Function
    ''' <summary>
    '''排序原则：先按X值从小到大排序，当X的值相等时，按Y值从大到小排序。
    ''' </summary>
    ''' <param name="pt1">点1</param>
    ''' <param name="pt2">点2</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function LoopPtOrder(ByRef pt1 As MxDrawXLib.MxDrawPoint, ByRef pt2 As MxDrawXLib.MxDrawPoint) As Boolean
        ' Like PtOrder with precision 2, except that in the same column the higher Y comes first.
        ' Example: (5,3) and (6,10) swap, so (6,10) leads.
        If Math.Abs(pt1.X - pt2.X) < 2 Then
            If pt1.Y < pt2.Y Then
                Dim PtTemp As MxDrawXLib.MxDrawPoint = pt1
                pt1 = pt2
                pt2 = PtTemp
                Return True
            End If
        Else
            If pt1.X > pt2.X Then
                Dim PtTemp As MxDrawXLib.MxDrawPoint = pt1
                pt1 = pt2
                pt2 = PtTemp
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' 按顺时针排序，保证第一个点是最上面的点
    ''' </summary>
    ''' <param name="ps"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function TransOrderPs(ByVal ps As MxDrawXLib.MxDrawPoints) As MxDrawXLib.MxDrawPoints
        ' Drops a closing point that repeats the first one within 2. The removal changes the
        ' caller's collection itself. ps must hold at least one point.
        If ps.Count > 1 AndAlso ps.Item(0).IsEqualTo(ps.Item(ps.Count - 1), 2) Then
            ps.Remove(ps.Count - 1)
        End If
        ' The scan keeps the smallest-X point. When X values are within 1, the larger Y wins.
        Dim TopPit As Integer = 0 '最上面的点的下标
        Dim PtTemp As MxDrawXLib.MxDrawPoint = RaldaZa.MxBase.MxGraphic.GraphicConstruct.ClonePoint(ps.Item(0))
        For i As Integer = 1 To ps.Count - 1
            Dim Pt As MxDrawXLib.MxDrawPoint = ps.Item(i)
            Dim JuLi As Double = Math.Abs(PtTemp.X - Pt.X)
            If Math.Abs(PtTemp.X - Pt.X) < 1 Then
                If PtTemp.Y < Pt.Y Then
                    TopPit = i
                    PtTemp = RaldaZa.MxBase.MxGraphic.GraphicConstruct.ClonePoint(Pt)
                Else
                    Continue For
                End If
            Else
                If PtTemp.X > Pt.X Then
                    TopPit = i
                    PtTemp = RaldaZa.MxBase.MxGraphic.GraphicConstruct.ClonePoint(Pt)
                Else
                    Continue For
                End If
            End If
        Next
        Dim Temps As New MxDrawXLib.MxDrawPoints
        ' Rotates the ring so it starts at TopPit while keeping the cyclic order. Example: with 4
        ' points and TopPit 2, the order becomes 2, 3, 0, 1.
        For i As Integer = TopPit To ps.Count - 1
            Temps.Add2(ps.Item(i))
        Next
        For i As Integer = 0 To TopPit - 1
            Temps.Add2(ps.Item(i))
        Next
        Return Temps
    End Function

    ''' <summary>
    ''' 将数据与点一起按顺序重新调整（先按X排序，再按Y排序)
    ''' </summary>
    ''' <param name="listPt"></param>
    ''' <param name="IList"></param>
    ''' <remarks></remarks>
    Public Shared Function SordObjectData(ByVal listPt As List(Of MxDrawXLib.MxDrawPoint), ByVal IList As System.Collections.IList) As System.Collections.IList
        ' IList must hold at least listPt.Count entries, matched by index to the points. It is
        ' overwritten in place with the data in sorted point order and returned as the same list.
        Dim lsit As New List(Of SordPoint)
        For i = 0 To listPt.Count - 1
            Dim temp As New SordPoint
            temp.Pt = listPt.Item(i)
            temp.Data = IList.Item(i)
            lsit.Add(temp)
        Next
        Dim listTemp As List(Of SordPoint) = SordObject(lsit)
        For i = 0 To listTemp.Count - 1
            IList.Item(i) = listTemp.Item(i).Data
        Next
        Return IList
    End Function

    ''' <summary>
    ''' Selection sort: each pass takes the smallest-X entry, treating X values within 0.01 as equal
    ''' and then preferring the smaller Y. It empties listObjpm. Example: (1,5), (1.005,2), (0,9)
    ''' come out as (0,9), (1.005,2), (1,5).
    ''' </summary>
    Public Shared Function SordObject(ByVal listObjpm As List(Of SordPoint)) As List(Of SordPoint)
        Dim listTemp As New List(Of SordPoint)
        While listObjpm.Count > 0
            Dim item As SordPoint = listObjpm.Item(0)
            Dim dblTempx As Double = item.Pt.X
            Dim intTemp As Integer = 0
            For i As Integer = 1 To listObjpm.Count - 1
                Dim dblX As Double = listObjpm.Item(i).Pt.X
                If Math.Abs(dblTempx - dblX) < 0.01 Then
                    Dim x As Double = listObjpm.Item(intTemp).Pt.Y
                    Dim y As Double = listObjpm.Item(i).Pt.Y
                    If x > y Then
                        intTemp = i
                    End If
                ElseIf dblTempx > dblX Then
                    dblTempx = dblX
                    intTemp = i
                End If
            Next
            ' Removing the chosen entry shrinks the input, which is what ends the While loop.
            listTemp.Add(listObjpm(intTemp))
            listObjpm.RemoveAt(intTemp)
        End While
        Return listTemp
    End Function

End Class
