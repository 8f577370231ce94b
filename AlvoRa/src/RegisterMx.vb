''' <summary>
''' Registration of the CAD control with the system before the main window makes one. The control
''' here is the .NET class of 002 (the MxDraw stand-in), loaded with the program: there is no COM
''' server to register, so there is nothing to do.
''' </summary>
Friend NotInheritable Class RegisterMx
    Private Sub New()
    End Sub

    Public Shared Sub RegisterControl()
    End Sub
End Class
