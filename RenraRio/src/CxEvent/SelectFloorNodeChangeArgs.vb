' Carries the selected floor as the Integer given to the constructor.
Imports RenraRio.CxFloor

Namespace CxEvent

    Public Class SelectFloorNodeChangeArgs
        Inherits CxEventArgs

        Public Property Floor As Integer

        Sub New(pFloor As Integer)
            Me.Floor = pFloor
        End Sub
    End Class

End Namespace
