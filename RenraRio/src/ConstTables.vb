' The constant and key tables the symbol, instance and MxDrawEx files name (their own files are not
' among the sources). Keys follow XConstKey's form ("&Name&") or the plain "g_name" form the
' instance files write literally; a key stored by one file and read by another is one constant.

''' <summary>
''' Name prefixes of new symbols (MxDrawEx.GetNew*Name) and the patterns their names are checked by.
''' </summary>
Public NotInheritable Class StrConst
    Public Const StrDljc_DljcType As String = "DJ"
    Public Const StrJCL_JclType As String = "JCL"
    Public Const StrPOL_ColunmType As String = "KZ"
    Public Const StrBEAM_Beam As String = "KL"
    Public Const StrHXTQ_CoreWallType As String = "Q"
    Public Const StrBOARD_BoardType As String = "LB"
    Public Const StrRFBOARD_BoardType As String = "FB"
    Public Const StrBOARD_Rebar As String = "MJ"
    Public Const StrBOARDDJ_Rebar As String = "DJ"
    Public Const StrBOARDKBMJ_Rebar As String = "KBMJ"
    Public Const StrBOARD_FJRebar As String = "FJ"
    Public Const RoomStr As String = "M"
    Public Const CRoomStr As String = "C"
    ''' <summary>A prefix of letters followed by a number, e.g. JCL3.</summary>
    Public Const StrNumAddNext As String = "^[A-Za-z]+\d+$"
    Public Const StrChineseDou8 As String = "^[A-Za-z]+\d+$"
    Public Const RoomOrZj As String = "^[A-Za-z]+\d+$"
    Public Const ChineseFloor As String = "^[A-Za-z]+\d+$"
End Class

''' <summary>
''' Name patterns: a number, and a name made of a prefix and a number.
''' </summary>
Public NotInheritable Class LevelName
    Public Const [Integer] As String = "\d+"
    Public Const IntegerOrZj As String = "^[A-Za-z]+\d+$"
    Public Const ChineseDou As String = "^[A-Za-z\u4e00-\u9fa5]+\d+$"
    Public Const ChineseBeam As String = "^[A-Za-z]+\d+$"
    Public Const ChineseBoard As String = "^[A-Za-z]+\d+$"
End Class

''' <summary>
''' Layers and custom-entity names of the beam spans and beam rebar (XInstanceBaseBeam).
''' </summary>
Public NotInheritable Class GlobalStrBase
    Public Const g_Beam_Span_Name As String = "g_BeamSpan"
    Public Const g_Beam_Span_Layer As String = "g_Beam_Span_Layer"
    Public Const g_Beam_JX_Layer As String = "g_Beam_JX_Layer"
    Public Const g_Beam_Span_up_steel_Layer As String = "g_Beam_Span_up_steel_Layer"
    Public Const g_Beam_side_steel_Layer As String = "g_Beam_side_steel_Layer"
    Public Const g_Beam_other_Layer As String = "g_Beam_other_Layer"
    Public Const g_JZ As String = "集中标注"
    Public Const g_Busbar As String = "通长筋"
    Public Const g_ZhuJin As String = "主筋"
    Public Const g_Sidesteel As String = "腰筋"
End Class

''' <summary>
''' Keys of the CAD beam-rebar entities linked to a beam.
''' </summary>
Public NotInheritable Class XGlobalStrBase
    Public Const g_CadLinkBeamRebarName As String = "g_CadLinkBeamRebar"
    Public Const g_cad_rebar_type As String = "g_cad_rebar_type"
    Public Const g_linkBeamHandleKey As String = "g_linkBeamHandle"
    Public Const g_spanNumKey As String = "g_spanNum"
End Class

''' <summary>
''' Keys of the instance level properties.
''' </summary>
Public NotInheritable Class PropertyNameMap
    Public Const g_PropertyName_LevelOffset As String = XDbSymble.XConstKey.LevelOffset
    Public Const g_PropertyName_TopLevel As String = XDbSymble.XConstKey.TopLevel
End Class

''' <summary>
''' The instance kinds of ComponentParam (XDbInstance) and the axis instance's own name key (DrawXInstance.DrawAxis writes it).
''' </summary>
Public NotInheritable Class DBString
    Public Const XTypeColumn As String = "Column"
    Public Const XTypeBrickWall As String = "BrickWall"
    Public Const XTypeIF As String = "IF"
    Public Const XTypeFB As String = "FB"
    Public Const XTypeBeam As String = "Beam"
    Public Const XTypeDoorWindowHole As String = "DoorWindowHole"
    Public Const XTypeCoreWall As String = "CoreWall"
    Public Const XTypeBoard As String = "Board"
    Public Const XTypeXLJ As String = "XLJ"
    Public Const Symbles_DiyName As String = "name"
End Class

''' <summary>
''' Layer name parts of the leader tags DrawXInstance places (node + drawing id + division + tag).
''' </summary>
Public NotInheritable Class JcsFmStd
    Public Const c_TagsLayer_Node As String = "MxCAD_Tags_"
    Public Const c_LayerDivision As String = "_"
    Public Const c_LayerLeaderTag As String = "LeaderTag"
End Class

''' <summary>
''' Name of the column-rebar table symbol, and the custom-entity type of its entities.
''' </summary>
Public NotInheritable Class GuidDefine
    Public Const Column_Rebar As String = "ColumnRebar"
    Public Const TSymble As String = "CxSymbleRebar"
End Class

''' <summary>
''' The custom-entity type of the symbol entities (MxDrawEx.RefreshXSymble takes only these as symbols),
''' and the current-space property that makes a custom curve entity (MxDrawEx.DrawCustomCurve).
''' </summary>
Public NotInheritable Class GjGuidConfig
    Public Const XSymbleModuleGuid As String = "XSymble"
    Public Const GjGuidConfigReaderPool As String = mcsMxCadObjPropPrefix & "CustomCurve"
End Class

''' <summary>
''' Frame kinds (the Revit-side category of a symbol).
''' </summary>
Public NotInheritable Class CFrameType
    Public Const Column As String = "柱"
    Public Const Door As String = "门"
End Class

Public NotInheritable Class WindowType
    Public Const Door As String = "门"
End Class

''' <summary>
''' Draw order of the axis entities.
''' </summary>
Public NotInheritable Class XDataBase
    Public Const mcsETypeSYAxis As Integer = 1
End Class

''' <summary>
''' Layer and custom-entity type name of the axis grid, as DrawXInstance.DrawAxis writes them: the instance
''' layer of the axis symbol (floor 1, type CommonDef.Axis: MxDrawEx.CreateXSymbleAxis) and the axis entity type.
''' </summary>
Public NotInheritable Class CxString
    Public Const LIINETAG_AXIS As String = XDbSymble.DxConst.xInstanceLay & "1" & FenreNexCommon.CommonDef.Axis
End Class

Public NotInheritable Class CADHelper
    Public Const XTYPECUSTOMSTANDARDAXIS As String = mcsMxCadObjType_CXML_MXDrawAxis
End Class

''' <summary>
''' The part of a layer name that marks a component layer.
''' </summary>
Public NotInheritable Class PubLayer
    Public Const CptLayer As String = XDbSymble.DxConst.xInstanceLay
End Class

Public NotInheritable Class DbRegionBase
    Public Const PropertyName_mCxName As String = "&CxName&"
End Class

''' <summary>
''' The concrete strength grades offered in the property grid.
''' </summary>
Public NotInheritable Class EltetorConcrete
    Public Const ConcreteStrengthGradeList As String = "C15,C20,C25,C30,C35,C40,C45,C50,C55,C60,C65,C70,C75,C80"
End Class

''' <summary>
''' Keys, marks and rule names of the beam symbol (XSymbleBeam).
''' </summary>
Friend NotInheritable Class gc
    Public Const name As String = XDbSymble.XConstKey.Name
    Public Const FullName As String = XDbSymble.XConstKey.FullName
    Public Const Width As String = XDbSymble.XConstKey.Width
    Public Const Height As String = XDbSymble.XConstKey.Height
    Public Const span As String = XDbSymble.XConstKey.SpanStr
    Public Const FloorId As String = XDbSymble.DxConst.ZIndex
    Public Const StructureType As String = XDbSymble.XConstKey.StructureType
    Public Const ConcreteStrengthGrade As String = XDbSymble.XConstKey.ConcreteStrengthGrade
    Public Const ComponentTypeStr As String = XDbSymble.DxConst.FjType
    Public Const ComponentTypeName As String = ComponentNameType.BeamType
    Public Const StartLevelOffset As String = "g_startLevelOffset"
    Public Const EndLevelOffset As String = "g_endLevelOffset"
    Public Const pj As String = "&Hoop&"
    Public Const JzUp As String = "&JzUp&"
    Public Const JzDown As String = "&JzDown&"
    Public Const SideR As String = "&SideRebar&"
    Public Const StirrupsNum As String = "&StirrupsNum&"
    Public Const Brace As String = "&Brace&"
    ''' <summary>A span text of one span, which is not stored.</summary>
    Public Const DefaltSpan As String = "1"
    ''' <summary>The leg count of a hoop, written "(n)" after it.</summary>
    Public Const Fgx As String = "("
    Public Const TyChar2 As String = ")"
    Public Const Add1Char As String = "1"
    Public Const Add2Char As String = "2"
    ''' <summary>Full-width plus, normalised to the ASCII one before a rebar text is matched.</summary>
    Public Const Add21 As String = "＋"
    Public Const pageChar As String = "+"
    ''' <summary>Side bars: G (construction) and N (torsion), with the count after the letter.</summary>
    Public Const HAdd42 As String = "G"
    Public Const HAdd41 As String = "N"
    Public Const XChar As String = ""
    Public Const NumRegex As String = "\d+"
    Public Const BeamHoopMstRegex As String = "\(\d+\)"
    Public Const StirrupsNumRegex As String = "\(\d+"
    Public Const BeamHoopRegex As String = "箍筋"
    Public Const JzUpRegex As String = "上部通长筋"
    Public Const JzdownRegex As String = "下部通长筋"
    Public Const SteelRegex As String = "腰筋"
    Public Const BeamBraceRegex As String = "抗震加密筋"
    Public Const TipString As String = "提示"
End Class

''' <summary>
''' Keys of the foundation-beam symbol.
''' </summary>
Public NotInheritable Class 典型设计
    Public Const 梁构件类型 As String = XDbSymble.XConstKey.StructureType
End Class

''' <summary>
''' Keys and values the symbol and instance files use without a class name.
''' </summary>
Public Module XSymbleNames
    Public Const STRUCTURE_COLUMN As String = ComponentNameType.ColunmType
    Public Const 构造柱 As String = "构造柱"
    Public Const 暗柱 As String = "暗柱"
    Public Const KEY_COLUMN_rebar As String = "KEY_COLUMN_rebar"
    Public Const XDataRec_XInst As String = "XDataRec_XInst"
    Public Const FeatureCoulumnRebar As String = "ColumnRebar"
    Public Const FeatureFloorLine As String = "FloorLine"
    Public Const RvtUserFileNameErr As String = "\/:*?""<>|"
    Public Const KeyName As String = XDbSymble.XConstKey.Name
    ''' <summary>Start positions of a board negative rebar's dimension, and the lists offered.</summary>
    Public Const 起于柱边 As String = "起于柱边"
    Public Const 起于板边 As String = "起于板边"
    Public Const 起于轴线 As String = "起于轴线"
    Public Const 起于三者 As String = 起于柱边 & "," & 起于板边 & "," & 起于轴线
    Public Const 起于露台 As String = 起于三者 & ",起于露台"
    ''' <summary>Display name of the property whose choices BjTCTypeConverter offers.</summary>
    Public Const 界面显示 As String = "标注起始位置"
    ''' <summary>A new unique id of a block.</summary>
    Public ReadOnly Property SkyGuid As String
        Get
            Return Guid.NewGuid().ToString()
        End Get
    End Property
End Module

''' <summary>
''' Keys of the board-rebar instances (XInstanceBoardRebar) and their kinds.
''' </summary>
Public Module BoardRebarNames
    Public Const g_BeamRebar_Str As String = "BeamRebar"
    Public Const g_BeamRebar_Str_Name As String = "梁钢筋"
    Public Const g_CoreWallRebar_Str As String = "CoreWallRebar"
    Public Const g_CoreWallRebar_Str_Name As String = "墙钢筋"
    Public Const g_BoardLeftRebar_Str As String = "BoardLeftRebar"
    Public Const g_BoardLeftRebar_Str_Name As String = "板负筋"
    Public Const g_BoardRebar_Str As String = "BoardRebar"
    Public Const g_BoardRebar_Str_Name As String = "板钢筋"
    Public Const g_Board_Str As String = ComponentNameType.BoardType
    Public Const g_CoreWall_Str As String = ComponentNameType.CorewallType
    Public Const g_DT_Beam_Str As String = ComponentNameType.BeamType
    Public Const g_BoardFjTC_Wall As String = 起于柱边
    Public Const g_BoardFjTC_Beam As String = 起于板边
    Public Const g_BoardFjTC_CoreWall As String = 起于轴线
    Public Const g_RebarSourceIds_Str As String = "g_RebarSourceIds"
    Public Const g_RebarRelevantIds As String = "g_RebarRelevantIds"
    Public Const g_Revit_RevitID_Str As String = "g_Revit_RevitID"
    Public Const g_Revit_BoardList_Str As String = "g_Revit_BoardList"
    Public Const g_Revit_TextObjectpPoint_Str As String = "g_Revit_TextObjectpPoint"
    Public Const g_Revit_boardLineFirstPt_Str As String = "g_Revit_boardLineFirstPt"
    Public Const g_Revit_boardLineSecondPt_Str As String = "g_Revit_boardLineSecondPt"
    Public Const g_Revit_boardLinePt_Str As String = "g_Revit_boardLinePt"
    Public Const g_Revit_boardLineBulge_Str As String = "g_Revit_boardLineBulge"
    Public Const g_Revit_bjSize_Str As String = "g_Revit_bjSize"
    Public Const g_Revit_ZzLPt_Str As String = "g_Revit_ZzLPt"
    Public Const g_Revit_ZzRPt_Str As String = "g_Revit_ZzRPt"
    Public Const g_Revit_jjnjDistance1_Str As String = "g_Revit_jjnjDistance1"
    Public Const g_Revit_jjnjDistance2_Str As String = "g_Revit_jjnjDistance2"
    Public Const g_Revit_boardUseBasePt_Str As String = "g_Revit_boardUseBasePt"
    Public Const g_Revit_StartPt_Str As String = "g_Revit_StartPt"
    Public Const g_Revit_EndPt_Str As String = "g_Revit_EndPt"
End Module

''' <summary>
''' Keys of the instance data (XInstance) and the custom-entity type names DrawXInstance creates.
''' </summary>
Public Module InstanceNames
    Public Const _Code_Data_Sheet As String = "_Code_Data_Sheet"
    Public Const _Code_Data_startPt As String = "_Code_Data_startPt"
    Public Const _Code_Data_EndPt As String = "_Code_Data_EndPt"
    Public Const _Code_Data_Bulge As String = "_Code_Data_Bulge"
    Public Const _Code_Data_Angle As String = "_Code_Data_Angle"
    Public Const mcsMxCadObjPropPrefix As String = "CXML_"
    Public Const mcsMxCadObjType_CXML_MXDrawBeam As String = "MXDrawBeam"
    Public Const mcsMxCadObjType_CXML_MXDrawDoourWindowHole As String = "MXDrawDoorWindowHole"
    Public Const mcsMxCadObjType_CXML_MXDrawADSlab As String = "MXDrawADSlab"
    Public Const mcsMxCadObjType_CXML_MXDrawADSlabrebar As String = "MXDrawADSlabrebar"
    Public Const mcsMxCadObjType_CXML_MXDrawSDTZ As String = "MXDrawSDTZ"
    Public Const mcsMxCadObjType_CXML_MXDrawAxis As String = "MXDrawAxis"
    Public Const mcsMxCadObjType_CXML_MXDrawDot As String = "MXDrawDot"
    Public Const mcsMxCadObjType_CXML_MXDrawCoreWall As String = "MXDrawCoreWall"
End Module

''' <summary>
''' Keys of the door/window entity: its insertion point, its host wall's handle (xdata) and its symbol's handle.
''' </summary>
Public Module DoorWindowHoleKeys
    Public Const 埃服服服 As String = "ptInsert"
    Public Const 埃服服服拆 As String = "hostHandle"
    Public Const 埃服服服叁 As String = "sy_Handle"
End Module

''' <summary>
''' Keys and component-type names of the rebar configuration (RebarConfig).
''' </summary>
Namespace Global.PelleVan.MxWork
    Public NotInheritable Class ConstString
        Public Const JzColunm As String = BelneVia.ComponentNameType.ColunmType
        Public Const JzIndependentFoundation As String = BelneVia.ComponentNameType.DljcType
        Public Const JzCoreWall As String = BelneVia.ComponentNameType.CorewallType
        Public Const JzBeam As String = BelneVia.ComponentNameType.BeamType
        Public Const JzFoundationBeam As String = BelneVia.ComponentNameType.JclType
        ''' <summary>XData under which a rebar entity names the symbols it belongs to.</summary>
        Public Const BarName As String = "BarName"
    End Class

    Public NotInheritable Class ConstVariable
        ''' <summary>Separator of the handles in a BarName list.</summary>
        Public Const StrSymbolGH As String = ","
    End Class
End Namespace

''' <summary>
''' Names and messages of the board negative-rebar properties (XModelInstance).
''' </summary>
Public NotInheritable Class Resource
    Public Const c左_下_挑长 As String = "左(下)挑长"
    Public Const c右_上_挑长 As String = "右(上)挑长"
    Public Const c标注起始位置 As String = "标注起始位置"
    Public Const c外皮 As String = "外皮"
    Public Const c中心 As String = "中心"
    Public Const c内皮 As String = "内皮"
    Public Const c多选框内容 As String = c外皮 & "," & c中心 & "," & c内皮
    Public Const c标注起始位置单项 As String = c中心
    Public Const c顶标高 As String = XDbSymble.XConstKey.TopLevel
    Public Const c底标高 As String = "&BottomLevel&"
    Public Const c长度不能为负值 As String = "长度不能为负值"
    Public Const c错误 As String = "错误"
End Class

Namespace XDbInstance
    ''' <summary>
    ''' Component-type codes the instance factories and level checks select on.
    ''' </summary>
    Public NotInheritable Class EComponentType
        Public Const Door As String = CFrameType.Door
        Public Const Window As String = "窗"
        Public Const Beam As String = ComponentNameType.BeamType
        Public Const FoundationBeam As String = ComponentNameType.JclType
        Public Const PrimaryRectColumn As String = ComponentNameType.ColunmType
        Public Const ColumnTriangle As String = ComponentNameType.DljcType
        Public Const MJ As String = ComponentNameType.BoardmjType
        Public Const DJ As String = ComponentNameType.BoarddjType
        Public Const KBMJ As String = ComponentNameType.BoardkbmjType
        Public Const FJ As String = ComponentNameType.BoardbfjType
    End Class
End Namespace

''' <summary>
''' The key under which every symbol and instance stores its EXElementGuid code.
''' </summary>
Public NotInheritable Class EComponentParamAttr
    Public Const Guid As String = XDbSymble.XConstKey.Guid
End Class
