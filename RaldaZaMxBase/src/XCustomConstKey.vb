''' <summary>
''' Key names stored on custom entities. GetProfile appends a one-based index to Point and
''' Bulge, e.g. "Point2", so renaming a key stops entities that were stored under the old name
''' from being read. Point1 is the same key GetProfile reads as the first outline vertex.
''' </summary>
Public Class XCustomConstKey
    '自定义图元常量
    ''' <summary>
    ''' 外部轮廓线点数
    ''' </summary>
    ''' <remarks></remarks>
    Public Const PointCount As String = "PointCount"
    ''' <summary>
    ''' 外部轮廓线点(单线时是连续点PointIndex,Polygon时是分组点PointIndex_GropIndex)
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Point As String = "Point"
    ''' <summary>
    ''' 文字起始点
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Point1 As String = "Point1"
    ''' <summary>
    ''' 是否是弧形
    ''' </summary>
    ''' <remarks></remarks>
    Public Const IsArc As String = "IsArc"
    ''' <summary>
    ''' 外部轮廓线凸度
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Bulge As String = "Bulge"
    ''' <summary>
    ''' 曲线中的点数
    ''' </summary>
    ''' <remarks></remarks>
    Public Const CurveCount = "CurveCount"
    ''' <summary>
    ''' 曲线起点切线角度
    ''' </summary>
    ''' <remarks></remarks>
    Public Const CurveStartBulge = "CurveStartBulge"
    ''' <summary>
    ''' 曲线起点
    ''' </summary>
    ''' <remarks></remarks>
    Public Const CurveStartPt = "CurveStartPt"
    ''' <summary>
    ''' 曲线终点切线角度
    ''' </summary>
    ''' <remarks></remarks>
    Public Const CurveEndBulge = "CurveEndBulge"
    ''' <summary>
    ''' 曲线终点
    ''' </summary>
    ''' <remarks></remarks>
    Public Const CurveEndPt = "CurveEndPt"
End Class
