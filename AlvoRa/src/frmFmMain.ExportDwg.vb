' Exports selected drawing borders to separate DWG files from a ribbon command. CommandRunning
' gets borders from ExportDwgSelectFrm, drops duplicate IDs, asks for a target folder through
' GetShowDialogPath, and builds an export folder named after the current drawing. When that folder
' already exists, NewDirectory picks a numbered alternative. For each border and each of its
' component types, the entities inside the border rectangle are written with SavePartToDwg into a
' per-component subfolder, using a name from GetDwgName, and each written file is passed to a
' CxDrawingManage.Form1. NewDirectory returns its result only through the tempPath field, so it
' must run before that field is read.
Imports System.IO
Imports CxDrawingManage
Imports RenraRio
Imports RenraRio.DB
Imports BelneVia
Imports DevControlEx
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxGraphic
Imports MxDrawXLib
Imports CxFmLib
Imports NetExtension

Partial Public Class frmFmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm
#Region "总装图导图"


    Partial Public Class ExportDwg
        Inherits BelneVia.Command.ExcuteSingleCmdBase

        ''' <summary>
        ''' Runs the whole export. It returns silently when nothing is selected or the folder dialog
        ''' is cancelled, and errors raised inside the Try are reported through CxExceptionUtil.
        ''' </summary>
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            Dim selectFrm As New ExportDwgSelectFrm

            ' ShowDialog blocks until the selection form closes, so listExportBorder is read only
            ' after the user has finished choosing.
            selectFrm.ShowDialog()
            Dim exportBorderList = selectFrm.listExportBorder


            If exportBorderList.Count = 0 Then
                Return
            End If

            Dim borderlistNew As New List(Of Border)

            ' Keeps only the first border of each ID, in selection order, by scanning the kept
            ' list. For example, IDs 3, 5, 3 give borders 3 and 5, so each border is exported
            ' once.
            For Each oldBorder In exportBorderList
                Dim isHave = False
                For Each newBorder In borderlistNew
                    If newBorder.ID = oldBorder.ID Then
                        isHave = True
                        Exit For
                    End If
                Next

                If isHave = False Then
                    borderlistNew.Add(oldBorder)
                End If
            Next

            m_App.UiM.GuidanceTool.SetInfo(MxCad.MxFunLang.FmFuncLs(40986))

            ' Cancelling here ends the command before the progress window opens, so nothing has to
            ' be closed.
            Dim savepath = GetShowDialogPath()
            If savepath Is Nothing Then
                Return
            End If
            SingleProgress.Start(m_App.UiM.MainForm)
            Try
                savepath = savepath + MxCad.MxFunLang.FmFuncLs(68) + m_App.UiM.ActivityDwgNode.GetCurrentDrawingName + MxCad.MxFunLang.FmFuncLs(41026)
                ' If the export folder is missing, it is created under its plain name. Otherwise
                ' NewDirectory creates a numbered sibling and leaves it in tempPath, which then
                ' replaces savepath.
                If Directory.Exists(savepath + MxCad.MxFunLang.FmFuncLs(68)) = False Then
                    Directory.CreateDirectory(savepath)
                Else
                    NewDirectory(1, savepath)
                    savepath = tempPath
                End If

                ' Component folder names are appended directly after this text, so it is added
                ' once here rather than per component.
                savepath = savepath + MxCad.MxFunLang.FmFuncLs(68)

                ' The first call already reports one border's share, and each pass adds another
                ' share. With 4 borders, the values sent are 25, 50, 75 and 100.
                Dim progressValue As Double = 100 / borderlistNew.Count
                Dim treeNode = m_FrmMain.FrmFmMainUser.pDrawingInfoControl.pDrawingManage.tvwDrawingList.SelectedNode
                Dim destForm As New CxDrawingManage.Form1

                For Each border In borderlistNew
                    SingleProgress.SetProgress(MxCad.MxFunLang.FmFuncLs(41038) + border.Name, progressValue)
                    progressValue += (100 / borderlistNew.Count)

                    ' Each component type gets its own subfolder, and the same border rectangle is
                    ' exported again into each of them.
                    For Each compo In border.ComponentTypes
                        Dim savepath2 = savepath + compo + MxCad.MxFunLang.FmFuncLs(68)  '资源替换

                        If Directory.Exists(savepath2) = False Then
                            Directory.CreateDirectory(savepath2)
                        End If

                        Dim drawingName = (DirectCast(border.Parent, Drawing)).Name
                        Dim drawingId = (DirectCast(border.Parent, Drawing)).ID

                        '修复前一DWG缓存问题
                        DbUpdateUtil.UpdateDrawingManager(drawingName)

                        ' The border drawing's layers are made visible only when the border
                        ' belongs to a drawing other than the active one.
                        If drawingId <> m_App.UiM.ActivityDwgNode.GetCurrentDrawingId Then
                            LayerManager.SetLayerVisibleById(m_App.DrawingCadObj, drawingId)
                        End If

                        m_App.DrawingCadObj.MakeCurrentOcx()
                        Dim pPointMin As MxDrawPoint = New MxDrawPointClass
                        Dim pPointMax As MxDrawPoint = New MxDrawPointClass
                        pPointMin.x = border.XMin
                        pPointMin.y = border.YMin
                        pPointMax.x = border.XMax
                        pPointMax.y = border.YMax

                        ' Collects the entities inside the border's XMin/YMin to XMax/YMax
                        ' rectangle. Nothing below runs for an empty or missing result.
                        Dim entityArray As MxDrawEntity() = MxGraphic.GraphicFilter.GetEntityByRect(pPointMin, pPointMax, "", Nothing)
                        If entityArray IsNot Nothing Then
                            If entityArray.Count > 0 Then
                                Dim listEnti As New List(Of MxDrawEntity)
                                ' In this first pass, entities on layers whose name contains the
                                ' FmFuncLs(41054) text are ignored, and each block reference is
                                ' exploded. The pieces go into listEnti so they can be erased
                                ' after saving.
                                For Each item As MxDrawEntity In entityArray
                                    If item.Layer.Contains(MxCad.MxFunLang.FmFuncLs(41054)) Then
                                        Continue For
                                    End If


                                    If TypeOf item Is MxDrawBlockReference Then
                                        Dim res As MxDrawResbuf = DirectCast(item, MxDrawBlockReference).Explode
                                        For i As Integer = 0 To res.Count - 1
                                            Dim entity = res.AtObject(i)
                                            listEnti.Add(entity)

                                        Next
                                    End If
                                Next
                                ' The rectangle is queried again after the explosions, so the
                                ' saved list is built from what it now holds. Block references and
                                ' the excluded layer are skipped, leaving only plain entities.
                                entityArray = MxGraphic.GraphicFilter.GetEntityByRect(pPointMin, pPointMax, "", Nothing)


                                Dim listEnti2 As New List(Of MxDrawEntity)
                                For Each item As MxDrawEntity In entityArray
                                    If item.Layer.Contains(MxCad.MxFunLang.FmFuncLs(41054)) Then
                                        Continue For
                                    End If

                                    If TypeOf item Is MxDrawBlockReference Then
                                        Continue For
                                    End If

                                    listEnti2.Add(item)

                                Next

                                Dim newName = GetDwgName(border)
                                Dim savepath3 = savepath2 + newName

                                ' pPointMin is passed as the base point of the saved part. Only
                                ' when saving succeeds are the file's rectangle and path handed to
                                ' destForm.
                                Dim isOk = MxGraphic.GraphicFilter.SavePartToDwg(m_App.DrawingCadObj, listEnti2, savepath3, pPointMin)
                                If isOk = True Then
                                    destForm.SetDwg(New Tuple(Of Double, Double, Double, Double, String)(pPointMin.x, pPointMin.y, pPointMax.x, pPointMax.y, savepath3))
                                End If

                                '还原
                                For Each item As MxDrawEntity In listEnti
                                    ' A failure to erase one piece is ignored, so the remaining
                                    ' pieces are still removed and the export continues.
                                    Try
                                        item.Erase()
                                    Catch ex As Exception

                                    End Try

                                Next
                            End If
                        End If

                    Next

                Next
                ' Reached only after every border has been processed. The message shows the border
                ' count and the elapsed time taken from SingleProgress.
                destForm.Close()
                SingleProgress.Close()
                MsgBox(MxCad.MxFunLang.FmFuncLs(41094) _
                 + CStr(borderlistNew.Count) _
                 + MxCad.MxFunLang.FmFuncLs(41106) _
                 + SingleProgress.GetNumTime() _
                 + MxCad.MxFunLang.FmFuncLs(41128), , MxCad.MxFunLang.FmFuncLs(60))
            Catch ex As Exception
                ' The progress window is closed before the error is reported, so it does not stay
                ' on screen over the error.
                SingleProgress.Close()
                CxExceptionUtil.CatchException(ex, True)
            Finally
                ' The display is refreshed whether the export succeeded or failed, after layer
                ' changes and erased pieces.
                m_App.DrawingCadObj.UpdateDisplay()
            End Try
        End Sub

        Public Overrides Function GetName() As String
            ' Returns the command's display name from the FmFuncLs text table.
            Return MxCad.MxFunLang.FmFuncLs(21794)
        End Function

        ''' <summary>
        ''' The project source folder is created only so the dialog can open there. It is deleted
        ''' again, while still empty, if the user cancels or picks another folder. Returns Nothing on
        ''' cancel.
        ''' </summary>
        Private Function GetShowDialogPath() As String

            Dim dialog = New FolderBrowserDialog
            Dim savepath = m_App.DbM.ProjectSrcPath
            Dim isCreate As Boolean = False
            If Directory.Exists(savepath) = False Then
                Directory.CreateDirectory(savepath)
                isCreate = True
            End If
            dialog.SelectedPath = savepath

            ' If the user picks the project source folder itself, that folder is returned and kept
            ' even when it was just created.
            If dialog.ShowDialog() = DialogResult.OK Then
                Dim path As String = dialog.SelectedPath
                If isCreate = True AndAlso path <> savepath AndAlso Directory.GetFileSystemEntries(savepath).Length = 0 Then
                    Directory.Delete(savepath)
                End If
                Return path
            Else
                If isCreate = True AndAlso Directory.GetFileSystemEntries(savepath).Length = 0 Then
                    Directory.Delete(savepath)
                End If
                Return Nothing
            End If

        End Function

        '添加目录归整
        Public Sub NewDirectory(ByVal i As Integer, ByVal path As String)
            ' Tries numbers from i upward, with one recursive call per taken number, until a free
            ' name is found. For example, with i = 1 and the checked names for 1 and 2 present,
            ' the folder for 3 is created. The result is stored in tempPath instead of being
            ' returned.
            If Not Directory.Exists(path & MxCad.MxFunLang.FmFuncLs(41168) & CStr(i) & MxCad.MxFunLang.FmFuncLs(41174)) Then
                Directory.CreateDirectory(path & MxCad.MxFunLang.FmFuncLs(41168) & CStr(i) & MxCad.MxFunLang.FmFuncLs(41182))
                tempPath = path & MxCad.MxFunLang.FmFuncLs(41168) & CStr(i) & MxCad.MxFunLang.FmFuncLs(41182)
            Else
                NewDirectory(i + 1, path)
            End If
        End Sub

        ''' <summary>
        ''' Shared, so the name depends only on the border. It takes the border's name plus a
        ''' suffix, replaces one substring, and filters the result through
        ''' RegexClass.FilterFileNameChar for use as a file name.
        ''' </summary>
        Public Shared Function GetDwgName(pBorder As Border) As String
            Dim str = pBorder.Name + MxCad.MxFunLang.FmFuncLs(41188) '新加图框时自动加后缀，用于区分其他图纸资料
            str = str.Replace(MxCad.MxFunLang.FmFuncLs(41200), MxCad.MxFunLang.FmFuncLs(41206))
            Return RegexClass.FilterFileNameChar(str)
        End Function

    End Class

#End Region
End Class
