Imports RenraRio.XDbSymble

Namespace CxEvent

    ''' <summary>
    ''' Base of the arguments of every DbManager event; the events with no data of their own pass
    ''' a plain CxEventArgs.
    ''' </summary>
    Public Class CxEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' Raised after the errors of a symbol were mended; XSymble is the symbol to focus again, or
    ''' Nothing when text errors were mended (IsTextError).
    ''' </summary>
    Public Class UpdataErrorEndArgs
        Inherits CxEventArgs
        Public Property XSymble As XSymble
        Public Property IsTextError As Boolean

        Public Sub New(ByVal sy As XSymble)
            XSymble = sy
        End Sub
    End Class

    ''' <summary>
    ''' Raised after a recognition; IsSuccess tells whether it finished.
    ''' </summary>
    Public Class RecoEndEventArgs
        Inherits CxEventArgs
        Public Property IsSuccess As Boolean

        Public Sub New(ByVal success As Boolean)
            IsSuccess = success
        End Sub
    End Class

    ''' <summary>
    ''' Raised when DbManager gets another floor list: the floors shown now and those shown before.
    ''' </summary>
    Public Class DbFloorChangedEventArgs
        Inherits CxEventArgs
        Public Property NewFloors As List(Of FloorLevel)
        Public Property OldFloors As List(Of FloorLevel)

        Public Sub New(ByVal newFloors As List(Of FloorLevel), ByVal oldFloors As List(Of FloorLevel))
            Me.NewFloors = newFloors
            Me.OldFloors = oldFloors
        End Sub
    End Class

    ''' <summary>
    ''' Raised when the floors of drawing frames changed; Floor is the floor concerned.
    ''' </summary>
    Public Class BorderFloorChangedArgs
        Inherits CxEventArgs
        Public Property Floor As Integer

        Public Sub New(ByVal floor As Integer)
            Me.Floor = floor
        End Sub
    End Class

    ''' <summary>
    ''' Raised when the component types of a drawing frame changed; Type is the type concerned.
    ''' </summary>
    Public Class BorderTypeChangedArgs
        Inherits CxEventArgs
        Public Property Type As String

        Public Sub New(ByVal type As String)
            Me.Type = type
        End Sub
    End Class

    ''' <summary>
    ''' Asks the drawing manager to import files; path is the folder the file dialog opens in ("" keeps
    ''' the last one).
    ''' </summary>
    Public Class GetFilesEventArgs
        Inherits CxEventArgs
        Public Property path As String

        Public Sub New(ByVal path As String)
            Me.path = path
        End Sub
    End Class

End Namespace
