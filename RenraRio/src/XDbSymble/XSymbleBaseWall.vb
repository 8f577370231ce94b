' Abstract base for wall symbols that keeps the thickness in mCus under key 0 and the top and
' bottom levels under keys 212 and 8324. Levels that are not stored fall back to the floor's
' brick-wall instance parameters, and the full name is built from the name and thickness.
Imports System.ComponentModel
Imports RenraRio.XDbDefine
Imports RenraRio.XDbDefine.XDbDefineExtension
Imports BelneVia
Imports RaldaZa.Firm.Application
Imports RaldaZa.MxBase
Imports RenraRio.XDbInstance 
Imports RenraRio.XDbUI

Namespace XDbSymble

	Public MustInherit Class XSymbleBaseWall
		Inherits XSymbleCurve


		Protected Sub New()
		End Sub
		Protected Overrides Function GetFullName() As String
			Return BelneVia.TextUtil.CreateWallName(Name, Width)
		End Function


		<Category("尺寸"), DisplayName("厚度(mm)"), Sort.PropertyOrder(21)>
		Public Property Width As Integer
			Get
				Return mCus.GetLong(0)
			End Get
			Set(value As Integer)
				' Values rejected by IsInvalidIntValue are dropped silently, leaving the stored
				' thickness unchanged and skipping Commit.
				If (IsInvalidIntValue(value)) Then Return
				mCus.SetLong(0, value)
				Commit()
			End Set
		End Property
		<Category("尺寸"), DisplayName("顶标高(m)"), Sort.PropertyOrder(28)>
		Public Property TopLevel As Double
			Get
				Dim level As Double
				If Not GetDouble(212, level) Then
					Dim param = New RenraRio.XDbInstance.InsParamBrickWall(FloorId)
					Return param.TopLevel
				End If
				Return level
			End Get
			Set(value As Double)

				' The level is rounded to three decimals before storing, so 3.14159 m is kept as
				' 3.142 m.
				SetDouble(212, Math.Round(value, 3))

			End Set
		End Property
		<Category("尺寸"), DisplayName("底标高(m)"), Sort.PropertyOrder(29)>
		Public Property BottomLevel As Double
			Get
				Dim level As Double
				If Not GetDouble(8324, level) Then
					Dim param = New RenraRio.XDbInstance.InsParamBrickWall(FloorId)
					Return param.BottonLevel
				End If
				Return level
			End Get
			Set(value As Double)
				SetDouble(8324, Math.Round(value, 3))

			End Set
		End Property


		Public Overrides Sub RecoverDefult()
			mCus.SetDouble(8324, 0.0)
			mCus.SetDouble(212, 0.0)
		End Sub
	End Class

End Namespace
