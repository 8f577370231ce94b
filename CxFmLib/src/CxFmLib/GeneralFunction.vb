' Provides a shared entry point that starts the Deviation command through ExcuteCmdManager.
Imports BelneVia.Command
Imports CxFmLib

Namespace CxFmLib
Partial Public Class GeneralFunction
    Public Sub New()
    End Sub

    ''' <summary>
    ''' 偏离量计算
    ''' </summary>
    Public Shared Sub getDeviation()
        ' Passes the Deviation type, not an instance, along with the CAD object held by m_DbM.
        ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(Deviation))
    End Sub

End Class
End Namespace
