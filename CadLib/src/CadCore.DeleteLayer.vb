Partial Public Class CadCore
    ''' <summary>The name callers use for DelLayer by layer number.</summary>
    Public Function DeleteLayer(ByVal FNO As Integer, Optional DelFile As Boolean = False) As Boolean
        Return DelLayer(FNO, DelFile)
    End Function
End Class
