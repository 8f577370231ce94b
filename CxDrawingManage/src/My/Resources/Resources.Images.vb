Namespace My.Resources

    ' The images of this library are plain embedded files (named CxDrawingManage.<name>.png in the
    ' project file), read here, rather than binary entries of a .resx.
    Partial Friend Module Resources

        ''' <summary>The picture of the footing table's annotations (a blank placeholder image).</summary>
        Friend ReadOnly Property 基础注释() As System.Drawing.Bitmap
            Get
                Return GetEmbeddedBitmap("基础注释")
            End Get
        End Property

        Private Function GetEmbeddedBitmap(name As String) As System.Drawing.Bitmap
            Using stream = GetType(Resources).Assembly.GetManifestResourceStream("CxDrawingManage." & name & ".png")
                If stream Is Nothing Then Return Nothing
                Using image As New System.Drawing.Bitmap(stream)
                    ' A copy, so the bitmap does not depend on the stream closed here.
                    Return New System.Drawing.Bitmap(image)
                End Using
            End Using
        End Function
    End Module
End Namespace
