' The component kinds, kinds of no type of their own, and the column-rebar table keys that 007's symbol,
' instance and handler files name in BelneVia (also called FenreNexCommon).

''' <summary>
''' The component kinds under which MxDrawEx caches symbols (GetXSymbleOfType): the type codes the
''' symbol classes store ("ComponentType"), and the tree shows.
''' </summary>
Public NotInheritable Class ComponentNameType
    Public Const BeamType As String = "梁"
    Public Const ColunmType As String = "柱"
    Public Const BoardType As String = "BSLJ"
    Public Const BrickwallType As String = FMConst.ComponentBrickWall
    Public Const CorewallType As String = "剪力墙"
    Public Const DljcType As String = "独立基础"
    Public Const JclType As String = "JC"
    Public Const RaftFoundationBoardType As String = FMConst.ComponentRaftFoundationBoard
    Public Const WallholeType As String = "门窗洞"
    Public Const DoorType As String = "门"
    Public Const BoardmjType As String = "LJMJ"
    Public Const BoarddjType As String = "LJDJ"
    Public Const BoardkbmjType As String = "开间隔板"
    Public Const BoardbfjType As String = "飞檐"
End Class

''' <summary>
''' Kinds that are no component type of their own.
''' </summary>
Public NotInheritable Class CommonDef
    Public Const Axis As String = "轴网"
End Class

''' <summary>
''' Names of the column-rebar table entities (Cx_ColumnRebarCustomEntityEvent) and their keys.
''' </summary>
Public NotInheritable Class PubString
    Public Const m_cRegionLine As String = "m_cRegionLine"
    Public Const m_cName As String = "m_cName"
    Public Const m_cEntFatherHandle As String = "m_cEntFatherHandle"
    Public Const m_sDbjgjbxxbg As String = "m_sDbjgjbxxbg"
    Public Const m_sDbjgjbxxzj As String = "m_sDbjgjbxxzj"
    Public Const m_sDbjgjbxxgj As String = "m_sDbjgjbxxgj"
    Public Const m_sDbjgjbxxbhqy As String = "m_sDbjgjbxxbhqy"
    Public Const Override_strName As String = "Override"
    Public Const Override_Type As String = "Override_Type"
    Public Const Override_Arc_PtCenter As String = "Override_Arc_PtCenter"
    Public Const Override_Arc_Radius As String = "Override_Arc_Radius"
    Public Const Override_Line_PtStart As String = "Override_Line_PtStart"
    Public Const Override_Line_PtEnd As String = "Override_Line_PtEnd"
    Public Const m_strFhInfoName As String = "FhInfo"
    Public Const FhInfo_Index As String = "FhInfo_Index"
    Public Const FhInfo_Arc_PtCenter As String = "FhInfo_Arc_PtCenter"
    Public Const FhInfo_check As String = "FhInfo_check"
    Public Const Fh_strName As String = "Fh"
    Public Const Fh_Arc_NUM As String = "Fh_Arc_NUM"
    Public Const Fh_Line_NUM As String = "Fh_Line_NUM"
    Public Const Fh_Arc_Pt_Center As String = "Fh_Arc_Pt_Center"
    Public Const Fh_Arc_Pt_Radius As String = "Fh_Arc_Pt_Radius"
    Public Const Fh_Line_Ptstart As String = "Fh_Line_Ptstart"
    Public Const Fh_Line_PtEnd As String = "Fh_Line_PtEnd"
    Public Const Fh_Arc_Bugle As String = "Fh_Arc_Bugle"
End Class
