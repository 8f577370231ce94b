' Written for 008: what BaseBeam asks of a group of beam segments: a group made from a list of
' segments, and the group walked as a list (New List(Of GriderParagraph)(group)).
Namespace CxFmLib
    Partial Public Class GroupGriderParagraph
        Implements IEnumerable(Of GriderParagraph)

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>A group of the given segments, each placed in order as Add places it.</summary>
        Public Sub New(list As IEnumerable(Of GriderParagraph))
            MyBase.New()
            For Each gp In list
                Add(gp)
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of GriderParagraph) Implements IEnumerable(Of GriderParagraph).GetEnumerator
            Return mList.GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mList.GetEnumerator()
        End Function
    End Class
End Namespace
