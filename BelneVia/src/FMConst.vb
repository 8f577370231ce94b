''' <summary>
''' Holds shared constants for the structural drawing and modeling code. These include Chinese
''' labels for rebar kinds such as through-length top and bottom bars, side bars, stirrups, tie
''' bars, support bars and span bars, along with annotation keywords, component category names and
''' independent footing shapes. There are also default-name prefixes for unnamed footings, columns,
''' beams, doors and windows, plus names for layers, groups and projects. The numeric values set
''' layout distances and size limits, such as beam widths from 150 to 500 and a default wall width
''' of 200. ConcreteStrengthGradeDefultValue packs grades C15 through C80, in steps of 5, into one
''' comma-separated string.
''' </summary>
Public Class FMConst
    '''<summary> 上部通长筋 </summary>
    Public Const JzUp As String = "上部通长筋"
    ''' <summary> 下部通长筋 </summary>
    Public Const JzDown As String = "下部通长筋"
    '''<summary> 腰筋 </summary>
    Public Const Sidesteel As String = "腰筋"
    '''<summary> 箍筋 </summary>
    Public Const Hooppj As String = "箍筋"
    '''<summary> 拉筋 </summary>
    Public Const Brace As String = "拉筋"
    '''<summary> 支座钢筋 </summary>
    Public Const Leftsteel As String = "左支座钢筋"
    '''<summary> 支座钢筋 </summary>
    Public Const Rightsteel As String = "右支座钢筋"
    '''<summary> 跨中钢筋 </summary>
    Public Const Centersteel As String = "跨中钢筋"
    ''' <summary> 本跨底筋 </summary>
    Public Const Bottomsteel As String = "本跨底筋"

    Public Const Settlement As String = "标高偏移值(m)"
    Public Const TopLevel As String = "面标高(m)"

    '''<summary> 暗标注文字分隔符 </summary>
    Public Const RebarLeft As String = "左"
    Public Const RebarCenter As String = "中"
    Public Const RebarRight As String = "右"
    Public Const RebarDown As String = "下"
    Public Const RebarJz As String = "集中"

    Public Const BeamName As String = "梁名称"
    Public Const Situ As String = "截面尺寸"
    '柱标注距离轴线直径倍数
    Public Const MathAxisCircleToAxisDimLine As Integer = 60
    '轴标注距离轴线倍数
    Public Const MathAxisDimLineToAxisLineLen As Integer = 2500


    Public Const BeamToPoleMaxLen As Integer = 100
    Public Const BeamMaxWidth As Integer = 500
    Public Const BeamMinWidth As Integer = 150

    Public Const WallDefaultWidth As Integer = 200

    Public Const PoleDimToPoleGraphyMaxLen As Double = 1500

    Public Const CurveMinLength As Double = 50

    Public Const ComponentColumn As String = "柱"
    Public Const ComponentBeam As String = "梁"
    Public Const ComponentBrickWall As String = "砌体墙"
    Public Const ComponentBrickWallAndMcd As String = "砌体墙、门窗洞"
    Public Const ComponentCoreWall As String = "砼墙"
    Public Const ComponentAxis As String = "轴网"
    Public Const ComponentBoard As String = "板"
    Public Const ComponentRaftFoundationBoard As String = "筏板基础"
    Public Const ComponentBoardRebar = "板筋"
    Public Const ComponentBoardSlj = "板受力筋"
    Public Const ComponentBoardMj = "板面筋"
    Public Const ComponentBoardDj = "板底筋"
    Public Const ComponentBoardKbmj = "跨板面筋"
    Public Const ComponentBoardFj = "板负筋"
    Public Const ComponentDoorWindowHole As String = "门窗洞"
    Public Const ComponentDoor As String = "门"
    Public Const ComponentWindow As String = "窗"
    Public Const ComponentHole As String = "洞"
    Public Const ComponentOtherM As String = "其他门"
    Public Const ComponentIF As String = "独立基础"

    Public Const ComponentFoundationBeam As String = "基础梁"

    '''BG 独基的类型
    Public Const IndependentFoundationType As String = "独基类型"
    Public Const IndependentFoundationFirstSteps As String = "一阶"
    Public Const IndependentFoundationSencendSteps As String = "二阶"
    Public Const IndependentFoundationThreeSteps As String = "三阶"
    Public Const IndependentFoundationSlope As String = "坡型"
    Public Const IndependentFoundationInvertedPrism As String = "倒棱台"
    Public Const Special As String = "异形"
    'BG End

    Public Const ObsoleteName As String = "ObsoleteName"

    Public Const BaseGraphic As String = "底图" '底图层

    Public Const AxisLayer As String = "ZT1轴网"

    Public Const PrifixIFDefultName As String = "独基(未)-"
    Public Const PrifixColumnDefultName As String = "柱(未)-"
    Public Const PrifixBeamDefultName As String = "梁(未)-"
    Public Const PrifixFoundationBeamDefultName As String = "基础梁(未)-"
    Public Const PrifixDoorDefultName As String = "门(未)-"
    Public Const PrifixWindowDefultName As String = "窗(未)-"

    Public Const BaseGraphicKey As String = "BaseGraphicKey"

    Public Const PrefixBaseGraphic As String = "CX"
    Public Const PrefixGraphic As String = "ZT"
    Public Const PrefixGroupName As String = "GN"
    Public Const PrefixBaseGrapyGroupName As String = "BGN"
    Public Const PrefixTempName As String = "TN"

    Public Const DrawingBoundLayer As String = "_DrawingBoundLayer"
    Public Const ZDYLayer As String = "_CXZDYLayer"

    Public Const TempTableLayer As String = "_&TempTableLayer&"

    Public Const PostfixProjectNameFM As String = "cxfm"
    Public Const PostfixProjectNameDM As String = "cxdm"

    '''<summary> 层和组操作错误提示语：此名字未使用！</summary>
    Public Const ErrorNoEntity As String = "未使用该构件名称"

    Public Const DrawingManagerName As String = "图纸管理"
    Public Const ModelingManagerName As String = "建模管理"

    Public Const DrawingOverlayMxg As String = "DrawingOverlayMxg"

    Public Const HideElementDataLayer As String = "HideElementDataLayer"
    Public Const HideXSymbleDataLayer As String = "HideXSymbleDataLayer"

    Public Const BeamRebarJz As String = "&JzBeamRebarLayer&"
    Public Const BeamRebarSpanZZ As String = "&ZzBeamRebarLayer&"
    Public Const BeamRebarSpanName As String = "&SpanNameBeamRebarLayer&"
    Public Const BeamRebarSitu As String = "&SituBeamRebarLayer&"
    Public Const SpanTempHatch As String = "&SpanTempHatch&"


    Public Const BoardRebarLayer As String = "&BoardRebarLayer&"

    Public Const ColumnRebar As String = "柱大样"
    Public Const ColumnRebarName As String = "柱大样名称字体"
    Public Const ColumnRebarFloor As String = "柱大样楼层字体"
    Public Const ColumnRebarZjStr As String = "柱大样纵筋信息字体"
    Public Const ColumnRebarGjStr As String = "柱大样箍筋信息字体"
    Public Const ColumnRebarEncryptionArea As String = "柱大样核心区字体"
    Public Const ColumnRebarBhc As String = "柱大样保护层"
    Public Const ColumnRebarZj As String = "柱大样纵筋"
    Public Const ColumnRebarGj As String = "柱大样箍筋"


    Public Const ConcreteStrengthGradeDefultValue As String = "C15,C20,C25,C30,C35,C40,C45,C50,C55,C60,C65,C70,C75,C80"

End Class
