' Brick-wall symbol that stores its identity fields at construction, offers a three-choice
' structure category and, on refresh, opens its linked drawing entities for write.
Imports System.ComponentModel
Imports BelneVia
Imports RaldaZa.MxBase.MxGraphic

Namespace XDbSymble
	Public Class XSymbleBrickWall
		Inherits XSymbleBaseWall
		<Browsable(False)>
		Public Overrides ReadOnly Property ComponentTypeOutSide As String
			Get
				Return "砌体墙"
			End Get
		End Property
		Friend Sub New(bloRec As AxMxDrawXLib.AxMxDrawX, floor As Integer, name As String, width As Integer)
			' Validation runs before Init, so an invalid width throws before anything is written.
			IsInvalidIntValueThrowException(width, "宽度")
			Init(bloRec)
			mCus.SetString(5428, name)
			mCus.SetLong(4486, floor)
			mCus.SetLong(0, width)
			' This must come after the name and width are stored, because GetFullName builds the
			' name from them.
			mCus.SetString(5406, GetFullName())
			mCus.SetString(5368, ComponentTypeOutSide)

		End Sub
		Friend Sub New()
		End Sub
		<Browsable(True), TypeConverterEx.ComboList(New String() {"砌体内墙", "砌体外墙", "虚墙"}), Category("构件属性"), DisplayName("结构类别"), Sort.PropertyOrder(11), TypeConverter(GetType(TypeConverterEx.ComboListConverter))>
		Public Overrides Property StructureType As String
			Get
				Return mCus.GetString(10288)
			End Get
			Set(value As String)
				mCus.SetString(10288, value)
			End Set
		End Property

		Public Overrides Sub Refresh(Optional isRefreshOther As Boolean = False)

			' Finds entities whose key-404 XData holds this symbol's handle, then the entities
			' tied to each of them under key 376. All are opened for write, and a null result ends
			' or skips that level.
			Dim ents = GraphicFilter.GetEntityOfXData(CStr(404), GetHandle(), "", "")
			If IsNothing(ents) Then Return
			For Each ent In ents
				ent.AssertWriteEnabled()
				Dim dictents = GraphicFilter.GetEntityOfXData(CStr(376), ent.handle, "", "")
				If IsNothing(dictents) Then Continue For
				For Each dic In dictents
					dic.AssertWriteEnabled()
				Next
			Next
		End Sub
		Public Overrides Function GetGuid() As Integer
			Return 20014
		End Function

	End Class
End Namespace
