' Dialog that writes each pending drawing type as a border node while asking, one name at a time,
' whether an existing border should be overwritten. Init must be called first, because both click
' handlers read the stored lists and the current tree node. The Yes button deletes the matching
' border before adding the node, and the No button only adds it. With the checkbox ticked, one
' click handles every remaining item. Otherwise it handles just the first item and updates the
' prompt for the next one. Init keeps the caller's list reference, so removals here empty the
' caller's list too.
Imports RenraRio.DB

Public Class CoverPrompt
	Dim drawingTypes As List(Of DrawingType)   '图纸类型
	Dim lisBorder As List(Of Border)  '边界
	Dim curNodeDrawing As TreeNode '当前修改的节点
	''' <summary>
	''' The dialog keeps the caller's objects rather than copies, so it writes NodeID onto them and
	''' empties the given list in place.
	''' </summary>
	Public Sub Init(ByVal parm1 As List(Of DrawingType), ByVal parm2 As List(Of Border), ByVal NodeDrawing As TreeNode)
		drawingTypes = parm1
		lisBorder = parm2
		curNodeDrawing = NodeDrawing
	End Sub

	Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
		If CheckBox1.Checked = True Then
			Dim Num As Integer = 0
			' Num never changes, so each pass works on the first remaining item; removing it at
			' the end shrinks the list until the loop ends.
			While drawingTypes.Count <> 0
				' If no border name matches, this fresh empty Border is what reaches the delete
				' call.
				Dim border As New Border
				For Each item As Border In lisBorder
					If drawingTypes(Num).DrawingName = item.Name Then
						border = item
						Exit For
					End If
				Next

				pCxDrawingManageDb.newDeleteBorderByBorder(border)


				Dim FBid As Integer = 0

				' Only level-0 nodes get the current tree node's text as an extra argument. Other
				' levels outside 1 and 2 leave FBid at 0, so NodeID becomes "0".
				If drawingTypes(Num).Level = 0 Then
					FBid = pCxDrawingManageDb.newAddDrawingBorderNode(drawingTypes(Num).ParentID, drawingTypes(Num).DrawingName, drawingTypes(Num).Keyvalue, drawingTypes(Num).FloorNum, drawingTypes(Num).GouJian, drawingTypes(Num).Level, curNodeDrawing.Text)
				ElseIf drawingTypes(Num).Level = 1 OrElse drawingTypes(Num).Level = 2 Then
					FBid = pCxDrawingManageDb.newAddDrawingBorderNode(drawingTypes(Num).ParentID, drawingTypes(Num).DrawingName, drawingTypes(Num).Keyvalue, drawingTypes(Num).FloorNum, drawingTypes(Num).GouJian, drawingTypes(Num).Level)
				End If

				drawingTypes(Num).NodeID = FBid.ToString()

				drawingTypes.Remove(drawingTypes(Num))
			End While

		Else
			For Each item As DrawingType In drawingTypes
				Dim border As New Border
				For Each itemB As Border In lisBorder
					If item.DrawingName = itemB.Name Then
						border = itemB
						Exit For
					End If
				Next

				pCxDrawingManageDb.newDeleteBorderByBorder(border)

				Dim FBid As Integer = 0


				If item.Level = 0 Then
					FBid = pCxDrawingManageDb.newAddDrawingBorderNode(item.ParentID, item.DrawingName, item.Keyvalue, item.FloorNum, item.GouJian, item.Level, curNodeDrawing.Text)
				ElseIf item.Level = 1 OrElse item.Level = 2 Then
					FBid = pCxDrawingManageDb.newAddDrawingBorderNode(item.ParentID, item.DrawingName, item.Keyvalue, item.FloorNum, item.GouJian, item.Level)
				End If

				item.NodeID = FBid.ToString()

				' Leaving the loop straight after Remove stops the For Each from enumerating the
				' list it just changed, so only one item is handled per click.
				drawingTypes.Remove(item)
				If drawingTypes.Count <> 0 Then
					' Puts the next remaining name into the prompt so the user can answer for that
					' boundary.
					Label1.Text = "界线““" & drawingTypes(0).DrawingName & "””已存在,是否覆盖？"
				End If
				Exit For
			Next
		End If

		' The dialog closes with Yes only once every item is handled; otherwise it stays open for
		' the next one.
		If drawingTypes.Count = 0 Then
			Me.DialogResult = DialogResult.Yes
		End If
	End Sub

	Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
		If CheckBox1.Checked = True Then
			Dim Num As Integer = 0
			' Same first-item loop as the Yes path, but no existing border is deleted before the
			' node is added.
			While drawingTypes.Count <> 0
				Dim FBid As Integer = 0

				If drawingTypes(Num).Level = 0 Then
					FBid = pCxDrawingManageDb.newAddDrawingBorderNode(drawingTypes(Num).ParentID, drawingTypes(Num).DrawingName, drawingTypes(Num).Keyvalue, drawingTypes(Num).FloorNum, drawingTypes(Num).GouJian, drawingTypes(Num).Level, curNodeDrawing.Text)
				ElseIf drawingTypes(Num).Level = 1 OrElse drawingTypes(Num).Level = 2 Then
					FBid = pCxDrawingManageDb.newAddDrawingBorderNode(drawingTypes(Num).ParentID, drawingTypes(Num).DrawingName, drawingTypes(Num).Keyvalue, drawingTypes(Num).FloorNum, drawingTypes(Num).GouJian, drawingTypes(Num).Level)
				End If

				drawingTypes(Num).NodeID = FBid.ToString()

				drawingTypes.Remove(drawingTypes(Num))
			End While

		Else
			For Each item As DrawingType In drawingTypes
				Dim FBid As Integer = 0

				If item.Level = 0 Then
					FBid = pCxDrawingManageDb.newAddDrawingBorderNode(item.ParentID, item.DrawingName, item.Keyvalue, item.FloorNum, item.GouJian, item.Level, curNodeDrawing.Text)
				ElseIf item.Level = 1 OrElse item.Level = 2 Then
					FBid = pCxDrawingManageDb.newAddDrawingBorderNode(item.ParentID, item.DrawingName, item.Keyvalue, item.FloorNum, item.GouJian, item.Level)
				End If

				item.NodeID = FBid.ToString()

				drawingTypes.Remove(item)
				If drawingTypes.Count <> 0 Then
					Label1.Text = "界线““" & drawingTypes(0).DrawingName & "””已存在,是否覆盖？"
				End If
				Exit For
			Next
		End If

		If drawingTypes.Count = 0 Then
			' Returns No only after the last pending item is added, matching the Yes handler's
			' closing rule.
			Me.DialogResult = DialogResult.No
		End If
	End Sub
End Class
