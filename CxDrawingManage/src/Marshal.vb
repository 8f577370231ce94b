' Stand-in for System.Runtime.InteropServices.Marshal.ReleaseComObject as this library calls it. The
' drawing objects come from the CAD control's COM library; its stand-in makes them plain .NET
' objects, for which the framework's ReleaseComObject throws ArgumentException. Found before the
' imported Marshal inside CxDrawingManage.
Friend Module Marshal
    Public Function ReleaseComObject(o As Object) As Integer
        If o IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(o) Then
            Return System.Runtime.InteropServices.Marshal.ReleaseComObject(o)
        End If
        Return 0
    End Function
End Module
