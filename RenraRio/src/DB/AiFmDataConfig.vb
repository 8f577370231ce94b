' Holds a project's configuration as one XmlSerializer root: lists of picked and element ids,
' rebar-layer and drawing-layer registries looked up without regard to case, the drawing list →
' drawing → border hierarchy, and the per-name BeamZzData layer settings. DeSerialize rebuilds an
' instance from a plain XML file. The shared LoadRevitXml reads a DES-encrypted XML file and
' refills the beam layer data held in m_dbM.ProjectDb. GetTreeListDS flattens the borders of one
' drawing into tree rows: GetNewBorderList buckets them by component kind, sorts the buckets with
' the nested Test comparer, and puts a header row before each bucket, with floor text from
' GetNoMatchFloor.
Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Xml.Serialization
Imports RaldaZa.NetExtension.IOExtension

Namespace DB
''' <summary>
''' Root element name used both when DeSerialize reads a file and when an instance is written; the
''' list properties below have no setters, so XmlSerializer fills them by adding items to the lists
''' created at construction.
''' </summary>
<XmlRoot("AiFmDataConfig")>
Public Class AiFmDataConfig
    Inherits AiFmXmlSerialize

    ''' <summary>
    ''' XmlSerializer runs this parameterless constructor before applying file content, so
    ''' ProjectParameter, VersionInfo and ErrorData are never Nothing on a fresh instance;
    ''' ProjectSet is not created here and stays Nothing until it is assigned or read from the file.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ProjectParameter = New ProjectParameter()
        VersionInfo = New VersionInfo
        ErrorData = New ErrorData()
    End Sub

    ''' <summary>
    ''' Replaces the beam layer settings in m_dbM.ProjectDb with those read from an encrypted XML
    ''' file whose root is "数据" and whose child elements each describe one named entry. Exceptions
    ''' from reading, decrypting or parsing the file are not caught here.
    ''' </summary>
    Public Shared Sub LoadRevitXml(ByVal pathstr As String, ByVal isFirst As Boolean)
        ' On a first load, existing data in the project store wins: the file is not even read when
        ' BeamZzDatas already holds entries.
        If isFirst Then
            If m_dbM.ProjectDb.BeamZzDatas.Count <> 0 Then
                Return
            End If
        End If
        Dim doc As XmlDocument
        doc = New XmlDocument()
        Dim settings = New XmlReaderSettings()
        ' With comments dropped by the reader, comment nodes do not turn up among the root's
        ' children, which the loop below casts to XmlElement.
        settings.IgnoreComments = True

        Dim fileData As Byte()
        fileData = System.IO.File.ReadAllBytes(pathstr)
        ' The file bytes are decrypted in memory before parsing; nothing decrypted is written back
        ' to disk.
        Dim decrpytData = FileOperate.DESDecrypt(fileData, Nothing)
        Dim filename As String = Path.GetFileNameWithoutExtension(pathstr)
        Dim reader As XmlReader
        Using writeStram = New MemoryStream(decrpytData)
            reader = XmlReader.Create(writeStram, settings)
            doc.Load(reader)
        End Using

        If doc Is Nothing Then
            Return
        End If
        ' The store is cleared only after the document has loaded, so a file that fails to load
        ' throws before the existing entries are removed.
        m_dbM.ProjectDb.ClearBeamZzData()
        ' Entries whose "量筋层名称" attribute contains "改项" are skipped entirely and never reach the
        ' store.
        Dim root = doc.SelectSingleNode("数据")
        For Each node As XmlElement In root.ChildNodes
            Dim Name = node.GetAttribute("量筋层名称")
            If Name.Contains("改项") Then
                Continue For
            End If
            Dim defaultStr = node.GetAttribute("默认量筋层")
            Dim str = node.GetAttribute("所有量筋层")
            ' Both attributes are lists split on "、"; a trailing separator yields an empty item,
            ' which the loops below skip. Example: 默认量筋层 "A、B、" and 所有量筋层 "B、C" give defaults [A]
            ' and use layers [B, C].
            Dim defaultLayers = defaultStr.Split("、"c)
            Dim useLayers = str.Split("、"c)

            Dim pBeamZzData As New BeamZzData()
            pBeamZzData.Name = Name
            For Each layer In defaultLayers
                If layer = "" Then
                    Continue For
                End If
                If layer.Contains("改项") Then
                    Continue For
                End If
                ' A layer named in both lists is kept only as a use layer, so the default and use
                ' lists never share a name.
                If useLayers.Contains(layer) Then
                    Continue For
                End If
                Dim pBZz As New BZzData()
                pBZz.IsDefault = True
                pBZz.Name = layer
                pBeamZzData.AddDefaultBZzData(pBZz)
            Next
            ' defaultCount records how many defaults survived filtering at load time; HaveUse
            ' compares the live default list against this number to detect later edits.
            pBeamZzData.defaultCount = pBeamZzData.DefaultBZzDatas.Count
            ' Use layers keep their file order and carry IsDefault False; only empty names and
            ' names containing "改项" are dropped.
            For Each layer In useLayers
                If layer = "" Then
                    Continue For
                End If
                If layer.Contains("改项") Then
                    Continue For
                End If

                Dim pBZz As New BZzData()
                pBZz.IsDefault = False
                pBZz.Name = layer
                pBeamZzData.AddUseBZzData(pBZz)
            Next

            m_dbM.ProjectDb.AddBeamZzData(pBeamZzData)

        Next

    End Sub

    ''' <summary>
    ''' Returns Nothing when the file does not exist; otherwise the file is read as plain XML, and a
    ''' malformed file throws from Deserialize.
    ''' </summary>
    Public Shared Function DeSerialize(ByVal xmlDocPath As String) As AiFmDataConfig

        If File.Exists(xmlDocPath) = False Then
            Return Nothing
        End If

        Using sr As StreamReader = New StreamReader(xmlDocPath)
            ' 创建用于序列化的XmlSerializer和集合
            Dim ser As XmlSerializer = New XmlSerializer(GetType(AiFmDataConfig))

            Dim cfg As AiFmDataConfig = CType(ser.Deserialize(sr), AiFmDataConfig)

            ' XmlPath is set after deserialization, so it always reflects the path the instance
            ' was loaded from rather than anything stored in the file.
            cfg.XmlPath = xmlDocPath

            ' Called on the newly built root with Nothing as its parent, after the whole object
            ' graph has been read.
            cfg.SetParentValue(cfg, Nothing)

            Return cfg
        End Using
    End Function


    ''' <summary>
    ''' Read-only list property backed by the compiler-generated field _listCurrPickID, which the
    ''' Add and Clear methods below use directly.
    ''' </summary>
    <XmlElement("listCurrPickID")>
    Public ReadOnly Property listCurrPickID As List(Of Long) = New List(Of Long)

    Public Sub AddCurrPickID(currPickID As Long)
        _listCurrPickID.Add(currPickID)
    End Sub
    Public Sub ClearCurrPickID()
        _listCurrPickID.Clear()
    End Sub


    <XmlElement("listDeleteElement")>
    Public ReadOnly Property listDeleteElement As List(Of Integer) = New List(Of Integer)
    Public Sub AddDeleteElement(deleteElement As Integer)
        _listDeleteElement.Add(deleteElement)
    End Sub
    Public Sub ClearDeleteElement()
    End Sub
    <XmlElement("listElement")>
    Public ReadOnly Property listElement As List(Of Integer) = New List(Of Integer)
    Public Sub AddElement(Element As Integer)
        _listElement.Add(Element)
    End Sub
    Public Sub ClearElement()
        _listElement.Clear()
    End Sub

    ''' <summary>
    ''' Pairs of structure type and floor; AddCurrCTRTypeAndFloor keeps each pair at most once.
    ''' </summary>
    <XmlElement("listCurrCTRTypeAndFloor")>
    Public ReadOnly Property listCurrCTRTypeAndFloor As List(Of CTR) = New List(Of CTR)
    ''' <summary>
    ''' Linear scan for an existing pair with the same type (case-sensitive) and floor; a duplicate
    ''' pair returns without adding, so calling twice with ("梁", 3) leaves one entry.
    ''' </summary>
    Public Sub AddCurrCTRTypeAndFloor(type As String, floor As Integer)
        For Each member In listCurrCTRTypeAndFloor
            If member.pType = type AndAlso member.pFloor = floor Then
                Return
            End If
        Next
        Dim pCTR As New CTR
        pCTR.pType = type
        pCTR.pFloor = floor
        _listCurrCTRTypeAndFloor.Add(pCTR)
    End Sub
    Public Sub ClearCurrCTRTypeAndFloor()
        _listCurrCTRTypeAndFloor.Clear()
    End Sub

    ''' <summary>
    ''' Registry of RebarLayer items keyed in practice by RebarType; the XmlElement name
    ''' "RebarLayers" is repeated once per item in the file.
    ''' </summary>
    Private _listRebarLayer As New List(Of RebarLayer)
    <XmlElement("RebarLayers")>
    Public ReadOnly Property RebarLayers As List(Of RebarLayer)
        Get
            Return _listRebarLayer
        End Get
    End Property
    ''' <summary>
    ''' Case-insensitive lookup through LCase on both sides, returning the first match or Nothing;
    ''' "ABC" finds an entry stored as "abc".
    ''' </summary>
    Public Function GetRebarLayer(value As String) As RebarLayer
        For Each arch In _listRebarLayer
            If LCase(arch.RebarType) = LCase(value) Then
                Return arch
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Appends without checking for an existing RebarType, so duplicates are possible and
    ''' GetRebarLayer then returns only the earliest one.
    ''' </summary>
    Public Function AddRebarLayer(value As String) As RebarLayer
        Dim wall = New RebarLayer
        wall.RebarType = value
        _listRebarLayer.Add(wall)
        Return wall
    End Function
    ''' <summary>
    ''' Removes only the first case-insensitive match; returns False when none is found.
    ''' </summary>
    Public Function RemoveRebarLayerByValue(value As String) As Boolean
        Dim wall = GetRebarLayer(value)
        If wall Is Nothing Then
            Return False
        End If
        Return _listRebarLayer.Remove(wall)
    End Function

    ''' <summary>
    ''' Same registry pattern as RebarLayers, keyed by DwgName with the same case-insensitive lookup
    ''' and first-match rules.
    ''' </summary>
    Private _listDwgGjLayer As New List(Of DwgGjLayer)
    <XmlElement("DwgGjLayer")>
    Public ReadOnly Property DwgGjLayers As List(Of DwgGjLayer)
        Get
            Return _listDwgGjLayer
        End Get
    End Property
    Public Function GetDwgGjLayer(value As String) As DwgGjLayer
        For Each arch In _listDwgGjLayer
            If LCase(arch.DwgName) = LCase(value) Then
                Return arch
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' No duplicate check, so a second DwgGjLayer with the same name is appended after the first
    ''' and is hidden from GetDwgGjLayer.
    ''' </summary>
    Public Function AddDwgGjLayer(value As String) As DwgGjLayer


        Dim wall = New DwgGjLayer
        wall.DwgName = value
        _listDwgGjLayer.Add(wall)
        Return wall
    End Function
    Public Function RemoveDwgGjLayerByValue(value As String) As Boolean
        Dim wall = GetDwgGjLayer(value)
        If wall Is Nothing Then
            Return False
        End If
        Return _listDwgGjLayer.Remove(wall)
    End Function

    ''' <summary>
    ''' Top of the drawing hierarchy: each DrawingList holds Drawings, each Drawing holds Borders;
    ''' all the Get* searches below walk this nesting in list order.
    ''' </summary>
    Private _listDrawingList As New List(Of DrawingList)
    <XmlElement("DrawingList")>
    Public ReadOnly Property DrawingDrawingList As List(Of DrawingList)
        Get
            Return _listDrawingList
        End Get
    End Property

    ''' <summary>
    ''' Hands the drawing lists to the base class as its data items.
    ''' </summary>
    Protected Overrides Function DataItems() As IList
        Return _listDrawingList
    End Function


    ''' <summary>
    ''' Written as an XML attribute; RbLocation and IsPickID below carry no Xml attribute and so are
    ''' written as child elements under their property names.
    ''' </summary>
    <XmlAttribute("IsNewProject")>
    Public Property IsNewProject As Boolean = False


    ''' <summary>
    ''' 层位置量筋
    ''' </summary>
    ''' <returns></returns>
    Public Property RbLocation As Boolean = False

    ''' <summary>
    ''' 是否是图面选择
    ''' </summary>
    ''' <returns></returns>
    Public Property IsPickID As Boolean = False

    ''' <summary>
    ''' 活动楼层
    ''' </summary>
    ''' <returns></returns>
    <XmlAttribute("ActivityFloor")>
    Public Property ActivityFloor As Integer

    ''' <summary>
    ''' 活动结构类型
    ''' </summary>
    ''' <returns></returns>
    <XmlAttribute("ActivityType")>
    Public Property ActivityType As String

    ''' <summary>
    ''' 工程
    ''' </summary>
    ''' <returns></returns>
    <XmlElement(GetType(ProjectParameter), DataType:="", ElementName:="ProjectParameter")>
    Public Property ProjectParameter As ProjectParameter

    ''' <summary>
    ''' 工程参数
    ''' </summary>
    ''' <returns></returns>
    <XmlElement(GetType(ProjectSet), DataType:="", ElementName:="ProjectSet")>
    Public Property ProjectSet As ProjectSet

    ''' <summary>
    ''' 版本信息
    ''' </summary>
    ''' <returns></returns>
    <XmlElement(GetType(VersionInfo), DataType:="", ElementName:="VersionInfo")>
    Public Property VersionInfo As VersionInfo

    ''' <summary>
    ''' 错误信息
    ''' </summary>
    ''' <returns></returns>
    <XmlElement(GetType(ErrorData), DataType:="", ElementName:="ErrorData")>
    Public Property ErrorData As ErrorData

    ''' <summary>
    ''' Depth-first search across every drawing list and drawing; returns the first Border with the
    ''' given ID, or Nothing when no border has it.
    ''' </summary>
    Public Function GetBorder(id As Integer) As Border
        For Each myDrawingList In _listDrawingList
            For Each myDrawing In myDrawingList.DrawingDrawings
                For Each myBorder In myDrawing.DrawingBorders
                    If myBorder.ID = id Then
                        Return myBorder
                    End If
                Next

            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Flattens all drawings into a new list; the list is new, but it holds the same Drawing
    ''' objects as the hierarchy.
    ''' </summary>
    Public Function GetDrawings() As List(Of Drawing)
        Dim listD As New List(Of Drawing)
        For Each myDrawingList In _listDrawingList
            For Each myDrawing In myDrawingList.DrawingDrawings
                listD.Add(myDrawing)
            Next
        Next
        Return listD
    End Function

    ''' <summary>
    ''' Collects every border in hierarchy order; GetTreeListDS relies on this to see all borders
    ''' before filtering by drawing name.
    ''' </summary>
    Public Function GetAllBorder() As List(Of Border)
        Dim listD As New List(Of Border)
        For Each myDrawingList In _listDrawingList
            For Each myDrawing In myDrawingList.DrawingDrawings
                For Each myBorder In myDrawing.DrawingBorders
                    listD.Add(myBorder)
                Next

            Next
        Next
        Return listD
    End Function

    ''' <summary>
    ''' Case-insensitive match on Drawing.Name, first match wins; GetNewBorderList, by contrast,
    ''' matches the parent drawing name with case.
    ''' </summary>
    Public Function GetDrawingByName(name As String) As Drawing
        Dim str As String = LCase(name)
        For Each myDrawingList In _listDrawingList
            For Each myDrawing In myDrawingList.DrawingDrawings
                Dim s1 As String = LCase(myDrawing.Name)
                If s1 = str Then
                    Return myDrawing
                End If
            Next
        Next
        Return Nothing

    End Function


    ''' <summary>
    ''' Per-instance counter for tree row ids; it starts at 100 so the first id handed out is 101,
    ''' above the header ids 0 and 3 to 10, and it is never reset, so ids keep rising across
    ''' repeated tree builds on the same instance.
    ''' </summary>
    Private mMaxId As Integer = 100
    Private Function GetMaxId() As Integer
        mMaxId += 1
        Return mMaxId
    End Function
    ''' <summary>
    ''' Builds the tree rows for the drawing named NodeName from all borders; newDicTreeListNode
    ''' receives one entry per item row, keyed by the row id, and must not already hold those ids
    ''' because Dictionary.Add throws on duplicates.
    ''' </summary>
    Public Function GetTreeListDS(ByRef newDicTreeListNode As Dictionary(Of Long, Object), NodeName As String) As List(Of NewBorder)
        Dim listJC As New List(Of NewBorder)
        Dim listPoleAndCWall As New List(Of NewBorder)
        Dim listBeam As New List(Of NewBorder)
        Dim listQWallAndMCD As New List(Of NewBorder)
        Dim listBan As New List(Of NewBorder)
        Dim listGD As New List(Of NewBorder)
        Dim listQJ As New List(Of NewBorder)
        Dim listFG As New List(Of NewBorder)
        Dim listNoGJ As New Dictionary(Of String, List(Of NewBorder))
        Dim listAllBorder = GetAllBorder()
        Return GetNewBorderList(NodeName, listAllBorder, listJC, listPoleAndCWall, listBeam, listQWallAndMCD, listBan, listGD, listQJ, listFG, listNoGJ, newDicTreeListNode)
    End Function

    ''' <param name="NodeName">绘图树那边选择的节点名称</param>
    ''' <param name="listBorder">需要组装的图框数据列表</param>
    ''' <param name="listPoleAndCWall">柱墙列表</param>
    ''' <param name="listBeam">梁列表</param>
    Public Function GetNewBorderList(NodeName As String, listBorder As List(Of Border), ByRef listJC As List(Of NewBorder), ByRef listPoleAndCWall As List(Of NewBorder), ByRef listBeam As List(Of NewBorder), ByRef listQWallAndMCD As List(Of NewBorder), ByRef listBan As List(Of NewBorder), ByRef listGD As List(Of NewBorder), ByRef listQJ As List(Of NewBorder), ByRef listFG As List(Of NewBorder), ByRef listNoGJ As Dictionary(Of String, List(Of NewBorder)), ByRef newDicTreeListNode As Dictionary(Of Long, Object)) As List(Of NewBorder)
        ' Fills the passed buckets, then returns a new flat list of header and item rows in a
        ' fixed order: 基础, 柱, 梁, 墙, 板, 阳台, 雨蓬, 飘板, 结构详图, then any other component kinds.
        For Each myBorder In listBorder
            '只加载选中节点的Border  NodeName
            If CType(myBorder.Parent, Drawing).Name <> NodeName Then
                Continue For
            End If

            Dim pole As Boolean = False
            ' A border with no component types gets "结构详图" added to its own list, so the change
            ' stays on the border after this call and it lands in the 结构详图 group.
            If myBorder.ComponentTypes.Count = 0 Then
                myBorder.ComponentTypes.Add("结构详图")
            End If
            ' One row per component, so a border tagged both 梁 and 板 appears under both headers,
            ' each row with its own id.
            For Each component In myBorder.ComponentTypes
                ' An id is taken for every component, including repeated 柱 entries that create no
                ' row, so gaps in the id sequence are expected.
                Dim id = GetMaxId()
                If component = "基础" Then
                    Dim myBorderNew As New NewBorder(id, 0, myBorder.Name, 0, myBorder.GetStrFloor, myBorder, component)
                    listJC.Add(myBorderNew)
                    newDicTreeListNode.Add(id, myBorderNew)
                ElseIf component = "柱" Then
                    ' Only the first 柱 of a border makes a row; pole resets for each border, and
                    ' later 柱 entries on the same border are appended to that row's listComponent
                    ' instead.
                    If pole = False Then
                        pole = True
                        Dim myBorderNew As New NewBorder(id, 3, myBorder.Name, 3, myBorder.GetStrFloor, myBorder, component)
                        listPoleAndCWall.Add(myBorderNew)
                        newDicTreeListNode.Add(id, myBorderNew)
                    Else
                        ' Finds the row made for this border by matching Border.ID; stops at the
                        ' first match.
                        For Each myBorderNew In listPoleAndCWall
                            If myBorderNew.myBorder.ID = myBorder.ID Then
                                myBorderNew.listComponent.Add(component)
                                Exit For
                            End If
                        Next
                    End If
                ElseIf component = "梁" Then
                    ' The number passed second equals the id of this bucket's header row built
                    ' below (0, 3 to 9, or 10), pairing each item row with its header.
                    Dim myBorderNew As New NewBorder(id, 4, myBorder.Name, 4, myBorder.GetStrFloor, myBorder, component)

                    listBeam.Add(myBorderNew)
                    newDicTreeListNode.Add(id, myBorderNew)
                ElseIf component = "墙" Then
                    Dim myBorderNew As New NewBorder(id, 5, myBorder.Name, 5, myBorder.GetStrFloor, myBorder, component)

                    listQWallAndMCD.Add(myBorderNew)
                    newDicTreeListNode.Add(id, myBorderNew)
                ElseIf component = "板" Then
                    Dim myBorderNew As New NewBorder(id, 6, myBorder.Name, 6, myBorder.GetStrFloor, myBorder, component)

                    listBan.Add(myBorderNew)
                    newDicTreeListNode.Add(id, myBorderNew)
                ElseIf component = "阳台" Then
                    Dim myBorderNew As New NewBorder(id, 7, myBorder.Name, 7, myBorder.GetStrFloor, myBorder, component)

                    listGD.Add(myBorderNew)
                    newDicTreeListNode.Add(id, myBorderNew)
                ElseIf component = "雨蓬" Then
                    Dim myBorderNew As New NewBorder(id, 8, myBorder.Name, 8, myBorder.GetStrFloor, myBorder, component)

                    listQJ.Add(myBorderNew)
                    newDicTreeListNode.Add(id, myBorderNew)
                ElseIf component = "飘板" Then
                    Dim myBorderNew As New NewBorder(id, 9, myBorder.Name, 9, myBorder.GetStrFloor, myBorder, component)

                    listFG.Add(myBorderNew)
                    newDicTreeListNode.Add(id, myBorderNew)
                Else
                    ' Any other component kind, including "结构详图", goes into listNoGJ keyed by the
                    ' component text, first with the 10 group number; non-detail groups are
                    ' re-parented further down.
                    Dim myBorderNew As New NewBorder(id, 10, myBorder.Name, 10, myBorder.GetStrFloor, myBorder, component)

                    If listNoGJ.ContainsKey(component) Then
                        listNoGJ(component).Add(myBorderNew)
                    Else
                        Dim newList As New List(Of NewBorder) From {myBorderNew}
                        listNoGJ.Add(component, newList)
                    End If

                    newDicTreeListNode.Add(id, myBorderNew)
                End If
            Next
        Next


        Dim newListJC As New List(Of NewBorder)

        Dim isNewKind = False
        ' isNewKind is True when the 基础, 柱, 梁, 墙 and 板 buckets and listNoGJ are all empty; the 阳台,
        ' 雨蓬 and 飘板 buckets are not counted. When True, no header gets missing-floor text.
        If listJC.Count = 0 AndAlso listPoleAndCWall.Count = 0 AndAlso listBeam.Count = 0 AndAlso listQWallAndMCD.Count = 0 AndAlso listBan.Count = 0 AndAlso listNoGJ.Count = 0 Then
            isNewKind = True

        End If

        ' Sorts the 基础, 柱, 梁, 墙, 板 buckets and every listNoGJ group by lowest floor; the 阳台, 雨蓬
        ' and 飘板 buckets keep the order in which their rows were added.
        Dim mycompare As New Test
        listJC.Sort(mycompare)
        listPoleAndCWall.Sort(mycompare)
        listBeam.Sort(mycompare)
        listQWallAndMCD.Sort(mycompare)
        listBan.Sort(mycompare)
        For Each listb In listNoGJ.Values
            listb.Sort(mycompare)
        Next

        ' Header rows use fixed ids with parent -1; the 基础 header never gets missing-floor text,
        ' and its count is the number of rows in its bucket.
        newListJC.Add(
                New NewBorder(0, -1, "根梁拆分生成" + CStr(listJC.Count) + "张绘图", 0, Nothing, False))
        newListJC.AddRange(listJC)
        ' Example: with display floors 1, 2, 3 and the 柱 rows covering "1,2", strFloor1 is "3", so
        ' unless isNewKind the header reads "多加载楼层3" and is flagged True. An empty string means
        ' every display floor is covered.
        Dim strFloor1 = GetNoMatchFloor(listPoleAndCWall)
        If strFloor1 = "" Then
            newListJC.Add(
                New NewBorder(3, -1, "柱墙所在绘图" + CStr(listPoleAndCWall.Count) + "张绘图", 3, Nothing, False))
        Else
            If isNewKind Then
                newListJC.Add(
                New NewBorder(3, -1, "柱墙所在绘图" + CStr(listPoleAndCWall.Count) + "张绘图", 3, Nothing, False))
            Else
                newListJC.Add(
                New NewBorder(3, -1, "柱墙所在绘图" + CStr(listPoleAndCWall.Count) + "张绘图", 3, "多加载楼层" + strFloor1, True))
            End If
        End If
        newListJC.AddRange(listPoleAndCWall)

        Dim strFloor2 = GetNoMatchFloor(listBeam)
        If strFloor2 = "" Then
            newListJC.Add(
                New NewBorder(4, -1, "梁所在绘图" + CStr(listBeam.Count) + "张绘图", 4, Nothing, False))
        Else
            If isNewKind Then
                newListJC.Add(
                New NewBorder(4, -1, "梁所在绘图" + CStr(listBeam.Count) + "张绘图", 4, Nothing, False))
            Else
                newListJC.Add(
                New NewBorder(4, -1, "梁所在绘图" + CStr(listBeam.Count) + "张绘图", 4, "多加载楼层" + strFloor2, True))
            End If
        End If
        newListJC.AddRange(listBeam)

        Dim strFloor3 = GetNoMatchFloor(listQWallAndMCD)
        If strFloor3 = "" Then
            newListJC.Add(
                New NewBorder(5, -1, "墙所在绘图" + CStr(listQWallAndMCD.Count) + "张绘图", 5, Nothing, False))
        Else
            If isNewKind Then
                newListJC.Add(
                New NewBorder(5, -1, "墙所在绘图" + CStr(listQWallAndMCD.Count) + "张绘图", 5, Nothing, False))
            Else
                newListJC.Add(
                New NewBorder(5, -1, "墙所在绘图" + CStr(listQWallAndMCD.Count) + "张绘图", 5, "多加载楼层" + strFloor3, True))
            End If
        End If
        newListJC.AddRange(listQWallAndMCD)
        Dim strFloor4 = GetNoMatchFloor(listBan)
        If strFloor4 = "" Then
            newListJC.Add(
                New NewBorder(6, -1, "所有板所在绘图" + CStr(listBan.Count) + "张绘图", 6, Nothing, False))
        Else
            If isNewKind Then
                newListJC.Add(
                New NewBorder(6, -1, "所有板所在绘图" + CStr(listBan.Count) + "张绘图", 6, Nothing, False))
            Else
                newListJC.Add(
                New NewBorder(6, -1, "所有板所在绘图" + CStr(listBan.Count) + "张绘图", 6, "多加载楼层" + strFloor4, True))
            End If
        End If
        newListJC.AddRange(listBan)
        Dim strFloor5 = GetNoMatchFloor(listGD)
        If strFloor5 = "" Then
            newListJC.Add(
                New NewBorder(7, -1, "阳台所在绘图" + CStr(listGD.Count) + "张绘图", 7, Nothing, False))
        Else
            If isNewKind Then
                newListJC.Add(
                New NewBorder(7, -1, "阳台所在绘图" + CStr(listGD.Count) + "张绘图", 7, Nothing, False))
            Else
                newListJC.Add(
                New NewBorder(7, -1, "阳台所在绘图" + CStr(listGD.Count) + "张绘图", 7, "多加载楼层" + strFloor5, True))
            End If
        End If
        newListJC.AddRange(listGD)
        Dim strFloor6 = GetNoMatchFloor(listQJ)
        If strFloor6 = "" Then
            newListJC.Add(
                New NewBorder(8, -1, "雨蓬所在绘图" + CStr(listQJ.Count) + "张绘图", 8, Nothing, False))
        Else
            If isNewKind Then
                newListJC.Add(
                New NewBorder(8, -1, "雨蓬所在绘图" + CStr(listQJ.Count) + "张绘图", 8, Nothing, False))
            Else
                newListJC.Add(
                New NewBorder(8, -1, "雨蓬所在绘图" + CStr(listQJ.Count) + "张绘图", 8, "多加载楼层" + strFloor6, True))
            End If
        End If
        newListJC.AddRange(listQJ)

        Dim strFloor7 = GetNoMatchFloor(listFG)
        If strFloor7 = "" Then
            newListJC.Add(
                New NewBorder(9, -1, "飘板所在绘图" + CStr(listFG.Count) + "张绘图", 9, Nothing, False))
        Else
            If isNewKind Then
                newListJC.Add(
                New NewBorder(9, -1, "飘板所在绘图" + CStr(listFG.Count) + "张绘图", 9, Nothing, False))
            Else
                newListJC.Add(
                New NewBorder(9, -1, "飘板所在绘图" + CStr(listFG.Count) + "张绘图", 9, "多加载楼层" + strFloor7, True))
            End If
        End If
        newListJC.AddRange(listFG)

        ' The 结构详图 header, id 10, is always present; when no border fell into that group its text
        ' shows a count of 0 and no rows follow it.
        If listNoGJ.ContainsKey("结构详图") Then
            newListJC.Add(
            New NewBorder(10, -1, "暂未识别为断面图所在绘图" + CStr(listNoGJ("结构详图").Count) + "张绘图", 10, Nothing, False))
            newListJC.AddRange(listNoGJ("结构详图"))
        Else
            newListJC.Add(
            New NewBorder(10, -1, "暂未识别为断面图所在绘图0张绘图", 10, Nothing, False))
        End If
        ' Extra component kinds get header ids 11, 12 and so on, in the dictionary's enumeration
        ' order, each passing 10 as the header's fourth value.
        Dim tempId = 10
        For Each kvOther In listNoGJ
            If kvOther.Key = "结构详图" Then
                Continue For
            End If
            tempId += 1
            newListJC.Add(
                    New NewBorder(tempId, -1, kvOther.Key & "_所在绘图" + CStr(kvOther.Value.Count) + "张绘图", 10, Nothing, False))
            For Each pnew In kvOther.Value
                ' Rows were created with parent 10; each is re-pointed to its own group header id
                ' before being appended, so they appear under that header instead of under 结构详图.
                pnew.ParentID = tempId
                newListJC.Add(pnew)
            Next
        Next

        Return newListJC
    End Function

    ''' <summary>
    ''' Builds the same header layout as GetNewBorderList from buckets created empty here; with
    ''' every bucket empty, isNewKind is True, each count in the header text is 0, and no header
    ''' gets missing-floor text.
    ''' </summary>
    Public Function GetNewTreeListDS() As List(Of NewBorder)
        Dim treeListDS As New List(Of NewBorder)

        Dim listJC As New List(Of NewBorder)
        Dim listJC2 As New List(Of NewBorder)
        Dim listJC3 As New List(Of NewBorder)
        Dim listJC4 As New List(Of NewBorder)
        Dim listJC5 As New List(Of NewBorder)
        Dim listJC6 As New List(Of NewBorder)
        Dim listJC7 As New List(Of NewBorder)
        Dim listJC8 As New List(Of NewBorder)
        Dim listJC10 As New List(Of NewBorder)

        Dim isNewKind = False
        If listJC.Count = 0 AndAlso listJC2.Count = 0 AndAlso listJC3.Count = 0 AndAlso listJC4.Count = 0 AndAlso listJC5.Count = 0 AndAlso listJC10.Count = 0 Then
            isNewKind = True

        End If

        Dim mycompare As New Test
        listJC.Sort(mycompare)
        listJC2.Sort(mycompare)
        listJC3.Sort(mycompare)
        listJC4.Sort(mycompare)
        listJC5.Sort(mycompare)
        listJC10.Sort(mycompare)

        treeListDS.Add(
                New NewBorder(0, -1, "根梁拆分生成" + CStr(listJC.Count) + "张绘图", 0, Nothing, False))
        treeListDS.AddRange(listJC)
        Dim strFloor1 = GetNoMatchFloor(listJC2)
        If strFloor1 = "" Then
            treeListDS.Add(
                New NewBorder(3, -1, "柱墙所在绘图" + CStr(listJC2.Count) + "张绘图", 3, Nothing, False))
        Else
            If isNewKind Then
                treeListDS.Add(
                New NewBorder(3, -1, "柱墙所在绘图" + CStr(listJC2.Count) + "张绘图", 3, Nothing, False))
            Else
                treeListDS.Add(
                New NewBorder(3, -1, "柱墙所在绘图" + CStr(listJC2.Count) + "张绘图", 3, "多加载楼层" + strFloor1, True))
            End If
        End If
        treeListDS.AddRange(listJC2)

        Dim strFloor2 = GetNoMatchFloor(listJC3)
        If strFloor2 = "" Then
            treeListDS.Add(
                New NewBorder(4, -1, "梁所在绘图" + CStr(listJC3.Count) + "张绘图", 4, Nothing, False))
        Else
            If isNewKind Then
                treeListDS.Add(
                New NewBorder(4, -1, "梁所在绘图" + CStr(listJC3.Count) + "张绘图", 4, Nothing, False))
            Else
                treeListDS.Add(
                New NewBorder(4, -1, "梁所在绘图" + CStr(listJC3.Count) + "张绘图", 4, "多加载楼层" + strFloor2, True))
            End If
        End If
        treeListDS.AddRange(listJC3)

        Dim strFloor3 = GetNoMatchFloor(listJC4)
        If strFloor3 = "" Then
            treeListDS.Add(
                New NewBorder(5, -1, "墙所在绘图" + CStr(listJC4.Count) + "张绘图", 5, Nothing, False))
        Else
            If isNewKind Then
                treeListDS.Add(
                New NewBorder(5, -1, "墙所在绘图" + CStr(listJC4.Count) + "张绘图", 5, Nothing, False))
            Else
                treeListDS.Add(
                New NewBorder(5, -1, "墙所在绘图" + CStr(listJC4.Count) + "张绘图", 5, "多加载楼层" + strFloor3, True))
            End If
        End If
        treeListDS.AddRange(listJC4)
        Dim strFloor4 = GetNoMatchFloor(listJC5)
        If strFloor4 = "" Then
            treeListDS.Add(
                New NewBorder(6, -1, "所有板所在绘图" + CStr(listJC5.Count) + "张绘图", 6, Nothing, False))
        Else
            If isNewKind Then
                treeListDS.Add(
                New NewBorder(6, -1, "所有板所在绘图" + CStr(listJC5.Count) + "张绘图", 6, Nothing, False))
            Else
                treeListDS.Add(
                New NewBorder(6, -1, "所有板所在绘图" + CStr(listJC5.Count) + "张绘图", 6, "多加载楼层" + strFloor4, True))
            End If
        End If
        treeListDS.AddRange(listJC5)
        Dim strFloor5 = GetNoMatchFloor(listJC6)
        If strFloor5 = "" Then
            treeListDS.Add(
                New NewBorder(7, -1, "阳台所在绘图" + CStr(listJC6.Count) + "张绘图", 7, Nothing, False))
        Else
            If isNewKind Then
                treeListDS.Add(
                New NewBorder(7, -1, "阳台所在绘图" + CStr(listJC6.Count) + "张绘图", 7, Nothing, False))
            Else
                treeListDS.Add(
                New NewBorder(7, -1, "阳台所在绘图" + CStr(listJC6.Count) + "张绘图", 7, "多加载楼层" + strFloor5, True))
            End If
        End If
        treeListDS.AddRange(listJC6)
        Dim strFloor6 = GetNoMatchFloor(listJC7)
        If strFloor6 = "" Then
            treeListDS.Add(
                New NewBorder(8, -1, "雨蓬所在绘图" + CStr(listJC7.Count) + "张绘图", 8, Nothing, False))
        Else
            If isNewKind Then
                treeListDS.Add(
                New NewBorder(8, -1, "雨蓬所在绘图" + CStr(listJC7.Count) + "张绘图", 8, Nothing, False))
            Else
                treeListDS.Add(
                New NewBorder(8, -1, "雨蓬所在绘图" + CStr(listJC7.Count) + "张绘图", 8, "多加载楼层" + strFloor6, True))
            End If
        End If
        treeListDS.AddRange(listJC7)

        Dim strFloor7 = GetNoMatchFloor(listJC8)
        If strFloor7 = "" Then
            treeListDS.Add(
                New NewBorder(9, -1, "飘板所在绘图" + CStr(listJC8.Count) + "张绘图", 9, Nothing, False))
        Else
            If isNewKind Then
                treeListDS.Add(
                New NewBorder(9, -1, "飘板所在绘图" + CStr(listJC8.Count) + "张绘图", 9, Nothing, False))
            Else
                treeListDS.Add(
                New NewBorder(9, -1, "飘板所在绘图" + CStr(listJC8.Count) + "张绘图", 9, "多加载楼层" + strFloor7, True))
            End If
        End If
        treeListDS.AddRange(listJC8)

        treeListDS.Add(
            New NewBorder(10, -1, "暂未识别为断面图所在绘图" + CStr(listJC10.Count) + "张绘图", 10, Nothing, False))
        treeListDS.AddRange(listJC10)

        Return treeListDS
    End Function
    ''' <summary>
    ''' 获取没有匹配到的楼层
    ''' </summary>
    ''' <returns></returns>
    Private Function GetNoMatchFloor(ByVal listGj As List(Of NewBorder)) As String
        ' The display floor list is read from the shared floor manager on every call, so the
        ' result follows its current contents.
        Dim listFloor As List(Of FloorLevel) = m_dbM.FloorManager.DisPlayFloorList
        Dim lisFloorNum As New List(Of String)
        For Each floor In listFloor
            lisFloorNum.Add(floor.NumDisplay)
        Next
        ' An empty or missing bucket covers no floors, so every display floor is returned, e.g.
        ' "1,2,3".
        If listGj Is Nothing OrElse listGj.Count = 0 Then
            '全匹配
            Return GroupStr(lisFloorNum)
        Else
            Dim liMatch As New List(Of String)

            ' Each row's floorStr is a comma-separated floor list; empty items from ",," or
            ' trailing commas are skipped and repeated floors are kept once.
            For Each gj In listGj
                Dim array As String() = gj.floorStr.Split(New Char() {","c})
                For Each flv In array
                    If flv = "" Then
                        Continue For
                    End If
                    If liMatch.Contains(flv) = False Then
                        liMatch.Add(flv)
                    End If
                Next
            Next
            ' The index advances only when nothing was removed, because List.Remove shifts the
            ' next item into slot i; advancing anyway would skip it.
            Dim i As Integer = 0
            While i <= lisFloorNum.Count - 1
                Dim isR As Boolean = False
                For Each macthFloor In liMatch
                    If macthFloor = lisFloorNum(i) Then
                        lisFloorNum.Remove(lisFloorNum(i))
                        isR = True
                        Exit For
                    End If
                Next
                If isR = False Then
                    i = i + 1
                End If
            End While

            Return GroupStr(lisFloorNum)
        End If

    End Function
    ''' <summary>
    ''' Joins the floors with commas: each item gets a leading comma and Mid from position 2 drops
    ''' the first one, so ["1", "2"] becomes "1,2" and an empty list gives "".
    ''' </summary>
    Private Function GroupStr(ByVal lisFloorNum As List(Of String)) As String
        Dim outStr = ""
        For Each floorNum In lisFloorNum
            outStr = outStr & "," & floorNum
        Next
        outStr = Mid(outStr, 2)
        Return outStr

    End Function
    ''' <summary>
    ''' 获取最大id
    ''' </summary>
    ''' <returns></returns>
    Public Function GetMaxIDToTreeListByAllBorder() As Long
        ' Returns the largest Border.ID in the hierarchy, or 0 when there are no borders or none
        ' has an ID above 0.
        Dim maxID As Long = 0
        For Each drawinglist In _listDrawingList

            For Each drawing In drawinglist.DrawingDrawings
                For Each mybolder In drawing.DrawingBorders
                    If mybolder.ID > maxID Then
                        maxID = mybolder.ID
                    End If
                Next
            Next
        Next

        Return maxID
    End Function

    '有些量筋层信息
    Private _listBeamZzData As New List(Of BeamZzData)
    ''' <summary>
    ''' Beam layer settings per name; LoadRevitXml fills the copy held in m_dbM.ProjectDb through
    ''' ClearBeamZzData and AddBeamZzData.
    ''' </summary>
    <XmlElement("BeamZzDatas")>
    Public ReadOnly Property BeamZzDatas As List(Of BeamZzData)
        Get
            Return _listBeamZzData
        End Get
    End Property

    Public Sub AddBeamZzData(pBeamZzData As BeamZzData)
        _listBeamZzData.Add(pBeamZzData)
    End Sub
    ''' <summary>
    ''' Removes by reference, so only the exact BeamZzData object passed is removed.
    ''' </summary>
    Public Sub RemoveBeamZzData(pBeamZzData As BeamZzData)
        _listBeamZzData.Remove(pBeamZzData)
    End Sub

    Public Sub ClearBeamZzData()
        _listBeamZzData.Clear()
    End Sub

    ''' <summary>
    ''' Exact, case-sensitive name match; returns the first entry with that name or Nothing.
    ''' </summary>
    Public Function GetBeamZzData(pName As String) As BeamZzData
        For Each member In BeamZzDatas
            If member.Name = pName Then
                Return member
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the stored entry's own list, so changes by the caller change the stored data; for an
    ''' unknown name a new empty list is returned, and anything added to it is not stored.
    ''' </summary>
    Public Function GetListDefault(pName As String) As List(Of BZzData)
        For Each member In BeamZzDatas
            If member.Name = pName Then
                Return member.DefaultBZzDatas
            End If
        Next
        Return New List(Of BZzData)
    End Function

    ''' <summary>
    ''' Same rules as GetListDefault, applied to the use layers.
    ''' </summary>
    Public Function GetListUse(pName As String) As List(Of BZzData)
        For Each member In BeamZzDatas
            If member.Name = pName Then
                Return member.UseBZzDatas
            End If
        Next
        Return New List(Of BZzData)
    End Function

    ''' <summary>
    ''' Orders tree rows by the lowest floor of each row's border, comparing Level first and
    ''' NumDisplay only on equal levels; used by List.Sort in both tree builders.
    ''' </summary>
    Private Class Test
        Implements IComparer(Of NewBorder)
        ''' <summary>
        ''' 对于String也有3中情况：1、A 2、1楼 3、A楼  根据我们公司的业务优先级应为，2>3>1，如果是2的格式，根据切换后的值排序
        ''' </summary>
        ''' <param name="x"></param>
        ''' <param name="y"></param>
        ''' <returns></returns>
        Public Function Compare(x As NewBorder, y As NewBorder) As Integer Implements IComparer(Of NewBorder).Compare
            ' A row whose border has no lowest floor sorts before any row that has one; two such
            ' rows compare equal.
            Dim xFloor = x.myBorder.GetMinFloor()
            Dim yFloor = y.myBorder.GetMinFloor()
            If xFloor Is Nothing Then
                If yFloor Is Nothing Then
                    Return 0
                Else
                    Return -1
                End If
            Else
                If yFloor Is Nothing Then
                    Return 1
                Else

                    If xFloor.Level > yFloor.Level Then
                        Return 1
                    ElseIf xFloor.Level < yFloor.Level Then
                        Return -1
                    Else
                        ' m1 captures a leading signed integer, and m2 the first run of digits
                        ' after any non-digits. Example: "2夹1" gives m1 2, m2 1; "A" does not
                        ' match.
                        Dim xMatch As Match = Regex.Match(xFloor.NumDisplay, "^(?<m1>[+-]*\d+)\D*(?<m2>\d*)")
                        Dim yMatch As Match = Regex.Match(yFloor.NumDisplay, "^(?<m1>[+-]*\d+)\D*(?<m2>\d*)")
                        ' Neither text starts with digits: numeric texts compare by value, a
                        ' non-numeric text sorts before a numeric one, and two non-numeric texts
                        ' are equal.
                        If xMatch.Success = False AndAlso yMatch.Success = False Then
                            If IsNumeric(xFloor.NumDisplay) AndAlso IsNumeric(yFloor.NumDisplay) Then
                                If CInt(xFloor.NumDisplay) > CInt(yFloor.NumDisplay) Then
                                    Return 1
                                ElseIf CInt(xFloor.NumDisplay) < CInt(yFloor.NumDisplay) Then
                                    Return -1
                                Else
                                    Return 0
                                End If
                            ElseIf IsNumeric(xFloor.NumDisplay) = False AndAlso IsNumeric(yFloor.NumDisplay) Then
                                Return -1
                            ElseIf IsNumeric(xFloor.NumDisplay) Then
                                Return 1
                            Else
                                Return 0
                            End If
                        ElseIf xMatch.Success AndAlso yMatch.Success Then
                            ' Both start with digits: compare m1, then m2 through Val, which reads
                            ' an empty m2 as 0. Example: "2" against "2夹1" gives m1 2 for both and
                            ' m2 0 against 1, so "2" sorts first.
                            Dim xInt1 = CInt(xMatch.Groups("m1").Value)
                            Dim yInt1 = CInt(yMatch.Groups("m1").Value)
                            If xInt1 > yInt1 Then
                                Return 1
                            ElseIf xInt1 < yInt1 Then
                                Return -1
                            Else
                                Dim xInt2 = Val(xMatch.Groups("m2").Value)
                                Dim yInt2 = Val(yMatch.Groups("m2").Value)
                                If xInt2 > yInt2 Then
                                    Return 1
                                ElseIf xInt2 < yInt2 Then
                                    Return -1
                                Else
                                    Return 0
                                End If

                            End If
                        ElseIf xMatch.Success Then
                            ' Only x starts with digits: against a numeric y it compares m1 with
                            ' y's value and places x after y when they are equal; against a
                            ' non-numeric y, x always sorts after.
                            If IsNumeric(yFloor.NumDisplay) Then
                                Dim xInt1 = CInt(xMatch.Groups("m1").Value)
                                If xInt1 > CInt(yFloor.NumDisplay) Then
                                    Return 1
                                ElseIf xInt1 < CInt(yFloor.NumDisplay) Then
                                    Return -1
                                Else
                                    Return 1
                                End If
                            Else
                                Return 1
                            End If
                        Else
                            ' Mirror of the branch above with x and y swapped: y goes after x on
                            ' equal values or when x is not numeric.
                            If IsNumeric(xFloor.NumDisplay) Then
                                Dim yInt1 = CInt(yMatch.Groups("m1").Value)
                                If yInt1 > CInt(xFloor.NumDisplay) Then
                                    Return -1
                                ElseIf yInt1 < CInt(xFloor.NumDisplay) Then
                                    Return 1
                                Else
                                    Return -1
                                End If
                            Else
                                Return -1
                            End If
                        End If
                    End If
                End If
            End If

        End Function
    End Class

    ''' <summary>
    ''' 识别CAD图中量筋设置信息类
    ''' </summary>
    <XmlRoot("BeamZzData")>
    Public Class BeamZzData
        ''' <summary>
        ''' Parameterless constructor needed by XmlSerializer; the two layer lists are created by
        ''' their field initialisers, not here.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Name is matched exactly by GetBeamZzData, GetListDefault and GetListUse.
        ''' </summary>
        <XmlAttribute("Name")>
        <DisplayName("Name")>
        Public Property Name As String

        ''' <summary>
        ''' 默认量筋层数量
        ''' </summary>
        ''' <returns></returns>
        <XmlAttribute("DefaultCount")>
        <DisplayName("DefaultCount")>
        Public Property defaultCount As Integer

        ''' <summary>
        ''' Default layer names joined with "/", with the leading slash dropped by Mid, e.g. "A/B";
        ''' being a read-only string it is rebuilt on every read and not written by XmlSerializer.
        ''' </summary>
        <XmlAttribute("Value")>
        <DisplayName("Value")>
        Public ReadOnly Property Value As String
            Get
                Dim strOut = ""

                For Each memer In DefaultBZzDatas
                    strOut = strOut & "/" & memer.Name
                Next
                strOut = Mid(strOut, 2)
                Return strOut
            End Get
        End Property

        ''' <summary>
        ''' The two lists are separate: LoadRevitXml never puts a name in both, and IsDefault is
        ''' True on entries it adds to the first list and False on those in the second.
        ''' </summary>
        Private _listDefaultBZzData As New List(Of BZzData)
        Private _listUseBZzData As New List(Of BZzData)

        ''' <summary>
        ''' Hidden from property grids through Browsable(False), while still written to XML under
        ''' "DefaultBZzDatas".
        ''' </summary>
        <XmlElement("DefaultBZzDatas")>
        <Browsable(False)>
        Public ReadOnly Property DefaultBZzDatas As List(Of BZzData)
            Get
                Return _listDefaultBZzData
            End Get
        End Property
        ''' <summary>
        ''' Appends without a duplicate check; remove methods remove by reference.
        ''' </summary>
        Public Sub AddDefaultBZzData(pBZzData As BZzData)
            _listDefaultBZzData.Add(pBZzData)
        End Sub
        Public Sub RemoveDefaultBZzData(pBZzData As BZzData)
            _listDefaultBZzData.Remove(pBZzData)
        End Sub

        <XmlElement("UseBZzDatas")>
        <Browsable(False)>
        Public ReadOnly Property UseBZzDatas As List(Of BZzData)
            Get
                Return _listUseBZzData
            End Get
        End Property
        Public Sub AddUseBZzData(pBZzData As BZzData)
            _listUseBZzData.Add(pBZzData)
        End Sub
        Public Sub RemoveUseBZzData(pBZzData As BZzData)
            _listUseBZzData.Remove(pBZzData)
        End Sub

        ''' <summary>
        ''' Reports whether the default layers differ from their loaded state: True if their count
        ''' no longer matches defaultCount or any default entry has IsDefault False. Example:
        ''' defaultCount 2 with one default removed gives count 1 and True.
        ''' </summary>
        Public Function HaveUse() As Boolean
            If defaultCount <> DefaultBZzDatas.Count Then
                Return True
            End If
            For Each memer In DefaultBZzDatas
                If memer.IsDefault = False Then
                    Return True
                End If
            Next
            Return False
        End Function
    End Class

    ''' <summary>
    ''' One layer name plus whether it came from the default list; LoadRevitXml sets IsDefault True
    ''' for defaults and False for use layers.
    ''' </summary>
    <XmlRoot("BZzData")>
    Public Class BZzData
        Public Sub New()
            MyBase.New()
        End Sub

        <DisplayName("Name")>
        <XmlAttribute("Name")>
        Public Property Name As String

        ''' <summary>
        ''' 是否是默认
        ''' </summary>
        ''' <returns></returns>
        <DisplayName("IsDefault")>
        <Browsable(False)>
        <XmlAttribute("IsDefault")>
        Public Property IsDefault As Boolean
    End Class

    ''' <summary>
    ''' Public field, so XmlSerializer writes and reads it as a child element named after the field.
    ''' </summary>
    Public mXSymbleColumnRebarHandle As String '柱表中的项目标题柱类型的句柄
End Class


End Namespace
