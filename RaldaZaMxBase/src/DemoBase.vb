' Demo command base that, when run, keeps the first argument and its BackColor property, but only
' if that argument is a Component exposing one.
Imports System.Reflection
Imports RaldaZa.MxBase.Command
Imports System.ComponentModel

''' <summary>
''' 不影响正常命令，可同时执行两个命令
''' </summary>
Public MustInherit Class DemoBase
    Inherits ExcuteSingleCmdBase

    Private mComponent As Component
    Private mPro As System.Reflection.PropertyInfo
    ''' <summary>
    ''' Expects at least one argument. A null first argument, a non-Component or one without
    ''' BackColor leaves mComponent and mPro as they were.
    ''' </summary>
    Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs As Object())
        Dim backObj = inObjs(0)
        If backObj Is Nothing Then
            Return
        End If
        Dim com = TryCast(backObj, Component)
        If com Is Nothing Then Return
        Dim pInfo = backObj.GetType.GetProperty("BackColor")
        If pInfo Is Nothing Then Return
        mComponent = com
        mPro = pInfo
    End Sub

    Protected Overrides Sub OnClosed()

    End Sub
End Class
