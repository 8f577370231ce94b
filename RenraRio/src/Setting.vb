''' <summary>
''' Defaults of the floor settings.
''' </summary>
Public NotInheritable Class Setting
    ''' <summary>
    ''' The level of a component kind on a floor before one is set: none.
    ''' </summary>
    Public Const EmptyLevel As String = ""
End Class
