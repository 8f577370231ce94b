''' <summary>
''' 控件枚举
''' </summary>
Public Enum EControlName
    ''' <summary>
    ''' 审查模型工具条
    ''' </summary>
    CheckModelToolBar = 0
    ''' <summary>
    ''' 绘图工具条
    ''' </summary>
    DrawingToolBar = 1
    ''' <summary>
    ''' 随动停靠面板
    ''' </summary>
    UpdataDock = 2
    ''' <summary>
    ''' 梁标注表格
    ''' </summary>
    DPBaseBeamRebarTable = 3
    ''' <summary>
    ''' 钢筋编辑工具条
    ''' </summary>
    BarPy = 4
    ''' <summary>
    ''' 钢筋编辑
    ''' </summary>
    RebarEditMain = 5
    ''' <summary>
    ''' 钢筋编辑-纵筋配筋工具条
    ''' </summary>
    RebarEditZj = 6
    ''' <summary>
    ''' 钢筋编辑-箍筋配筋工具条
    ''' </summary>
    RebarEditGj = 7
    ''' <summary>
    ''' 编辑板筋
    ''' </summary>
    EditBoardBar = 8
    ''' <summary>
    ''' 板筋-梁钢筋伸入编辑
    ''' </summary>
    BarBoardRebarEdit = 9
    ''' <summary>
    ''' 板筋-伸入梁钢筋绘制
    ''' </summary>
    BarBoardRebarSljDraw = 10
    ''' <summary>
    ''' 板筋-负筋钢筋绘制
    ''' </summary>
    BarBoardRebarFjDraw = 11
    ''' <summary>
    ''' 构件属性停靠面板
    ''' </summary>
    UpdataProperty = 12
    ''' <summary>
    ''' 构件属性控件
    ''' </summary>
    XElementPropertyAttrControl = 13
    ''' <summary>
    ''' 构件属性表
    ''' </summary>
    pComponentPropertyGrid = 14
    ''' <summary>
    ''' 曲线绘制工具条
    ''' </summary>
    CurveToolControl = 15
    ''' <summary>
    ''' 板绘制选项
    ''' </summary>
    BoardOption = 16
    ''' <summary>
    ''' 板筋-负筋选择
    ''' </summary>
    BoardRebarSelect = 17
    ''' <summary>
    ''' 板筋-伸入梁钢筋
    ''' </summary>
    CustomBoardRebar = 18
    ''' <summary>
    ''' 板筋编辑
    ''' </summary>
    EditBoardRebar = 19
    ''' <summary>
    ''' 筏板切割
    ''' </summary>
    RaftFoundation_ucCutBoard = 20
    ''' <summary>
    ''' 项目控件面板
    ''' </summary>
    CxDevControlEx = 21
End Enum
