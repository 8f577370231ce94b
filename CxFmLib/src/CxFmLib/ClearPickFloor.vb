' Written for 008: the command behind the component list's "选中楼层删除" (delete on chosen floors),
' which ComponentList starts and no file held.
Imports AxMxDrawXLib

Namespace CxFmLib
    ''' <summary>Asks for floors, then deletes the active component type's components on them.</summary>
    Public Class ClearPickFloor
        Inherits BelneVia.Command.ExcuteSingleFuctionBase

        Protected Overrides Function Executing(pCadObj As AxMxDrawX, ParamArray inargs() As Object) As Boolean
            Dim type As String = m_UiM.ActivityType
            Dim floors As List(Of RenraRio.FloorLevel) = m_DbM.FloorManager.DisPlayFloorList
            Dim chosen As List(Of Integer) = AskFloors(floors)
            If chosen.Count = 0 Then Return False
            m_DbM.MxDraw.ClearByComponentTypeAndFloorId(New List(Of String) From {type}, chosen)
            m_DbM.CptCadObj.UpdateDisplay()
            Return True
        End Function

        Public Overrides Function GetName() As String
            Return "选中楼层删除"
        End Function

        ''' <summary>The ids of the floors ticked in a list of all floors; none on cancel.</summary>
        Private Shared Function AskFloors(floors As List(Of RenraRio.FloorLevel)) As List(Of Integer)
            Dim result As New List(Of Integer)
            Using frm As New Form With {.Text = "选中楼层删除", .StartPosition = FormStartPosition.CenterParent, .Size = New Size(260, 360),
                                        .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False, .MaximizeBox = False}
                Dim list As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
                For Each f In floors
                    list.Items.Add(f.FullName, False)
                Next
                Dim ok As New Button With {.Text = "确定", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                frm.Controls.Add(list)
                frm.Controls.Add(ok)
                frm.AcceptButton = ok
                If frm.ShowDialog(m_UiM.MainForm) <> DialogResult.OK Then Return result
                For Each i As Integer In list.CheckedIndices
                    result.Add(floors(i).FloorId)
                Next
            End Using
            Return result
        End Function
    End Class
End Namespace
