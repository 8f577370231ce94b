' RuleColumn extends the empty RuleBase with four Boolean flags, each defaulting to False.
Namespace Rule
Public Class RuleBase

End Class
Public Class RuleColumn
    Inherits RuleBase
    Property HasColumnDetails As Boolean
    Property HasHatch As Boolean
    Property HasSingleSlopeDimline As Boolean
    Property HasCoreWall As Boolean
End Class
End Namespace
