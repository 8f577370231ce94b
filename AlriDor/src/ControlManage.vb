' Keeps a registry of components keyed by EControlName so callers can look them up and set or read
' their visibility by key. A key must be added before any lookup, because the dictionary indexer
' throws KeyNotFoundException for an unregistered key.
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Docking
Imports System.ComponentModel

Public Class ControlManage

    Private mDic As Dictionary(Of EControlName, Component)
    Sub New()
        mDic = New Dictionary(Of EControlName, Component)
    End Sub
    Sub Add(EControlName As EControlName, pControl As Component)
        ' A key that is already present keeps its first component, and later Add calls for that
        ' key are silently ignored.
        If mDic.ContainsKey(EControlName) Then Return
        mDic.Add(EControlName, pControl)
    End Sub
    Function GetItem(pEControlName As EControlName) As Component
        Return mDic(pEControlName)
    End Function

    Sub SetVisible(pEControlName As EControlName, bn As Boolean)
        ' Components that are neither a Bar nor a DockPanel are left unchanged.
        Dim pComponent As Component = mDic(pEControlName)
        If TypeOf pComponent Is Bar Then
            DirectCast(pComponent, Bar).Visible = bn
        ElseIf TypeOf pComponent Is DockPanel Then
            DirectCast(pComponent, DockPanel).Visible = bn
        End If
    End Sub
    ''' <summary>
    ''' 获取可见性
    ''' </summary>
    ''' <param name="pEControlName"></param>
    ''' <returns></returns>
    Function GetVisible(pEControlName As EControlName) As Boolean
        Dim pComponent As Component = mDic(pEControlName)
        If TypeOf pComponent Is Bar Then
            Return DirectCast(pComponent, Bar).Visible
        ElseIf TypeOf pComponent Is Control Then
            Return DirectCast(pComponent, Control).Visible
        End If
        ' Components that are neither a Bar nor a Control report False.
        Return False
    End Function
End Class
