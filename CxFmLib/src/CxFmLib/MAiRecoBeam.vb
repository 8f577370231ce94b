Namespace CxFmLib
    ''' <summary>
    ''' Declares a public class in the CxFmLib namespace that has no members.
    ''' </summary>
    Public Class MAiRecoBeam


    End Class
End Namespace
