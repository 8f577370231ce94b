' Keeps a list of arcs alongside the box bounds inherited from CxBox, with count, indexed access,
' add and remove exposed through IADUS. InitMaxBouding feeds every arc's own box corners to
' GetMaxBounding and then calls ScaleBox(5), so it belongs after the arcs are added.
Imports BelneVia
Imports BelneVia.Box
Imports BelneVia.Geometry
Imports MxDrawXLib
Imports DorroVio
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath

Namespace CxFmLib

	Public Class BoxArc
		Inherits CxBox
		Implements IADUS(Of CxArc)

		Private Property mlistBoxArc As List(Of CxArc)
		Public ReadOnly Property Count() As Integer Implements IADUS(Of CxArc).Count
			Get
				Return mlistBoxArc.Count
			End Get
		End Property
		Public Sub New(minPt As MxDrawPoint, maxPt As MxDrawPoint)
			MyBase.New(minPt, maxPt)
			mlistBoxArc = New List(Of CxArc)
		End Sub

		Public Overrides Sub InitMaxBouding()
			For Each ar As CxArc In mlistBoxArc
				Dim cxBox As CxBox = ar.GetCxBox()
				GetMaxBounding(cxBox.mMinPt)
				GetMaxBounding(cxBox.mMaxPt)
			Next
			ScaleBox(5)
		End Sub
		Public Function Item(index As Integer) As CxArc Implements IADUS(Of CxArc).Item
			Return mlistBoxArc.Item(index)
		End Function
		Public Sub Add(arg As CxArc) Implements IADUS(Of CxArc).Add
			mlistBoxArc.Add(arg)
		End Sub

		Public Sub Remove(index As Integer) Implements IADUS(Of CxArc).Remove
			mlistBoxArc.RemoveAt(index)
		End Sub

		Public Function Clone() As BoxArc
			Dim boxArc As New BoxArc(mMinPt, mMaxPt)
			' ToList copies the list, so adding to or removing from the clone leaves this list
			' unchanged, though both lists hold the same arc objects.
			boxArc.mlistBoxArc = mlistBoxArc.ToList()
			Return boxArc
		End Function
	End Class

End Namespace
