' Exposes the running assembly's metadata on the WPF application class; it is compiled only when
' _MyType is not "Empty".
#If _MyType <> "Empty" Then

Friend Class Application
    Inherits Global.System.Windows.Application

    <Global.System.Diagnostics.DebuggerHidden()> _
    Friend ReadOnly Property Info() As Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Get
            ' Builds a fresh AssemblyInfo on every read.
            Return New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Global.System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property
End Class

#End If
