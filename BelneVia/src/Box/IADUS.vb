Namespace Box
''' <summary>
''' 增删改
''' </summary>
''' <typeparam name="T">类型</typeparam>
''' <remarks></remarks>
Public Interface IADUS(Of T)
    ''' <summary>
    ''' 获取实体或者图元
    ''' </summary>
    ''' <param name="index">索引值</param>
    ''' <remarks></remarks>
    Function Item(ByVal index As Integer) As T
    ''' <summary>
    ''' 新增实体或者图元
    ''' </summary>
    ''' <param name="arg">实体</param>
    ''' <remarks></remarks>
    Sub Add(ByVal arg As T)
    ''' <summary>
    ''' 删除实体或者图元
    ''' </summary>
    ''' <param name="index">索引值</param>
    ''' <remarks></remarks>
    Sub Remove(ByVal index As Integer)
    ''' <summary>
    ''' Number of entities or graphics held.
    ''' </summary>
    ReadOnly Property Count As Integer
End Interface
End Namespace
