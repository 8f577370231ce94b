Imports System.Windows.Forms
Imports AlvoRa

' The table pickers of the main window: a table drawn in the drawing control is picked with the
' button, read into the table window on the program's shipped key words (SysData.pre) and saved.
Public Class TableTests

    ''' <summary>Draws rows of texts in cells of lines, 1000 wide and 400 high, from (0, 0) down.</summary>
    Private Shared Sub DrawTable(cad As AxMxDrawXLib.AxMxDrawX, rows As String()())
        Dim cols = rows(0).Length
        For r = 0 To rows.Length
            For c = 0 To cols
                If c < cols Then cad.DrawLine(1000 * c, -400 * r, 1000 * (c + 1), -400 * r)
                If r < rows.Length Then cad.DrawLine(1000 * c, -400 * r, 1000 * c, -400 * (r + 1))
            Next
        Next
        For r = 0 To rows.Length - 1
            For c = 0 To cols - 1
                cad.DrawText(1000 * c + 500, -400 * r - 200, rows(r)(c), 150, 0,
                             MxDrawXLib.MCAD_McHorizontalAlignment.mcHorizontalAlignmentCenter,
                             MxDrawXLib.MCAD_McVerticalAlignment.mcVerticalAlignmentMiddle)
            Next
        Next
    End Sub

    ''' <summary>Runs click while a timer of the window's thread closes each message box it opens.</summary>
    Private Shared Sub CloseMessages(click As Action)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                        f.BeginInvoke(New Action(AddressOf f.Close))
                    Next
                End Sub
            timer.Start()
            click()
        End Using
    End Sub

    <Fact>
    Public Sub BeamTableButton_ReadsTheTable_AndSavesItsBeams()
        Dim frm = MainWindowTests.OpenMainWindow()
        Try
            DrawTable(m_App.DrawingCadObj, {
                New String() {"梁号", "截面", "箍筋", "上部纵筋"},
                New String() {"KL1(2)", "300x600", "Φ8@100/200", "2Φ25"},
                New String() {"KL2", "250x500", "Φ8@200(4)", "3Φ22"}})
            ' A box around the table, then Enter ends the pick.
            m_App.DrawingCadObj.SendStringToExecute("-100,100" & vbLf & "4100,-1300" & vbLf & vbLf)

            CloseMessages(AddressOf frm.BtnPickTableBeam.PerformClick)
            Dim table = Application.OpenForms.OfType(Of CxDrawingManage.BeamTableChangeForm)().Single()
            Assert.Equal(2, table.GridDestView.RowCount)
            ' Floor 1 typed into each row's floor cell.
            table.GridDestView.FocusedColumn = table.FloorNum
            For i = 0 To 1
                table.GridDestView.FocusedRowHandle = i
                table.GridDestView.SetRowCellValue(i, table.FloorNum, "1层")
            Next
            CloseMessages(AddressOf table.SpbSaveData.PerformClick)

            Dim beams = m_App.DbM.MxDraw.GetXSymbleOfType(BelneVia.ComponentNameType.BeamType, 1).Cast(Of RenraRio.XDbSymble.XSymbleBeam)()
            Assert.Equal({"KL1(2) 300x600 Φ8@100/200(2) 2Φ25", "KL2 250x500 Φ8@200(4) 3Φ22"},
                         beams.Select(Function(b) $"{b.Name} {b.Width}x{b.Height} {b.Hooppj} {b.JzUp}").ToArray())
        Finally
            BelneVia.Command.ExcuteCmdManager.CloseEndExcute()
            frm.Dispose()
        End Try
    End Sub

End Class
