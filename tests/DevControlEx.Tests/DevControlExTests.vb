' 005's progress window and tree list under the DevExpress stand-in.
Public Class DevControlExTests

    <Fact>
    Public Sub SetProgress_AfterCancelInTheWindow_ThrowsProgressException()
        DevControlEx.SingleProgress.Start(Nothing)
        Try
            Dim window = Application.OpenForms.OfType(Of DevControlEx.SingleProgressForm)().Single()
            DevControlEx.SingleProgress.SetProgress("第一步", 40)

            Dim cancel = window.Controls.OfType(Of DevExpress.XtraEditors.SimpleButton)().Single()
            cancel.PerformClick()

            Assert.Throws(Of DevControlEx.ProgressException)(Sub() DevControlEx.SingleProgress.SetProgress("第二步", 60))
        Finally
            DevControlEx.SingleProgress.Close()
        End Try
        Assert.Empty(Application.OpenForms.OfType(Of DevControlEx.SingleProgressForm)())
    End Sub

    <Fact>
    Public Sub InitTreeList_InATreeListEx_GivesNodeExUnderTheRoot_AndTickingTheRootTicksAll()
        Using tree As New DevControlEx.TreeListEx()
            tree.IsOpenLinkStake = True
            tree.OptionsView.ShowCheckBoxes = True
            tree.Columns.Add(New DevExpress.XtraTreeList.Columns.TreeListColumn With {.FieldName = "Value", .Visible = True})
            tree.DataSource = DevControlEx.TreeListExUtil.InitTreeList(DevControlEx.TreeListExUtil.RootValue, New List(Of Integer) From {1, 2})

            Dim root = tree.Nodes.Single()
            Assert.Equal(DevControlEx.TreeListExUtil.RootValue, CType(tree.GetDataRecordByNode(root), DevControlEx.NodeBindEx).Value)
            Dim floors = root.Nodes.Cast(Of DevControlEx.NodeEx)().ToList()
            Assert.Equal({"1", "2"}, floors.Select(Function(n) CType(tree.GetDataRecordByNode(n), DevControlEx.NodeBindEx).Value).ToArray())

            ' The user ticks the root in the view.
            DirectCast(tree, TreeView).Nodes(0).Checked = True
            Assert.True(floors.All(Function(n) n.Checked))
        End Using
    End Sub
End Class
