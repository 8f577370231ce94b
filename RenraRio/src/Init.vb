' Opens a project database and prepares it for use. GetDbMangeDb builds the manager, syncs the
' project file with its backup copy, and then reads the data. If the read succeeds, it loads the
' rebar table through InitRebar, turns on label display for several component types and runs
' command setup. If the read fails, it deletes the backup and returns Nothing, so none of the
' later steps run.
Imports DbManager
Imports NetExtension
Public Class Init


    ''' <summary>
    ''' Maps each child's Name attribute under the /Rebar root of DbData\Rebar.xml to a list with
    ''' one SideType per grandchild element; a repeated Name makes Dictionary.Add throw.
    ''' </summary>
    Private Shared Function InitRebar(ByVal sysPath As String) As Dictionary(Of String, List(Of SideType))
        Dim strXmlPath As String = (sysPath & "DbData\Rebar.xml")
        Dim xml As Xml.XmlDocument = New Xml.XmlDocument
        xml.Load(strXmlPath)
        Dim dictReBar As Dictionary(Of String, List(Of SideType)) = New Dictionary(Of String, List(Of SideType))
        Dim pd微透明钢板Nodes As Xml.XmlNode = xml.SelectSingleNode("/Rebar")
        For Each node As Xml.XmlElement In pd微透明钢板Nodes.ChildNodes
            Dim listSideType As List(Of SideType) = New List(Of SideType)

            Dim secName As String = node.GetAttribute("Name")
            For Each itemNode As Xml.XmlElement In node.ChildNodes
                Dim LongitudinalRebarCount As String = itemNode.GetAttribute("LongitudinalRebarCount")
                Dim listHoopingRebar As List(Of String) = New List(Of String)
                Dim listCircleHoopingRebar As List(Of String) = New List(Of String)
                ' Only HoopingRebar and CircleHoopingRebar children are read, their Count
                ' attributes kept as strings in document order; other element names are skipped.
                For Each childNode As Xml.XmlElement In itemNode.ChildNodes

                    If childNode.Name = "HoopingRebar" Then
                        Dim strHoopingRebarCount As String = childNode.GetAttribute("Count")
                        listHoopingRebar.Add(strHoopingRebarCount)
                    ElseIf childNode.Name = "CircleHoopingRebar" Then
                        Dim strHoopingRebarCount As String = childNode.GetAttribute("Count")
                        listCircleHoopingRebar.Add(strHoopingRebarCount)
                    End If

                Next

                Dim typeNew As SideType = New SideType
                typeNew.LongitudinalRebarCount = LongitudinalRebarCount
                typeNew.listHoopingRebar = listHoopingRebar
                typeNew.listCircleHoopingRebar = listCircleHoopingRebar
                listSideType.Add(typeNew)
            Next
            dictReBar.Add(secName, listSideType)
        Next
        Return dictReBar
    End Function

    Public Shared Function GetDbMangeDb(ByVal sysPath As String, ByVal projectSrcPath As String, ByVal projectName As String) As DbManager
        Dim dbManag As DbManager = New DbManager(sysPath, projectSrcPath, projectName)
        Dim strSrcProjectPath As String = dbManag.GetSrcProjectPath()
        Dim strBakProjectPath As String = dbManag.GetProjectBakFristPath()
        dbManag.FileManager.Init(dbManag)
        Dim isSrcPath As Boolean
        ' With no project file, ReadData gets True; otherwise the file is first synced with its
        ' backup and ReadData gets False.
        If (System.IO.File.Exists(strSrcProjectPath) = False) Then
            '没有数据库文件
            isSrcPath = dbManag.ReadData(True)
        Else
            '将备份文件移动到源文件
            If (System.IO.File.Exists(strBakProjectPath)) Then
                ' An existing backup takes precedence, so the project file is overwritten with the
                ' backup's contents before reading.
                System.IO.File.Delete(strSrcProjectPath)
                System.IO.File.Copy(strBakProjectPath, strSrcProjectPath, True)
            Else
                ' With no backup yet, one is created from the current project file.
                System.IO.File.Copy(strSrcProjectPath, strBakProjectPath, True)
            End If

            isSrcPath = dbManag.ReadData(False)
        End If

        If (isSrcPath) Then
            Dim dictbeam As Dictionary(Of String, List(Of SideType)) = InitRebar(sysPath)
            dbManag.listSideType = dictbeam
            SetBeamNameVisible(True)
        Else
            ' A failed read removes the backup, so the next open starts without one.
            System.IO.File.Delete(strBakProjectPath)
            Return Nothing
        End If
        ' Reached only after a successful read and rebar load.
        dbManag.FileManager.ProjectOpenBak()
        InitObject()

        Return dbManag
    End Function

    ''' <summary>
    ''' Runs command-manager setup as the last step of opening a project.
    ''' </summary>
    Private Shared Sub InitObject()

        BelneVia.Command.ExcuteCmdManager.InitDta()
    End Sub

    ''' <summary>
    ''' Sets name and size display for CL, FZ, KL, LB and QL, and full-name display for KZBZ, KZZ
    ''' and LLZ, through m_DbM rather than a manager passed in, so m_DbM must be usable when this
    ''' runs.
    ''' </summary>
    Private Shared Sub SetBeamNameVisible(ByVal isVisible As Boolean)
        m_DbM.SystemDb.ComponentType.SetIsDisplayName("CL", isVisible)
        m_DbM.SystemDb.ComponentType.SetIsDisplaySize("CL", isVisible)

        m_DbM.SystemDb.ComponentType.SetIsDisplayName("FZ", isVisible)
        m_DbM.SystemDb.ComponentType.SetIsDisplaySize("FZ", isVisible)

        m_DbM.SystemDb.ComponentType.SetIsDisplayName("KL", isVisible)
        m_DbM.SystemDb.ComponentType.SetIsDisplaySize("KL", isVisible)

        m_DbM.SystemDb.ComponentType.SetIsDisplayName("LB", isVisible)
        m_DbM.SystemDb.ComponentType.SetIsDisplaySize("LB", isVisible)

        m_DbM.SystemDb.ComponentType.SetIsDisplayName("QL", isVisible)
        m_DbM.SystemDb.ComponentType.SetIsDisplaySize("QL", isVisible)

        m_DbM.SystemDb.ComponentType.SetIsDisplayFullName("KZBZ", isVisible)
        m_DbM.SystemDb.ComponentType.SetIsDisplayFullName("KZZ", isVisible)
        m_DbM.SystemDb.ComponentType.SetIsDisplayFullName("LLZ", isVisible)
    End Sub
End Class
