' Written for 008: the names the support grid and the line recognisers read unqualified. An outline
' of a recognised member keeps its instance's handle (and a wall's axis angle) in xdata
' (RecoLineComponet writes, RecoSupportManager reads); the support kinds are told apart by class name.
Namespace CxFmLib

    Friend NotInheritable Class XData
        Public Const WallCurveInCloseEageObjId As String = "WallCurveInCloseEageObjId"
        Public Const WallLocationAngle As String = "WallLocationAngle"
    End Class

    Partial Public Class RecoSupportManager
        Private Const 柱对象ID标识 As String = XData.WallCurveInCloseEageObjId
        Private Const 独立基础NAME As String = NameOf(SupportIF)
        Private Const 剪力墙构件NAME As String = NameOf(SupportCoreWall)
        ' The recognition layers of the member outlines (as AiRecoBrickWall names them).
        Private Const 柱子层名 As String = "柱外边线"
        Private Const 独立基础层名 As String = "基础外边线"
        Private Const 剪力墙边缘构件层名 As String = "墙外边线"
    End Class

    Partial Public Class RecoBase
        ''' <summary>Recognised members are custom entities.</summary>
        Public Const CptLayPre As String = ConstantDef.McDbTextString定制实体隔间名字
    End Class

End Namespace
