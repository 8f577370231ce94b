' Written for 008: the beam recogniser's label texts are text entities, filtered and tagged under the
' entity type name (as the column recogniser's position texts, Field.Position).
Namespace CxFmLib
    Partial Public Class AiRecoBeam
        Private Const BeamTextLayer As String = "TEXT"
    End Class
End Namespace
