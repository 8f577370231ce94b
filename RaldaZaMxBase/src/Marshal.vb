' Stand-in for System.Runtime.InteropServices.Marshal.ReleaseComObject as this library calls it.
' The drawing objects come from the control's COM library; the stand-in library here makes them
' plain .NET objects, for which the framework's ReleaseComObject throws ArgumentException. Found
' before the imported System.Runtime.InteropServices.Marshal inside RaldaZa.MxBase.

''' <summary>Releases the runtime-callable wrapper of a COM object; other objects hold no COM reference.</summary>
Friend Module Marshal
    Public Function ReleaseComObject(o As Object) As Integer
        If o IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(o) Then
            Return System.Runtime.InteropServices.Marshal.ReleaseComObject(o)
        End If
        Return 0
    End Function
End Module
