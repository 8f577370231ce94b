' Written for 008: the width match with a given tolerance that RecoBrickWall calls on its base.
Namespace CxFmLib
    Partial Public Class BaseWall
        ''' <summary>As IsContainsWidth, but within tol instead of the project's accuracy.</summary>
        Protected Function IsContainsWidth(ByVal inW As Double, ByRef reW As Integer, ByVal tol As Integer) As Boolean
            Return mWidthSet.Contains(inW, reW, tol)
        End Function
    End Class
End Namespace
