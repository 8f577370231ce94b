' Raft foundation board symbol that stores its thickness, top level and bottom level in mCus, and
' keeps the bottom equal to the top minus the thickness whenever one of them is set. Levels are in
' metres and thickness is in millimetres, so the conversions multiply by 1000 before combining and
' divide afterwards. Values that are not stored fall back to floor or project defaults.
Imports System.ComponentModel
Imports BelneVia

Namespace XDbSymble

	''' <summary>
	''' 筏板基础
	''' </summary>
	Public Class XSymbleRaftFoundationBoard
		Inherits XSymble

		''' <summary>
		''' 对外类型
		''' </summary>
		<Browsable(False)>
		Public Overrides ReadOnly Property ComponentTypeOutSide As String
			Get
				Return "筏板基础"
			End Get
		End Property
		<Browsable(True), Category("构件属性"), DisplayName("结构类别"), Sort.PropertyOrder(11)>
		Public Overrides Property StructureType As String
			Get
				Return "筏板基础"
			End Get
			Set(value As String)
			End Set
		End Property
		<Category("构件属性"), DisplayName("强度"), Browsable(True), TypeConverter(GetType(TypeConverterEx.ConcreteStrengthGradeConverter)), Sort.PropertyOrder(12)>
		Public Overrides Property ConcreteStrengthGrade As String
			Get
				Dim strength = mCus.GetString(10322)
				' An empty or whitespace-only stored grade falls back to the project-wide raft
				' board setting.
				If String.IsNullOrWhiteSpace(strength) Then
					strength = PubModule.m_DbM.ProjectDb.ProjectSet.ConcreteStrengthGrade.RaftFoundationBoard
				End If
				Return strength
			End Get
			Set(value As String)
				mCus.SetString(10322, value)
			End Set
		End Property

		Friend Sub New(bloRec As AxMxDrawXLib.AxMxDrawX, floor As Integer, name As String, thick As Integer, TopLevel As Double, BottomLevel As Double)
			' Thickness is checked before Init, so an invalid value throws with nothing written.
			' The given top and bottom levels are stored as they are, without a consistency check.
			IsInvalidIntValueThrowException(thick, "板厚")
			Init(bloRec)

			mCus.SetString(5428, name)
			mCus.SetLong(10386, thick)
			mCus.SetLong(4486, floor)
			mCus.SetDouble(212, TopLevel)

			mCus.SetDouble(8324, BottomLevel)

			' This is set after the name and thickness because the full name is built from them.
			mCus.SetString(5406, GetFullName())
			mCus.SetString(5368, ComponentTypeOutSide)

		End Sub

		Friend Sub New()
		End Sub

		Protected Overrides Function GetFullName() As String
			Return BelneVia.TextUtil.CreateBoardName(Name, Think)
		End Function
		Public Overrides Sub RecoverDefult()
		End Sub

		<DisplayName("厚度(mm)"), Sort.PropertyOrder(21), Category("尺寸")>
		Public Property Think As Integer
			Get
				Return mCus.GetLong(10386)
			End Get
			Set(value As Integer)
				If (IsInvalidIntValue(value)) Then Return
				mCus.SetLong(10386, value)
				' The bottom follows the new thickness: a top of 1.5 m and a thickness of 500 mm
				' give (1500 - 500) / 1000 = 1.0 m.
				mCus.SetDouble(8324, (TopLevel * 1000 - Think) / 1000)
				Commit()
			End Set
		End Property
		<Category("尺寸"), DisplayName("板顶标高(m)"), Sort.PropertyOrder(28)>
		Public Property TopLevel As Double
			Get
				Dim level As Double
				If Not GetDouble(212, level) Then
					Dim param = New RenraRio.XDbInstance.InsParamRFBoard(FloorId)
					Return param.BottonLevel
				End If
				Return level
			End Get
			Set(value As Double)
				SetDouble(212, value)
				' Moving the top moves the bottom with it, so the thickness stays the same.
				SetDouble(8324, (value * 1000 - Think) / 1000)
				Commit()
			End Set
		End Property

		<Category("尺寸"), DisplayName("板底标高(m)"), Sort.PropertyOrder(29)>
		Public Property BottomLevel As Double
			Get
				Dim level As Double
				If Not GetDouble(8324, level) Then
					' When no bottom is stored, it is derived from the top and thickness instead
					' of read from floor defaults.
					level = (TopLevel * 1000 - Think) / 1000
				End If
				Return level
			End Get
			Set(value As Double)
				' The top is recomputed from the new bottom: a bottom of -1.2 m and a thickness of
				' 400 mm give (-1200 + 400) / 1000 = -0.8 m.
				SetDouble(212, (value * 1000 + Think) / 1000)
				SetDouble(8324, value)
				Commit()
			End Set
		End Property

		Public Overrides Function GetGuid() As Integer
			Return 20022
		End Function
	End Class

End Namespace
