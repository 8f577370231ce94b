' Type names the recognisers of other parts use with the symbol cache (MxDrawEx.GetXSymbleOfType,
' GetXInstace), as the component type codes the symbols store.

''' <summary>
''' The component types of the CAD data the beam-rebar recogniser reads.
''' </summary>
Public NotInheritable Class CADDATATYPE
    Public Const Beam As String = ComponentNameType.BeamType
    ''' <summary> 基础梁 (the foundation beam symbols store "JC"). </summary>
    Public Const FBeam As String = ComponentNameType.JclType
End Class

''' <summary>
''' Names of the core-wall recogniser: the DXF type of the label texts it reads, the xdata name it
''' tags matched wall labels with, and the component type it makes.
''' </summary>
Public NotInheritable Class ApiConstants
    Public Const DxfTextName As String = "TEXT"
    Public Const CxWallFormName As String = "CxWallForm"
    Public Const CxCoreWallFormName As String = ComponentNameType.CorewallType
End Class

''' <summary>
''' The kinds of drawing region the drawing list groups by (each is the group's name): 相 楼身,
''' 剂 夹层, 低层D and 低层C the two low-rise kinds, 落 其他, 负层 the basement, 屋 the roof ("屋" & "面").
''' </summary>
Public NotInheritable Class RegionType
    Public Const 相 As String = "楼身"
    Public Const 剂 As String = "夹层"
    Public Const 低层D As String = "低层D"
    Public Const 低层C As String = "低层C"
    Public Const 落 As String = "其他"
    Public Const 负层 As String = "负层"
    Public Const 屋 As String = "屋"
End Class

Namespace XDbSymble
    ''' <summary>
    ''' The symbol type the recognisers take column outlines from.
    ''' </summary>
    Public Module XDbSymbleTypes
        Public Const CLASS_TYPE As String = ComponentNameType.ColunmType
    End Module

    ''' <summary>
    ''' Symbol types by kind, as GetXSymbleOfType takes them.
    ''' </summary>
    Public NotInheritable Class EType
        Public Const DoorWindowHole As String = ComponentNameType.WallholeType
    End Class
End Namespace
