' Written for 008: keys and names its recognisers read unqualified. Tag and xdata keys that one class
' both writes and reads carry their own name; component types are joined to 007's table; the side of
' a point is what BelneVia.MxDbOperation.JudgePtOrientation returns (018's CommonConst).
Imports RenraRio

Namespace CxFmLib

    ''' <summary>The side of a curve a point lies on.</summary>
    Friend NotInheritable Class eOrientation
        Public Const 位于曲线左侧 As String = RaldaZa.MxBase.MDM.Common.CommonConst.COMMON_POINT_LEFT
    End Class

    ''' <summary>The members whose outlines the foundation-beam recogniser takes as supports and walls.</summary>
    Friend NotInheritable Class 通用常量_柱
        Public Const ZZ_Layer As String = BelneVia.ComponentNameType.ColunmType
        Public Const JCL_Layer As String = BelneVia.ComponentNameType.DljcType
    End Class

    Friend NotInheritable Class 通用常量_墙
        Public Const QT_Layer As String = BelneVia.ComponentNameType.CorewallType
    End Class

    Partial Public Class AiRecoCoreWall
        ''' <summary>XData application of the tags on dimension lines near walls.</summary>
        Private Const LINE_DIM_TAGGED As String = "LINE_DIM_TAGGED"
    End Class

    Partial Public Class BuilderBoard
        ''' <summary>XData on a hatch zone holding the index of its board setting.</summary>
        Private Const XDATA_SHADE_SETTING_INDEX As String = "XDATA_SHADE_SETTING_INDEX"
    End Class

    Partial Public Class ErrorUpdataTool
        ''' <summary>XData flag on an instance the user marked as not an error.</summary>
        Private Const SECURITY_CODE As String = "SECURITY_CODE"
    End Class

    Partial Public Class BasePole
        ''' <summary>Layer of auxiliary dimensions the column recogniser never uses.</summary>
        Private Const CLCM_EXDIM As String = "CLCM_EXDIM"
        ''' <summary>XData application of the tags on texts already taken by a column.</summary>
        Private Const TagedAC5210 As String = "TagedAC5210"
    End Class

End Namespace
