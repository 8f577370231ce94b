' Carries the selected XSymble in mSy; the constructor assigns its argument directly, even when
' Nothing.
Namespace CxEvent

    Public Class SelectComponentTypeNodeChangeArgs
        Inherits CxEventArgs
        ''' <summary>
        ''' 得到类型节点参数
        ''' </summary>
        Public Property mSy As RenraRio.XDbSymble.XSymble

        Sub New(sy As RenraRio.XDbSymble.XSymble)
            mSy = sy
        End Sub

    End Class

End Namespace
