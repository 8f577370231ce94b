' Written for 008: the holders of component-type, layer and key names its files read under some
' twenty names. Component types are joined to 003's table (BelneVia.ComponentNameType), the one the
' data layer files symbols and instances under; layers and keys to 007's where it has them. Prompt and
' message tables are string tables whose texts are hidden: they hold no text (String.Empty).
Imports RenraRio
Imports BelneVia

Namespace CxFmLib

    Friend NotInheritable Class ComponentName
        Public Const 梁 As String = BelneVia.ComponentNameType.BeamType
        ''' <summary>"mcname" of the cut-line entity of a raft foundation (CutBoard).</summary>
        Public Const RaftFoundationCutData As String = "RaftFoundationCutData"
    End Class

    Friend NotInheritable Class ComponentConst
        Public Const CoreWall As String = BelneVia.ComponentNameType.CorewallType
    End Class

    Friend NotInheritable Class ComponentTypeDefine
        Public Const Door As String = XDbInstance.EComponentType.Door
        Public Const Window As String = XDbInstance.EComponentType.Window
        Public Const BrickWall As String = BelneVia.ComponentNameType.BrickwallType
        ''' <summary>The tag of the walls the brick-wall handle draws.</summary>
        Public Const CxWall As String = BelneVia.ComponentNameType.BrickwallType
        Public Const DoorWindowHole As String = BelneVia.ComponentNameType.WallholeType
    End Class

    Friend NotInheritable Class XComponentName
        Public Const Column As String = BelneVia.ComponentNameType.ColunmType
        Public Const Beam As String = BelneVia.ComponentNameType.BeamType
        Public Const Board As String = BelneVia.ComponentNameType.BoardType
        Public Const CoreWall As String = BelneVia.ComponentNameType.CorewallType
        Public Const BoardDim As String = "BoardDim"
    End Class

    Friend NotInheritable Class DrawNameDefine
        Public Const XComponentRaftFoundationBoard As String = BelneVia.ComponentNameType.RaftFoundationBoardType
        Public Const XComponentIndependentFoundation As String = BelneVia.ComponentNameType.DljcType
        Public Const XComponentFoundationBeam As String = BelneVia.ComponentNameType.JclType
        Public Const XComponentCoreWall As String = BelneVia.ComponentNameType.CorewallType
        Public Const XComponentBrickWall As String = BelneVia.ComponentNameType.BrickwallType
        ''' <summary>XData under which a wall's outline keeps the wall width.</summary>
        Public Const XDateWidth As String = "Width"
    End Class

    ''' <summary>The types CxDrawHandle.CreateHandle makes a handle for.</summary>
    Friend NotInheritable Class CptNames
        Public Const ColumnName As String = BelneVia.ComponentNameType.ColunmType
        Public Const BeamName As String = BelneVia.ComponentNameType.BeamType
        Public Const ArchName As String = BelneVia.ComponentNameType.JclType
        Public Const DLJC As String = BelneVia.ComponentNameType.DljcType
        Public Const BoardName As String = BelneVia.ComponentNameType.BoardType
        Public Const BrickName As String = BelneVia.ComponentNameType.BrickwallType
        Public Const CoreWallName As String = BelneVia.ComponentNameType.CorewallType
        Public Const DorAndWinHoleName As String = BelneVia.ComponentNameType.WallholeType
    End Class

    ''' <summary>The label kinds whose name/size display the system settings switch (CustomRebarFun).</summary>
    Friend NotInheritable Class CxEnumCptType
        Public Const BeamName As String = BelneVia.ComponentNameType.BeamType
        Public Const ColumnName As String = BelneVia.ComponentNameType.ColunmType
        Public Const SlabName As String = BelneVia.ComponentNameType.BoardType
        Public Const WallName As String = BelneVia.ComponentNameType.CorewallType
        Public Const CasingColumnName As String = XSymbleNames.暗柱
        Public Const BeamBasicBarTotalName As String = "BeamBasicBarTotal"
        Public Const BeamStirrupTotalName As String = "BeamStirrupTotal"
        Public Const BeamSupportBarTotalName As String = "BeamSupportBarTotal"
    End Class

    Friend NotInheritable Class PublicComponentType
        Public Const Board As String = BelneVia.ComponentNameType.BoardType
        Public Const RaftFoundationBoard As String = BelneVia.ComponentNameType.RaftFoundationBoardType
        ''' <summary>The three-point tilt's command and ribbon button name.</summary>
        Public Const ThreePointScript As String = "BtnThreePointTilt"
    End Class

    Friend NotInheritable Class ComponentTypeStr
        Public Const RaftFoundationBoard As String = BelneVia.ComponentNameType.RaftFoundationBoardType
    End Class

    Friend NotInheritable Class RenraRioConstant
        Friend NotInheritable Class SlabBoardConst
            Public Const ComponentType As String = BelneVia.ComponentNameType.BoardType
        End Class
    End Class

    Friend NotInheritable Class BuildPLAN_TYPE
        Public Const BUILDPLAN_STRUCT_POLE As String = BelneVia.ComponentNameType.ColunmType
    End Class

    Friend NotInheritable Class ComponentTypeEnum
        Public Const JCL As String = BelneVia.ComponentNameType.JclType
        Public Const Axis As String = BelneVia.CommonDef.Axis
    End Class

    Friend NotInheritable Class BeamSymble
        Public Const CLASS_TYPE As String = BelneVia.ComponentNameType.BeamType
    End Class

    Friend NotInheritable Class CorewallSymble
        Public Const CLASS_TYPE As String = BelneVia.ComponentNameType.CorewallType
    End Class

    ''' <summary>Component types as XComponentParam.GetComponentType returns them (preview colours).</summary>
    Friend NotInheritable Class ECategoryCode
        Public Const g_FoundationBeam As String = BelneVia.ComponentNameType.JclType
        Public Const g_Beam As String = BelneVia.ComponentNameType.BeamType
        Public Const g_CoreWall As String = BelneVia.ComponentNameType.CorewallType
        Public Const g_BrickWall As String = BelneVia.ComponentNameType.BrickwallType
    End Class

    ''' <summary>Component types of the system colour table (GjColor).</summary>
    Friend NotInheritable Class GjColorSobstanceEnum
        Public Const GJ_DATABEAM As String = BelneVia.ComponentNameType.JclType
        Public Const GJ_BEAM As String = BelneVia.ComponentNameType.BeamType
        Public Const GJ_CORWALL As String = BelneVia.ComponentNameType.CorewallType
        Public Const GJ_BRICKWALL As String = BelneVia.ComponentNameType.BrickwallType
    End Class

    Friend NotInheritable Class ComponetTypeDefine
        Public Const Component_類型_核心筒 As String = "核心筒"
    End Class

    Friend NotInheritable Class XObjectType
        Public Const Beam As String = BelneVia.ComponentNameType.BeamType
    End Class

    Friend NotInheritable Class TableStr
        Public Const column As String = BelneVia.ComponentNameType.ColunmType
    End Class

    Friend NotInheritable Class TypeStr
        Public Const button As String = "button"
    End Class

    ''' <summary>The board-rebar kinds FrmBoardRebarData lists.</summary>
    Friend NotInheritable Class FloorComponentTypeEnum
        Public Const LBSGJ As String = BelneVia.ComponentNameType.BoardmjType
        Public Const DMSGJ As String = BelneVia.ComponentNameType.BoarddjType
        Public Const XMSGJ As String = BelneVia.ComponentNameType.BoardkbmjType
        Public Const BOARDPG As String = BelneVia.ComponentNameType.BoardbfjType
    End Class

    Friend NotInheritable Class ConstantDef
        Public Const McDbTextStringLayerCxBrickWall As String = BelneVia.ComponentNameType.BrickwallType
        ''' <summary>Entity type name of the custom entities components are drawn as.</summary>
        Public Const McDbTextString定制实体隔间名字 As String = "McDbCustomEntity"
    End Class

    Friend NotInheritable Class DbType
        Public Const Dimension As String = "DIMENSION"
    End Class

    Friend NotInheritable Class Enum_BaseType
        Public Const MxDrawPolyline_2 As String = "LWPOLYLINE"
    End Class

    ''' <summary>Instance layers: prefix, floor, then component type (007's XSymble.GetInstanceLayer).</summary>
    Friend NotInheritable Class XStructGraphy
        Public Const GraphyPreName As String = XDbSymble.DxConst.xInstanceLay
        Public Const Pole As String = BelneVia.ComponentNameType.ColunmType
        Public Const BrickWall As String = BelneVia.ComponentNameType.BrickwallType
    End Class

    ''' <summary>
    ''' A board entity keeps its outline as a count ("IsClosed") and points "Point-1".."Point-n"
    ''' (ThreePointTilt reads them under these names); the pick of a slope point draws as "Point-".
    ''' </summary>
    Friend NotInheritable Class BoardOutlineKeys
        Public Const PointCount As String = "IsClosed"
        Public Const PointPrefix As String = "Point-"
    End Class

    Friend NotInheritable Class MyDrawFloor
        Public Const Point As String = BoardOutlineKeys.PointPrefix
    End Class

    Namespace XDbCommon
        ''' <summary>Where a drawn beam or wall lies on the picked line: its top edge, centre or bottom edge.</summary>
        Friend Enum XUIEnum
            _eXsymbleUp = 0
            _eXsymbleCenter = 1
            _eXsymbleDown = 2
        End Enum
    End Namespace

    Friend NotInheritable Class CxFmData
        ''' <summary>The check groups of the model-check panel (their names are shown).</summary>
        Friend Enum CxFmLayer
            ColumnLayer
            BeamLayer
            WallLayer
            DoorWindLayer
            FloorBoardLayer
            BuildBlockLayer
            Material
            Section
        End Enum
    End Class

    ''' <summary>Keys of the axis-recognition samples kept in the project (PickAxisForm).</summary>
    Friend NotInheritable Class GeneralDefinition
        Public Const ReBarLayerName As String = BelneVia.CommonDef.Axis
        Public Const Layer_Sign As String = "Sign"
        Public Const Layer_Side As String = "Side"
        Public Const LayerName_ReBar As String = "ReBar"
    End Class

    ''' <summary>Layers, tags and entity types of the column-text check (UpdataCurrency).</summary>
    Friend NotInheritable Class ConstStr
        Public Const POLETEXT_LAYER_ As String = "POLETEXT_LAYER_"
        Public Const LINE_FOUNDATIONS_LAYER_ As String = "LINE_FOUNDATIONS_LAYER_"
        Public Const THROUGH_THE_BEAM_FOUNDATION_LAYER_ As String = "THROUGH_THE_BEAM_FOUNDATION_LAYER_"
        Public Const GROUND_BEAM_EDGE_LAYER_ As String = "GROUND_BEAM_EDGE_LAYER_"
        Friend NotInheritable Class Defaults
            Public Const TOWER As String = "TOWER"
        End Class
        Friend NotInheritable Class Mine
            Public Const LAYER_BEAM_ As String = "LAYER_BEAM_"
            Public Const DEL_SS As String = "DEL_SS"
            Public Const BJ_TAG As String = "BJ_TAG"
        End Class
        Friend NotInheritable Class MxDraw
            Public Const TEXT As String = "TEXT"
            Friend NotInheritable Class Filter
                Public Const ARC As String = "ARC"
                Public Const TEXT As String = "TEXT"
                Public Const LWPOLYLINE As String = "LWPOLYLINE"
            End Class
        End Class
    End Class

    ''' <summary>Keys, layers and types of the board-rebar commands (CustomBoardRebar); its prompts are hidden.</summary>
    Friend NotInheritable Class ModuleConst
        Public Const Cx_ComponentType As String = "ComponentType"
        Public Const Cx_rangePolyline As String = "rangePolyline"
        Public Const Cx_Layer_rangePolyline As String = "Layer_rangePolyline"
        Public Const Cx_Floor_HeadString As String = XDbSymble.DxConst.xInstanceLay
        Public Const Cx_Layer_Beam As String = BelneVia.ComponentNameType.BeamType
        Public Const Cx_Layer_CoreWall As String = BelneVia.ComponentNameType.CorewallType
        Public Const Cx_b_Board As String = BelneVia.ComponentNameType.BoardType
        Public Const Cx_jx_BeamMember As String = BelneVia.ComponentNameType.BeamType
        Public Const Cx_jx_CoreWallMember As String = BelneVia.ComponentNameType.CorewallType
        ' The names the running board-rebar commands report (GetName); BoardRebarDrawSlj reports
        ' the same name as BoardRebarDrawFj, and only one of them runs at a time.
        Public Const Cx_DrawBoardRebar As String = "BoardRebarDrawFj"
        Public Const Cx_DrawBoardRebarFJ As String = "BoardRebarDrawFj"
        Public Const Cx_Title As String = ""
        Public Const Cx_PLEASEPICKBOARDISK As String = ""
        Public Const Cx_PLEASEPICKBOARDSJDB As String = ""
        Public Const Cx_PLEASEPICKBOARDXXBZ As String = ""
        Public Const Cx_PLEASEPICKBOARDXY As String = ""
        Public Const Cx_PleaseSelectBoardlineLineSj As String = ""
        Public Const Cx_QXZYTBYDDWZ As String = ""
        Public Const Cx_SJNDZDDWZ As String = ""
        Public Const Cx_pickBoardFirstPTSJBH As String = ""
        Public Const Cx_pickBoardFirstPTXY As String = ""
        Public Const Cx_pickBoardLineLineSj As String = ""
        Public Const Cx_pickBoardRangeFirstPtSJBH As String = ""
        Public Const Cx_pickBoardRangeFirstPtXY As String = ""
        Public Const Cx_pickFjAddressPtBU As String = ""
        Public Const Cx_pickFjAddressPtFj As String = ""
        Public Const Cx_pickSecondPointIsk As String = ""
        Public Const Cx_pickSecondPtPickLine As String = ""
        Public Const Cx_pickStartPoint As String = ""
        Public Const Cx_pickStartPointIskisj As String = ""
        Public Const Cx_pickStartPtAndEndPtLineFJBH As String = ""
        Public Const Cx_pickStartPtSJBH As String = ""
    End Class

    ''' <summary>Keys and types of the gradient-arrow slope (GradientArrowParent); its prompts are hidden.</summary>
    Friend NotInheritable Class Const_Strings
        ''' <summary>The command's and its ribbon button's name.</summary>
        Public Const StrGradientArrowParent As String = "BtnGradientArrow"
        Public Const StrRaftFoundationBlock As String = BelneVia.ComponentNameType.RaftFoundationBoardType
        Public Const StrCommon_20 As String = BelneVia.ComponentNameType.BoardType
        ''' <summary>Count and points of a board outline stored on its entity.</summary>
        Public Const StrBoardPlList As String = BoardOutlineKeys.PointCount
        Public Const StrBoardPlListActingPointName As String = BoardOutlineKeys.PointPrefix
        Public Const NoticeTitle As String = ""
        Public Const StrOpenSpace As String = ""
        Public Const StrGradientArrowParent_1 As String = ""
        Public Const StrGradientArrowParent_2 As String = ""
        Public Const StrGradientArrowParent_3 As String = ""
        Public Const StrGradientArrowParent_5 As String = ""
        Public Const StrGradientArrowParent_6 As String = ""
        Public Const StrGradientArrowParent_7 As String = ""
        Public Const StrGradientArrowParent_8 As String = ""
        Public Const StrGradientArrowParent_9 As String = ""
        Public Const StrGradientArrowParent_10 As String = ""
        Public Const StrGradientArrowParent_11 As String = ""
        Public Const StrGradientArrowParent_12 As String = ""
        Public Const StrGradientArrowParent_13 As String = ""
        Public Const StrGradientArrowParent_14 As String = ""
        Public Const StrGradientArrowParent_15 As String = ""
        Public Const StrGradientArrowParent_16 As String = ""
        Public Const StrGradientArrowParent_17 As String = ""
        Public Const StrGradientArrowParent_18 As String = ""
        Public Const StrGradientArrowParent_19 As String = ""
        Public Const StrGradientArrowParent_20 As String = ""
        Public Const StrGradientArrowParent_21 As String = ""
        Public Const StrGradientArrowParent_22 As String = ""
        Public Const StrGradientArrowParent_23 As String = ""
        Public Const StrGradientArrowParent_24 As String = ""
        Public Const StrGradientArrowParent_25 As String = ""
        Public Const StrGradientArrowParent_26 As String = ""
        Public Const StrGradientArrowParent_27 As String = ""
        Public Const StrGradientArrowParent_28 As String = ""
        Public Const StrGradientArrowParent_29 As String = ""
    End Class

    ''' <summary>Prompt table of PutOnRectangle; its texts are hidden.</summary>
    Friend NotInheritable Class ModuleString
        Public Const GL_XZDDIAN As String = ""
        Public Const GL_PWZBZDSRCZ As String = ""
        Public Const CX_CXQSINGDHTS As String = ""
    End Class

    ''' <summary>Numbered prompt and ribbon-button tables of the board drawing commands; hidden.</summary>
    Friend NotInheritable Class Uid
        Friend NotInheritable Class _5
            Public Const Mesg12 As String = ""
            Public Const Mesg50 As String = ""
            Public Const Mesg98 As String = ""
            Public Const Mesg106 As String = ""
            Public Const Mesg132 As String = ""
            Public Const Mesg218 As String = ""
            Public Const Mesg316 As String = ""
        End Class
        Friend NotInheritable Class _7
            Public Const Bar32 As String = ""
            Public Const Bar33 As String = ""
            Public Const Bar36 As String = ""
        End Class
    End Class

    ''' <summary>
    ''' Numbered texts BasePole strips from layer patterns; hidden. They hold a character no layer
    ''' name has, so the strip matches nothing (String.Replace refuses an empty string).
    ''' </summary>
    Friend NotInheritable Class CMDRECCW
        Public Const Text036 As String = vbNullChar
        Public Const Text1126 As String = vbNullChar
        Public Const Text1132 As String = vbNullChar
    End Class

    Partial Public Class GeneralDrawingMethod
        ''' <summary>The parent ids of the component tree's type nodes (007's MxDrawEx.GetComponentTreeList).</summary>
        Friend Enum XSymbleTypeEnum As Long
            _xSymbleTypeBeamFoundation = 1
            _xSymbleTypeBeam = 3
            _xSymbleTypeCoreWall = 4
            _XSymbleTypeBrickWall = 5
            GT_FoundationBeam = 1
            GT_Beam = 3
            GT_CoreWall = 4
            GT_BrickWall = 5
        End Enum
    End Class

End Namespace

Namespace RenraRio
    ''' <summary>The foundation type DLJCHandle files its symbols under (callers name it in RenraRio).</summary>
    Friend NotInheritable Class EnumCptType
        Public Const eDLJC As String = BelneVia.ComponentNameType.DljcType
    End Class

    Namespace XDbInstance
        ''' <summary>The modelling methods of a board build (ProjectDefaultDb's BuildWay).</summary>
        Friend NotInheritable Class BuildWayConst
            Public Const 外墙 As String = "外墙"
        End Class
    End Namespace
End Namespace

Namespace My
    ''' <summary>The slab kinds the custom three-point slope works on (CustomizeThreePoints).</summary>
    Friend NotInheritable Class UnitAPI
        Friend NotInheritable Class Board
            Public Const BoardType As String = BelneVia.ComponentNameType.BoardType
        End Class
        Friend NotInheritable Class BasePlate
            Public Const BasePlateType As String = BelneVia.ComponentNameType.RaftFoundationBoardType
        End Class
        Friend NotInheritable Class CustomizedProductData
            Public Const PtCount As String = Global.CxFmLib.BoardOutlineKeys.PointCount
        End Class
    End Class
End Namespace

Namespace CxFmLib
    ' The component tables the component list's "新建" menu offers (CptListBase and the Cpt* lists):
    ' TableName is the menu entry, LayerName the layer the draw tool writes a table's texts on.
    Friend NotInheritable Class DbAxis
        Public Const TableName As String = BelneVia.CommonDef.Axis
    End Class
    Friend NotInheritable Class DbBeam
        Public Const TableName As String = BelneVia.ComponentNameType.BeamType
    End Class
    Friend NotInheritable Class DbColunmRect
        Public Const TableName As String = "矩形" & BelneVia.ComponentNameType.ColunmType
    End Class
    Friend NotInheritable Class DbColunmCircle
        Public Const TableName As String = "圆形" & BelneVia.ComponentNameType.ColunmType
    End Class
    Friend NotInheritable Class DbTextColunm
        Public Const TableName As String = BelneVia.ComponentNameType.ColunmType & "文字"
        Public Const LayerName As String = "ColumnText"
    End Class
    Friend NotInheritable Class DbCoreWall
        Public Const TableName As String = BelneVia.ComponentNameType.CorewallType
    End Class
    Friend NotInheritable Class DbBrickWall
        Public Const TableName As String = BelneVia.ComponentNameType.BrickwallType
    End Class
    Friend NotInheritable Class DbDLJC
        Public Const TableName As String = BelneVia.ComponentNameType.DljcType
    End Class
    Friend NotInheritable Class DbDLJCText
        Public Const TableName As String = BelneVia.ComponentNameType.DljcType & "文字"
        Public Const LayerName As String = "DLJCText"
    End Class
    Friend NotInheritable Class DbFBJC
        Public Const TableName As String = BelneVia.ComponentNameType.RaftFoundationBoardType
    End Class
    Friend NotInheritable Class DbJCL
        Public Const TableName As String = BelneVia.ComponentNameType.JclType
    End Class
End Namespace
