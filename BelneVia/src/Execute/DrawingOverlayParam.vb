' Flags read by the overlay command that FunctionExtension.ExecuteDrawingOverlay dispatches.
' IsAllOverlay decides which command type that method loads.
Namespace Execute
    Public Class DrawingOverlayParam
        Public Sub New()

        End Sub
        Public Property IsShowAxisReferce As Boolean

        Public Property IsAllOverlay As Boolean

        Public Property IsCheckMirror As Boolean
        ''' <summary>
        ''' 调用后返回的值，表示操作是否执行
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ReturnIsOk As Boolean
    End Class
End Namespace
