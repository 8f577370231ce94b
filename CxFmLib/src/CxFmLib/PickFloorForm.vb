' Lets the user tick floors for a board setting item and returns the picked floors as a
' comma-joined string. ShowForm must store the item list and focused item before ShowDialog,
' because Load uses the focused item to pre-check floors and BeforeCheckNode checks ticks against
' the list. Confirming needs at least one checked floor, and a floor is refused when another item
' with a different Thick already holds it. After OK, the checked children of the first root node
' are collected and their NumDisplay values joined.
Imports BelneVia
Imports System.Windows.Forms
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports DevControlEx
Imports RenraRio
Imports RenraRio.Bingdings
Imports RenraRio.DB
Namespace CxFmLib
Public Class PickFloorForm
    Private mListBoadSet As List(Of BoardSettingItem)
    Private mFocuseItem As BoardSettingItem
    ''' <summary>
    ''' Returns False on any result but OK and leaves reFloorStr untouched; otherwise reFloorStr
    ''' gets the checked floors' display values.
    ''' </summary>
    Public Function ShowForm(ByVal listBoadSet As List(Of BoardSettingItem), ByVal focuseItem As BoardSettingItem, ByRef reFloorStr As String) As Boolean
        Me.mListBoadSet = listBoadSet
        Me.mFocuseItem = focuseItem
        If Me.ShowDialog() <> DialogResult.OK Then
            Return False
        End If
        Dim reListFloor As New List(Of FloorLevel)
        ' Only children of the first root node are scanned; any deeper nodes are ignored.
        For Each nodeFloor As NodeEx In FloorTtreeList.Nodes(0).Nodes
            If nodeFloor.Checked = False Then
                Continue For
            End If
            Dim bindFloor = FloorTtreeList.GetDataRecordByNode(nodeFloor)
            reListFloor.Add(DirectCast(bindFloor, BoundFloorLevel).mFloor)
        Next
        reFloorStr = GetDisplayStr(reListFloor)
        Return True
    End Function

    Private Sub PickFloorForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FloorTtreeList.DataSource = New RenraRio.Bingdings.ArrayBoundFloorLevel(m_DbM.FloorManager.DisPlayFloorList, "mFloorName")
        FloorTtreeList.ExpandAll()
        FloorTtreeList.RefreshDataSource()
        For Each nodeFloor As NodeEx In FloorTtreeList.Nodes(0).Nodes
            Dim bindFloor = FloorTtreeList.GetDataRecordByNode(nodeFloor)
            ' Pre-checks each floor the focused item already contains, so the dialog opens with
            ' its current selection.
            If mFocuseItem.IsContainsFloor(DirectCast(bindFloor, BoundFloorLevel).mFloor.FloorId) Then
                nodeFloor.Checked = True
            End If
        Next
    End Sub

    Private Function GetDisplayStr(ByVal listFloor As List(Of FloorLevel)) As String
        If listFloor.Count = 0 Then
            Return ""
        Else
            ' For example, floors showing 1, 2 and 5 give "1,2,5".
            Dim strRe = listFloor(0).NumDisplay
            For i = 1 To listFloor.Count - 1
                strRe = strRe & "," & listFloor(i).NumDisplay
            Next
            Return strRe
        End If
    End Function

    Private Sub btnSure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSure.Click
        Dim isCheck As Boolean
        ' Stops at the first checked floor; if none is checked, a message is shown and the dialog
        ' stays open.
        For Each nodeFloor As NodeEx In FloorTtreeList.Nodes(0).Nodes
            If nodeFloor.Checked = False Then
                Continue For
            Else
                isCheck = True
                Exit For
            End If
        Next
        If isCheck = False Then
            MsgBox("必须至少选择一个楼层", , "提示")
            Exit Sub
        End If
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnCancle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancle.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub FloorTtreeList_BeforeCheckNode(ByVal sender As System.Object, ByVal e As DevExpress.XtraTreeList.CheckNodeEventArgs) Handles FloorTtreeList.BeforeCheckNode
        Dim bindFloor = DirectCast(FloorTtreeList.GetDataRecordByNode(e.Node), BoundFloorLevel)
        For Each itemBoard In mListBoadSet
            ' An item that lacks the floor or has the same Thick, the focused item included,
            ' allows the check; the first item with another Thick that holds the floor vetoes it.
            If itemBoard.IsContainsFloor(bindFloor.mFloor.FloorId) = False Then
                Continue For
            End If
            If itemBoard.Thick = Me.mFocuseItem.Thick Then
                Continue For
            End If
            MsgBox("当前板厚，已经设置了，不同板厚不能选定同一个楼层", , "提示")
            e.CanCheck = False
            Exit Sub
        Next
    End Sub
End Class
End Namespace
