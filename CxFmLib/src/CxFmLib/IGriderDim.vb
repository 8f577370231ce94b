' Written for 008: the size data a beam's dimension, span and span array share (GriderDim,
' GriderSpan, GriderSpanArray implement it). DimNotSure is not part of it: only GriderDim has it as
' a property (GriderSpan has a function of that name).
Namespace CxFmLib
    Public Interface IGriderDim
        Property BeamDim As DorroVio.BeamInfo.BeamDim
        ''' <summary>Width measured between the drawn edges.</summary>
        Property RealWidth As Integer
        ''' <summary>Width and height of the in-situ label, where there is one.</summary>
        Property SituWidth As Integer
        Property SituHeight As Integer
        ReadOnly Property HasSituDim As Boolean
    End Interface
End Namespace
