' Drives the drawing control of an MxTestForm for testing. The constructor creates the form and
' keeps its CadObj, and each Draw method forwards coordinates to that control and returns the
' control's Long result. ShowDialog then displays the form, so drawing calls have to come before
' it, because it disposes the form when the form closes.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports RaldaZa.MxBase
Imports System.Drawing.Text
Imports BelneVia.Box
Imports MxDrawXLib


Namespace Test
    Public Class MxDrawTest
        Private mForm As MxTestForm
        Private mCadObj As AxMxDrawXLib.AxMxDrawX
        Public Sub New()
            mForm = New MxTestForm
            mCadObj = mForm.CadObj
        End Sub
        Public Function DrawLine(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Long
            Return mCadObj.DrawLine(x1, y1, x2, y2)
        End Function
        Public Function DrawPoint(ByVal x1 As Double, ByVal y1 As Double) As Long
            Return mCadObj.DrawPoint(x1, y1)
        End Function
        Public Function DrawPoint(ByVal x1 As Double, ByVal y1 As Double, ByVal scanl As Double) As Long
            ' With a size argument the point is drawn as a box: a CxBox built from the point at z
            ' 0 and scanl, drawn as the polyline it produces.
            Dim box As BelneVia.Box.CxBox = New BelneVia.Box.CxBox(RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructPoint(x1, y1, 0), scanl)
            Return mCadObj.DrawEntity(box.ToPolyline())
        End Function
        Public Function DrawArc(ByVal centerPtx As Double, ByVal centerPty As Double, ByVal radiaus As Double, ByVal starAng As Double, ByVal endAng As Double) As Long
            Return mCadObj.DrawArc1(centerPtx, centerPty, radiaus, starAng, endAng)
        End Function
        Public Function DrawCircle(ByVal centerPtx As Double, ByVal centerPty As Double, ByVal radiaus As Double) As Long
            Return mCadObj.DrawCircle(centerPtx, centerPty, radiaus)
        End Function
        Public Function DrawEntity(ByVal pEnt As Object) As Long
            ' Anything that is not an MxDrawEntity returns 0 without reaching the control.
            If Not TypeOf pEnt Is MxDrawXLib.MxDrawEntity Then Return 0
            Return mCadObj.DrawEntity(pEnt)
        End Function
        Public Sub ShowDialog()
            ' Modal; this returns only when the form is closed, and the form is then released.
            Try
                mForm.ShowDialog()
            Finally
                mForm.Dispose()
            End Try
        End Sub

    End Class
End Namespace
