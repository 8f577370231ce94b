''' <summary>
''' Cad的鼠标的光标状态
''' </summary>
Public Enum ECursor
    None = 0
    Cross = 1
    Rect = 2
End Enum
''' <summary>
''' 设置过滤器的时候的枚举
''' </summary>

Public Enum MxFilterStyle
    ''' <summary>
    ''' Each filtering value is its Show counterpart plus 20, for example 21 and 1, 26 and 6.
    ''' </summary>
    Window_Crossing = 21    '交叉的时候过滤图形
    Window_Crossing_Show = 1    '交叉过滤显示图形
    Window_Inner = 20        '窗口的时候过滤图形
    Window_Inner_Show = 0   '窗口过滤的时候显示的图形
    Polygon_Crossing = 27    '交叉的时候过滤图形
    Polygon_Crossing_Show = 7    '交叉过滤显示图形
    Polygon_Inner = 26        '窗口的时候过滤图形
    Polygon_Inner_Show = 6   '窗口过滤的时候显示的图形
    ''' <summary>
    ''' Names other parts use for the same selection modes: crossing selection of shown
    ''' entities (a pick box, entities inside or crossing the box, what is visible on screen)
    ''' and the control's current selection (9).
    ''' </summary>
    Crossing = 1
    Pick = 1
    BelongSpaceAndOverSpace = 1
    VisibleOnScreen = 1
    CurrentSelectStyle = 9
End Enum
