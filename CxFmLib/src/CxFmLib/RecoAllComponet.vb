' Shared helper that saves through m_DbM and reports True without checking the outcome.
Imports BelneVia
Imports RenraRio

Namespace CxFmLib
''' <summary>
'''   恢复所有构件
''' </summary>
''' <remarks></remarks>
Public Class RecoAllComponet
    Public Shared Function SaveDwg() As Boolean
        m_DbM.Save()
        Return True
    End Function
End Class
End Namespace
