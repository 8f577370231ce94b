' Carries the MxDrawEntity from a finished instance add; the parameterless constructor leaves
' Entity Nothing.
Imports MxDrawXLib

Namespace CxEvent

    Public Class AddInstanceEndEventArgs
        Inherits CxEventArgs

        Public Property Entity As MxDrawEntity

        Public Sub New()


        End Sub


        Public Sub New(pEnt As MxDrawEntity)
            Entity = pEnt
        End Sub

    End Class

End Namespace
