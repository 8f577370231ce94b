' Written for 008: the component-type names SetClose reads unqualified (m_jzX columns, m_jzS shear
' walls, m_jzL beams, m_jzQ brick walls; ComponentType.*), joined to 007's table, and the entity type
' the components are drawn as.
Imports RenraRio

Namespace CxFmLib
    Partial Public Class SetClose
        Private Const m_jzX As String = BelneVia.ComponentNameType.ColunmType
        Private Const m_jzS As String = BelneVia.ComponentNameType.CorewallType
        Private Const m_jzL As String = BelneVia.ComponentNameType.BeamType
        Private Const m_jzQ As String = BelneVia.ComponentNameType.BrickwallType
        ''' <summary>Components are custom entities.</summary>
        Private Const ChangeAsstName As String = ConstantDef.McDbTextString定制实体隔间名字

        Private NotInheritable Class ComponentType
            Public Const CoreWall As String = BelneVia.ComponentNameType.CorewallType
            Public Const Beam As String = BelneVia.ComponentNameType.BeamType
            Public Const BrickWall As String = BelneVia.ComponentNameType.BrickwallType
        End Class
    End Class
End Namespace
