' Repeatedly picks a point, reads the typed dynamic input and places it as multiline text at that
' point in a named text style. Any non-normal pick status ends the command.
Imports RaldaZa.MxBase.Command
Imports RaldaZa.MxBase.Hook
Imports MxDrawXLib

''' <summary>
''' 单独执行的命令测试
''' </summary>
Public Class MyCommandDrawText
    Inherits ExcuteSingleCmdBase

    Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
        StartDynDraw(inObjs)
        Dim pickPt As New PickPoint(Me.MxDrawEx)
        pickPt.ShowDynInput = True
        pickPt.SetTipValue("请输入绘制的文字。")
        Do
            Dim pstate = pickPt.go("")
            If pstate = MCAD_McUiPrStatus.McUiPr_STATUS_NORMAL Then
                Dim dynValue = pickPt.GetDynInputValue
                ' Empty or whitespace-only input skips the point and prompts again without
                ' drawing.
                If System.String.IsNullOrWhiteSpace(dynValue) Then
                    Continue Do
                End If
                Dim pt = pickPt.Value
                ' The style is registered and made current before every text, so each text uses it
                ' even if the current style changed in between.
                MxDrawEx.MxDraw.AddTextStyle2("MyTrueTypeStyle", "新宋体", 1)
                MxDrawEx.MxDraw.TextStyle = "MyTrueTypeStyle"
                MxDrawEx.MxDraw.DrawMText(pt.x, pt.y, dynValue)

            Else
                Return
            End If
        Loop
    End Sub

    Public Overrides Function GetName() As String
        Return "MyCommand命令"
    End Function
End Class
