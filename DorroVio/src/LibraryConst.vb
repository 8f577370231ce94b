Imports RaldaZa.MxBase.Layer

''' <summary>
''' Keys the recognisers share (008 reads them).
''' </summary>
Public NotInheritable Class LibraryConst
    Private Sub New()
    End Sub

    Public NotInheritable Class LayerKey
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Entity types taken along an axis line as component outlines: the kinds the outline
        ''' collector (008 AiRecoPointCpt.GetloopEdge) reads.
        ''' </summary>
        Public Const Axis As String = DxfTypeName.Polyline & "," & DxfTypeName.Line & "," & DxfTypeName.Circle & "," &
            DxfTypeName.Hatch & "," & DxfTypeName.BlockReference & ",SOLID"
    End Class

    Public NotInheritable Class ExtendXData
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Extended-data application name under which the tags of identified and remarked entities
        ''' are stored (value equals the name, as in BelneVia.XDataAppName).
        ''' </summary>
        Public Const LayerAdapId As String = "LayerAdapId"
    End Class
End Class
