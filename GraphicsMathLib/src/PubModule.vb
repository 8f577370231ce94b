''' <summary>
''' State the library shares: the CadCore canvas that the overlay code draws on, and the extended
''' data key of a drawn piece's type.
''' </summary>
Public Module PubModule
    Public CadObj As CadLib.CadCore

    ''' <summary>The xdata key under which MXCadDrawClass stores the type of a line or arc.</summary>
    Friend Const LineFidStr As String = MXCadDrawClass.enumProperty.ENTITYTYPE
End Module
