' Represents one square or rectangular cell of a quadtree. It stores the cell's bounds and its
' midpoint cut lines, and answers the three geometric questions the tree asks: whether a rectangle
' overlaps the cell, whether a rectangle lies wholly inside it, and whether the cell is too small
' to split. GetChildQuad uses the cut lines to make four equal child cells that inherit the same
' MinLen, so a whole subtree shares one size limit.
Imports CadLib

Public Class QuadClass

    Public xMax As Double
    Public yMax As Double
    Public xMin As Double
    Public yMin As Double

    ''' <summary>
    ''' Side length below which a cell stops splitting; only the five-argument constructor overrides
    ''' this default of 1000.
    ''' </summary>
    Private MinLen As Integer = 1000 '四叉树结构最小长度

    Dim CutLinePtX As Double
    Dim CutLinePtY As Double
    ''' <summary>
    ''' Tolerance added around the cell in IsOverMBRDbl only, so a rectangle within 0.01 of an edge
    ''' still counts as overlapping.
    ''' </summary>
    Dim wcValue As Double = 0.01

    ''' <summary>
    ''' 构造函数
    ''' </summary>
    ''' <param name="minX"></param>
    ''' <param name="minY"></param>
    ''' <param name="maxX"></param>
    ''' <param name="maxY"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal minX As Double, ByVal minY As Double, ByVal maxX As Double, ByVal maxY As Double)
        xMax = maxX
        yMax = maxY
        xMin = minX
        yMin = minY
        CutLinePtX = (maxX + minX) / 2.0 '分割线x坐标
        CutLinePtY = (maxY + minY) / 2.0 '分割线y坐标
    End Sub

    ''' <summary>
    ''' 构造函数
    ''' </summary>
    ''' <param name="minX"></param>
    ''' <param name="minY"></param>
    ''' <param name="maxX"></param>
    ''' <param name="maxY"></param>
    ''' <param name="MinLen"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal minX As Double, ByVal minY As Double, ByVal maxX As Double, ByVal maxY As Double, MinLen As Integer)
        xMax = maxX
        yMax = maxY
        xMin = minX
        yMin = minY
        CutLinePtX = (maxX + minX) / 2.0 '分割线x坐标
        CutLinePtY = (maxY + minY) / 2.0 '分割线y坐标
        Me.MinLen = MinLen
    End Sub

    ''' <summary>
    ''' 按照四叉树结构划分四区域
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetChildQuad() As Dictionary(Of QuadEnum, QuadClass)
        ' Returns Nothing for a minimal cell; otherwise the children share the cut lines as common
        ' edges, so a rectangle lying on a cut line overlaps two or four of them.
        If True = IsMinMBRStruct() Then Return Nothing
        Dim dictQuad As New Dictionary(Of QuadEnum, QuadClass)
        Dim leftDown As New QuadClass(xMin, yMin, CutLinePtX, CutLinePtY, MinLen)
        Dim rightDown As New QuadClass(CutLinePtX, yMin, xMax, CutLinePtY, MinLen)
        Dim leftUp As New QuadClass(xMin, CutLinePtY, CutLinePtX, yMax, MinLen)
        Dim rightUp As New QuadClass(CutLinePtX, CutLinePtY, xMax, yMax, MinLen)

        dictQuad.Add(QuadEnum.DownLeft, leftDown)
        dictQuad.Add(QuadEnum.DownRight, rightDown)
        dictQuad.Add(QuadEnum.UPLeft, leftUp)
        dictQuad.Add(QuadEnum.UPRight, rightUp)

        Return dictQuad
    End Function

    ''' <summary>
    ''' 矩形范围是否与当前空间相交
    ''' </summary>
    ''' <param name="mbr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsOverMBRDbl(ByVal mbr As MBRDoubleVar) As Boolean
        ' Example: a cell with xMin 100 and a rectangle with XMax 99.995 gives 99.99 > 99.995
        ' false, so the rectangle is not rejected on this side.
        If xMin - wcValue > mbr.XMax Then Return False
        If xMax + wcValue < mbr.XMin Then Return False
        If yMin - wcValue > mbr.YMax Then Return False
        If yMax + wcValue < mbr.YMin Then Return False
        Return True
    End Function

    ''' <summary>
    ''' 矩形范围是否包含在当前空间中
    ''' </summary>
    ''' <param name="mbr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsContainMBRDbl(ByVal mbr As MBRDoubleVar) As Boolean
        ' No tolerance here and the edges are inclusive, so a rectangle touching the boundary from
        ' inside is still contained.
        If xMin <= mbr.XMin AndAlso xMax >= mbr.XMax AndAlso yMin <= mbr.YMin AndAlso yMax >= mbr.YMax Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' 判断四叉树是否最小结构
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsMinMBRStruct() As Boolean
        ' Both sides must be below MinLen; with MinLen 1000, a cell 800 by 1200 is not minimal and
        ' can still split.
        If xMax - xMin < MinLen AndAlso yMax - yMin < MinLen Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
