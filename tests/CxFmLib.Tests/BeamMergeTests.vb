Imports CxFmLib.Tests.RecognitionTests
Imports MxDrawXLib
Imports CxFmLib

' Beams of several spans handed on as a collection by the beam array.
Public Class BeamMergeTests

    ' A cantilevered beam of two spans, held by columns at both ends and by nothing between them:
    ' the far end's column is judged on the last span's end, not the first span's, and cleared.
    <Theory>
    <InlineData("(2B)")>
    <InlineData("(2A)")>
    Public Sub ToCollection_TwoSpansCantilevered_ClearTheLastSpansEndColumn(spans As String)
        Dim app = RebarTextTests.OpenSession("C")
        Try
            Dim label As New DorroVio.BeamInfo.BeamDim With {.Name = "KL1", .Width = 300, .Height = 600, .SpanStr = spans, .SpanNum = 2}
            Dim gs As New List(Of GriderSpan) From {New GriderSpan With {.BeamDim = label}, New GriderSpan}
            gs(0).Add(New GriderParagraph(Pt(0, 0), Pt(3000, 0), 300))
            gs(1).Add(New GriderParagraph(Pt(3000, 0), Pt(6000, 0), 300))
            gs(0).StartSupport.AddSupport(New SupportColumn(New MxDrawPolyline))
            gs(1).EndSupport.AddSupport(New SupportColumn(New MxDrawPolyline))
            Dim beams As New BeamArray()
            beams.Add(Beam.NewBeam(gs))

            beams.ToCollection()

            Assert.True(gs(1).EndSupport.IsNothing)
        Finally
            app.DbM.CloseAll()
        End Try
    End Sub
End Class
