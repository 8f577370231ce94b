' Names this library uses for layers, filters, keyword-table types and prompts, declared nowhere
' else in the program.

''' <summary>The parts of the names of the layers this library draws its outlines on.</summary>
Public NotInheritable Class CxLayerPreName
    ''' <summary>Start of the name of a drawing's layer of check-unit boundaries (the drawing id follows).</summary>
    Public Const FuHeDanYuanBianJie As String = "FuHeDanYuanBianJie"
    ''' <summary>End of the names of outline layers.</summary>
    Public Const LineSuffix As String = "_Line"
End Class

''' <summary>Markers in lists of floors.</summary>
Public Enum CxGeometricObjectType
    ''' <summary>A floor entry that is no floor id (an exception sign), kept as it is.</summary>
    grpEx
End Enum

''' <summary>The entity types (filter code 5020) of the lines and blocks drawing frames are drawn with.</summary>
Public NotInheritable Class GraphicLayer
    Public Const GetDrawingFrameBorder As String = "INSERT,LWPOLYLINE,POLYLINE,LINE"
End Class

''' <summary>Entity-type filters of the frame search.</summary>
Public NotInheritable Class CommonPick
    ''' <summary>The line entities near a frame block that may widen its extent.</summary>
    Public Const ExcludeLayerColor As String = "LINE,LWPOLYLINE,POLYLINE"
End Class

''' <summary>Names of resources of the CAD control.</summary>
Public NotInheritable Class MxCadResourcesDefineName
    Public NotInheritable Class LineTypeName
        ''' <summary>The dashed line type of outlines.</summary>
        Public Const mxDashed As String = "DASHED"
    End Class
End Class

''' <summary>The names of the user-draw prompts of the point picks (InitUserDraw).</summary>
Public NotInheritable Class MxDrawResource
    Public Const MxDrawMsg As String = "MxDrawMsg"
End Class

Public NotInheritable Class MxCommand
    Public Const _PickPoint As String = "_PickPoint"
End Class

''' <summary>
''' The types of the keyword table of detail tables (SystemDb.TableMatchKeyWord), by the names of
''' its items.
''' </summary>
Public NotInheritable Class TableMatchKeyWordTypeEnum
    Public Const JC As String = "JC"
    Public Const POLE As String = "POLE"
    Public Const GIRDER As String = "GIRDER"
    Public Const WALL As String = "WALL"
    Public Const MCD As String = "MCD"
    Public Const FLOOR As String = "FLOOR"
End Class

''' <summary>The types of the drawing-title keyword table (SystemDb.TuMingMatchKeyWord).</summary>
Public NotInheritable Class TuMingTypeEnum
    Public Const ShunXuTuMing As String = "ShunXuTuMing"
End Class

''' <summary>The header names the keyword table gives the floor, height and width columns.</summary>
Public NotInheritable Class TsysPropertyHead
    Public Const Sys_Floor As String = "Sys_Floor"
    Public Const Sys_Height As String = "Sys_Height"
    Public Const Sys_Width As String = "Sys_Width"
End Class

''' <summary>The component types symbols are kept under (MxDrawEx.GetXSymbleOfType).</summary>
Public NotInheritable Class XSymbleCode
    ''' <summary>Doors, windows and holes.</summary>
    Public Const XDoorWindowHoleSymbol As String = BelneVia.ComponentNameType.WallholeType
End Class

Public NotInheritable Class DrawingToolName
    ''' <summary>Isolated footings.</summary>
    Public Const IndependentFoundation As String = BelneVia.ComponentNameType.DljcType
End Class

''' <summary>
''' The message table of the CAD prompts. Its texts are not in the sources: GetResMsg gives none
''' (an empty prompt).
''' </summary>
Public Module CJMsgResource
    Public Enum MsgType
        CommandPromptDrawPoint
    End Enum

    Public Function GetResMsg(type As MsgType) As String
        Return String.Empty
    End Function
End Module
