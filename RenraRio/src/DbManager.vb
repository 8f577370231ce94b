' Acts as the shared hub of the program: forms and tools call its Raise methods, and every other
' part subscribes to the events those methods raise. It also holds the project paths, the three
' CAD controls, the project, system and default-setting databases, and the floor and layer
' managers. Several Raise methods rebuild LayerManage before raising, so handlers always read
' layers built from the current drawing. The backup and cache paths are derived from the source
' path's hash code plus the project name. ReadData sets the global m_DbM, which
' CreateXSymbleColumnRebar and NewMxDrawEx read, so it must run before either of them.
Imports System.ComponentModel
Imports MxDrawXLib
Imports AxMxDrawXLib
Imports FenreNexCommon
Imports RenraRio.CxEvent
Imports RenraRio.XDbSymble
Imports RaldaZa.NetExtension
Imports System.IO

Public Class DbManager
    ''' <summary>
    ''' One group of side rebar data: a longitudinal rebar count kept as text, plus lists of hoop
    ''' and circular hoop rebar entries.
    ''' </summary>
    Public Class SideType
        Public LongitudinalRebarCount As String
        Public listHoopingRebar As New List(Of String)
        Public listCircleHoopingRebar As New List(Of String)
    End Class
    '请求
    '请求变更MxCadObj
    Public Event RequsetChangeMxCadObj(sender As Object, e As RequestChangeMxCadObjArgs)
    '请求更改构件分类集合
    Public Event RequestFloorCategoryChanging(sender As Object, ByRef e As RequestFloorCategoryChangedArgs)
    '请求更新查找属性
    Public Event RequestUpdateLookUpAttr(ByVal obj As Object, ByVal e As RequestUpdateLookUpAttrEventArgs)
    '请求更新图集节点
    Public Event RequestUpdateBorderNode(ByVal obj As Object, ByVal e As RequestUpdateDrawingCatalogueEventArgs)
    '请求更新绘图节点
    Public Event RequestUpdateDrawingNode(ByVal obj As Object, ByVal e As RequestUpdateDrawingManagerEventArgs)
    '请求更新底图是否可见
    Public Event RequestUpdateBaseGraphyVisible(ByVal obj As Object, ByVal e As RequestUpdateBaseGraphyVisibleEventArgs)
    '请求更新绘图叠加窗体
    Public Event RequestUpdateDrawingOverlayFrm(ByVal obj As Object, ByVal e As UpdateDrawingOverlayFrmEventArgs, ByVal isNeedChecked As Boolean)
    ''' <summary>
    ''' Unlike the Friend raisers below, this one is public; isNeedChecked reaches the handlers
    ''' unchanged.
    ''' </summary>
    Public Sub RaiseRequestUpdateDrawingOverlayFrm(ByVal sender As Object, ByVal e As UpdateDrawingOverlayFrmEventArgs, ByVal isNeedChecked As Boolean)
        RaiseEvent RequestUpdateDrawingOverlayFrm(sender, e, isNeedChecked)
    End Sub
    ''' <summary>
    ''' The request raisers are Friend, so only code in this assembly can raise request events,
    ''' while outside code can still subscribe.
    ''' </summary>
    Friend Sub RaiseRequstChangeMxCadObj(sender As Object, e As RequestChangeMxCadObjArgs)
        RaiseEvent RequsetChangeMxCadObj(sender, e)
    End Sub

    ''' <summary>
    ''' e is ByRef here and in the event, so if a handler assigns a new args object, the caller's
    ''' variable ends up holding it.
    ''' </summary>
    Friend Sub RaiseRequestFloorCategoryChanging(sender As Object, ByRef e As RequestFloorCategoryChangedArgs)
        RaiseEvent RequestFloorCategoryChanging(sender, e)
    End Sub

    Friend Sub RaiseRequestUpdateLookUpAttr(obj As Object, e As RequestUpdateLookUpAttrEventArgs)
        RaiseEvent RequestUpdateLookUpAttr(obj, e)
    End Sub

    Public Sub RaiseRequestUpdateBaseGraphyVisible(obj As Object, e As RequestUpdateBaseGraphyVisibleEventArgs)
        RaiseEvent RequestUpdateBaseGraphyVisible(obj, e)
    End Sub

    ''' <summary>
    ''' Despite the method name, the event raised is RequestUpdateBorderNode, so subscribers must
    ''' handle that event.
    ''' </summary>
    Friend Sub RaiseRequestUpdateDrawingCatalogue(obj As Object, e As RequestUpdateDrawingCatalogueEventArgs)
        RaiseEvent RequestUpdateBorderNode(obj, e)
    End Sub

    Friend Sub RaiseRequestUpdateDrawingNode(obj As Object, e As RequestUpdateDrawingManagerEventArgs)
        RaiseEvent RequestUpdateDrawingNode(obj, e)
    End Sub

    '通知消息
    Public Event RebarTableValueChanged(sender As Object, e As RebarTableValueChangedArgs)
    Public Event RebarEditFormValueChanged(sender As Object, e As RebarEditFormValueChangedArgs)
    Public Sub RaiseRebarTableValueChanged(sender As Object, e As RebarTableValueChangedArgs)
        RaiseEvent RebarTableValueChanged(sender, e)
    End Sub
    Public Sub RaiseRebarEditFormValueChanged(sender As Object, ByVal e As RebarEditFormValueChangedArgs)
        RaiseEvent RebarEditFormValueChanged(sender, e)
    End Sub
    Public Event SelectDwgNodeChanged(sender As Object, e As SelectDwgNodeChangedArgs)
    Public Sub RaiseSelectDwgNodeChanged(sender As Object, e As SelectDwgNodeChangedArgs)
        RaiseEvent SelectDwgNodeChanged(sender, e)
    End Sub
    Public Event SelectDrawingOverlayErrorNode(ByVal sender As Object, ByVal e As SelectDrawingOverlayErrorNodeArgs)
    Public Sub RaiseSelectDrawingOverlayErrorNode(ByVal obj As Object, ByVal e As SelectDrawingOverlayErrorNodeArgs)
        RaiseEvent SelectDrawingOverlayErrorNode(obj, e)
    End Sub
    Public Event SelectModified(ByVal sender As Object, ByVal e As SelectModifiedEventArgs)
    Public Sub RaiseSelectModified(ByVal obj As Object, ByVal e As SelectModifiedEventArgs)
        RaiseEvent SelectModified(obj, e)
    End Sub
    Public Event SelectModifiedEnd(ByVal sender As Object, ByVal e As CxEventArgs)
    Public Sub RaiseSelectModifiedEnd(ByVal obj As Object, ByVal e As CxEventArgs)
        RaiseEvent SelectModifiedEnd(obj, e)
    End Sub
    Public Event AutoSaveTimeChanged(sender As Object, ByVal e As CxEventArgs)
    Public Sub RaiseAutoSaveTimeChanged(ByVal obj As Object, e As CxEventArgs)
        RaiseEvent AutoSaveTimeChanged(obj, e)
    End Sub
    Public Event UpdataErrorEnd(ByVal obj As Object, ByVal e As UpdataErrorEndArgs)
    Public Sub RaiseUpdataErrorEnd(ByVal obj As Object, ByVal e As UpdataErrorEndArgs)
        RaiseEvent UpdataErrorEnd(obj, e)
    End Sub
    Public Event SelectModelCheckNodeChange(ByVal obj As Object, ByVal e As SelectModelCheckNodeChangeArgs)
    Public Sub RaiseSelectModelCheckNodeChange(ByVal obj As Object, e As SelectModelCheckNodeChangeArgs)
        RaiseEvent SelectModelCheckNodeChange(obj, e)
    End Sub
    Public Event SelectFloorNodeChange(ByVal obj As Object, e As SelectFloorNodeChangeArgs)
    Public Sub RaiseSelectFloorNodeChange(ByVal obj As Object, ByVal e As SelectFloorNodeChangeArgs)
        RaiseEvent SelectFloorNodeChange(obj, e)
    End Sub
    Public Event AfterCheckBaseGraphyNodeChange(ByVal obj As Object, ByVal e As AfterCheckBaseGraphyNodeChangeArgs)
    Public Sub RaiseAfterCheckBaseGraphyNodeChange(obj As Object, e As AfterCheckBaseGraphyNodeChangeArgs)
        RaiseEvent AfterCheckBaseGraphyNodeChange(obj, e)
    End Sub
    Public Event PickBeamRebar(ByVal obj As Object, ByVal e As PickBeamRebarArgs)
    Public Sub RaisePickBeamRebar(ByVal obj As Object, ByVal e As PickBeamRebarArgs)
        RaiseEvent PickBeamRebar(obj, e)
    End Sub
    Public Event SelectComponentCatagrayNodeChange(ByVal obj As Object, ByVal e As SelectComponentCatagrayNodeChangeArgs)
    Public Sub RaiseSelectComponentCatagrayNodeChange(ByVal obj As Object, ByVal e As SelectComponentCatagrayNodeChangeArgs)
        RaiseEvent SelectComponentCatagrayNodeChange(obj, e)
    End Sub
    Public Event SelectComponentTypeNodeChange(ByVal obj As Object, ByVal e As SelectComponentTypeNodeChangeArgs)
    Public Sub RaiseSelectComponentTypeNodeChange(ByVal obj As Object, ByVal e As SelectComponentTypeNodeChangeArgs)
        RaiseEvent SelectComponentTypeNodeChange(obj, e)
    End Sub
    Public Event DrawCurveOrientationChanged(ByVal obj As Object, ByVal e As DrawCurveOrientationChangedArgs)
    Public Sub RaiseDrawCurveOrientationChanged(ByVal obj As Object, ByVal e As DrawCurveOrientationChangedArgs)
        RaiseEvent DrawCurveOrientationChanged(obj, e)
    End Sub
    Public Event BorderFloorChanged(ByVal obj As Object, ByVal e As BorderFloorChangedArgs)
    Public Event BorderTypeChanged(ByVal obj As Object, ByVal e As BorderTypeChangedArgs)
    Public Event DbFloorChanged(ByVal obj As Object, ByVal e As DbFloorChangedEventArgs)
    Public Event RecoEnd(ByVal obj As Object, ByVal e As RecoEndEventArgs)
    Public Event AddInstanceEnd(ByVal obj As Object, ByVal e As AddInstanceEndEventArgs)
    Public Event DeleteEntityEnd(ByVal obj As Object, ByVal e As DeleteEntityEndEventArgs)
    Public Event DrawingOverlayEnd(ByVal obj As Object, ByVal e As DrawingOverlayEndArgs)
    Public Event ImportDwg()
    Public Event GetFiles(ByVal obj As Object, ByVal e As GetFilesEventArgs)
    Public Event ChangeWorkName()
    Public Event AutomaticSegmentation(ByVal obj As Object, ByVal e As AutomaticSegmentationArgs)
    Public Event DrawingFrameSegmentation(ByVal obj As Object, ByVal e As DrawingFrameSegmentationArgs)
    Public Event ChangeDwgOp(obj As Object, e As ChangeDwgOpEventArgs)
    Public Event DeleteDrawingNodeEnd()
    Public Event RefreshLookUpAttr(obj As Object, e As RefreshLookUpAttrEventArgs)

    Public Sub RaiseImportDwg()
        RaiseEvent ImportDwg()
    End Sub
    Public Sub RaiseGetFiles(obj As Object, e As GetFilesEventArgs)
        RaiseEvent GetFiles(obj, e)
    End Sub
    Public Sub RaiseChangeWorkName()
        RaiseEvent ChangeWorkName()
    End Sub
    Public Sub RaiseAutomaticSegmentation(ByVal obj As Object, e As AutomaticSegmentationArgs)
        RaiseEvent AutomaticSegmentation(obj, e)
    End Sub
    Public Sub RaiseDrawingFrameSegmentation(ByVal obj As Object, e As DrawingFrameSegmentationArgs)
        RaiseEvent DrawingFrameSegmentation(obj, e)
    End Sub
    ''' <summary>
    ''' Layers are rebuilt before handlers run and the activity mode is set after they return, so
    ''' handlers see fresh layers but the previous mode.
    ''' </summary>
    Public Sub RaiseDrawingOverlayEnd(ByVal obj As Object, e As DrawingOverlayEndArgs)
        RefreshLayerManage()
        RaiseEvent DrawingOverlayEnd(obj, e)
        DbUpdateUtil.SetActivityModeManager()
    End Sub
    Public Sub RaiseChangeDwgOp(obj As Object, e As ChangeDwgOpEventArgs)
        RaiseEvent ChangeDwgOp(obj, e)
    End Sub
    Public Sub RaiseRefreshLookUpAttr(obj As Object, e As RefreshLookUpAttrEventArgs)
        RaiseEvent RefreshLookUpAttr(obj, e)
    End Sub
    ''' <summary>
    ''' As with the other end-of-edit raisers, LayerManage is replaced before the event, so handlers
    ''' see the drawing's state after the change.
    ''' </summary>
    Public Sub RaiseDeleteDrawingNodeEnd()
        RefreshLayerManage()
        RaiseEvent DeleteDrawingNodeEnd()
    End Sub
    Public Sub RaiseDeleteEntityEnd(obj As Object, e As DeleteEntityEndEventArgs)
        RefreshLayerManage()
        RaiseEvent DeleteEntityEnd(obj, e)
    End Sub
    ''' <summary>
    ''' Shortcut overload that uses this manager as sender and passes True to RecoEndEventArgs.
    ''' </summary>
    Public Sub RaiseRecoEnd()
        RaiseRecoEnd(Me, New RecoEndEventArgs(True))
    End Sub

    Public Sub RaiseRecoEnd(ByVal obj As Object, ByVal e As RecoEndEventArgs)
        RefreshLayerManage()
        RaiseEvent RecoEnd(obj, e)
    End Sub
    Public Sub RaiseDbFloorChanged(ByVal obj As Object, ByVal e As DbFloorChangedEventArgs)
        RaiseEvent DbFloorChanged(obj, e)
    End Sub
    Public Sub RaiseBorderFloorChanged(obj As Object, e As BorderFloorChangedArgs)
        RefreshLayerManage()
        RaiseEvent BorderFloorChanged(obj, e)
    End Sub
    Public Sub RaiseBorderTypeChanged(obj As Object, e As BorderTypeChangedArgs)
        RefreshLayerManage()
        RaiseEvent BorderTypeChanged(obj, e)
    End Sub
    ''' <summary>
    ''' A full layer rebuild is skipped only when the new entity's layer is already in CptLayerDic
    ''' and has data. An entity on a layer not yet in the dictionary, or a Nothing entity, forces
    ''' RefreshLayerManage. When Entity is set, LayerManage must already exist, because its
    ''' dictionary is read first.
    ''' </summary>
    Public Sub RaiseAddInstanceEnd(obj As Object, ByVal e As AddInstanceEndEventArgs)
        Dim isRefreshLayerDic As Boolean = False
        If e.Entity IsNot Nothing Then
            If LayerManage.CptLayerDic.ContainsKey(e.Entity.Layer) Then
                If LayerManage.CptLayerDic(e.Entity.Layer).HasData Then
                    isRefreshLayerDic = True
                End If
            End If
        End If
        If Not isRefreshLayerDic Then
            RefreshLayerManage()
        End If
        RaiseEvent AddInstanceEnd(obj, e)
    End Sub
    ''' <summary>
    ''' Created together with the manager and used for every project read, save and close below.
    ''' </summary>
    Public Property FileManager As New FileManager
    ''' <summary>
    ''' Assigned only in the constructor and used directly before "CacheFiles\", so the system path
    ''' passed in must end with a separator.
    ''' </summary>
    Private pSysPath As String
    Public ReadOnly Property SystemPath As String
        Get
            Return pSysPath
        End Get
    End Property
    ''' <summary>
    ''' Assigned only in the constructor; SetPath does not change it.
    ''' </summary>
    Private pProPath As String
    Public ReadOnly Property ProjectPath As String
        Get
            Return pProPath
        End Get
    End Property
    ''' <summary>
    ''' Always ends with "\", as set by the constructor and SetPath, so file names are appended
    ''' directly.
    ''' </summary>
    Public Property ProjectSrcPath As String
    Public Property ProjectName As String
    Public Property IsCloseForm As Boolean
    ''' <summary>
    ''' Selection, layer building and SaveMxg all work on CptCadObj, while the column rebar symbol
    ''' lives in DrawingCadObj.
    ''' </summary>
    Public Property CptCadObj As AxMxDrawX
    Public Property DrawingCadObj As AxMxDrawX
    Public Property ActivityCadObj As AxMxDrawX
    Public Property ChangeToRevitData As ChangeToRevit
    Public Property RebarXml As RebarConfig

    Public Property ProjectDb As RenraRio.DB.AiFmDataConfig
    Public Property ProjectDefaultDb As RenraRio.DB.ProjectDefaultDb
    Public Property IsFormOpen As New IsFormOpen
    ''' <summary>
    ''' Shared, so every DbManager instance reads and writes the same value.
    ''' </summary>
    Public Shared NodeName As String = ""

    Public Property SystemDb As RenraRio.DB.AiFmSysDataConfig

    Private _floorManager As FloorManager

    ''' <summary>
    ''' The setter passes both the new and the previous display floor lists to DbFloorChanged. On
    ''' the first assignment the previous list is empty. value must not be Nothing, because its
    ''' DisPlayFloorList is read.
    ''' </summary>
    Public Property FloorManager As FloorManager
        Get
            Return _floorManager
        End Get
        Set(value As FloorManager)
            Dim dislayFloor As New List(Of FloorLevel)
            If _floorManager IsNot Nothing Then
                dislayFloor = _floorManager.DisPlayFloorList
            End If
            _floorManager = value
            RaiseDbFloorChanged(Me, New DbFloorChangedEventArgs(value.DisPlayFloorList, dislayFloor))
        End Set
    End Property

    ''' <summary>
    ''' Replaced wholesale by RefreshLayerManage, so code holding an earlier LayerManager reference
    ''' keeps stale data.
    ''' </summary>
    Public Property LayerManage As LayerManager

    Public listSideType As Dictionary(Of String, List(Of SideType))    '创建一个存储端部钢筋的键值对（键：层名_构件名     值：端部钢筋集合）

    Public Property MxDraw As MxDrawEx


    Public Property mXSymbleColumnRebar As XSymbleColumnRebar

    '创建一个XSymbleColumnRebar
    Public Sub CreateXSymbleColumnRebar()
        ' This works through the global m_DbM rather than Me. It reuses the custom entity whose
        ' handle is stored in ProjectDb when DrawingCadObj resolves that handle to an
        ' MxDrawCustomEntity. Both paths end with RefreshListXInstanceColumnRebar.
        If m_DbM.ProjectDb.mXSymbleColumnRebarHandle <> "" Then
            Dim m As Object = m_DbM.DrawingCadObj.HandleToObject(m_DbM.ProjectDb.mXSymbleColumnRebarHandle)
            If m IsNot Nothing Then
                If TypeOf m Is MxDrawCustomEntity Then
                    Dim xBlkTable As MxDrawCustomEntity = CType(m, MxDrawCustomEntity)
                    Dim xColumnRebar As New XSymbleColumnRebar
                    xColumnRebar.SetBlockRec(m_DbM.DrawingCadObj, xBlkTable)
                    m_DbM.mXSymbleColumnRebar = xColumnRebar
                    m_DbM.mXSymbleColumnRebar.RefreshListXInstanceColumnRebar()
                    Return
                End If
            End If
        End If
        ' Reached when the stored handle is empty, does not resolve, or resolves to another type.
        ' The new handle is saved in ProjectDb so the next call reuses this entity.
        Dim tmpSym = New XSymbleColumnRebar(m_DbM.DrawingCadObj)
        m_DbM.ProjectDb.mXSymbleColumnRebarHandle = tmpSym.GetHandle
        m_DbM.mXSymbleColumnRebar = tmpSym
        m_DbM.mXSymbleColumnRebar.RefreshListXInstanceColumnRebar()
    End Sub

    ''' <summary>
    ''' Set to Code around programmatic selection changes and back to User afterwards, so selection
    ''' handlers can tell the two apart.
    ''' </summary>
    Public Property CurrentOperationStyle As OperationStyle

    ''' <summary>
    ''' Example: sysPath "C:\App\", projectSrcPath "D:\Work\" and projectName "A" give curPath
    ''' "D:\Work\A.pro" and sysProPath "C:\App\CacheFiles\". The cache folder is created if it is
    ''' missing.
    ''' </summary>
    Public Sub New(ByVal sysPath As String, ByVal projectSrcPath As String, ByVal projectName As String)
        Dim curPath As String = projectSrcPath & projectName & ".pro"
        Dim sysProPath = sysPath & "CacheFiles\"
        Dim proPath = sysProPath & curPath.GetHashCode.ToString & ".mxpro"
        If Not System.IO.Directory.Exists(sysProPath) Then
            System.IO.Directory.CreateDirectory(sysProPath)
        End If
        ' Only the directory of proPath is kept, so ProjectPath is the CacheFiles folder whatever
        ' the hash-based file name.
        pProPath = Path.GetDirectoryName(proPath) & "\"
        pSysPath = sysPath
        ' Re-splitting curPath keeps the name and folder consistent. A projectName of "A.v2" stays
        ' "A.v2", because only the added ".pro" is removed.
        Me.ProjectName = Path.GetFileNameWithoutExtension(curPath)
        Me.ProjectSrcPath = Path.GetDirectoryName(curPath) & "\"
    End Sub
    Public Function GetSrcProjectPath() As String
        Return ProjectSrcPath & ProjectName & ".pro"
    End Function
    ''' <summary>
    ''' First-level backup beside the source file; CloseAll deletes it.
    ''' </summary>
    Public Function GetProjectBakFristPath() As String
        Return ProjectSrcPath & ProjectName & ".pro.bak"
    End Function
    ''' <summary>
    ''' Calling this has a side effect: the cache folder and its 原图 subfolder are created if
    ''' missing.
    ''' </summary>
    Public Function GetCurrentProjectDirectory() As String
        Return GetProjectBakSecondDirectory() & "\原图\"
    End Function
    ''' <summary>
    ''' Copies the .pro.bak file into the per-project cache folder as "&lt;timestamp&gt;(n).pro" and
    ''' does nothing when there is no .bak file. The folder is the same one that
    ''' GetProjectBakSecondDirectory returns.
    ''' </summary>
    Public Sub BakHistoryProject()
        Dim current = GetProjectBakFristPath()
        If Not File.Exists(current) Then
            Return
        End If
        Dim left = pSysPath & "CacheFiles\" & GetSrcProjectPath.GetHashCode & ProjectName
        If Not Directory.Exists(left) Then
            Directory.CreateDirectory(left)
        End If
        Dim listPro = Directory.GetFiles(left).ToList
        For i = 0 To listPro.Count - 1
            Dim name = Path.GetFileNameWithoutExtension(listPro(i))
            ' Only the first file whose bracket number is 0 leaves the list, and Exit For also
            ' stops the loop before the removal shifts the indexes. The file stays on disk.
            If RegexClass.GetBracketNum(name) = 0 Then
                listPro.RemoveAt(i)
                Exit For
            End If
        Next


        ' The names start with the timestamp, so after sorting the last entry is the newest and
        ' supplies the highest bracket number.
        listPro.Sort()
        Dim bak As Integer = 1
        If listPro.Count <> 0 Then
            Dim s = Path.GetFileNameWithoutExtension(listPro(listPro.Count - 1))
            bak = RegexClass.GetBracketNum(s)
            ' Example: with exactly three entries numbered 1, 2 and 3, the first in sort order is
            ' deleted and the new copy gets (4). With more than three entries, nothing is deleted.
            If listPro.Count = 3 Then
                File.Delete(listPro(0))
            End If

            bak += 1
        End If

        ' The timestamp has one-second resolution, and File.Copy does not overwrite, so a second
        ' backup with the same name and number throws.
        Dim trans = String.Format("{0}\{1}({2}).pro", left, Date.Now.ToString("yyyy-MM-dd-HH-mm-ss"), bak)
        File.Copy(current, trans)
    End Sub
    ''' <summary>
    ''' Computed once and cached until SetPath clears it; the 原图 subfolder is created along with the
    ''' folder.
    ''' </summary>
    Public Function GetProjectBakSecondDirectory() As String
        If _PrjBakSecondDirectory Is Nothing Then
            _PrjBakSecondDirectory = pSysPath & "CacheFiles\" & GetSrcProjectPath.GetHashCode & ProjectName

            If Not Directory.Exists(_PrjBakSecondDirectory) Then
                Directory.CreateDirectory(_PrjBakSecondDirectory)
            End If
            If Not Directory.Exists(_PrjBakSecondDirectory & "\原图\") Then
                Directory.CreateDirectory(_PrjBakSecondDirectory & "\原图\")
            End If
        End If
        Return _PrjBakSecondDirectory
    End Function

    Private _PrjBakSecondDirectory As String

    ''' <summary>
    ''' Clearing the cached backup folder makes the next GetProjectBakSecondDirectory call derive it
    ''' from the new source path's hash.
    ''' </summary>
    Friend Sub SetPath(ByVal projectSrcPath As String)
        _PrjBakSecondDirectory = Nothing
        ProjectName = Path.GetFileNameWithoutExtension(projectSrcPath)
        Me.ProjectSrcPath = Path.GetDirectoryName(projectSrcPath) & "\"
    End Sub


    ''' <summary>
    ''' Loads a new project through ReadNewProjectData, or an existing one through Open and
    ''' VersionManager. It returns False if the version read fails, before any later state is
    ''' touched. Afterwards ProjectDb must be non-null for SetParentValue.
    ''' </summary>
    Public Function ReadData(isNew As Boolean) As Boolean
        Dim srcPath = GetSrcProjectPath()
        Dim bakFirstPath = GetProjectBakFristPath()
        Dim sysPath = Me.pSysPath
        If isNew Then
            FileManager.ReadNewProjectData(Me)
        Else
            Dim FileOperateResult = FileManager.Open(srcPath, True)
            Dim v As New VersionManager(Me, FileOperateResult)
            If Not v.ReadData() Then
                Return False
            End If
        End If
        '读取工程数据
        ProjectDb.SetParentValue(ProjectDb, Nothing)

        '读取配置信息
        SystemDb = RenraRio.DB.AiFmSysDataConfig.DeSerialize(sysPath & "SysData.pre")
        ' The per-project default settings live in the 原图 cache folder, seeded from the system
        ' template on first use.
        Dim projectFile As String = GetCurrentProjectDirectory() & "ProjectDefault.pre"
        If Not System.IO.File.Exists(projectFile) Then
            '首次创建
            System.IO.File.Copy(SystemPath & "DefaultProjectDefault.pre", projectFile, True)
            ProjectDefaultDb = RenraRio.DB.ProjectDefaultDb.DeSerialize(projectFile)
        Else
            Dim defaultDefault As RenraRio.DB.ProjectDefaultDb = RenraRio.DB.ProjectDefaultDb.DeSerialize(SystemPath & "DefaultProjectDefault.pre")
            Dim projectDefaluDefault As RenraRio.DB.ProjectDefaultDb = RenraRio.DB.ProjectDefaultDb.DeSerialize(projectFile)
            '版本过低
            If defaultDefault.Version > projectDefaluDefault.Version Then
                ' Example: template Version 3 and project Version 2 cause the project file to be
                ' overwritten and the template object used. SetPath retargets that object, which
                ' was loaded from the system path, to the project file. Equal or higher project
                ' versions are kept.
                System.IO.File.Copy(SystemPath & "DefaultProjectDefault.pre", projectFile, True)
                ProjectDefaultDb = defaultDefault
                ProjectDefaultDb.SetPath(projectFile)
            Else
                ProjectDefaultDb = projectDefaluDefault
            End If
        End If

        '读取钢筋计算数据
        RebarXml = New RebarConfig
        ChangeToRevitData = New ChangeToRevit
        ' The global is set only here, after SystemDb is loaded, which NewMxDrawEx and
        ' CreateXSymbleColumnRebar require.
        m_DbM = Me
        ' The beam rebar categories come from the program's template on the first load; a project
        ' that holds its own keeps them.
        RenraRio.DB.AiFmDataConfig.LoadRevitXml(SystemPath & "/Template/共享参数.xml", True)
        Return True

    End Function

    ''' <summary>
    ''' Makes a nested SaveProject call a no-op while a save is in progress.
    ''' </summary>
    Dim isSaving As Boolean = False
    '清空选择集
    Public Sub ClearAllSelect()
        ' The Code and User pair brackets the programmatic clear. The clear is skipped when
        ' IsCloseForm is set.
        CurrentOperationStyle = RenraRio.CxEvent.OperationStyle.Code
        If Not IsCloseForm Then          '如果是绘图窗体关闭的话 点击工程管理器 出现cad选择 不合理 所以加个判断
            CptCadObj.ClearCurrentSelect()
        End If
        CurrentOperationStyle = RenraRio.CxEvent.OperationStyle.User
    End Sub
    '增量添加选择集
    Public Sub AddCurrentSelect(ByVal ids As IList(Of Long))
        ' The ids are passed as one resbuf to the "fenrenex_AddSelect" command, and the current
        ' selection is added to rather than replaced. ids must not be Nothing.
        CurrentOperationStyle = RenraRio.CxEvent.OperationStyle.Code
        Dim m As MxDrawResbuf = New MxDrawResbufClass()
        For i = 0 To ids.Count - 1
            m.AddObjectId(ids(i))
        Next
        CptCadObj.CallEx("fenrenex_AddSelect", m)
        CurrentOperationStyle = RenraRio.CxEvent.OperationStyle.User
    End Sub
    ''' <summary>
    ''' A single id is wrapped in a one-element array and goes through the same command call.
    ''' </summary>
    Public Sub AddCurrentSelect(ByVal id As Long)
        AddCurrentSelect(New Long() {id})
    End Sub

    ''' <summary>
    ''' Reads m_DbM.SystemDb, so ReadData must have completed first.
    ''' </summary>
    Public Sub NewMxDrawEx(ByVal cadObj As AxMxDrawX)
        Me.MxDraw = New MxDrawEx(cadObj)
        Me.MxDraw.ComponentData = m_DbM.SystemDb.GjColor
    End Sub

    ''' <summary>
    ''' Every call overwrites the copy in the cache folder and returns its path, so callers work on
    ''' the copy and the system template is left unchanged.
    ''' </summary>
    Public Function GetTemplatePath() As String
        Dim sourcePath As String = pSysPath & "CacheFiles\Template.mxg"
        Dim backPath As String = GetProjectBakSecondDirectory() & "\Template.mxg"
        System.IO.File.Copy(sourcePath, backPath, True)
        Return backPath
    End Function

    ''' <summary>
    ''' Builds a new LayerManager from the current state of CptCadObj rather than updating the old
    ''' one.
    ''' </summary>
    Public Sub RefreshLayerManage()
        LayerManage = New LayerManager(CptCadObj)
    End Sub


    ''' <summary>
    ''' Any exception shows a message and returns False. If SaveMxg throws, SystemDb is not saved.
    ''' </summary>
    Public Function Save() As Boolean
        Try
            FileManager.SaveMxg(CptCadObj)
            SystemDb.Save()
        Catch ex As Exception
            MsgBox("保存出错!")
            Return False
        End Try
        Return True

    End Function

    ''' <summary>
    ''' A nested call returns True without saving. Finally clears the flag even when saving throws,
    ''' and the exception still reaches the caller instead of a False result.
    ''' </summary>
    Public Function SaveProject() As Boolean


        If isSaving Then Return True
        isSaving = True
        Try
            SystemDb.Save()
            FileManager.SaveProjectData(Me)
        Finally
            isSaving = False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' When OpenDwgFile fails, the file is read straight into the control's database and
    ''' MxDbOperation.Regon is called on the control.
    ''' </summary>
    Public Sub OpenDwg(ByVal cadObj As AxMxDrawX, ByVal path As String)
        Dim isSuc = cadObj.OpenDwgFile(path)
        If Not isSuc Then
            CType(cadObj.GetDatabase, MxDrawDatabase).ReadDwgFile(path, "")
            MxDbOperation.Regon(cadObj)
        End If
    End Sub
    ''' <summary>
    ''' The .pro.bak file is deleted here, so BakHistoryProject must run before CloseAll for it to
    ''' be kept in history.
    ''' </summary>
    Public Sub CloseAll()
        If File.Exists(GetProjectBakFristPath()) Then
            File.Delete(GetProjectBakFristPath())
        End If
        FileManager.Close()
    End Sub

End Class
