Imports MxDrawXLib
Imports RenraRio.XDbSymble

''' <summary>
''' Drawing tool of the component list, run on the control it is started on.
''' - With a special symbol (inObjs: symbol, kind, component type; the list's 特殊修改 of a special
'''   isolated footing or column): asks for the corners of a new outline, Enter closes it, and the
'''   outline becomes the symbol's profile. Esc, or fewer than three corners, changes nothing.
''' - With a layer (inObjs: kind, layer name; the list's text entries): each picked point asks for a
'''   text, which is drawn there on that layer. Esc ends it.
''' </summary>
Public Class DrawTool
    Inherits BelneVia.Command.ExcuteSingleCmdBase

    Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
        If TypeOf inObjs(0) Is XSymbleIFSpecial OrElse TypeOf inObjs(0) Is XSymbleColunmSpecial Then
            Dim outline As MxDrawPolyline = PickOutline()
            If outline Is Nothing Then Return
            If TypeOf inObjs(0) Is XSymbleIFSpecial Then
                CType(inObjs(0), XSymbleIFSpecial).SetHatchProfile(outline)
            Else
                CType(inObjs(0), XSymbleColunmSpecial).SetHatchProfile(outline)
            End If
        Else
            DrawTexts(CStr(inObjs(1)))
        End If
        CadObj.UpdateDisplay()
    End Sub

    ''' <summary>The closed outline of the picked corners; Nothing when cancelled or under three.</summary>
    Private Function PickOutline() As MxDrawPolyline
        Dim outline As New MxDrawPolyline
        Dim getPt As New MxDrawUiPrPoint
        getPt.message = "指定轮廓的第一点"
        Do
            Dim status = getPt.go()
            If status = MCAD_McUiPrStatus.mcCancel Then Return Nothing
            If status <> MCAD_McUiPrStatus.mcOk Then Exit Do
            outline.AddVertexAt(getPt.value(), 0, 0, 0)
            getPt.message = "指定轮廓的下一点，回车闭合"
            getPt.BasePoint = getPt.value()
        Loop
        If outline.NumVerts < 3 Then Return Nothing
        outline.IsClosedStatus = True
        Return outline
    End Function

    Private Sub DrawTexts(layerName As String)
        RaldaZa.MxBase.Layer.LayerOperate.CreateLayer(CadObj, layerName, Nothing, False)
        Dim getPt As New MxDrawUiPrPoint
        getPt.message = "指定文字位置"
        Dim getText As New MxDrawUiPrString
        getText.message = "输入文字"
        Do While getPt.go() = MCAD_McUiPrStatus.mcOk
            Dim pt As MxDrawPoint = getPt.value()
            If getText.go() <> MCAD_McUiPrStatus.mcOk Then Exit Do
            If String.IsNullOrWhiteSpace(getText.value()) Then Continue Do
            Dim text As MxDrawText = CadObj.ObjectIdToObject(CadObj.DrawText(pt.x, pt.y, getText.value(), 300, 0, 0, 0))
            text.Layer = layerName
        Loop
    End Sub

    Public Overrides Function GetName() As String
        Return "绘制工具"
    End Function
End Class
