' Names other parts read from the session: the XData marks of recognised labels, and the type
' name of the program's custom entities.
Partial Public Class DbManager
    ''' <summary>
    ''' XData application names under which the recognition marks label texts.
    ''' </summary>
    Public ReadOnly Property DefaultXData As New XDataNames()

    ''' <summary>
    ''' The entity type (DXF name) of the program's custom entities, for selection filters.
    ''' </summary>
    Public ReadOnly Property ProjectCode As String = "McDbCustomEntity"

    Public NotInheritable Class XDataNames
        Public ReadOnly Property JzAppSign As New JzAppSignNames()
    End Class

    ''' <summary>
    ''' The marks of beam labels: recognised (JzReco), and taken as a candidate first (JzPreReco).
    ''' </summary>
    Public NotInheritable Class JzAppSignNames
        Public ReadOnly Property JzReco As String = "JzReco"
        Public ReadOnly Property JzPreReco As String = "JzPreReco"
    End Class
End Class
