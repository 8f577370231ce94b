' Cuts an axis-aligned rectangle, given by its lower-left and upper-right corners, into a grid of
' CxBox cells or into full-width or full-height strips. It also builds a BoxManager that holds
' drawing entities alongside such a grid. Every splitter follows the same recipe. It divides each
' side length by splitDist and rounds to a whole count, then stretches the cell size so that count
' of cells spans the side. It then emits count plus one cells per axis, starting from the
' lower-left corner. CreateBoxManager uses the row-first variant, and TalteTro wraps each entity
' before it is added.
Imports MxDrawXLib

Namespace Box


    Public Class CxBoxUtity
        Public Shared Function GetSplitBoxs(ByVal minPt As MxDrawPoint, ByVal maxPt As MxDrawPoint, Optional ByVal splitDist As Double = 5000) As List(Of CxBox)
            Dim xCount As Integer
            Dim yCount As Integer
            Return GetSplitBoxs(minPt, maxPt, splitDist, xCount, yCount)
        End Function
        ''' <summary>
        ''' Returns the cells column by column: all rows of column 0, then all rows of column 1, and
        ''' so on. On return, xCount and yCount hold the number of columns and rows actually
        ''' produced, so a cell can be found in the flat list at index i * yCount + j.
        ''' </summary>
        Public Shared Function GetSplitBoxs(ByVal minPt As MxDrawPoint, ByVal maxPt As MxDrawPoint, ByVal splitDist As Double, ByRef xCount As Integer, ByRef yCount As Integer) As List(Of CxBox)
            Dim bPoint As MxDrawPoints

            ' The corners are read back from the collection by position, with Item(0) taken as
            ' minPt and Item(1) as maxPt; no reordering is applied, so a minPt above or to the
            ' right of maxPt gives negative distances and cells stepping backwards.
            bPoint = New MxDrawPointsClass()
            bPoint.Add2(minPt)
            bPoint.Add2(maxPt)

            Dim dDistX As Double = bPoint.Item(1).x - bPoint.Item(0).x
            Dim dDistY As Double = bPoint.Item(1).y - bPoint.Item(0).y

            ' Assigning a Double to Integer rounds to nearest with ties to even: 12000 / 5000 =
            ' 2.4 gives 2, 12500 / 5000 = 2.5 gives 2, and 17500 / 5000 = 3.5 gives 4. A splitDist
            ' of zero makes the quotient infinite or NaN, and the conversion then throws an
            ' OverflowException.
            xCount = dDistX / splitDist
            yCount = dDistY / splitDist

            Dim dDistxperX As Double = dDistX
            Dim dDistxperY As Double = dDistY

            ' A side shorter than half of splitDist rounds to a count of 0, and its cell keeps the
            ' full side length. Otherwise the side is shared evenly, for example 12000 over a
            ' count of 2 gives cells 6000 wide.
            If xCount = 0 Then
            Else
                dDistxperX = dDistX / xCount
            End If

            If yCount = 0 Then
            Else
                dDistxperY = dDistY / yCount
            End If

            Dim reBoxs As List(Of CxBox) = New List(Of CxBox)()
            ' Both loops are inclusive, so count + 1 cells are made per axis. With a count of 2
            ' and cells 6000 wide from x = 0, columns start at 0, 6000 and 12000, and the last one
            ' ends at 18000.
            For i As Integer = 0 To xCount
                For j As Integer = 0 To yCount
                    ' New point objects are created for every cell, so no two boxes are built from
                    ' the same point instances.
                    Dim minPoint As MxDrawPoint = New MxDrawPointClass()
                    Dim maxPoint As MxDrawPoint = New MxDrawPointClass()

                    minPoint.x = bPoint.Item(0).x + dDistxperX * i
                    minPoint.y = bPoint.Item(0).y + dDistxperY * j
                    maxPoint.x = minPoint.x + dDistxperX
                    maxPoint.y = minPoint.y + dDistxperY
                    reBoxs.Add(New CxBox(minPoint, maxPoint))

                Next
            Next

            ' Turns the ByRef counts into the number of columns and rows the inclusive loops
            ' actually emitted.
            xCount = xCount + 1
            yCount = yCount + 1

            Return reBoxs
        End Function
        ''' <summary>
        ''' Builds the same grid as GetSplitBoxs but returns a two-dimensional array indexed
        ''' (column, row). Column i starts at minPt.x + i * cell width and row j starts at minPt.y +
        ''' j * cell height.
        ''' </summary>
        Public Shared Function GetSplitBoxs2(ByVal minPt As MxDrawPoint, ByVal maxPt As MxDrawPoint, ByVal splitDist As Double) As CxBox(,)
            Dim bPoint As MxDrawPoints

            bPoint = New MxDrawPointsClass()
            bPoint.Add2(minPt)
            bPoint.Add2(maxPt)

            Dim dDistX As Double = bPoint.Item(1).x - bPoint.Item(0).x
            Dim dDistY As Double = bPoint.Item(1).y - bPoint.Item(0).y

            Dim xCount As Integer = dDistX / splitDist
            Dim yCount As Integer = dDistY / splitDist

            Dim dDistxperX As Double = dDistX
            Dim dDistxperY As Double = dDistY

            If xCount <> 0 Then dDistxperX = dDistX / xCount
            If yCount <> 0 Then dDistxperY = dDistY / yCount

            ' VB array bounds are upper indices, so this allocates (xCount + 1) by (yCount + 1)
            ' slots, exactly one per loop iteration.
            Dim reBoxs As CxBox(,) = New CxBox(xCount, yCount) {}
            Dim total As List(Of CxBox) = New List(Of Box.CxBox)
            For i As Integer = 0 To xCount
                For j As Integer = 0 To yCount

                    Dim minPoint As MxDrawPoint = New MxDrawPointClass()
                    Dim maxPoint As MxDrawPoint = New MxDrawPointClass()

                    minPoint.x = bPoint.Item(0).x + dDistxperX * i
                    minPoint.y = bPoint.Item(0).y + dDistxperY * j
                    maxPoint.x = minPoint.x + dDistxperX
                    maxPoint.y = minPoint.y + dDistxperY
                    reBoxs(i, j) = New CxBox(minPoint, maxPoint)

                Next
            Next

            Return reBoxs

        End Function
        ''' <summary>
        ''' Builds the same grid again but indexes it (row, column): the first index walks along y
        ''' and the second along x. This is the layout CreateBoxManager passes to BoxManager.
        ''' </summary>
        Public Shared Function GetSplitBoxs3(ByVal minPt As MxDrawPoint, ByVal maxPt As MxDrawPoint, ByVal splitDist As Double) As CxBox(,)
            Dim bPoint As MxDrawPoints

            bPoint = New MxDrawPointsClass()
            bPoint.Add2(minPt)
            bPoint.Add2(maxPt)

            Dim dDistX As Double = bPoint.Item(1).x - bPoint.Item(0).x
            Dim dDistY As Double = bPoint.Item(1).y - bPoint.Item(0).y

            Dim xCount As Integer = dDistX / splitDist
            Dim yCount As Integer = dDistY / splitDist

            Dim dDistxperX As Double = dDistX
            Dim dDistxperY As Double = dDistY

            If xCount <> 0 Then dDistxperX = dDistX / xCount
            If yCount <> 0 Then dDistxperY = dDistY / yCount

            ' The bounds are swapped relative to GetSplitBoxs2 to give the row-first layout. For a
            ' 12000 by 7000 area with splitDist 5000, the counts are 2 and 1, so the array is 2 by
            ' 3.
            Dim reBoxs As CxBox(,) = New CxBox(yCount, xCount) {}
            For i As Integer = 0 To yCount
                For j As Integer = 0 To xCount

                    Dim minPoint As MxDrawPoint = New MxDrawPointClass()
                    Dim maxPoint As MxDrawPoint = New MxDrawPointClass()

                    minPoint.x = bPoint.Item(0).x + dDistxperX * j
                    minPoint.y = bPoint.Item(0).y + dDistxperY * i
                    maxPoint.x = minPoint.x + dDistxperX
                    maxPoint.y = minPoint.y + dDistxperY
                    reBoxs(i, j) = New CxBox(minPoint, maxPoint)

                Next
            Next

            Return reBoxs
        End Function
        ''' <summary>
        ''' 分割X轴
        ''' </summary>
        Public Shared Function GetSplitXBoxs(ByVal minPt As MxDrawPoint, ByVal maxPt As MxDrawPoint, Optional ByVal splitDist As Double = 5000) As List(Of CxBox)
            Dim bPoint As MxDrawPoints

            bPoint = New MxDrawPointsClass()
            bPoint.Add2(minPt)
            bPoint.Add2(maxPt)

            Dim dDistX As Double = bPoint.Item(1).x - bPoint.Item(0).x
            Dim dDistY As Double = bPoint.Item(1).y - bPoint.Item(0).y

            Dim xCount As Integer = dDistX / splitDist
            Dim yCount As Integer = dDistY / splitDist

            Dim dDistxperX As Double = dDistX
            Dim dDistxperY As Double = dDistY

            If xCount <> 0 Then dDistxperX = dDistX / xCount
            If yCount <> 0 Then dDistxperY = dDistY / yCount

            Dim reXBoxs As List(Of CxBox) = New List(Of CxBox)
            ' Makes one strip per row, yCount + 1 in all. Each strip spans the whole width from
            ' minPt.x to maxPt.x and is one row tall, so the horizontal count does not change the
            ' result.
            For j As Integer = 0 To yCount

                Dim minPoint As MxDrawPoint = New MxDrawPointClass()
                Dim maxPoint As MxDrawPoint = New MxDrawPointClass()

                minPoint.x = bPoint.Item(0).x
                minPoint.y = bPoint.Item(0).y + dDistxperY * j
                maxPoint.x = bPoint.Item(1).x
                maxPoint.y = minPoint.y + dDistxperY
                reXBoxs.Add(New CxBox(minPoint, maxPoint))
            Next


            Return reXBoxs
        End Function
        ''' <summary>
        ''' 分割Y轴
        ''' </summary>
        Public Shared Function GetSplitYBoxs(ByVal minPt As MxDrawPoint, ByVal maxPt As MxDrawPoint, Optional ByVal splitDist As Double = 5000) As List(Of CxBox)
            Dim bPoint As MxDrawPoints

            bPoint = New MxDrawPointsClass()
            bPoint.Add2(minPt)
            bPoint.Add2(maxPt)

            Dim dDistX As Double = bPoint.Item(1).x - bPoint.Item(0).x
            Dim dDistY As Double = bPoint.Item(1).y - bPoint.Item(0).y

            Dim xCount As Integer = dDistX / splitDist
            Dim yCount As Integer = dDistY / splitDist

            Dim dDistxperX As Double = dDistX
            Dim dDistxperY As Double = dDistY

            If xCount <> 0 Then dDistxperX = dDistX / xCount
            If yCount <> 0 Then dDistxperY = dDistY / yCount

            Dim reBoxs As List(Of CxBox) = New List(Of CxBox)
            ' Makes one strip per column, xCount + 1 in all. Each strip is one column wide and
            ' runs the full height from minPt.y to maxPt.y.
            For j As Integer = 0 To xCount

                Dim minPoint As MxDrawPoint = New MxDrawPointClass()
                Dim maxPoint As MxDrawPoint = New MxDrawPointClass()

                minPoint.x = bPoint.Item(0).x + dDistxperX * j
                minPoint.y = bPoint.Item(0).y
                maxPoint.x = minPoint.x + dDistxperX
                maxPoint.y = bPoint.Item(1).y
                reBoxs.Add(New CxBox(minPoint, maxPoint))
            Next

            Return reBoxs
        End Function

        ''' <summary>
        ''' 创建一个盒子Manager
        ''' </summary>
        Public Shared Function CreateBoxManager(ByVal ilistEnty As IList) As BoxManager
            ' A null or empty list throws a general Exception before any geometry is computed.
            If ilistEnty Is Nothing OrElse ilistEnty.Count = 0 Then
                Throw New Exception("非法数据")
            End If
            ' The helper's result is treated as a two-point collection, with Item(0) read as the
            ' lower-left corner and Item(1) as the upper-right corner of the extent that is split.
            Dim bPoint As MxDrawPoints = RaldaZa.MxBase.MxMath.GeometryMath.GetMaxBoundingBox(ilistEnty)

            ' Cells are nominally 5000 units and laid out row-first, so an extent of 12000 by 7000
            ' yields a 2 by 3 cell array.
            Dim box As CxBox(,) = GetSplitBoxs3(bPoint.Item(0), bPoint.Item(1), 5000)
            Dim boxManager As BoxManager = New BoxManager(box)
            Dim item As Object
            For Each item In ilistEnty
                ' Every item must be an MxDrawEntity; any other object makes CType throw
                ' InvalidCastException, which aborts the build.
                Dim pEntity As MxDrawEntity = CType(item, MxDrawEntity)

                boxManager.Add(New TalteTro(pEntity))
            Next
            Return boxManager
        End Function
    End Class

    ''' <summary>
    ''' Wraps one MxDrawEntity as an ApiObject. It takes its id from the entity's ObjectID and its
    ''' bounding box from the entity itself.
    ''' </summary>
    Public Class TalteTro
        Inherits Geometry.ApiObject

        Private mEnt As MxDrawEntity
        Public Sub New(ByVal pEnt As MxDrawEntity)
            mEnt = pEnt
            ' An ObjectID of 0 falls back to the base class's default id; any other value is
            ' reused as this object's id.
            If pEnt.ObjectID = 0 Then
                SetApiObjctDefautId()
            Else
                SetApiObjctId(pEnt.ObjectID)
            End If
        End Sub
        Public ReadOnly Property Entity() As MxDrawEntity
            Get
                Return mEnt
            End Get
        End Property

        ''' <summary>
        ''' Swaps the wrapped entity; the id assigned in the constructor is not recomputed.
        ''' </summary>
        Public Sub SetMxEntity(ByVal pEnt As MxDrawEntity)
            mEnt = pEnt
        End Sub

        Public Overrides Function Copy(Optional ByVal isDeep As Boolean = False) As Geometry.ApiObject
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Delegates to the wrapped entity on every call, so the box follows the entity's current
        ''' geometry rather than a value stored at construction.
        ''' </summary>
        Protected Friend Overrides Function GetBoundingBox() As MxDrawPoints
            Return mEnt.GetBoundingBox2()
        End Function
    End Class
End Namespace
