''' <summary>
''' Two Boolean properties over private backing fields, with no checks in their accessors. A new
''' instance has IsRefreshUI True and IsFocused False, so callers only set the values that differ.
''' </summary>
Public Class RefreshParam
    Private pIsRefreshUI As Boolean = True
    Private pIsFocused As Boolean = False


    Public Property IsRefreshUI As Boolean
        Get
            Return pIsRefreshUI
        End Get
        Set(ByVal value As Boolean)
            pIsRefreshUI = value
        End Set
    End Property

    Public Property IsFocused As Boolean
        Get
            Return pIsFocused
        End Get
        Set(ByVal value As Boolean)
            pIsFocused = value
        End Set
    End Property

End Class
