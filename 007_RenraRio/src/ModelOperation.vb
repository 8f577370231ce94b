Public Class ModelOperation

    ''' <summary>
    ''' 刷新代号图层颜色
    ''' </summary>
    ''' <param name="dbm"></param>
    ''' <param name="pGjColorItem"></param>
    Public Shared Sub RefreshColor(dbm As DbManager, pGjColorItem As DB.GjColorItem)
        For Each item In dbm.LayerManage.CptLayerDic
            ' This is a substring match, so a colour item named "L" also recolours layers keyed
            ' "KL1" or "LL2".
            If item.Key.Contains(pGjColorItem.Name) Then
                item.Value.SetColor(pGjColorItem.GetMxColor)
            End If
        Next
    End Sub
End Class
