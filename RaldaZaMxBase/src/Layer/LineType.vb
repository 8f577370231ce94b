Namespace Layer
    ''' <summary>Line types by their names in the drawing's line-type table (the member name is the table name).</summary>
    Public Enum LineType
        CONTINUOUS
        ACAD_ISO02W100
    End Enum

    Partial Public Class LayerOperate
        ''' <summary>Where a drawn width sits on the picked line: centred on it, above it, or below it.</summary>
        Public Enum ySizeMiddleOrButtom
            MetaUp = 0
            MetaMid = 1
            MetaButtom = 2
        End Enum
    End Class
End Namespace
