' Builds two point regions on either side of a text entity, each lying past one end of the text
' along its reading direction and sized from expendTextLen.
Imports MxDrawXLib
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath
Public Class RecoBase
	Sub New()
	End Sub
	Public Shared Sub GetTextFilterLeftRightPs(ByVal pText As MxDrawText, ByRef firstPs As MxDrawPoints, ByRef secondPs As MxDrawPoints, ByVal expendTextLen As Double)
		Dim boundPts As MxDrawPoint() = GraphicParameter.GetTextBoundPts(pText)
		Dim angleX As Double = GeometryMath.RadianToAngle(pText.Rotation)
		Dim angletemp As Double = GeometryMath.GetLineAngle(boundPts(0), boundPts(1))
		Dim ptTmep As MxDrawPoint()
		ReDim ptTmep(boundPts.Length - 1)
		' If bound edge 0→1 follows the text rotation within 1 degree, in either direction, the
		' indices shift by one so that edges 3→0 and 2→1 below run along the text.
		If GeometryMath.IsSameOrInverseAngle(angleX, angletemp, 1.0) Then
			ptTmep(0) = boundPts(1)
			ptTmep(1) = boundPts(2)
			ptTmep(2) = boundPts(3)
			ptTmep(3) = boundPts(0)
		Else
			ptTmep = boundPts
		End If
		' For expendTextLen 1000, dLen is 400, the points are extended by 402 and 600 is passed as
		' the bound size.
		Dim dLen As Double = expendTextLen / 2 - 100
		Dim pt1 As MxDrawPoint = GeometryMath.GetExtendPoint(ptTmep(3), ptTmep(0), dLen + 2)
		Dim pt2 As MxDrawPoint = GeometryMath.GetExtendPoint(ptTmep(2), ptTmep(1), dLen + 2)
		firstPs = GeometryMath.GetLineBoundPoints(pt1, pt2, dLen + 200)
		' The reversed point pairs extend past the opposite end of the text.
		Dim pt3 As MxDrawPoint = GeometryMath.GetExtendPoint(ptTmep(0), ptTmep(3), dLen + 2)
		Dim pt4 As MxDrawPoint = GeometryMath.GetExtendPoint(ptTmep(1), ptTmep(2), dLen + 2)
		secondPs = GeometryMath.GetLineBoundPoints(pt3, pt4, dLen + 200)
	End Sub
End Class
