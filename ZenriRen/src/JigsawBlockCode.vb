''' <summary>Extended data keys of the curves that slabs are built from (BoardClass).</summary>
Public NotInheritable Class JigsawBlockCode
    ''' <summary>The key under which a beam or slab-edge curve carries its width (index 0).</summary>
    Public Const board_width As String = "board_width"
End Class
