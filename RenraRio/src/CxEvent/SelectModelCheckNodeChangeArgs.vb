' Event data for a selected model-check node: an error type string, an Integer level and an
' untyped Tag; Level and ErrorType are public fields, not properties.
Imports RenraRio.CxNodeElements

Namespace CxEvent
    ''' <summary>
    ''' 模型检查节点修改
    ''' </summary>
    Public Class SelectModelCheckNodeChangeArgs
        Inherits CxEventArgs

        Sub New(errorType As String, level As Integer, ptag As Object)
            Tag = ptag
            Me.Level = level
            Me.ErrorType = errorType
        End Sub
        Public Property Tag As Object
        Public Level As Integer
        Public ErrorType As String ''错误类型　 "连接点和管段缺失""无效设备""设备位置不合理""缺材料表""有误的设备参数化"
    End Class


End Namespace
