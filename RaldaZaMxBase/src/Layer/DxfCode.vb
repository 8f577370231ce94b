Namespace Layer
''' <summary>
''' CAD的dxf数据编号
''' </summary>
Public Class DxfCode
    ''' <summary>
    ''' 实体类型
    ''' </summary>
    Public Const EntityType As Byte = 0
    ''' <summary>
    '''  实体的名称
    ''' </summary>
    Public Const Name As Byte = 2
    ''' <summary>
    ''' 线型名称
    ''' </summary>
    Public Const LineTypeName As Byte = 6
    ''' <summary>
    ''' 文字样式名称
    ''' </summary>
    Public Const TextStyleName As Byte = 7
    ''' <summary>
    ''' 图层名称
    ''' </summary>
    Public Const LayerName As Byte = 8
    ''' <summary>
    ''' 颜色编号
    ''' </summary>
    Public Const ColorCode As Byte = 62
    ''' <summary>
    ''' 线型
    ''' </summary>
    Public Const LineType As Byte = 6
    ''' <summary>
    ''' CAD实体通用
    ''' </summary>
    Public Const CommonEntity As UShort = 5020

    ''' <summary>
    ''' Group codes 1000, 1040 and 1071 are the DXF extended-data codes for a string, a real and a
    ''' 32-bit integer.
    ''' </summary>
    Public Const XDataString As UShort = 1000
    Public Const XDataDounble As UShort = 1040
    Public Const XDataLong As UShort = 1071
End Class

''' <summary>
''' Entity type names as the control reports them under group code 0. They are matched against that
''' name, so the text and its case must stay exactly as written.
''' </summary>
Public Class DxfTypeName
    ''' <summary>
    ''' 实体类型-对齐标注
    ''' </summary>
    Public Const AlignDimension As String = "ALIGNEDDIMENSION"

    ''' <summary>
    ''' 实体类型-圆弧
    ''' </summary>
    Public Const Arc As String = "ARC"
    ''' <summary>
    ''' 实体类型-属性定义
    ''' </summary>
    Public Const Attdef As String = "ATTDEF"

    ''' <summary>
    ''' 实体类型-块参照
    ''' </summary>
    Public Const BlockReference As String = "INSERT"

    ''' <summary>
    ''' 实体类型-圆
    ''' </summary>
    Public Const Circle As String = "CIRCLE"

    ''' <summary>
    ''' 实体类型-自定义实体
    ''' </summary>
    Public Const CustomEntity As String = "MxDrawXCustomEntity"
    ''' <summary>
    ''' 实体类型-椭圆
    ''' </summary>
    Public Const Ellipse As String = "ELLIPSE"

    ''' <summary>
    ''' 实体类型-填充
    ''' </summary>
    Public Const Hatch As String = "HATCH"

    ''' <summary>
    ''' 实体类型-直线
    ''' </summary>
    Public Const Line As String = "LINE"

    ''' <summary>
    ''' 实体类型-多行文本
    ''' </summary>
    Public Const MText As String = "MTEXT"

    ''' <summary>
    ''' 实体类型-点
    ''' </summary>
    Public Const Point As String = "POINT"

    ''' <summary>
    ''' 实体类型-轻量级多段线
    ''' </summary>
    Public Const Polyline As String = "LWPOLYLINE"

    ''' <summary>
    ''' 实体类型-旋转标注
    ''' </summary>
    Public Const RotateDimension As String = "ROTATEDDIMENSION"

    ''' <summary>
    ''' 实体类型-样条曲线
    ''' </summary>
    Public Const Spline As String = "SPLINE"

    ''' <summary>
    ''' 实体类型-单行文本
    ''' </summary>
    Public Const Text As String = "TEXT"

End Class
End Namespace
