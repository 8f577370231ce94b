' Prepares a project for loading according to the FileOperateResult passed in when the manager is
' built. ReadData rebuilds the working folder from scratch, then unpacks the archive and reads
' Project.xml or the project data, or tells the user the file cannot be read. Two private routines
' migrate drawing data. They import numbered drawing files, taken from the folder or from
' FileManager's streams, into a copy of the system drawing opened in a hidden form. They then
' write the saved drawing and the configuration files back through FileManager, but only after the
' user agrees to a prompt.
Imports System.IO
Imports System.IO.Compression
Imports RaldaZa.NetExtension

Public Class VersionManager

    Dim DbM As DbManager
    Dim Result As FileOperateResult
    Public Sub New(dbmgr As DbManager, fileResult As FileOperateResult)
        DbM = dbmgr
        Result = fileResult
    End Sub

    ''' <summary>
    ''' 读取旧版本工程信息 
    ''' </summary>
    ''' <returns></returns>
    Public Function ReadData() As Boolean
        ' The folder is deleted with all its contents and recreated before any branch runs,
        ' because ExtractToDirectory fails when a file it would write already exists. Even the
        ' branches that only show a message therefore leave an empty folder behind.
        Dim mFileDir = DbM.GetCurrentProjectDirectory
        If Directory.Exists(mFileDir) Then
            Directory.Delete(mFileDir, True)
        End If
        Directory.CreateDirectory(mFileDir)
        Select Case Result
            ' IOFault is handled as the older layout: the archive is unpacked and its Project.xml
            ' is deserialised straight into ProjectDb.
            Case FileOperateResult.IOFault
                ZipFile.ExtractToDirectory(DbM.GetSrcProjectPath, mFileDir)
                '读取工程文件
                DbM.ProjectDb = DB.AiFmDataConfig.DeSerialize(mFileDir & "\" & "Project.xml")
                If DbM.ProjectDb.VersionInfo.Version IsNot Nothing Then
                    If DbM.ProjectDb.VersionInfo.Version = "5.3.0" Then
                        DbM.ProjectDb.VersionInfo.Version = "5.3.0"
                    End If
                End If
            Case FileOperateResult.EntryNotFound
                ' Nothing is extracted here. The version in the file header is checked, a warning
                ' is shown unless it is 5.3.0, and ReadData still returns True.
                Dim version = DbM.FileManager.GetFileHeader.Version.ToString
                If version <> "5.3.0" Then
                    MsgBox("非可读工程文件", MsgBoxStyle.OkOnly, "Error")
                End If
            Case FileOperateResult.LoadOrSaveFile
                MsgBox("非可读工程文件", MsgBoxStyle.OkOnly, "Error")
                ' Only this branch reports failure; every other result, including one not listed,
                ' returns True.
                Return False
            Case FileOperateResult.Succeed
                ' A project in the current format is a zip of the working folder: it is unpacked
                ' there and its db.xml read.
                ZipFile.ExtractToDirectory(DbM.GetSrcProjectPath, mFileDir)
                DbM.FileManager.ReadProjectXmlData(DbM)
        End Select
        Return True
    End Function


    Private Function Updata5301() As Boolean

        Dim mFileDir = DbM.GetCurrentProjectDirectory

        ' Only the top level of the working folder is scanned. Files whose name without extension
        ' is numeric are the drawings to migrate, and each is read fully into memory so the file
        ' can be deleted later.
        Dim fs As String() = Directory.GetFiles(mFileDir)

        Dim ImportDwg As New Dictionary(Of String, Stream)
        For Each f In fs
            Dim fn = Path.GetFileNameWithoutExtension(f)
            If IsNumeric(fn) Then
                Dim data As Byte() = File.ReadAllBytes(f)
                Dim mstream As New MemoryStream(data)
                ImportDwg.Add(fn, mstream)
            End If
        Next
        ' With nothing to import, the migration counts as done and no prompt is shown.
        If ImportDwg.Count = 0 Then
            Return True
        End If

        ' Declining the prompt returns False and leaves the folder untouched.
        Dim rst = MsgBox("工程文件中存在模型数据需要更新,可能时间过长,请等待", MsgBoxStyle.YesNo, "Error")
        If rst = vbYes Then
            ' The form is shown and then hidden, so it is created without staying on screen. The
            ' system drawing opened from SystemPath is the base that each numbered drawing is
            ' imported into.
            Dim mMxTestForm = New BelneVia.Test.MxTestForm
            mMxTestForm.Show()
            mMxTestForm.Visible = False
            mMxTestForm.CadObj.OpenDwgFile(DbM.SystemPath + "\系统文件.mxd")
            Dim mdb = mMxTestForm.CadObj.GetDatabase

            For Each item In ImportDwg
                ' Each drawing is imported under a name made of \$ and its file number, so file 12
                ' becomes \$12.
                BelneVia.MxDbOperation.ImportDwgToMxCadObj(mdb, item.Value, "\$" + item.Key)
            Next
            '保存数据
            Dim Mxd12Data = RaldaZa.MxBase.MxCustomMethod.SaveDrawingToBytes(mMxTestForm.CadObj)
            DbM.FileManager.AddStream("系统文件.mxd", New MemoryStream(Mxd12Data), True)
            ' Numbered files are deleted only after the merged drawing has been handed to
            ' FileManager. The dz config is moved into FileManager and deleted, while the lid
            ' config and Project.xml are added but left on disk.
            For Each f In fs
                If IsNumeric(Path.GetFileNameWithoutExtension(f)) Then
                    File.Delete(f)
                End If
            Next
            Dim dzPath = mFileDir & "\TallerenCanvasConfig_dz.json"
            If File.Exists(dzPath) Then
                Dim data As Byte() = File.ReadAllBytes(dzPath)
                Dim ms As New MemoryStream(data)
                DbM.FileManager.AddStream("TallerenCanvasConfig_dz.json", ms, True)
                File.Delete(dzPath)
            End If

            Dim path1 = mFileDir & "\TallerenCanvasConfig_lid.json"
            If File.Exists(path1) Then
                Dim data As Byte() = File.ReadAllBytes(path1)
                Dim ms As New MemoryStream(data)
                DbM.FileManager.AddStream("\TallerenCanvasConfig_lid.json", ms, True)
            End If

            Dim path2 = mFileDir & "\Project.xml"
            If File.Exists(path2) Then
                Dim data As Byte() = File.ReadAllBytes(path2)
                Dim ms As New MemoryStream(data)
                DbM.FileManager.AddStream("\Project.xml", ms, True)
            End If

            '关闭文件
            mMxTestForm.Close()
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' 每次读取之后需要检查文件版本号，进而更新文件内容
    ''' </summary>
    ''' <returns></returns>
    Private Function Updata5300() As Boolean
        ' The copy keeps every original stream by its entry name, so the config entries can be
        ' re-added after the merged drawing is saved.
        Dim Infos = DbM.FileManager.GetAllStream()
        Dim ImportFiles As New Dictionary(Of String, Stream)
        For Each File In Infos
            ImportFiles.Add(File.Key, File.Value)
        Next

        Dim ImportDwg = New Dictionary(Of String, Stream)
        For Each fileinfo In Infos
            ' Entry names that are entirely numeric are the drawings to import; backslash-prefixed
            ' names such as the config keys never qualify.
            If IsNumeric(fileinfo.Key) Then
                ImportDwg.Add(fileinfo.Key, fileinfo.Value)
            End If
        Next

        If ImportDwg.Count = 0 Then
            Return True
        End If

        Dim rst = MsgBox("工程文件中存在模型数据需要更新,可能时间过长,请等待", MsgBoxStyle.YesNo, "Error")
        If rst = vbYes Then
            Dim mMxTestForm = New BelneVia.Test.MxTestForm
            mMxTestForm.Show()
            mMxTestForm.Visible = False
            mMxTestForm.CadObj.OpenDwgFile(DbM.SystemPath + "\系统文件.mxd")
            Dim mdb = mMxTestForm.CadObj.GetDatabase

            For Each item In ImportDwg
                BelneVia.MxDbOperation.ImportDwgToMxCadObj(mdb, item.Value, "\$" + item.Key)
            Next
            '保存数据
            Dim Mxd12Data = RaldaZa.MxBase.MxCustomMethod.SaveDrawingToBytes(mMxTestForm.CadObj)
            DbM.FileManager.AddStream("系统文件.mxd", New MemoryStream(Mxd12Data), True)
            Dim mFileDir = DbM.GetCurrentProjectDirectory
            Dim dzkey = "\TallerenCanvasConfig_dz.json"
            ' Config entries are looked up under their backslash-prefixed keys and re-added with
            ' the stream from the copy; the dz entry is re-added without the backslash.
            If ImportFiles.ContainsKey(dzkey) Then
                DbM.FileManager.AddStream("TallerenCanvasConfig_dz.json", ImportFiles.Item(dzkey), True)
            End If

            Dim lidkey = "\TallerenCanvasConfig_lid.json"
            If ImportFiles.ContainsKey(lidkey) Then
                DbM.FileManager.AddStream("\TallerenCanvasConfig_lid.json", ImportFiles.Item(lidkey), True)
            End If

            Dim prokey = "\Project.xml"
            If ImportFiles.ContainsKey(prokey) Then
                DbM.FileManager.AddStream("\Project.xml", ImportFiles.Item(prokey), True)
            End If

            '保存工程文件
            DbM.FileManager.Close()
            '关闭文件
            mMxTestForm.Close()
            Return True
        Else
            Return False
        End If
    End Function

End Class
