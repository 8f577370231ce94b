Namespace Undo
    ''' <summary>
    ''' The column-rebar table entity: a custom entity whose Guid is this type's GUID (fixed here,
    ''' as Mono gives no GUID to a type without one). An undo step touching it refreshes the display.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("edeb9fdf-83ad-45a6-8385-d322d38e0e1f")>
    Public NotInheritable Class KeyColumnXSymbo
        Private Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' The wire entity: a custom entity whose Guid is this type's GUID; the undo list keeps only these.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("d2065594-7ec9-4eef-b7b1-a5a2a0d669f4")>
    Public NotInheritable Class WireEntity
        Private Sub New()
        End Sub
    End Class
End Namespace
