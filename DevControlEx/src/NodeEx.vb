Imports DevExpress.XtraTreeList.Nodes

''' <summary>
''' Tree list node that carries one extra per-node flag.
''' </summary>
Public Class NodeEx
    Inherits TreeListNode

    Public Sub New(id As Integer, owner As TreeListNodes)
        MyBase.New(id, owner)
    End Sub

    ''' <summary>
    ''' Nothing in this class reads or sets this flag.
    ''' </summary>
    Public Property IsFrozen As Boolean

    Public Overrides Function Clone() As Object
        Return MyBase.Clone()
    End Function

End Class
