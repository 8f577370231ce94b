' Written for 008: names the line recogniser and the board recogniser read unqualified.
Imports RenraRio

Namespace CxFmLib
    Partial Public Class RecoLineArc
        ' Brick-wall lines are kept from layers whose name holds one of these words.
        Private Const CstrCHO15_Air_2 As String = "墙"
        Private Const CstrCHO15_CircleAngle_2 As String = "WALL"
        ''' <summary>XData application of the tags on lines already taken.</summary>
        Private Const CstrCHO15_2 As String = "CstrCHO15"
        ''' <summary>The component type whose recognition filters brick-wall lines.</summary>
        Private Const CstrCtivNameCWQt As String = BelneVia.ComponentNameType.BrickwallType
    End Class

    Partial Public Class RecoBoard
        ''' <summary>The component type the board recogniser makes.</summary>
        Private Const LAYER_BOARD As String = BelneVia.ComponentNameType.BoardType
        ''' <summary>Prefix of the board layer filter ("MxFunc=" floor type).</summary>
        Private Const MxFunc As String = "MxFunc"
        ''' <summary>Boards are custom entities.</summary>
        Private Const DXF_INSERT As String = ConstantDef.McDbTextString定制实体隔间名字
        ''' <summary>The board filter's name for a label that is a thickness name.</summary>
        Private Const FILTER_BOARD_MATCH As String = "FILTER_BOARD_MATCH"
    End Class
End Namespace
