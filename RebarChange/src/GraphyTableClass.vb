''' <summary>
''' 图元代码
''' </summary>
<Serializable>
Public Class GraphyTableClass
    ''' <summary>
    ''' 排序ID，按从小到大
    ''' </summary>
    Public orderId As Integer
    ''' <summary>
    ''' 图元
    ''' </summary>
    Public obj As CadLib.GraphicsBlock
    ''' <summary>
    ''' 数据类型
    ''' </summary>
    Public [type] As DataTypeEnum
End Class
