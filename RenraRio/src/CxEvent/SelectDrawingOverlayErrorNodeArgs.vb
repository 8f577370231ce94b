' Carries a floor number, a type string and IsRefreshUI; FloorNum and Type have no access modifier
' and so default to Public.
Namespace CxEvent

    Public Class SelectDrawingOverlayErrorNodeArgs
        Inherits CxEventArgs
        Property FloorNum As Integer
        Property Type As String
        ''' <summary>
        ''' 是否刷新ＵＩ
        ''' </summary>
        ''' <returns></returns>
        Public Property IsRefreshUI As Boolean
        Sub New(pFloorNum As Integer, pType As String, pIsRefreshUI As Boolean)
            FloorNum = pFloorNum
            IsRefreshUI = pIsRefreshUI
            Type = pType
        End Sub
    End Class

End Namespace
