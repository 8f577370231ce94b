' Copies the components the user picks in the drawing onto other floors. CommandRunning takes the
' current selection, or keeps prompting until something is picked or the user exits. It then shows
' this form modally, and btnSure_Click collects the checked floor ids into mListFloor for the copy
' routines to read. Picked entities are grouped by component type. The "CxDoorWindow" group goes
' to CopyDoorWindowHole, which also ties each copy to a wall on the target floor, and every other
' group goes to Copy.
Imports RaldaZa.MxBase
Imports RenraRio
Imports RenraRio.XComponentParam
Imports RenraRio.Bingdings
Imports BelneVia.Command
Imports DevControlEx
Imports RenraRio.CxEvent
Imports BelneVia.Hook

Namespace CxFmLib
Public Class SelectCopyForm
    Inherits ExcuteFormCmdBase

    ''' <summary>
    ''' Target floor ids, filled by btnSure_Click from the checked tree nodes and iterated by both
    ''' copy routines.
    ''' </summary>
    Private mListFloor As New List(Of Integer)

    Protected Overrides Function Executing(pCadObj As AxMxDrawXLib.AxMxDrawX, ParamArray inargs() As Object) As Boolean
        ' The actual work runs later in CommandRunning, driven by ExcuteCmdManager.
        ExcuteCmdManager.DoCommand(Me)

        Return True
    End Function

    Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
        Dim objSets As MxDrawXLib.MxDrawSelectionSet

        objSets = New MxDrawXLib.MxDrawSelectionSet

        ' This filter is passed only to the interactive pick below, not to the existing selection
        ' taken by CurrentSelect.
        Dim filter As New MxDrawXLib.MxDrawResbuf
        filter.AddStringEx("门窗", 5020)

        objSets.CurrentSelect(Nothing)
        ' A pre-existing selection skips the prompt loop entirely.
        If objSets.Count = 0 Then
            While True
                m_UiM.GuidanceTool.SetInfo("请选择要复制的构件 ")
                objSets.Select(MxDrawXLib.MCAD_McSelect.mcSelectionSetUserSelect, Nothing, Nothing, filter)
                If objSets.Count <> 0 Then Exit While
                ' After an empty pick, Escape, Space, Enter or a command state closes the form and
                ' abandons the command; any other state repeats the prompt.
                Dim exitstate = MxCustomMethod.GetExitCommandState(m_DbM.CptCadObj)
                If exitstate = MxExitState.McEscapeState Or
                exitstate = MxExitState.McSpaceState Or
                exitstate = MxExitState.McEnterState _
                    Or exitstate = MxExitState.McCommandState Then
                    Me.OnClosed(New EventArgs)
                    Exit Sub
                End If
            End While
        End If

        m_UiM.GuidanceTool.SetInfo("请选择要复制到的楼层，拾取楼层点确认复制 ")
        ' Only btnSure_Click sets OK, and only once at least one floor is checked; cancelling or
        ' closing ends the command without copying.
        If Me.ShowDialog <> System.Windows.Forms.DialogResult.OK Then Exit Sub

        ' Entities whose type lookup gives Nothing or "" are dropped; for example, types A, A, B
        ' and "" give A with two entities and B with one.
        Dim dicObjs As Dictionary(Of String, List(Of MxDrawXLib.MxDrawEntity)) = New Dictionary(Of String, List(Of MxDrawXLib.MxDrawEntity))
        For i = 0 To objSets.Count - 1
            Dim obj As MxDrawXLib.MxDrawEntity = objSets.Item(i)
            Dim sType As String
            sType = GetComponentType(m_DbM.CptCadObj, DirectCast(obj, MxDrawXLib.IMxDrawEntity).ObjectID)
            If sType Is Nothing OrElse sType = "" Then
                Continue For
            End If
            If dicObjs.ContainsKey(sType) Then
                dicObjs(sType).Add(obj)
            Else
                Dim listobj As List(Of MxDrawXLib.MxDrawEntity) = New List(Of MxDrawXLib.MxDrawEntity)
                listobj.Add(obj)
                dicObjs.Add(sType, listobj)
            End If
        Next
        For Each en In dicObjs
            If en.Key = "CxDoorWindow" Then
                Me.CopyDoorWindowHole(en.Value)
            Else
                Me.Copy(en.Value)
            End If
        Next
        MsgBox("复制完成", MsgBoxStyle.OkOnly, "提示")
        m_DbM.RaiseAddInstanceEnd(Me, New AddInstanceEndEventArgs)
        m_DbM.CptCadObj.UpdateDisplay()

    End Sub

    Public Overrides Function GetName() As String
        Return "SelectCopyForm"
    End Function

    Private Sub CopyDoorWindowHole(ByVal listObj As List(Of MxDrawXLib.MxDrawEntity))

        ' Each floor's base layer is shown only while that floor is processed, so the rectangle
        ' query can find its walls, and is hidden again afterwards.
        For Each f In Me.mListFloor
            Dim layer As String = "盖楼层底图层_" & f & ""
            RaldaZa.MxBase.Layer.LayerOperate.SetLayerVisible(m_DbM.CptCadObj, layer, True)
            m_DbM.CptCadObj.UpdateDisplay()
            For Each obj As MxDrawXLib.MxDrawCustomEntity In listObj
                Dim doorp As MxDrawXLib.MxDrawPoint
                ' Point "0" of the source entity is its location, which is tested against each
                ' wall's line below.
                doorp = obj.GetPoint("0")
                Dim newentity As MxDrawXLib.MxDrawCustomEntity
                newentity = m_DbM.MxDraw.CopyInstanceTo(obj, f, False)

                Dim lb As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
                Dim rt As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
                obj.GetBoundingBox(lb, rt)
                ' The source bounding box is enlarged by a factor of 5.0 so that walls around the
                ' opening fall inside the search rectangle.
                MxMath.GeometryMath.ScaleBoudingBox(lb, rt, 5.0#)

                Dim listEntity As List(Of MxDrawXLib.MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfRect(lb, rt, layer, Nothing, True, False)

                ' If the query returns Nothing, the copy is left without a wall link.
                If listEntity Is Nothing Then Continue For

                For Each wall In listEntity
                    Dim PointAry() As MxDrawXLib.MxDrawPoint = GetCurveComponentLocationPoints(CType(wall, MxDrawXLib.MxDrawCustomEntity))
                    ' Only the first wall whose first two location points form a line within 1.0
                    ' of the door point gets the hole, and its handle is stored in the copy's
                    ' "DoorWindowId" xdata.
                    If MxMath.GeometryMath.IsPointOnLine(doorp, PointAry(0), PointAry(1), False, 1.0#) Then
                        AddDoorWindowHoleInWall(wall, newentity.handle)
                        newentity.SetxDataString("DoorWindowId", 0, CType(wall, MxDrawXLib.IMxDrawEntity).handle)
                        Exit For
                    End If
                Next
            Next
            RaldaZa.MxBase.Layer.LayerOperate.SetLayerVisible(m_DbM.CptCadObj, layer, False)
            m_DbM.CptCadObj.UpdateDisplay()
        Next
    End Sub

    ''' <summary>
    ''' Copies every entity to every target floor without any wall lookup.
    ''' </summary>
    Private Sub Copy(ByVal listObj As List(Of MxDrawXLib.MxDrawEntity))
        For Each f In Me.mListFloor
            Dim listnewid As New List(Of Long)
            For Each obj As MxDrawXLib.MxDrawCustomEntity In listObj
                Dim newentity As MxDrawXLib.MxDrawCustomEntity
                newentity = m_DbM.MxDraw.CopyInstanceTo(obj, f, True)
            Next
        Next

    End Sub

    Private Sub SelectCopyForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim dataList As New List(Of FloorLevel)
        For Each f In m_DbM.FloorManager.DisPlayFloorList
            ' The active floor is excluded so that components cannot be copied onto the floor they
            ' come from.
            If f.FloorId = m_UiM.ActivityFloor Then
                Continue For
            End If
            dataList.Add(f)
        Next
        floorTreeList.DataSource = New ArrayBoundFloorLevel(dataList, "")

        floorTreeList.RefreshDataSource()
        floorTreeList.ExpandAll()
        ' Routes key presses to HookKeyUp while the form is open.
        BelneVia.Hook.HookManager.AddHook(Me, New BelneVia.Hook.HookKeyDown(AddressOf HookKeyUp))
    End Sub

    Public Sub HookKeyUp(e As BelneVia.Hook.KeyBoardEventArgs)
        ' Enter acts like the confirm button.
        If e.KeyCode = Keys.Enter Then
            Call Me.btnSure_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnSure_Click(sender As Object, e As EventArgs) Handles btnSure.Click
        '获取所有的选择
        '判断

        For Each node As NodeEx In floorTreeList.Nodes(0).Nodes

            If node.Checked = False Then
                Continue For
            End If

            Dim treeViewData = CType(floorTreeList.GetDataRecordByNode(node), BoundFloorLevel)
            mListFloor.Add(treeViewData.mFloor.FloorId)
        Next
        ' With nothing checked, the dialog stays open and shows a tip instead of returning.
        If mListFloor.Count = 0 Then
            TipBox.Show("请选择要复制的楼层。")
            Exit Sub
        End If

        Me.DialogResult = DialogResult.OK

    End Sub

    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub SelectCopyForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Resets the guidance prompt whichever way the form closes.
        m_UiM.GuidanceTool.SetInfo("选择移动点")
    End Sub
End Class
End Namespace
