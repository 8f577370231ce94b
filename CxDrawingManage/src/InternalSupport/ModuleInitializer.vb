' Provides initialization hooks whose bodies do nothing: Initialize and the shared constructor are
' empty, and the instance constructor only calls the base constructor.
Imports CxDrawingManage
Imports System.Runtime.CompilerServices

Namespace Global.InternalSupport
Friend Class ModuleInitializer
	Private Shared initialized As Boolean
	''' <summary>
	''' NoInlining keeps each call to these members a real method call.
	''' </summary>
	<MethodImpl(MethodImplOptions.NoInlining)>
	Friend Shared Sub Initialize()
	End Sub
	<MethodImpl(MethodImplOptions.NoInlining)>
	Public Sub New()
		MyBase.New()
	End Sub
	<MethodImpl(MethodImplOptions.NoInlining)>
	Shared Sub New()
	End Sub
End Class
End Namespace
