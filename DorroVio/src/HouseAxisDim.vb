' Holds the recognised axis (grid) annotations of a drawing, together with the settings used to
' search for them. AxisDim links one label, made of text and circle, to its dimension polyline.
' SetDimPolyline turns that polyline so its first vertex is the end nearest the circle, and the
' point and angle helpers depend on that. AxisDimArray groups several AxisDim segments that carry
' the same axis name. AxisIntervalDim reduces an aligned or rotated dimension to two endpoints and
' a reference point. AxisData, CxAxis and AxisParam only carry recognition results and search
' inputs.
Imports BelneVia
Imports BelneVia.Box
Imports RenraRio
Imports RenraRio.XDbInstance
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxMath.GeometryMath
Imports MxDrawXLib

Public Class AxisDim
    ''' <summary>
    ''' 首根轴线
    ''' </summary>
    Public Property FirstCurves As New List(Of MxDrawCurve)
    ''' <summary>
    ''' 轴标注文字
    ''' </summary>
    Public EntityText As MxDrawText

    ''' <summary>
    ''' 轴标注圆
    ''' </summary>
    Public EntityCircle As MxDrawCircle

    ''' <summary> 轴线标注尺寸 </summary>
    Public Property DimPolyline As MxDrawPolyline

    ''' <summary>
    ''' 首轴线标注线图层
    ''' </summary>
    Public Property FirstDimLineLayer As String

    ''' <summary>
    ''' 首轴线标注线颜色
    ''' </summary>
    Public Property FirstDimLineColor As Integer

    ''' <summary>
    ''' 轴线的角度
    ''' </summary>
    Public ReadOnly Property Angle As Double
        Get
            ' The angle comes from the two points PolylineUtil.GetEndLine fills from DimPolyline,
            ' so DimPolyline must be assigned before this is read.
            Dim pt1 As MxDrawPoint = Nothing
            Dim pt2 As MxDrawPoint = Nothing
            MxMath.PolylineUtil.GetEndLine(Me.DimPolyline, pt1, pt2)
            Return GetLineAngle(pt1, pt2)
        End Get
    End Property

    ''' <summary>
    ''' 获取首轴线标注线起始点
    ''' </summary>
    Public Function GetDimLineStartPt() As MxDrawPoint
        ' Vertex 0 is the end nearest the label circle once SetDimPolyline has oriented the
        ' polyline.
        Return DimPolyline.GetPointAt(0)
    End Function

    ''' <summary>
    ''' 获取首轴线标注线末端点
    ''' </summary>
    Public Function GetDimLineEndPt() As MxDrawPoint
        ' The last vertex is at index NumVerts - 1, the end away from the circle after
        ' SetDimPolyline.
        Return DimPolyline.GetPointAt(DimPolyline.NumVerts - 1)
    End Function

    ''' <summary>
    ''' 轴线名称
    ''' </summary>
    Public ReadOnly Property Text As String
        Get
            ' Trimming makes labels with padding spaces give the same name; EntityText must
            ' already be set.
            Return EntityText.TextString.Trim()
        End Get
    End Property

    ''' <summary>
    ''' Needs EntityCircle set. If the first vertex is farther from the circle centre than the last,
    ''' the polyline is reversed. For example, with the centre at (0,0) and pl running from (100,0)
    ''' to (5,0), dis1 = 100 and dis2 = 5, so it is reversed to start at (5,0). Equal distances keep
    ''' the given order.
    ''' </summary>
    Public Sub SetDimPolyline(pl As MxDrawPolyline)
        Dim dis1 As Double = EntityCircle.Center.DistanceTo(pl.GetPointAt(0))
        Dim dis2 As Double = EntityCircle.Center.DistanceTo(pl.GetPointAt(pl.NumVerts - 1))
        If dis1 > dis2 Then
            pl = PolylineUtil.Reverse(pl)
        End If
        DimPolyline = pl

    End Sub

    ''' <summary>
    ''' Drops a perpendicular from vertex 0, the circle end, onto the end line from GetEndLine. It
    ''' then returns GetCenterPoint of that line's start point and the foot point.
    ''' </summary>
    Public Function GetCenterPt() As MxDrawPoint
        Dim startPt As MxDrawPoint = New MxDrawPointClass, endPt As MxDrawPoint = New MxDrawPointClass
        PolylineUtil.GetEndLine(DimPolyline, startPt, endPt)
        Dim circlePoint As MxDrawPoint = DimPolyline.GetPointAt(0)
        Dim pedal As MxDrawPoint = GetPedalPoint(circlePoint, startPt, endPt)
        Return GetCenterPoint(startPt, pedal)
    End Function
End Class

''' <summary>
''' 一条轴线由多段展开的格式组成
''' </summary>
Public Class AxisDimArray
    Implements IADUS(Of AxisDim)
    ''' <summary>
    ''' Segments keep the order they were added in; Name reads only the first one.
    ''' </summary>
    Private mlist As New List(Of AxisDim)
    Public ReadOnly Property Name As String
        Get
            '一条轴线由多段的文字构成，每段都表示相同的轴线名称
            If mlist.Count = 0 Then
                ' An empty group has no name, so callers get Nothing rather than an exception.
                Return Nothing
            Else
                Return mlist(0).Text
            End If
        End Get
    End Property

    Public ReadOnly Property Count As Integer Implements IADUS(Of AxisDim).Count
        Get
            Return mlist.Count
        End Get
    End Property
    Public Sub Add(arg As AxisDim) Implements IADUS(Of AxisDim).Add
        mlist.Add(arg)

    End Sub

    ''' <summary>
    ''' List.RemoveAt throws ArgumentOutOfRangeException for an index outside 0 to Count - 1; Item
    ''' behaves the same.
    ''' </summary>
    Public Sub Remove(index As Integer) Implements IADUS(Of AxisDim).Remove
        mlist.RemoveAt(index)
    End Sub

    Public Function Item(index As Integer) As AxisDim Implements IADUS(Of AxisDim).Item
        Return mlist(index)
    End Function


End Class
Public Class AxisIntervalDim
    '轴线起点/端点
    Public XLine1Point, XLine2Point As MxDrawPoint
    '标注线参考点（每根轴线命令中添加的参考点PointEx）
    Public DimLinePoint As MxDrawPoint

    ''' <summary>
    ''' Only MxDrawDimAligned and MxDrawDimRotated are handled; any other dimension type leaves all
    ''' three points Nothing. The two branches repeat the same logic, so a change to one must be
    ''' made in the other.
    ''' </summary>
    Public Sub New(pDim As MxDrawDimension)
        If TypeOf pDim Is MxDrawDimAligned Then
            Dim pDimAligned As MxDrawDimAligned = pDim
            Dim pText = MxGraphic.GraphicParameter.GetDimensionMxDrawText(pDimAligned)
            Dim lineRadian = GetLineAngle(pDimAligned.XLine1Point, pDimAligned.XLine2Point)
            ' The endpoints are kept as they are when the dimension has no text, or when the text
            ' rotation is within a 0.6 tolerance of the line's own direction or its opposite.
            If pText Is Nothing OrElse GeometryMath.IsSameOrInverseAngle(GeometryMath.RadianToAngle(pText.Rotation), lineRadian, 0.6) Then
                XLine1Point = pDimAligned.XLine1Point
                XLine2Point = pDimAligned.XLine2Point
            Else
                Dim lines = GetPedalLine(pDimAligned.DimLinePoint, pText.Rotation, 300, 300)
                ' This is the absolute difference of the text rotation from 90 degrees. A rotation
                ' of 0 gives 90° (π/2), 90° gives 0, and 180° gives 90°.
                Dim angle = AngleToRadian(Math.Abs(RadianToAngle(pText.Rotation) - 90))
                ' The two endpoints are compared by GetPointToLineDistance against the line
                ' through DimLinePoint at the text rotation. When the first endpoint is at least
                ' as far as the second, ties included, the second becomes XLine1Point. XLine2Point
                ' is then the intersection of a line through that kept point and a line through
                ' the other endpoint at the text rotation.
                If (GetPointToLineDistance(pDimAligned.XLine1Point, lines(0), lines(1), True) - GetPointToLineDistance(pDimAligned.XLine2Point, lines(0), lines(1), True) >= 0) Then
                    Dim lines1 = GetPedalLine(pDimAligned.XLine2Point, angle, 300, 300)
                    Dim lines2 = GetPedalLine(pDimAligned.XLine1Point, pText.Rotation, 300, 300)
                    XLine1Point = pDimAligned.XLine2Point
                    XLine2Point = GetTwoLineIntersectPoint(lines1(0), lines1(1), lines2(0), lines2(1))
                Else
                    Dim lines1 = GetPedalLine(pDimAligned.XLine1Point, angle, 300, 300)
                    Dim lines2 = GetPedalLine(pDimAligned.XLine2Point, pText.Rotation, 300, 300)
                    XLine2Point = pDimAligned.XLine1Point
                    XLine1Point = GetTwoLineIntersectPoint(lines1(0), lines1(1), lines2(0), lines2(1))
                End If
            End If
            DimLinePoint = pDimAligned.DimLinePoint
        ElseIf TypeOf pDim Is MxDrawDimRotated Then
            Dim pDimRotated As MxDrawDimRotated = pDim
            Dim pText = MxGraphic.GraphicParameter.GetDimensionMxDrawText(pDimRotated)
            Dim lineRadian = GetLineAngle(pDimRotated.XLine1Point, pDimRotated.XLine2Point)
            If pText Is Nothing OrElse GeometryMath.IsSameOrInverseAngle(GeometryMath.RadianToAngle(pText.Rotation), lineRadian, 0.6) Then
                XLine1Point = pDimRotated.XLine1Point
                XLine2Point = pDimRotated.XLine2Point
            Else
                Dim lines = GetPedalLine(pDimRotated.DimLinePoint, pText.Rotation, 300, 300)
                Dim angle = AngleToRadian(Math.Abs(RadianToAngle(pText.Rotation) - 90))
                If (GetPointToLineDistance(pDimRotated.XLine1Point, lines(0), lines(1), True) - GetPointToLineDistance(pDimRotated.XLine2Point, lines(0), lines(1), True) >= 0) Then
                    Dim lines1 = GetPedalLine(pDimRotated.XLine2Point, angle, 300, 300)
                    Dim lines2 = GetPedalLine(pDimRotated.XLine1Point, pText.Rotation, 300, 300)
                    XLine1Point = pDimRotated.XLine2Point
                    XLine2Point = GetTwoLineIntersectPoint(lines1(0), lines1(1), lines2(0), lines2(1))
                Else
                    Dim lines1 = GetPedalLine(pDimRotated.XLine1Point, angle, 300, 300)
                    Dim lines2 = GetPedalLine(pDimRotated.XLine2Point, pText.Rotation, 300, 300)
                    XLine2Point = pDimRotated.XLine1Point
                    XLine1Point = GetTwoLineIntersectPoint(lines1(0), lines1(1), lines2(0), lines2(1))
                End If
            End If
            DimLinePoint = pDimRotated.DimLinePoint
        End If
    End Sub
End Class
Public Class AxisData
    ''' <summary>
    ''' Groups the results of one recognition pass: the object id set, the interval dimensions, and
    ''' the axes found.
    ''' </summary>
    Public Property RecoIdSet As CXObjIdSet
    Public Property AxisIntervalDims As New List(Of AxisIntervalDim)
    Public Property ListAxis As New List(Of CxAxis)
End Class

Public Class CxAxis
    ' 记录轴线的直线（轴线识别起点与端点）  ---图层不确定，仍然需要限定图层
    Public Property Location As MxDrawPolyline
    Public Property Name As String
    '存储轴线的起点与端点信息，如果都是2，表示起点端点都延长了，如果 为1，表示轴线或起点或端点延长了，如果为0，表示未延长。
    Public Property EndName As EndShow

End Class


''' <summary>
''' 轴线检索整合参数类型
''' </summary>
Public Class AxisParam
    ''' <summary>
    ''' The two corner points are stored separately, and nothing here checks their relative order.
    ''' </summary>
    Public Property MinPt As MxDrawPoint
    Public Property MaxPt As MxDrawPoint

    Public Property CadObj As AxMxDrawXLib.AxMxDrawX
    Public Property IsExplode As Boolean
    Public Property IsGetIntervalDim As Boolean
    ''' <summary>
    ''' Stays Nothing unless a caller assigns it.
    ''' </summary>
    Public Property ExplodeBlockReferce As IExplodeBlockReferce

End Class
