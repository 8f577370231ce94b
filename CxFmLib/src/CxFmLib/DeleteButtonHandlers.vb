' Written for 008: handlers of controls that no code joined.
Imports RaldaZa.MxBase.MxGraphic

Namespace CxFmLib

    Partial Public Class ComponentList
        ''' <summary>"删除定制" is a drop-down button: a click opens its menu of delete choices.</summary>
        Private Sub BarBtnDefineDelete_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarBtnDefineDelete.ItemClick
            PopMenuDelete.ShowPopup(Control.MousePosition)
        End Sub
    End Class

    Partial Public Class ClearToolForm
        ''' <summary>"删除标注": erases the dimensions of the model drawing.</summary>
        Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
            m_DbM.CptCadObj.MakeCurrentOcx()
            Dim dims = GraphicFilter.GetAllEntity("", "DIMENSION", False)
            If dims Is Nothing Then Return
            For Each ent In dims
                ent.Erase()
            Next
            m_DbM.CptCadObj.UpdateDisplay()
        End Sub
    End Class

End Namespace
