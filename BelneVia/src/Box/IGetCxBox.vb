Namespace Box
''' <summary>
''' 获取矩形接口
''' </summary>
''' <remarks>IGetCxBox</remarks>
Public Interface IGetCxBox
    ''' <summary>
    ''' 多边形
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property CxBox As CxBox
End Interface
End Namespace
