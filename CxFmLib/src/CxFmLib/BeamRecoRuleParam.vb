Namespace CxFmLib
''' <summary>
''' 连梁识别系数
''' </summary>
''' <remarks></remarks>
Public Class BeamRecoRuleParam

    ''' <summary>
    ''' Every tuning value takes its initialiser default before this body runs. None are checked for
    ''' sign or range, so a zero or negative distance is kept as given. SpanMaxDist alone is an
    ''' Integer and cannot hold a fractional span. BeamMinWidth and BeamMaxWidth share the same
    ''' default of 50.
    ''' </summary>
    Public Sub New()
        ' An empty string, so a new instance never returns Nothing for DefultName until a caller
        ' assigns one.
        Me.DefultName = ""
    End Sub
    ''' <summary>
    ''' 默认识别名字
    ''' </summary>
    Public Property DefultName As String
    ''' <summary>
    ''' 删除曲梁的时候，扩大的长度
    ''' 如果在多边形内就删除该曲梁
    ''' </summary>
    ''' <remarks>删除曲梁</remarks>
    Public Property DelCurveInPolygonByColumn_ExpendDist As Double = 50
    ''' <summary>
    ''' 删除曲梁的时候，扩大的长度
    ''' 如果在多边形内就删除该曲梁
    ''' </summary>
    ''' <remarks>删除曲梁</remarks>
    Public Property DelCurveInPolygonByCorewall_ExpendDist As Double = 20
    ''' <summary>
    ''' 过滤文字时，扩大的间距
    ''' 使用包容判断，在包容矩形内则获取开间时获取，否则不获取
    ''' </summary>
    ''' <remarks>主函数GetSpanList中过滤文字</remarks>
    Public Property GetSpanByColumn_ExpendDist As Double = 15
    ''' <summary>
    ''' 过滤文字时，扩大的间距
    ''' 使用包容判断，在包容矩形内则获取开间时获取，否则不获取
    ''' </summary>
    ''' <remarks>主函数GetSpanList中过滤文字</remarks>
    Public Property GetSpanByCorewall_ExpendDist As Double = 20
    ''' <summary>
    ''' 过滤文字时，扩大的间距
    ''' 使用包容判断，在包容矩形内则获取开间时获取，否则不获取
    ''' </summary>
    ''' <remarks>主函数GetSpanList中过滤文字</remarks>
    Public Property GetSpanByIF_ExpendDist As Double = 15
    ''' <summary>
    ''' 过滤文字时，扩大的间距
    ''' 使用包容判断，在包容矩形内则获取开间时获取，否则不获取
    ''' </summary>
    ''' <remarks>主函数GetSpanList中过滤文字</remarks>
    Public Property GetSpanByBeam_ExpendDist As Double = 20
    ''' <summary>
    ''' 碰撞到标高后如果有尺寸线，则再过滤一遍
    ''' </summary>
    ''' <remarks>碰撞到标高后如果有尺寸线，过滤一遍</remarks>
    Public Property GetDimLineByText_RLExpendDist As Double = 350
    ''' <summary>
    ''' 碰撞到标高后如果有尺寸线，过滤一遍
    ''' </summary>
    ''' <remarks>碰撞到标高后如果有尺寸线，过滤一遍</remarks>
    Public Property GetDimLineByLayer_MinPercentage As Double = 0.3
    ''' <summary>
    ''' 最小文字和最近梁表面的距离
    ''' </summary>
    ''' <remarks>CTextToCSize中判断，文字和梁的距离</remarks>
    Public Property CTextToCSize_MinDist As Double = 280
    ''' <summary>
    ''' CTextToCSize中未连接文字到开间时，与开间的最大距离
    ''' </summary>
    ''' <remarks>CTextToCSize中连接文字和开间</remarks>
    Public Property DimLineToSpan_MaxDist As Double = 80
    ''' <summary>
    ''' 独立梁段的开间表面的最大距离
    ''' </summary>
    ''' <remarks>CTextToCSize中连接独立梁和开间</remarks>
    Public Property NoSupportSpanConnect_MaxDist As Double = 1150
    ''' <summary>
    ''' 梁和支撑的最大间距
    ''' </summary>
    ''' <remarks>CTextToCSize中连接梁和支撑（GetSingleRateBeam）</remarks>
    Public Property BeamToSupport_MaxDist As Double = 100
    ''' <summary>
    ''' 是否识别宽板带梁
    ''' </summary>
    Public Property IsGetBandBeam As Boolean = False
    ''' <summary>
    ''' 宽板带梁的最小宽度
    ''' </summary>
    Public Property BeamMinWidth As Double = 50
    ''' <summary>
    ''' 宽板带梁的最大宽度
    ''' </summary>
    Public Property BeamMaxWidth As Double = 50
    ''' <summary>
    ''' 是否识别无标识梁
    ''' </summary>
    Public Property IsGetNoNameBeam As Boolean = False
    ''' <summary>
    ''' 开间的最大范围
    ''' </summary>
    Public Property SpanMaxDist As Integer = 20000
    ''' <summary>
    ''' 未连接尺寸线的尺寸识别为连梁的最大距离
    ''' </summary>
    Public Property NodimlineDimToBeamMaxDist As Double = 750

End Class
End Namespace
