Imports FenreNexCommon
Imports MxDrawXLib
Imports FenreNexDBDM
Imports MxBase

''' <summary>
''' 管道这类的简单结构需要炸开，多个锥段能统一炸开。
''' </summary>
Public Interface IExplodeBlockReferce
    ''' <summary>
    ''' 初始化参数，主要用于其在炸开时涉及到的一些映射表
    ''' </summary>
    Sub InitData(ByVal pAxisParam As AxisParam, ByRef idSet As CXObjIdSet)
    ''' <summary>
    ''' 检查是否能炸开
    ''' </summary>
    ''' <param name="blockObj">引用，主要用于传入判定炸开的类型是否合法</param>
    ''' <param name="isBlock">响应，判断条件是否是块</param>
    Function IsExplodeBlockReferce(ByVal blockObj As MxDrawBlockReference, ByRef isBlock As Boolean) As Boolean
End Interface
