' A modeless tool window that copies components from one axis range to target axes, on the floors
' and component types the user checks. The constructor embeds a parameter control bound to the
' same DbManager, builds a lookup of borders by ID from the project tree, and fills the floor and
' component-type tree lists. On Apply, it gathers the checked floors and types and checks the copy
' items against each border's floors. It then passes every matching combination to
' EntityTransform.CopyFromAxis. A shared flag makes ShowFrom refuse to show a second instance
' until the open one closes.
Imports BelneVia
Imports RenraRio
Imports DevControlEx
Imports DevExpress.XtraTreeList.Nodes
Public Class AxisComponentToolForm
    ''' <summary>
    ''' Shared by all instances. ShowFrom sets it and any instance's FormClosed clears it, so it
    ''' tracks whether some instance is shown.
    ''' </summary>
    Private Shared isShow As Boolean = False
    Private ReadOnly dbManager As DbManager
    ''' <summary>
    ''' Maps a border ID to its tree entry. Apply uses it to reach a border's floors and component
    ''' types, and skips drawing IDs that are not in it.
    ''' </summary>
    Private ReadOnly dicBorderMapping As New Dictionary(Of Long, DB.NewBorder)
    Public Sub New(dbManager As DbManager)
        If dbManager Is Nothing Then
            Throw New Exception("构造AxisComponentToolForm时无法获取dbManager")
        End If
        InitializeComponent()
        '添加轴网构件复制应用参数
        Dim paramControl As AxisComponentCopyParamControl = New AxisComponentCopyParamControl()
        paramControl.Dock = DockStyle.Fill
        paramControl.DbManager = dbManager
        paramControl.Padding = New Padding(0)
        TableLayoutPanel1.Controls.Add(paramControl, 0, 0)

        Me.dbManager = dbManager
        Dim allNames As New HashSet(Of String)
        Dim allNodes As New Dictionary(Of Long, Object)
        For Each border In dbManager.ProjectDb.GetTreeListDS(allNodes, DbManager.NodeName)
            ' Entries with a negative ParentID are skipped. Of the rest, only the first entry for
            ' each Value is kept, so later entries with the same name never enter the lookup. Add
            ' throws if one border ID comes back under another Value.
            If border.ParentID < 0 Then
                Continue For
            End If
            If allNames.Contains(border.Value) Then
                Continue For
            End If
            dicBorderMapping.Add(border.myBorder.ID, border)
            allNames.Add(border.Value)
        Next
        '初始化楼层
        Dim listItem = dbManager.FloorManager.GetListFloorNum(False)
        tlAxisCopyFloor.DataSource = TreeListExUtil.InitTreeList(TreeListExUtil.RootValue, listItem)
        tlAxisCopyFloor.ExpandAll()
        '初始化构件类型
        Dim listComponentType = dbManager.SystemDb.ComponentType.GetListType()
        tlAxisCopyComponentType.DataSource = TreeListExUtil.InitTreeList(TreeListExUtil.RootValue, listComponentType)
        tlAxisCopyComponentType.ExpandAll()
    End Sub

    Private Sub axisComponentToolForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        isShow = False
    End Sub

    ''' <summary>
    ''' Returns False without showing anything if an instance is already shown. Otherwise it marks
    ''' one as shown and opens this form owned by parentForm.
    ''' </summary>
    Public Function ShowFrom(parentForm As Form) As Boolean
        If isShow Then
            Return False
        End If
        isShow = True
        Me.Show(parentForm)
        Return True
    End Function

    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click

        If dbManager.ProjectDb.ProjectParameter.AxisComponentCopyItem.Item.Count = 0 Then
            MessageBox.Show(Me, "当前没有添加任何轴网构件复制条目，不能执行复制")
            Return
        End If
        '获取应用的楼层
        Dim applyFloor As New HashSet(Of Integer)
        ' Only the direct children of the first root node are read, so deeper nodes are ignored.
        ' Duplicate floor values merge in the set.
        For Each floor As TreeListNode In tlAxisCopyFloor.Nodes(0).Nodes
            If floor.Checked = False Then
                Continue For
            End If
            applyFloor.Add(CInt(CType(tlAxisCopyFloor.GetDataRecordByNode(floor), NodeBindEx).Value))
        Next

        If applyFloor.Count = 0 Then
            MessageBox.Show(Me, "请选择应用的楼层", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        '获取应用的构件类型
        Dim applyType As New HashSet(Of String)
        For Each typeNode As TreeListNode In tlAxisCopyComponentType.Nodes(0).Nodes
            If typeNode.Checked = False Then
                Continue For
            End If
            applyType.Add(CType(tlAxisCopyComponentType.GetDataRecordByNode(typeNode), NodeBindEx).Value.ToString())
        Next

        If applyType.Count = 0 Then
            MessageBox.Show(Me, "请选择应用的构件类型", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        For Each item In dbManager.ProjectDb.ProjectParameter.AxisComponentCopyItem.Item
            If item.TargetAxisCodeItem.Count > 0 Then
                Continue For
            End If
            For Each borderId In item.DrawingIdItem
                If dicBorderMapping.ContainsKey(borderId) = False Then
                    Continue For
                End If
                Dim border = dicBorderMapping(borderId).myBorder
                For Each floorNum In border.FloorNums
                    If applyFloor.Contains(floorNum) = False Then
                        Continue For
                    End If
                    MessageBox.Show(Me, "轴网构件复制：执行复制的目标图框不能包含在当前应用楼层中", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                Next
            Next
        Next
        PubModule.GetAxisDic()
        ' Example: one item whose border sits on floors 3 and 4, both checked, with types Beam and
        ' Column where only Beam is checked, and with two target axis pairs, makes 2 × 1 × 2 = 4
        ' CopyFromAxis calls.
        For Each item In dbManager.ProjectDb.ProjectParameter.AxisComponentCopyItem.Item
            For Each borderId In item.DrawingIdItem
                If dicBorderMapping.ContainsKey(borderId) = False Then
                    Continue For
                End If
                Dim border = dicBorderMapping(borderId).myBorder
                For Each floorNum In border.FloorNums
                    If applyFloor.Contains(floorNum) = False Then
                        Continue For
                    End If
                    For Each [type] In border.GetBorderComponentTypes()
                        If applyType.Contains([type]) = False Then
                            Continue For
                        End If
                        For Each axisCode In item.TargetAxisCodeItem
                            ' CShort throws OverflowException for a floor number outside the Short
                            ' range, which stops the loop partway.
                            EntityTransform.CopyFromAxis(CShort(floorNum), [type], item.StartAxisCode, item.EndAxisCode, axisCode.Key, axisCode.Value)
                        Next
                    Next
                Next
            Next
        Next
        ' Shown once all loops finish, even when no combination matched and nothing was copied.
        MessageBox.Show(Me, "操作完成", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub
End Class
