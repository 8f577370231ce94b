''' <summary>
''' Chinese display names for structural component subtypes, kept as string constants. They cover
''' column kinds, slabs and raft foundations, independent footings and pile caps, foundation and
''' superstructure beam kinds, masonry and concrete inner and outer walls, doors, windows,
''' door-with-window units and virtual walls. The class holds nothing but these constants.
''' </summary>
Public Class EStructureType
    Public Const TypeColumnKJZ As String = "框架柱"
    Public Const TypeColumnGZ As String = "构造柱"
    Public Const TypeColumnQZ As String = "墙柱"
    Public Const TypeColumnAZ As String = "暗柱"
    Public Const TypeColumnDZ As String = "端柱"


    Public Const TypeBoard As String = "板"
    Public Const TypeFBoard As String = "筏板基础"

    Public Const TypeIF As String = "独立基础"


    Public Const TypeIFZCT As String = "矩形桩承台"
    Public Const TypeFBeamKJL As String = "基础主梁"
    Public Const TypeFBeamLL As String = "基础联系梁"
    Public Const TypeFBeamCL As String = "基础次梁"

    Public Const TypeBeamKJL As String = "框架梁"
    Public Const TypeBeamCL As String = "次梁"
    Public Const TypeBeamLL As String = "连梁"
    Public Const TypeBeamDLL As String = "独立梁"
    Public Const TypeBeamLTL As String = "楼梯梁"


    Public Const TypeBrickWallN As String = "砌体内墙"
    Public Const TypeBrickWallW As String = "砌体外墙"

    Public Const TypeDoor As String = "门"
    Public Const TypeWindow As String = "窗"
    Public Const TypeDoorAndWindow As String = "门联窗"

    Public Const TypeCoreWallN As String = "砼内墙"
    Public Const TypeCoreWallW As String = "砼外墙"
    ''虚墙
    Public Const TypeVirtualWall As String = "虚墙"
End Class
