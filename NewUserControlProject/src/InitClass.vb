' Sets up shared state for a Revit add-in. Init records the given path and wraps a RefreshDatas
' handler in a Revit ExternalEvent. It then fills the list of type and class name pairs and loads
' two category lists from XML files next to the running assembly. ReadTjOstXml and ReadJzOstXml
' take the same steps and differ only in file name and target list. Results go to fields such as
' m_LoadDataList, TJElem and JZElem, so Init must run before any code reads them or raises
' m_UserEx1Event.
Imports System.Xml
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports BaseControlLib
Imports ProjectXmlAndImge

Public Class InitClass
    ''' <summary>
    ''' Each list is replaced with a new instance rather than cleared, so calling Init again
    ''' discards earlier entries instead of appending to them.
    ''' </summary>
    Public Sub Init(Path As String)
        SysPath = Path
        m_Userselect = New RefreshDatas()
        ' The handler is kept in m_Userselect and its event in m_UserEx1Event. Raising that event
        ' later lets Revit call the handler when the API is available.
        m_UserEx1Event = ExternalEvent.Create(m_Userselect)
        InitLoadData()
        '工艺自定义	
        ReadTjOstXml()
        '建筑自定义
        ReadJzOstXml()
    End Sub
    ''' <summary>
    ''' Each call starts JZElem afresh, so when loadXml returns Nothing the list stays empty rather
    ''' than keeping old values. Every child element of the root contributes at most one category,
    ''' and a repeated name adds a repeated entry.
    ''' </summary>
    Public Sub ReadJzOstXml()
        JZElem = New List(Of Integer)
        Dim configLib As New docConfigLib
        ' The file is looked up in the folder of the executing assembly, not under the Path given
        ' to Init.
        Dim filename As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\collabPbAndCons.pbcnf"
        Dim doc As XmlDocument = configLib.loadXml(filename)
        If doc IsNot Nothing Then
            Dim root = doc.DocumentElement
            For Each element As XmlElement In root.ChildNodes
                Dim categoryName As String = element.GetAttribute("CategoryName")
                ' Enum.Parse is case-sensitive here and throws for text that is neither a member
                ' name nor a number, which ends the loop with the categories read so far already
                ' added. Numeric text is accepted, so "12345" parses to a BuiltInCategory holding
                ' 12345.
                Dim category = CType([Enum].Parse(GetType(Autodesk.Revit.DB.BuiltInCategory), categoryName), Autodesk.Revit.DB.BuiltInCategory)
                ' IsDefined filters such numeric values: a parsed 12345 with no matching member is
                ' skipped, while a real member name passes and its integer value is stored.
                If [Enum].IsDefined(GetType(Autodesk.Revit.DB.BuiltInCategory), category) Then
                    JZElem.Add(CType(category, Integer))
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Follows the same steps as ReadJzOstXml but reads batchRefElement.pbcnf into TJElem.
    ''' </summary>
    Public Sub ReadTjOstXml()
        TJElem = New List(Of Integer)
        Dim configLib As New docConfigLib
        Dim filename As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\batchRefElement.pbcnf"
        Dim doc As XmlDocument = configLib.loadXml(filename)
        If doc IsNot Nothing Then
            Dim root = doc.DocumentElement
            For Each element As XmlElement In root.ChildNodes
                Dim categoryName As String = element.GetAttribute("CategoryName")
                Dim category = CType([Enum].Parse(GetType(Autodesk.Revit.DB.BuiltInCategory), categoryName), Autodesk.Revit.DB.BuiltInCategory)
                If [Enum].IsDefined(GetType(Autodesk.Revit.DB.BuiltInCategory), category) Then
                    TJElem.Add(CType(category, Integer))
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Entries are added in a fixed order and the list keeps that order. Several type names share
    ''' className "Item", while the others use their own type name as the class name.
    ''' </summary>
    Public Sub InitLoadData()
        m_LoadDataList = New List(Of LoadDataList)
        '工程
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "ProjectBaseFamily",
            .className = "Item"
        })
        '工程阶段
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "ProjectStage",
            .className = "ProjectStage"
        })
        '专业
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "SpecialtyTab",
            .className = "Item"
        })
        '子项
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "PDJiTab",
            .className = "Item"
        })
        '部位
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "PDWeiTab",
            .className = "Item"
        })
        '系统
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "MXiTongTab",
            .className = "Item"
        })
        '范围
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "MFanWeiTab",
            .className = "Item"
        })
        'IFC
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "IFCClassificationCodeitem",
            .className = "IFCClassificationCodeitem"
        })
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "IFCClassificationCodeObjectitem",
            .className = "IFCClassificationCodeObjectitem"
        })
        '空间
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "Areaitem",
            .className = "Areaitem"
        })
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "Roomitem",
            .className = "Roomitem"
        })
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "ProjectItems",
            .className = "Item"
        })
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "ProjectSubItems",
            .className = "Item"
        })

        '单位工程 20241116
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "DanWeiGongCheng",
            .className = "Item"
        })
        '区域集合 20240817
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "RegionSet",
            .className = "Item"
        })
        '区域 20240910
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "DanTiQuY",
            .className = "Item"
        })

        '专业细分	DisciplinesName
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "DisciplinesTab",
            .className = "DisciplinesTab"
        })

        '参照部件 20240511
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "ItemRef",
            .className = "ItemRef"
        })
        '标段 20240924
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "BiaoDuan",
            .className = "Item"
        })
        ' 设计单位 建设单位 施工单位等 20240922
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "Units",
            .className = "Item"
        })
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "FamilyCodeClassification",
            .className = "Item"
        })
        ' 父子构件	 20241230
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "ParentFamily",
            .className = "ParentFamily"
        })
        m_LoadDataList.Add(New LoadDataList With {
            .typeName = "ChildFamily",
            .className = "Item"
        })
    End Sub
End Class

''' <summary>
''' Pairs a type name with a class name. Both fields are public and are set through object
''' initializers in InitLoadData.
''' </summary>
Public Class LoadDataList
    Public typeName As String = ""
    Public className As String = ""
End Class
