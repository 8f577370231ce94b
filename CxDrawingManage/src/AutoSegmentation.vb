' Runs an automatic segmentation command by raising a project event and letting its handler report
' success through the arguments object.
Imports AxMxDrawXLib
Imports BelneVia.Command
Imports CxFmCommon.Cad
Imports RenraRio.CxEvent

Public Class AutoSegmentation
	Inherits ExcuteMixedBase

	Protected Overrides Function Executing(pCadObj As AxMxDrawX, ParamArray inargs() As Object) As Boolean
		Me.Param.StartPressEscExitExcute()
		Me.Param.StartPressExcuteExitExcute()
		Dim args As AutomaticSegmentationArgs = New AutomaticSegmentationArgs
		' The handler sets IsSuc; on failure the command disposes itself, yet Executing still
		' returns True either way.
		ManageDeclare.projDBManage.RaiseAutomaticSegmentation(Me, args)
		If Not args.IsSuc Then
			CType(Me, IExcuteCommand).Dispose()
		End If
		Return True
	End Function

	Public Overrides Function GetName() As String
		Return "自动切图"
	End Function

	Protected Overrides Sub OnClosed()
		MyBase.OnClosed()
	End Sub

End Class
