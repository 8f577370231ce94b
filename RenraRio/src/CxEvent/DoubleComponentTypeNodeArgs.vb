' Carries one GJListBdData.NewXSymbleOfType in mSy, assigned directly from the constructor
' argument.
Namespace CxEvent

    Public Class DoubleComponentTypeNodeArgs
        Inherits CxEventArgs
        ''' <summary>
        ''' 得到类型节点参数
        ''' </summary>
        Public Property mSy As GJListBdData.NewXSymbleOfType

        Sub New(sy As GJListBdData.NewXSymbleOfType)
            mSy = sy
        End Sub
    End Class

End Namespace
