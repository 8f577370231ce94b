Partial Public Class DrawingCatalogue

    ''' <summary>The names of the catalogue's commands.</summary>
    Private NotInheritable Class Keys
        ''' <summary>Taking a frame's name from a text picked in the drawing.</summary>
        Public Const KeyGetText As String = "取当前名称"
    End Class
End Class
