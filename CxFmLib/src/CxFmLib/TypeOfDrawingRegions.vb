' Collects the NodeRegion entries for one type name. Add wraps a region in a new node and returns
' it so the caller can fill in its floors. Sord replaces the list with the result of SortFloorObj.
Imports BelneVia.Sort
Imports RenraRio
Namespace CxFmLib
    ''' <summary>
    ''' 根据类型分类的识别到的DRs的集合。
    ''' </summary>
    Public Class TypeOfDrawingRegions
        Public Property Type As String
        Public Property ListDraw As New List(Of NodeRegion)

        Public Sub New(pType As String)
            Type = pType
        End Sub

        Public Function Add(sy As DrawingRegion) As NodeRegion
            Dim draw As New NodeRegion(sy)
            ListDraw.Add(draw)
            Return draw
        End Function

        Public Sub Sord()
            ListDraw = CType(SortObjClass.SortFloorObj(ListDraw, ""), List(Of NodeRegion))
        End Sub

    End Class
End Namespace
