' Immutable event data: the constructor stores one Boolean, and BlockBasePointChange returns it
' unchanged to handlers, with nothing able to alter it afterwards.
Namespace EventArg
Public Class BlockRecordChangedEvntArgs
    Inherits EventArgs
    ''' <summary>
    ''' 块参照基点是否变化
    ''' </summary>
    Public ReadOnly Property BlockBasePointChange As Boolean
        Get
            Return _blockBasePointChange
        End Get
    End Property
    Public Sub New(blockBasePointChange As Boolean)
        Me._blockBasePointChange = blockBasePointChange
    End Sub
    Private ReadOnly _blockBasePointChange As Boolean

End Class
End Namespace
