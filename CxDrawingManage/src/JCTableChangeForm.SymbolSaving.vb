' Writes the edited foundation table back into the drawing. Each row of GridDestView is read into
' a JCSymbol, and rows missing required values are recorded by their 1-based number. Each valid
' row becomes one of five foundation symbol classes on the independent-foundation floor. A row
' whose name and dimensions match a symbol already on that floor is held back for an overwrite
' dialog instead of being created. TableToXml maps each parsed symbol's hash code to its grid row,
' so a failed creation can still be reported by row. The other two handlers open the grid settings
' window once and append a blank row.
Imports System.Text.RegularExpressions
Imports RenraRio.DB

Partial Public Class JCTableChangeForm
    Inherits BelneVia.Command.ExcuteFormCmdBase
    Implements PickBoxChange1

    ''' <summary>
    ''' Runs in three passes: parse every row, then match or create symbols, then ask about
    ''' overwrites and report. The failed-row message joins numbers from the parse pass and the
    ''' create pass, so both must use the same 1-based numbering.
    ''' </summary>
    Private Sub SpbSaveData_Click(sender As Object, e As EventArgs) Handles SpbSaveData.Click
        ' UI refresh stays off while parsing and creating, and is switched back on only at the end
        ' of this handler.
        projDBManage.mxdraw.RefreshParam.IsRefreshUI = False
        Dim DestdyjcList As List(Of JCSymbol) = New List(Of JCSymbol)

        ' Both collections are shared fields, and they are emptied on each save so rows from an
        ' earlier click do not show up in this report.
        TableToXml.Clear()
        lisNoSuccessId.Clear()
        For i As Integer = 0 To GridDestView.RowCount - 1
            Dim lrSymbleDB As JCSymbol = New JCSymbol
            Dim isFirst As Boolean = False
            Dim isW1 As Boolean = False
            Dim isH1 As Boolean = False
            Dim isSecond As Boolean = False
            Dim isW2 As Boolean = False
            Dim isH2 As Boolean = False
            Dim isThird As Boolean = False
            Dim isW3 As Boolean = False
            Dim isH3 As Boolean = False
            ' Values are stored by column position, so column j must hold the field listed for j
            ' below. A Nothing cell is skipped and leaves that field at JCSymbol's initial value.
            ' This means the Double.MaxValue marker is set only when an elevation cell has text.
            For j As Integer = 0 To GridDestView.Columns.Count - 1
                If GridDestView.GetRowCellValue(i, GridDestView.Columns(j)) Is Nothing Then
                    Continue For
                End If
                Dim cellText As String = CType(GridDestView.GetRowCellValue(i, GridDestView.Columns(j)), String)
                If j = 0 Then
                    lrSymbleDB.Type = cellText
                ElseIf j = 1 Then
                    lrSymbleDB.Name = cellText
                ElseIf j = 2 Then
                    ' Takes the trailing number with an optional dot decimal, e.g. "标高-1.50" gives
                    ' "-1.50". If that fails, a comma decimal is tried and read with a dot, e.g.
                    ' "-1,50" or "-1，50" gives -1.5. If neither matches, Double.MaxValue marks the
                    ' elevation as not given.
                    Dim baseElevationText As String = Regex.Match(cellText, "\-?(?<![\d,，])\d+([.]\d+?)?$").Value
                    If baseElevationText <> "" Then
                        lrSymbleDB.BaseElevation = CType(baseElevationText, Double)
                    Else
                        baseElevationText = Regex.Match(cellText, "\-?\d+([，,]\d+?)?$").Value
                        If baseElevationText <> "" Then
                            lrSymbleDB.BaseElevation = CType(baseElevationText.Replace("，", ".").Replace(",", "."), Double)
                        Else
                            lrSymbleDB.BaseElevation = Double.MaxValue
                        End If
                    End If
                ElseIf j = 3 Then
                    ' Same two-pattern parsing as column 2. A Double.MaxValue result here lets the
                    ' later SetTopLevel step fall back to the base elevation.
                    Dim topElevationText As String = Regex.Match(cellText, "\-?(?<![\d,，])\d+([.]\d+?)?$").Value
                    If topElevationText <> "" Then
                        lrSymbleDB.TopElevation = CType(topElevationText, Double)
                    Else
                        topElevationText = Regex.Match(cellText, "\-?\d+([，,]\d+?)?$").Value
                        If topElevationText <> "" Then
                            lrSymbleDB.TopElevation = CType(topElevationText.Replace("，", ".").Replace(",", "."), Double)
                        Else
                            lrSymbleDB.TopElevation = Double.MaxValue
                        End If
                    End If
                ElseIf j = 4 Then
                    ' isFirst records that section text was present for SizeBd. The W/H flags of
                    ' each section are set only when a number was actually parsed.
                    lrSymbleDB.SectionSizeS1 = cellText
                    isFirst = True
                ElseIf j = 5 Then
                    ' Takes the trailing run of digits, which may contain 、，,- separators. For
                    ' example, "600" gives 600. Only the first number of the match goes to
                    ' CInt.
                    Dim variable As String = Regex.Match(cellText, "\d+([、，,-]?\d+?)*$").Value
                    If variable <> "" Then
                        lrSymbleDB.WidthA1 = CInt(Regex.Match(variable, "\d+").Value)
                        isW1 = True
                    End If
                ElseIf j = 6 Then
                    Dim variable As String = Regex.Match(cellText, "\d+([、，,-]?\d+?)*$").Value
                    If variable <> "" Then
                        lrSymbleDB.HeightB1 = CInt(Regex.Match(variable, "\d+").Value)
                        isH1 = True
                    End If
                ElseIf j = 7 Then
                    ' The thickness columns (7, 11, 15) set no flag, because SizeBd receives only
                    ' the section, width and height flags. A digit run larger than Integer makes
                    ' CInt throw.
                    Dim variable As String = Regex.Match(cellText, "\d+([、，,-]?\d+?)*$").Value
                    If variable <> "" Then
                        lrSymbleDB.ThicknessH1 = CInt(Regex.Match(variable, "\d+").Value)
                    End If
                ElseIf j = 8 Then
                    lrSymbleDB.SectionSizeS2 = cellText
                    isSecond = True
                ElseIf j = 9 Then
                    ' Same extraction as column 5. For example, "宽800、900" matches "800、900", and
                    ' only 800 is stored.
                    Dim variable As String = Regex.Match(cellText, "\d+([、，,-]?\d+?)*$").Value
                    If variable <> "" Then
                        lrSymbleDB.WidthA2 = CInt(Regex.Match(variable, "\d+").Value)
                        isW2 = True
                    End If
                ElseIf j = 10 Then
                    Dim variable As String = Regex.Match(cellText, "\d+([、，,-]?\d+?)*$").Value
                    If variable <> "" Then
                        lrSymbleDB.HeightB2 = CInt(Regex.Match(variable, "\d+").Value)
                        isH2 = True
                    End If
                ElseIf j = 11 Then
                    Dim variable As String = Regex.Match(cellText, "\d+([、，,-]?\d+?)*$").Value
                    If variable <> "" Then
                        lrSymbleDB.ThicknessH2 = CInt(Regex.Match(variable, "\d+").Value)
                    End If
                ElseIf j = 12 Then
                    lrSymbleDB.SectionSizeS3 = cellText
                    isThird = True
                ElseIf j = 13 Then
                    Dim variable As String = Regex.Match(cellText, "\d+([、，,-]?\d+?)*$").Value
                    If variable <> "" Then
                        lrSymbleDB.WidthA3 = CInt(Regex.Match(variable, "\d+").Value)
                        isW3 = True
                    End If
                ElseIf j = 14 Then
                    Dim variable As String = Regex.Match(cellText, "\d+([、，,-]?\d+?)*$").Value
                    If variable <> "" Then
                        lrSymbleDB.HeightB3 = CInt(Regex.Match(variable, "\d+").Value)
                        isH3 = True
                    End If
                ElseIf j = 15 Then
                    Dim variable As String = Regex.Match(cellText, "\d+([、，,-]?\d+?)*$").Value
                    If variable <> "" Then
                        lrSymbleDB.ThicknessH3 = CInt(Regex.Match(variable, "\d+").Value)
                    End If
                ElseIf j = 16 Then
                    lrSymbleDB.hxdj = cellText
                ElseIf j = 17 Then
                    lrSymbleDB.zxdj = cellText
                ElseIf j = 18 Then
                    lrSymbleDB.jdhxmj = cellText
                ElseIf j = 19 Then
                    lrSymbleDB.jdzxmj = cellText
                End If
            Next

            ' SizeBd is called once for each of the three sections with that section's flags and
            ' values. The validation below reads WidthA1 and HeightB1 only after these calls.
            TableCurrency.SizeBd(isFirst, isW1, isH1, lrSymbleDB.SectionSizeS1, lrSymbleDB.WidthA1, lrSymbleDB.HeightB1)

            TableCurrency.SizeBd(isSecond, isW2, isH2, lrSymbleDB.SectionSizeS2, lrSymbleDB.WidthA2, lrSymbleDB.HeightB2)


            TableCurrency.SizeBd(isThird, isW3, isH3, lrSymbleDB.SectionSizeS3, lrSymbleDB.WidthA3, lrSymbleDB.HeightB3)


            ' A row is rejected if its name is blank or its first width or height is 0. For
            ' example, grid row i = 2 is reported as row 3. Rejected rows are never created and
            ' are not counted.
            If lrSymbleDB.Name Is Nothing Or lrSymbleDB.Name = "" Or lrSymbleDB.WidthA1 = 0 Or lrSymbleDB.HeightB1 = 0 Then
                lisNoSuccessId.Add(i + 1)
            Else
                ' The key is the symbol's hash code and the value is the 0-based row, so a later
                ' creation failure can turn it back into row + 1.
                TableToXml.Add(lrSymbleDB.GetHashCode(),i)
                DestdyjcList.Add(lrSymbleDB)
            End If
        Next
        Dim destLayerMan As RenraRio.LayerManager = New RenraRio.LayerManager(projDBManage.DrawingCadObj)
        Dim changeNum As Integer = 0
        ' These are the foundation symbols already on the independent-foundation floor. If this is
        ' Nothing, no row can match an existing symbol and every row goes straight to creation.
        Dim dldyjcList = projDBManage.mxdraw.GetXSymbleOfType(DrawingToolName.IndependentFoundation, destLayerMan.GetIndependentFoundationFloor())
        Dim DreamlandList = New List(Of JCSymbol)
        ' Rows are handled by their Type text. A Type that matches none of the five branches is
        ' skipped silently: it is neither counted nor listed as failed.
        For Each drelem In DestdyjcList
            ' This type is matched against XSymbleIFFirst on the name and the first section only.
            If drelem.Type = "案例" Then
                Dim isdyjc As Boolean = False
                If dldyjcList IsNot Nothing Then
                    For Each vx In dldyjcList
                        If TypeOf vx Is RenraRio.XDbSymble.XSymbleIFFirst Then
                            Dim jc As RenraRio.XDbSymble.XSymbleIFFirst = CType(vx, RenraRio.XDbSymble.XSymbleIFFirst)
                            ' Only the name, A, B and H values are compared. A row that differs
                            ' from an existing symbol only in elevation or in the four text fields
                            ' still counts as existing and goes to the overwrite list.
                            If drelem.Name = jc.Name AndAlso
                                drelem.WidthA1 = jc.A1 AndAlso drelem.HeightB1 = jc.B1 AndAlso
                                drelem.ThicknessH1 = jc.H1 Then
                                DreamlandList.Add(drelem)
                                isdyjc = True
                                Exit For
                            End If
                        End If
                    Next
                End If
                If isdyjc Then
                    Continue For
                End If

                ' The final False argument is passed the same way for all five types.
                Dim newdyjc1 As RenraRio.XDbSymble.XSymbleIFFirst = projDBManage.mxdraw.CreateXSymbleIFFirst(
                    drelem.Name, destLayerMan.GetIndependentFoundationFloor(),
                    drelem.WidthA1, drelem.HeightB1,
                    drelem.ThicknessH1, False)
                ' A Nothing result counts as a failure. The row number is recovered through
                ' TableToXml, and the row adds nothing to changeNum.
                If newdyjc1 Is Nothing Then
                    If TableToXml.ContainsKey(drelem.GetHashCode())
                        Dim row = TableToXml.Item(drelem.GetHashCode())+1
                        lisNoSuccessId.Add(row)
                    End If
                    Continue For
                End If
                If dldyjcList IsNot Nothing Then
                    ' Adding the new symbol to the list means a later row in this same save with
                    ' identical name and sizes is sent to the overwrite list instead of creating a
                    ' second symbol.
                    dldyjcList.Add(newdyjc1)
                End If
                ' Top elevation takes priority, and the base elevation is used only when no top
                ' was parsed. For example, top 2.0 with base -1.5 calls SetTopLevel(True, 2.0). If
                ' neither was parsed, the level is left unchanged.
                If drelem.TopElevation<>Double.MaxValue Then
                    newdyjc1.SetTopLevel(True, drelem.TopElevation)
                Elseif drelem.BaseElevation<>Double.MaxValue
                    newdyjc1.SetTopLevel(False, drelem.BaseElevation)
                End If
                newdyjc1.zxdj = drelem.zxdj
                newdyjc1.hxdj = drelem.hxdj
                newdyjc1.jdhxmj = drelem.jdhxmj
                newdyjc1.jdzxmj = drelem.jdzxmj
                changeNum = changeNum + 1
            ElseIf drelem.Type = "条形基础" Then
                Dim isdyjc As Boolean = False
            If dldyjcList IsNot Nothing Then
                For Each vx In dldyjcList
                    If TypeOf vx Is RenraRio.XDbSymble.XSymbleIFSecond Then
                        Dim jc As RenraRio.XDbSymble.XSymbleIFSecond = CType(vx, RenraRio.XDbSymble.XSymbleIFSecond)
                        If drelem.Name = jc.Name AndAlso
                            drelem.WidthA1 = jc.A1 AndAlso drelem.HeightB1 = jc.B1 AndAlso
                            drelem.ThicknessH1 = jc.H1 AndAlso drelem.WidthA2 = jc.A2 AndAlso
                            drelem.HeightB2 = jc.B2 AndAlso
                            drelem.ThicknessH2 = jc.H2 Then
                            DreamlandList.Add(drelem)
                            isdyjc = True
                            Exit For
                        End If
                    End If
                Next
            End If
                If isdyjc Then
                    Continue For
                End If

                ' Like the other four types, this symbol is placed on the independent-foundation
                ' floor.
                Dim newdyjc1 As RenraRio.XDbSymble.XSymbleIFSecond = projDBManage.mxdraw.CreateXSymbleIFSecond(
                    drelem.Name, destLayerMan.GetIndependentFoundationFloor(),
                    drelem.WidthA1, drelem.HeightB1,
                    drelem.ThicknessH1, drelem.WidthA2, drelem.HeightB2, drelem.ThicknessH2, False)
                If newdyjc1 Is Nothing Then
                    If TableToXml.ContainsKey(drelem.GetHashCode())
                        Dim row = TableToXml.Item(drelem.GetHashCode())+1
                        lisNoSuccessId.Add(row)
                    End If
                    Continue For
                End If
                If dldyjcList IsNot Nothing Then
                    dldyjcList.Add(newdyjc1)
                End If
                If drelem.TopElevation<>Double.MaxValue Then
                    newdyjc1.SetTopLevel(True, drelem.TopElevation)
                Elseif drelem.BaseElevation<>Double.MaxValue
                    newdyjc1.SetTopLevel(False, drelem.BaseElevation)
                End If
                newdyjc1.zxdj = drelem.zxdj
                newdyjc1.hxdj = drelem.hxdj
                newdyjc1.jdhxmj = drelem.jdhxmj
                newdyjc1.jdzxmj = drelem.jdzxmj
                changeNum = changeNum + 1
            ElseIf drelem.Type = "坡形杯口" Then
                Dim isdyjc As Boolean = False
            If dldyjcList IsNot Nothing Then
                For Each vx In dldyjcList
                    If TypeOf vx Is RenraRio.XDbSymble.XSymbleIFSlope Then
                        Dim jc As RenraRio.XDbSymble.XSymbleIFSlope = CType(vx, RenraRio.XDbSymble.XSymbleIFSlope)
                        If drelem.Name = jc.Name AndAlso
                            drelem.WidthA1 = jc.A1 AndAlso drelem.HeightB1 = jc.B1 AndAlso
                            drelem.ThicknessH1 = jc.H1 AndAlso drelem.WidthA2 = jc.A2 AndAlso
                            drelem.HeightB2 = jc.B2 AndAlso
                            drelem.ThicknessH2 = jc.H2 Then
                            DreamlandList.Add(drelem)
                            isdyjc = True
                            Exit For
                        End If
                    End If
                Next
            End If
                If isdyjc Then
                    Continue For
                End If

                Dim newdyjc1 As RenraRio.XDbSymble.XSymbleIFSlope = projDBManage.mxdraw.CreateXSymbleIFSlope(
                    drelem.Name, destLayerMan.GetIndependentFoundationFloor(),
                    drelem.WidthA1, drelem.HeightB1,
                    drelem.ThicknessH1, drelem.WidthA2, drelem.HeightB2, drelem.ThicknessH2, False)
                If newdyjc1 Is Nothing Then
                    If TableToXml.ContainsKey(drelem.GetHashCode())
                        Dim row = TableToXml.Item(drelem.GetHashCode())+1
                        lisNoSuccessId.Add(row)
                    End If
                    Continue For
                End If
                If dldyjcList IsNot Nothing Then
                    dldyjcList.Add(newdyjc1)
                End If
                If drelem.TopElevation<>Double.MaxValue Then
                    newdyjc1.SetTopLevel(True, drelem.TopElevation)
                Elseif drelem.BaseElevation<>Double.MaxValue
                    newdyjc1.SetTopLevel(False, drelem.BaseElevation)
                End If
                newdyjc1.zxdj = drelem.zxdj
                newdyjc1.hxdj = drelem.hxdj
                newdyjc1.jdhxmj = drelem.jdhxmj
                newdyjc1.jdzxmj = drelem.jdzxmj
                changeNum = changeNum + 1
            ElseIf drelem.Type = "倒锥形杯口" Then
                Dim isdyjc As Boolean = False
            If dldyjcList IsNot Nothing Then
                For Each vx In dldyjcList
                    If TypeOf vx Is RenraRio.XDbSymble.XSymbleIFInvertedPrism Then
                        Dim jc As RenraRio.XDbSymble.XSymbleIFInvertedPrism = CType(vx, RenraRio.XDbSymble.XSymbleIFInvertedPrism)
                        If drelem.Name = jc.Name AndAlso
                            drelem.WidthA1 = jc.A1 AndAlso drelem.HeightB1 = jc.B1 AndAlso
                            drelem.ThicknessH1 = jc.H1 AndAlso drelem.WidthA2 = jc.A2 AndAlso
                            drelem.HeightB2 = jc.B2 AndAlso
                            drelem.ThicknessH2 = jc.H2 Then
                            DreamlandList.Add(drelem)
                            isdyjc = True
                            Exit For
                        End If
                    End If
                Next
            End If
                If isdyjc Then
                    Continue For
                End If

                Dim newdyjc1 As RenraRio.XDbSymble.XSymbleIFInvertedPrism =
                    projDBManage.mxdraw.CreateXSymbleIFInvertedPrism(
                    drelem.Name, destLayerMan.GetIndependentFoundationFloor(),
                    drelem.WidthA1, drelem.HeightB1,
                    drelem.ThicknessH1, drelem.WidthA2, drelem.HeightB2, drelem.ThicknessH2, False)
                If newdyjc1 Is Nothing Then
                    If TableToXml.ContainsKey(drelem.GetHashCode())
                        Dim row = TableToXml.Item(drelem.GetHashCode())+1
                        lisNoSuccessId.Add(row)
                    End If
                    Continue For
                End If
                If dldyjcList IsNot Nothing Then
                    dldyjcList.Add(newdyjc1)
                End If
                If drelem.TopElevation<>Double.MaxValue Then
                    newdyjc1.SetTopLevel(True, drelem.TopElevation)
                Elseif drelem.BaseElevation<>Double.MaxValue
                    newdyjc1.SetTopLevel(False, drelem.BaseElevation)
                End If
                newdyjc1.zxdj = drelem.zxdj
                newdyjc1.hxdj = drelem.hxdj
                newdyjc1.jdhxmj = drelem.jdhxmj
                newdyjc1.jdzxmj = drelem.jdzxmj
                changeNum = changeNum + 1
            ElseIf drelem.Type = "截锥形杯口" Then
                Dim isdyjc As Boolean = False
            If dldyjcList IsNot Nothing Then
                For Each vx In dldyjcList
                    If TypeOf vx Is RenraRio.XDbSymble.XSymbleIFThired Then
                        Dim jc As RenraRio.XDbSymble.XSymbleIFThired = CType(vx, RenraRio.XDbSymble.XSymbleIFThired)
                        If drelem.Name = jc.Name AndAlso
                            drelem.WidthA1 = jc.A1 AndAlso drelem.HeightB1 = jc.B1 AndAlso
                            drelem.ThicknessH1 = jc.H1 AndAlso drelem.WidthA2 = jc.A2 AndAlso
                            drelem.HeightB2 = jc.B2 AndAlso
                            drelem.ThicknessH2 = jc.H2 AndAlso drelem.WidthA3 = jc.A3 AndAlso drelem.HeightB3 = jc.B3 AndAlso
                            drelem.ThicknessH3 = jc.H3 Then
                            DreamlandList.Add(drelem)
                            isdyjc = True
                            Exit For
                        End If
                    End If
                Next
            End If
                If isdyjc Then
                    Continue For
                End If

                Dim newdyjc1 As RenraRio.XDbSymble.XSymbleIFThired = projDBManage.mxdraw.CreateXSymbleIFThired(
                    drelem.Name, destLayerMan.GetIndependentFoundationFloor(),
                    drelem.WidthA1,
                    drelem.HeightB1, drelem.ThicknessH1, drelem.WidthA2,
                    drelem.HeightB2, drelem.ThicknessH2,
                    drelem.WidthA3, drelem.HeightB3, drelem.ThicknessH3, False)
                If newdyjc1 Is Nothing Then
                    If TableToXml.ContainsKey(drelem.GetHashCode())
                        Dim row = TableToXml.Item(drelem.GetHashCode())+1
                        lisNoSuccessId.Add(row)
                    End If
                    Continue For
                End If
                If dldyjcList IsNot Nothing Then
                    dldyjcList.Add(newdyjc1)
                End If
                If drelem.TopElevation<>Double.MaxValue Then
                    newdyjc1.SetTopLevel(True, drelem.TopElevation)
                Elseif drelem.BaseElevation<>Double.MaxValue
                    newdyjc1.SetTopLevel(False, drelem.BaseElevation)
                End If
                newdyjc1.zxdj = drelem.zxdj
                newdyjc1.hxdj = drelem.hxdj
                newdyjc1.jdhxmj = drelem.jdhxmj
                newdyjc1.jdzxmj = drelem.jdzxmj
                changeNum = changeNum + 1
            End If
        Next
        Dim diffdyjc As Integer = 0
        ' This step runs only when some rows matched existing symbols. A single dialog instance is
        ' reused for every prompt.
        If DreamlandList.Count > 0 Then
            Dim coverP = New TableCoverProgress
            ' The loop ends only on Cancel or once DreamlandList is empty. Nothing here removes
            ' items from it, so the loop only moves forward if coverP changes the list passed to
            ' InitDLJC.
            Do While DreamlandList.Count > 0
                ' The prompt names only the first pending item, so the dialog is expected to work
                ' through the list from its front.
                coverP.Label1.Text = "发现已存在的"&DreamlandList.Item(0).Name & "是否要覆盖"
                coverP.InitDLJC(DreamlandList, DrawingToolName.IndependentFoundation, destLayerMan.GetIndependentFoundationFloor())
                If coverP.ShowDialog() = DialogResult.Cancel Then
                    Exit Do
                End If
            Loop
            ' The dialog's count is added to the total of changed rows. After a Cancel, it holds
            ' whatever was overwritten before the Cancel.
            diffdyjc = coverP.temLisCount
            coverP.Close()
            coverP.Dispose()
        End If
        ' Results are reported only when Save returns True. If the save fails, no message is
        ' shown, but the refresh and event steps below still run.
        If projDBManage.Save() Then
            If lisNoSuccessId IsNot Nothing AndAlso lisNoSuccessId.Count <> 0 Then
                Dim failedRows = ""
                Dim num = New TableCurrency.SortRowNum
                ' Row numbers are sorted with SortRowNum because parse failures and creation
                ' failures were appended in separate passes.
                lisNoSuccessId.Sort(num)
                For Each vNum In lisNoSuccessId
                    ' Each number is prefixed with "、" and followed by "行". For example, rows 5
                    ' and 2 sort to 2, 5 and build "、2行、5行".
                    failedRows = failedRows & "、"&vNum & "行"
                Next
                ' Mid is 1-based, so starting at 2 drops the leading "、", giving "2行、5行".
                failedRows = Mid(failedRows, 2)

                MsgBox("成功修改" & changeNum+diffdyjc & "行" & "，第" & failedRows & "没有成功!", MsgBoxStyle.OkOnly, "提示")
            Else
                ' When nothing failed and nothing changed, no message is shown at all.
                If  changeNum + diffdyjc <> 0
                    MsgBox("成功修改" & changeNum+diffdyjc &"行" & "，所有行都成功!", MsgBoxStyle.OkOnly, "提示")
                End If
            End If
        End If
        projDBManage.mxdraw.RefreshParam.IsRefreshUI = True
        ' AddXSymbleEnd is raised once for the whole batch, with Nothing arguments, after refresh
        ' is turned back on.
        projDBManage.mxdraw.RaiseAddXSymbleEnd(Me, New RenraRio.CxEvent.AddXSymbleEndArgs(Nothing, Nothing))
        GridDestView.RefreshData()
        projUiManage.GuidanceTool.SetInfo("保存修改")
    End Sub

    Private Sub SpbGridSet_Click(sender As Object, e As EventArgs) Handles SpbGridSet.Click
        ' The shared IsOpentJc flag keeps a second settings window from opening. It is set before
        ' ShowFrom and is not cleared in this handler.
        If TableSet.IsOpentJc Then
            Return
        End If
        Dim ss As TableSet = New TableSet
        TableSet.IsOpentJc = True
        ' The grid, this form and the value 1 are passed to the settings window.
        ss.ShowFrom(GridDestView, Me, 1)
    End Sub

    Private Sub SpbAddGrddestRow_Click(sender As Object, e As EventArgs) Handles SpbAddGrddestRow.Click
        Dim item = New JCData
        item.Visible = True
        ' Each click takes a value one lower than the last, so rows added in this session never
        ' share an ID with each other.
        addID = addID - 1
        item.ID = addID
        LisJCData.Add(item)
        Loadgrddest()

        ' Focus moves to the last grid row. This lands on the new item when Loadgrddest lists
        ' LisJCData in order.
        Me.GridDestView.FocusedRowHandle = Me.GridDestView.RowCount - 1
    End Sub
End Class
