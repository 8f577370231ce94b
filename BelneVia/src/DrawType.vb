''' <summary>
''' 绘制实体类型
''' </summary>
''' <remarks></remarks>
Public Enum DrawType As UShort
    ''' <summary>
    ''' Values are explicit and out of order; Point, being zero, is the default.
    ''' </summary>
    Line = 1           '画线段
    Arc = 2           '画圆弧
    Rect = 4           '画矩形
    Point = 0           '画点
    Circle = 3           '画圆
    ' Drawn point after point as joined line segments: the drawing commands take them as Line (1).
    Polyline = Line           '画多段线
    Board = Line           '画板边线
    RaftFoundationBoard = Line           '画筏板边线
End Enum
