' Groups a command's Short id, argument array and one flag.
Namespace Command
    Public Class CommandParam

        Public Property Id As Short

        Public Property inArgs As Object()

        Public Property IsStratDyn As Boolean

    End Class
End Namespace
