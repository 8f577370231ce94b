Partial Public Class RebarEdit

    ''' <summary>
    ''' Marks a bar id of a stirrup's hooked bars (cjxy) that is joined to the next by a straight
    ''' line; the column symbol reads the ids without their sign.
    ''' </summary>
    Private Const LINEXHCHAR As String = "-"
End Class
