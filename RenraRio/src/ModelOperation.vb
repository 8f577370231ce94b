Public Class ModelOperation

    ''' <summary>
    ''' 刷新代号图层颜色
    ''' </summary>
    ''' <param name="dbm"></param>
    ''' <param name="pGjColorItem"></param>
    Public Shared Sub RefreshColor(dbm As DbManager, pGjColorItem As DB.GjColorItem)
        For Each item In dbm.LayerManage.CptLayerDic
            ' A layer key is the component layer prefix, the floor number and the code name, so the
            ' code name must end the key right after the floor digits: a colour item named "L"
            ' recolours "MxCAD_Instance_3L" but not "MxCAD_Instance_3KL" or "MxCAD_Instance_3LL".
            If Text.RegularExpressions.Regex.IsMatch(item.Key, "\d" & Text.RegularExpressions.Regex.Escape(pGjColorItem.Name) & "$") Then
                item.Value.SetColor(pGjColorItem.GetMxColor)
            End If
        Next
    End Sub
End Class
