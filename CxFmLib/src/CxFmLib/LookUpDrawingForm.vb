' Shows a modal dialog that lists drawing regions as a two-level tree and lets the user toggle
' each region's layer visibility in the CAD view. Executing stores the incoming region list and
' opens the form. On load, GetBoundingData sorts the regions into groups through the fixed map
' from InitDicName and binds the result to TreeList1. It pre-checks the regions that have data and
' are shown. After that, every check change runs through SetVisible, which updates the region's
' layer visibility, and then the CAD display is redrawn.
Namespace CxFmLib
Public Class LookUpDrawingForm
    Inherits BelneVia.Command.ExcuteFormCmdBase

    Protected Overrides Function Executing(pCadObj As AxMxDrawXLib.AxMxDrawX, ParamArray inargs() As Object) As Boolean

        ' inargs(0) must be a List(Of DrawingRegion), because DirectCast throws for any other
        ' type; a Nothing list returns False without opening the form.
        Dim dataList = DirectCast(inargs(0), List(Of RenraRio.DrawingRegion))
        If (dataList Is Nothing) Then Return False

        Me.dataList = dataList
        ' Blocks until the dialog closes; True is returned whatever the dialog result.
        Me.ShowDialog()
        Return True
    End Function

    Public Overrides Function GetName() As String
        Return "图纸范围"
    End Function

    Dim dataList As List(Of RenraRio.DrawingRegion)

    Private Sub ExportDwgToRevitForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        PubModule.m_UiM.GuidanceTool.SetInfo("请选择需要进行设定范围的: 图层")

        Me.TreeList1.DataSource = Me.GetBoundingData()
        Me.TreeList1.RefreshDataSource()
        For Each item As DevExpress.XtraTreeList.Nodes.TreeListNode In Me.TreeList1.Nodes
            For Each node2 As DevExpress.XtraTreeList.Nodes.TreeListNode In item.Nodes
                ' Children are the second-level nodes, so the DrawingRegion bound to them is never
                ' Nothing.
                Dim G As ExportDwgNode = TreeList1.GetDataRecordByNode(node2)
                If G.DrawingRegion.HasData AndAlso G.DrawingRegion.IsShow Then
                    node2.Checked = True
                End If
            Next
        Next
        Me.TreeList1.ExpandAll()
    End Sub

    Public Class ExportDwgNode

        Public Property ID As Long

        Public Property ParentID As Long

        Public Property ImageIndex As Integer

        Public DrawingRegion As RenraRio.DrawingRegion

        Public Sub New(ByVal node As RenraRio.DrawingRegion)
            Me.DrawingRegion = node
        End Sub

        <System.ComponentModel.Browsable(False)>
        Public Property ParentName As String
        Public Property Name As String

    End Class
    '获取节点数据
    Private Function GetBoundingData() As List(Of ExportDwgNode)
        Dim nameMap = Me.InitDicName()
        ' SortedDictionary makes the groups come out in ascending parent-id order (1 to 6),
        ' whatever the order of dataList.
        Dim parentDic As New SortedDictionary(Of Integer, List(Of ExportDwgNode)) 'key是父节点的Id，值是该父节点下的子节点
        For Each tItem In dataList
            If Not nameMap.ContainsKey(tItem.Types(0)) Then Continue For
            Dim originData = nameMap(tItem.Types(0))
            Dim child As New ExportDwgNode(tItem)
            Dim fileName = System.Text.RegularExpressions.Regex.Replace(tItem.Name, "^D", "")
            fileName = BelneVia.RegexClass.FilterFileNameChar(fileName)
            child.ID = tItem.Id
            child.ParentID = originData.ParentId
            child.ParentName = originData.ParentDisplayName
            Dim name As String = String.Format("{0}{1}-{2}", originData.ComponentKey, GetDwgName(tItem), fileName)
            child.Name = name
            If parentDic.ContainsKey(originData.ParentId) Then
                parentDic(originData.ParentId).Add(child)
            Else
                Dim list As New List(Of ExportDwgNode)
                list.Add(child)
                parentDic.Add(originData.ParentId, list)
            End If
        Next
        Dim result As New List(Of ExportDwgNode)
        '按顺序添加数据
        For Each item In parentDic
            ' Header rows carry no DrawingRegion, and their ParentID stays 0. Their ID and Name
            ' are taken from the first child of the group.
            Dim parent As New ExportDwgNode(Nothing)
            parent.ID = item.Value(0).ParentID
            parent.Name = item.Value(0).ParentName
            result.Add(parent)
            result.AddRange(item.Value)
        Next
        Return result
    End Function

    '通过楼层获取图纸范围名称
    Public Shared Function GetDwgName(idGp As RenraRio.DrawingRegion) As String

        Dim floors As List(Of Integer) = idGp.Floors.ToList
        Dim col As New Collection

        Do While (floors.Count > 0)
            Dim lst As New List(Of Integer)
            lst.Add(floors(0))
            floors.RemoveAt(0)
            Dim ii As Integer = 0

            ' ii never moves past 0, because each accepted floor is removed. The inner loop ends
            ' at the first gap or when the list runs out.
            Do While (ii < floors.Count)
                Dim lastNumber As Integer = lst(lst.Count - 1)
                Dim currentNumber As Integer = floors(ii)

                If lastNumber + 1 <> currentNumber Then
                    Exit Do
                End If
                lst.Add(currentNumber)
                floors.RemoveAt(ii)
            Loop
            col.Add(lst)
        Loop

        Dim result As String = Nothing

        For Each item As List(Of Integer) In col
            Dim str As String = Nothing
            If item.Count = 1 Then
                str = item(0) & ""
            Else
                str = item(0) & "~" & item(item.Count - 1)
            End If

            If result Is Nothing Then
                result = str
            Else
                result = result & "_" & str
            End If
        Next
        Return result
    End Function

    Private Structure OriginData
        Public Sub New(ByVal pBaseDisplayName As String, ByVal pComponentKey As String, ByVal pParentId As Integer)
            Me.ComponentKey = pComponentKey
            Me.ParentDisplayName = pBaseDisplayName
            Me.ParentId = pParentId
        End Sub
        Public Property ComponentKey As String
        Public Property ParentDisplayName As String
        Public Property ParentId As Integer
    End Structure

    '初始化字典
    Private Function InitDicName() As Dictionary(Of String, OriginData)
        Dim nameMap As New Dictionary(Of String, OriginData)
        nameMap.Add(RenraRio.RegionType.相, New OriginData(RenraRio.RegionType.相, "楼身-", 1))
        nameMap.Add(RenraRio.RegionType.剂, New OriginData(RenraRio.RegionType.剂, "夹层-", 2))
        nameMap.Add(RenraRio.RegionType.低层D, New OriginData("低层", "低层-", 3))
        nameMap.Add(RenraRio.RegionType.低层C, New OriginData("低层", "低层-", 3))
        nameMap.Add(RenraRio.RegionType.落, New OriginData(RenraRio.RegionType.落, "其他-", 4))
        nameMap.Add(RenraRio.RegionType.负层, New OriginData("地下室", "地下室-", 5))
        nameMap.Add(RenraRio.RegionType.屋 + "面", New OriginData(RenraRio.RegionType.屋 + "面", "楼身-", 6))
        Return nameMap
    End Function


    Private Sub btnSelectAll_Click(sender As Object, e As EventArgs) Handles btnSelectAll.Click

        ' Checking everything first lets SetVisible read the new state from each root and push it
        ' to all of that root's children. The display is then redrawn once, not once per node.
        Me.TreeList1.CheckAll()
        For Each keyValue As DevExpress.XtraTreeList.Nodes.TreeListNode In TreeList1.Nodes
            Me.SetVisible(keyValue)
        Next
        PubModule.m_DbM.CptCadObj.UpdateDisplay()
    End Sub

    Private Sub btnNoSelectAll_Click(sender As Object, e As EventArgs) Handles btnNoSelectAll.Click
        ' Same order as select-all: uncheck, hide each group's regions, then redraw once.
        Me.TreeList1.UncheckAll()
        For Each keyValue As DevExpress.XtraTreeList.Nodes.TreeListNode In TreeList1.Nodes
            Me.SetVisible(keyValue)
        Next
        PubModule.m_DbM.CptCadObj.UpdateDisplay()
    End Sub


    Private Sub SetVisible(nodex As DevExpress.XtraTreeList.Nodes.TreeListNode)
        ' A root node applies its own checked state to every child's region, because the root has
        ' no region of its own. A child node updates only its own region.
        If nodex.Level = 0 Then
            For Each item2 As DevControlEx.NodeEx In nodex.Nodes
                Dim G As ExportDwgNode = TreeList1.GetDataRecordByNode(item2)
                PubModule.m_DbM.LayerManage.SetLayerVisible(G.DrawingRegion, nodex.Checked)
            Next
        Else
            Dim G As ExportDwgNode = TreeList1.GetDataRecordByNode(nodex)
            PubModule.m_DbM.LayerManage.SetLayerVisible(G.DrawingRegion, nodex.Checked)
        End If
    End Sub

    Private Sub TreeList1_AfterCheckNode(sender As Object, e As DevExpress.XtraTreeList.NodeEventArgs) Handles TreeList1.AfterCheckNode
        ' Runs for each check change, so a single toggle updates one region or a whole group and
        ' then redraws.
        Me.SetVisible(e.Node)
        PubModule.m_DbM.CptCadObj.UpdateDisplay()
    End Sub

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub LookUpDrawingForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Clears the guidance text that the load handler set.
        PubModule.m_UiM.GuidanceTool.SetInfo("")
    End Sub
End Class
End Namespace
