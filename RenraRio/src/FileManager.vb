' Keeps a project's parts as loose files in the working folder that DbManager reports, and packs
' that folder into zip archives. The parts are db.xml, drawing.mxg and cpt.mxg. ReadNewProjectData
' seeds the folder from templates. The save methods write each part through AddStream, then
' compress the whole folder into an archive with ProjectCompress, and ProjectSave also leaves a
' ".bak" copy. Opening, closing and the file header are passed to a CutomMgr. Init must run before
' any member that uses mDb.
Imports System.IO
Imports System.IO.Compression
Imports System.Xml
Imports System.Xml.Serialization
Imports RaldaZa
Imports RenraRio.DB
Imports BelneVia

Public Class FileManager


    Public Sub New()
        mFmMgr = New CutomMgr
    End Sub
    Private mFmMgr As CutomMgr
    Private mDb As DbManager
    ''' <summary>
    ''' mDb stays Nothing until this runs, and AddStream, the Mxg methods, the compress methods and
    ''' the backup methods all dereference it.
    ''' </summary>
    Friend Sub Init(ByRef db As DbManager)
        mDb = db
    End Sub

    Public Function Open(path As String, isShare As Boolean) As RaldaZa.NetExtension.FileOperateResult
        Return mFmMgr.Open(path, isShare)
    End Function

    ''' <summary>
    ''' Paths are built by plain concatenation, so the working directory string must end with a
    ''' separator for "db.xml" to land inside it.
    ''' </summary>
    Public Sub ReadProjectXmlData(ByRef db As DbManager)
        Dim ProjectPath = db.GetCurrentProjectDirectory()
        db.ProjectDb = AiFmDataConfig.DeSerialize(ProjectPath & "db.xml")

    End Sub

    ''' <summary>
    ''' Starts a new project by copying four template files under new names, overwriting, and
    ''' loading db.xml. The project is then stamped with the current version and time, saved, and
    ''' zipped to the source project path.
    ''' </summary>
    Public Sub ReadNewProjectData(ByRef db As DbManager)
        Dim ProjectPath = db.GetCurrentProjectDirectory()
        If Not Directory.Exists(ProjectPath) Then
            Directory.CreateDirectory(ProjectPath)
        End If
        File.Copy(db.SystemPath & "config.cxbase", ProjectPath & "drawing.mxg", True)
        File.Copy(db.SystemPath & "config.cxlib", ProjectPath & "cpt.mxg", True)
        File.Copy(db.SystemPath & "db.xml", ProjectPath & "db.xml", True)
        File.Copy(db.SystemPath & "config.cdb", ProjectPath & "config.cdb", True)
        db.ProjectDb = AiFmDataConfig.DeSerialize(ProjectPath & "db.xml")
        Dim SrcProjectPath = db.GetSrcProjectPath()
        ' ZipFile.CreateFromDirectory throws if the destination already exists, so an old archive
        ' is removed first.
        If File.Exists(SrcProjectPath) Then
            File.Delete(SrcProjectPath)
        End If
        db.ProjectDb.VersionInfo.CreateVersion = GetVersion()
        db.ProjectDb.VersionInfo.Version = GetVersion()
        db.ProjectDb.VersionInfo.CreateTime = Now.ToString()
        db.ProjectDb.VersionInfo.LastTime = Now.ToString()
        db.ProjectDb.Save()
        ZipFile.CreateFromDirectory(ProjectPath, SrcProjectPath)
    End Sub

    Public Sub SaveProjectData(db As DbManager)
        Dim memorys As MemoryStream = New MemoryStream()
        ' The writer is disposed before AddStream so its buffered XML is flushed into memorys.
        ' With default settings the XmlWriter does not close memorys.
        Using writer As XmlWriter = XmlWriter.Create(memorys)
            Dim ns As XmlSerializerNamespaces = New XmlSerializerNamespaces()
            ns.Add("", "")
            Dim serializer As XmlSerializer = New XmlSerializer(db.ProjectDb.GetType())
            serializer.Serialize(writer, db.ProjectDb)
        End Using
        AddStream("db.xml", memorys, True)
        Dim cadBuffer As Byte() = MxBase.MxCustomMethod.SaveDrawingToBytes(db.DrawingCadObj)
        AddStream("drawing.mxg", New MemoryStream(cadBuffer), True)
        Dim cptBuffer As Byte() = MxBase.MxCustomMethod.SaveDrawingToBytes(db.CptCadObj)
        Dim cptMxgStream = New MemoryStream(cptBuffer)
        AddStream("cpt.mxg", cptMxgStream, True)
        ' The archive and its ".bak" copy are made at this point. The LastTime set on the next
        ' line is therefore not in them and only reaches disk on a later save.
        db.FileManager.ProjectSave()
        db.ProjectDb.VersionInfo.LastTime = Now.ToString()
    End Sub

    ''' <summary>
    ''' An empty key writes nothing. The target file is deleted first because FileMode.CreateNew
    ''' throws on an existing file. streamData is rewound here, so the caller's position does not
    ''' matter, and it is left open.
    ''' </summary>
    Public Sub AddStream(key As String, streamData As System.IO.Stream, isOverride As Boolean)
        If String.IsNullOrEmpty(key) Then Return
        Dim fileName As String = mDb.GetCurrentProjectDirectory & key
        If File.Exists(fileName) Then
            File.Delete(fileName)
        End If
        Using fs As New FileStream(fileName, FileMode.CreateNew)
            streamData.Position = 0
            streamData.CopyTo(fs)
        End Using
    End Sub

    ''' <summary>
    ''' Writes the same three parts as SaveProjectData, then zips the working folder to path. The
    ''' backup folder is then copied to the backup folder of the new path.
    ''' </summary>
    Public Sub SaveAsProjectData(db As DbManager, path As String)
        Dim memorys As MemoryStream = New MemoryStream()
        Using writer As XmlWriter = XmlWriter.Create(memorys)
            Dim ns As XmlSerializerNamespaces = New XmlSerializerNamespaces()
            ns.Add("", "")
            Dim serializer As XmlSerializer = New XmlSerializer(db.ProjectDb.GetType())
            serializer.Serialize(writer, db.ProjectDb)
        End Using
        AddStream("db.xml", memorys, True)

        Dim cadBuffer As Byte() = MxBase.MxCustomMethod.SaveDrawingToBytes(db.DrawingCadObj)
        AddStream("drawing.mxg", New MemoryStream(cadBuffer), True)
        Dim cptBuffer As Byte() = MxBase.MxCustomMethod.SaveDrawingToBytes(db.CptCadObj)
        Dim stream = New MemoryStream(cptBuffer)
        AddStream("cpt.mxg", stream, True)

        ' The archive at path is built from the current project's working folder.
        ProjectCompress(path)
        '拷贝目录
        Dim SrcPath = mDb.GetProjectBakSecondDirectory
        mDb.SetPath(path)
        Dim DstPath = mDb.GetProjectBakSecondDirectory
        My.Computer.FileSystem.CopyDirectory(SrcPath, DstPath, True)
    End Sub
    ''' <summary>
    ''' Reads cpt.mxg directly, so a missing file throws here instead of returning False as
    ''' OpenCustomMxg does.
    ''' </summary>
    Public Function OpenModeManagerMxg(cadObj As AxMxDrawXLib.AxMxDrawX) As Boolean

        Dim fileName As String = mDb.GetCurrentProjectDirectory & "cpt.mxg"
        Dim cadBuffer As Byte() = File.ReadAllBytes(fileName)
        Return MxBase.MxCustomMethod.ReadDrawingFromBytes(cadObj, cadBuffer)
    End Function

    Public Function OpenDrawingManagerMxg(cadObj As AxMxDrawXLib.AxMxDrawX) As Boolean
        Return OpenCustomMxg(cadObj, "drawing.mxg")
    End Function

    ''' <summary>
    ''' 从文件管理器打开mxg文件
    ''' </summary>
    ''' <param name="cadObj"></param>
    ''' <param name="key"></param>
    ''' <returns></returns>
    Public Function OpenCustomMxg(cadObj As AxMxDrawXLib.AxMxDrawX, key As String) As Boolean
        Dim fileName As String = mDb.GetCurrentProjectDirectory & key
        ' The result of ReadDrawingFromBytes is ignored, so this returns True whenever the file
        ' exists.
        If File.Exists(fileName) Then
            Dim cadBuffer As Byte() = File.ReadAllBytes(fileName)
            MxBase.MxCustomMethod.ReadDrawingFromBytes(cadObj, cadBuffer)
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' 将cad中的图存起来
    ''' </summary>
    ''' <param name="cadObj"></param>
    ''' <returns></returns>
    Public Function SaveMxg(cadObj As AxMxDrawXLib.AxMxDrawX) As Boolean
        ' The drawing's database remark serves as the file name. Without one, nothing is written
        ' and the result is False.
        Dim name As String = MxDbOperation.GetDatabaseRemark(cadObj)
        If String.IsNullOrEmpty(name) Then Return False
        Dim cadBuffer As Byte() = MxBase.MxCustomMethod.SaveDrawingToBytes(cadObj)
        Dim stream = New MemoryStream(cadBuffer)
        AddStream(name, stream, True)
        Return True
    End Function

    ''' <summary>
    ''' Names are compared without their extension, so "drawing" matches "drawing.mxg", but the key
    ''' "drawing.mxg" matches nothing.
    ''' </summary>
    Public Function ContainsCustomFile(key As String) As Boolean
        Dim filePath As String = mDb.GetCurrentProjectDirectory()
        Dim fileList As String() = Directory.GetFiles(filePath)
        For Each itemFile In fileList
            Dim file = Path.GetFileNameWithoutExtension(itemFile)
            If (file = key) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' 存一个备份文件
    ''' </summary>
    Public Sub ProjectOpenBak()
        ' Any earlier "project.cdb" in the backup folder is replaced, because ProjectCompress
        ' deletes an existing destination.
        Dim bakPath As String = mDb.GetProjectBakSecondDirectory
        Dim newProjectName As String = bakPath & "project.cdb"
        ProjectCompress(newProjectName)
    End Sub

    ''' <summary>
    ''' 工程文件压缩
    ''' </summary>
    Private Sub ProjectCompress(destFilepathName As String)
        ' The source is always the current project's working folder, whatever the destination is.
        Dim bakPath As String = mDb.GetProjectBakSecondDirectory
        ' CreateFromDirectory will not overwrite, so an existing destination is deleted first.
        If File.Exists(destFilepathName) Then
            File.Delete(destFilepathName)
        End If
        ZipFile.CreateFromDirectory(mDb.GetCurrentProjectDirectory(), destFilepathName)
    End Sub

    Public Sub ProjectSave()
        Dim bakPath As String = mDb.GetProjectBakSecondDirectory
        Dim projectPath As String = mDb.GetSrcProjectPath
        ' The working folder becomes the archive at the source project path.
        ProjectCompress(projectPath)
        ' A backup copy is made beside the archive, so "a.pro" becomes "a.bak". True overwrites an
        ' older backup.
        Dim newProjectName As String = Path.ChangeExtension(projectPath, ".bak")
        File.Copy(projectPath, newProjectName, True)
    End Sub

    Public Sub Close()
        mFmMgr.Close()
    End Sub

    Public Function GetFileHeader() As RaldaZa.NetExtension.IOExtension.CustomFileHeader
        ' This is Nothing until CutomMgr has parsed a header.
        Return mFmMgr.FileHeader
    End Function
    Friend Function GetAllStream() As ObjectModel.ReadOnlyCollection(Of KeyValuePair(Of String, System.IO.Stream))
        ' These are the items the base holds, for example those added in
        ' CutomMgr.DecompressStream.
        Return mFmMgr.GetCustomFileItem()
    End Function


    Public Function GetVersion() As String
        ' The version is read from RenraRio.dll in this assembly's folder.
        Dim path As String = System.IO.Path.GetDirectoryName(Me.GetType().Assembly.Location)
        Dim aseembyInfo As AssemblyInfoEx = CustomClass.GetAssemlyInfo(path & "\RenraRio.dll")
        Return aseembyInfo.Version.ToString
    End Function
End Class
