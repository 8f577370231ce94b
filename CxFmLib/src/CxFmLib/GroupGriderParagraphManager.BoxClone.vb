' Written for 008: what GroupParallBox owes 016's BoxItemArray(Of T), whose Clone is MustOverride.
Namespace CxFmLib
    Partial Public Class GroupGriderParagraphManager
        Partial Private Class GroupParallBox
            ''' <summary>No code clones a box of paragraph groups; like 016's own boxes, it refuses.</summary>
            Public Overrides Function Clone() As GroupGriderParagraph
                Throw New NotSupportedException()
            End Function
        End Class
    End Class
End Namespace
