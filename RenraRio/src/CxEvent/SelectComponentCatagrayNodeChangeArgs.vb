' Carries the selected component category as the Type string given to the constructor.
Imports RenraRio.CxFloor

Namespace CxEvent

    Public Class SelectComponentCatagrayNodeChangeArgs
        Inherits CxEventArgs

        Public Property Type As String

        Sub New(type As String)
            Me.Type = type
        End Sub

    End Class

End Namespace
