Imports System.Xml
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports BaseControlLib
Imports ProjectXmlAndImge

Public Class InitClass
    Public Sub Init(Path As String)
        SysPath = Path
        m_Userselect = New RefreshDatas()
        ' External events must be created while the Revit API context is valid, as during
        ' start-up. Raising the event later runs the RefreshDatas handler inside that context.
        m_UserEx1Event = ExternalEvent.Create(m_Userselect)
        InitLoadData()
        '工艺自定义	
        ReadTjOstXml()
        '建筑自定义
        ReadJzOstXml()
    End Sub
    ''' <summary>
    ''' Fills JZElem with the integer values of the categories listed in collabPbAndCons.pbcnf.
    ''' </summary>
    Public Sub ReadJzOstXml()
        ' Recreated on each call, so a second read replaces the list instead of appending to it.
        ' The list stays empty when no document is loaded.
        JZElem = New List(Of Integer)
        Dim configLib As New docConfigLib
        ' The config file is read from the add-in assembly's folder, not from SysPath.
        Dim filename As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\collabPbAndCons.pbcnf"
        Dim doc As XmlDocument = configLib.loadXml(filename)
        If doc IsNot Nothing Then
            Dim root = doc.DocumentElement
            ' Every child of the root must be an element, because a comment or text node fails the
            ' XmlElement cast.
            For Each element As XmlElement In root.ChildNodes
                Dim categoryName As String = element.GetAttribute("CategoryName")
                ' Enum.Parse throws on an unknown name or a missing attribute (GetAttribute then
                ' gives an empty string), which stops the whole read. It also accepts numeric
                ' strings.
                Dim category = CType([Enum].Parse(GetType(Autodesk.Revit.DB.BuiltInCategory), categoryName), Autodesk.Revit.DB.BuiltInCategory)
                ' A numeric string parses to any integer, so IsDefined drops values that are not
                ' real BuiltInCategory members.
                If [Enum].IsDefined(GetType(Autodesk.Revit.DB.BuiltInCategory), category) Then
                    JZElem.Add(CType(category, Integer))
                End If
            Next
        End If
    End Sub
    Public Sub ReadTjOstXml()
        ' Same rules as ReadJzOstXml, filling TJElem from batchRefElement.pbcnf.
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
    Public Sub InitLoadData()
        ' Rebuilt on every call, and entries keep insertion order. Each typeName is paired with
        ' the class its items use, and many types share "Item".
        m_LoadDataList = New List(Of LoadDataList)
        '工程
        Dim prjfm As New LoadDataList With {
            .typeName = "ProjectBaseFamily",
            .className = "Item"
        }
        m_LoadDataList.Add(prjfm)
        '工程阶段
        Dim prjStage As New LoadDataList With {
            .typeName = "ProjectStage",
            .className = "ProjectStage"
        }
        m_LoadDataList.Add(prjStage)
        '专业
        Dim prjSpec As New LoadDataList With {
            .typeName = "SpecialtyTab",
            .className = "Item"
        }
        m_LoadDataList.Add(prjSpec)
        '子项
        Dim pdj As New LoadDataList With {
            .typeName = "PDJiTab",
            .className = "Item"
        }
        m_LoadDataList.Add(pdj)
        '部位
        Dim pdw As New LoadDataList With {
            .typeName = "PDWeiTab",
            .className = "Item"
        }
        m_LoadDataList.Add(pdw)
        '系统
        Dim mxs As New LoadDataList With {
            .typeName = "MXiTongTab",
            .className = "Item"
        }
        m_LoadDataList.Add(mxs)
        '范围
        Dim mfw As New LoadDataList With {
            .typeName = "MFanWeiTab",
            .className = "Item"
        }
        m_LoadDataList.Add(mfw)
        'IFC
        Dim mIFC As New LoadDataList With {
            .typeName = "IFCClassificationCodeitem",
            .className = "IFCClassificationCodeitem"
        }
        m_LoadDataList.Add(mIFC)
        Dim mIFCobj As New LoadDataList With {
            .typeName = "IFCClassificationCodeObjectitem",
            .className = "IFCClassificationCodeObjectitem"
        }
        m_LoadDataList.Add(mIFCobj)
        '空间
        Dim marea As New LoadDataList With {
            .typeName = "Areaitem",
            .className = "Areaitem"
        }
        m_LoadDataList.Add(marea)
        Dim mroom As New LoadDataList With {
            .typeName = "Roomitem",
            .className = "Roomitem"
        }
        m_LoadDataList.Add(mroom)
        Dim mprjitems As New LoadDataList With {
            .typeName = "ProjectItems",
            .className = "Item"
        }
        m_LoadDataList.Add(mprjitems)
        Dim mprjsubitems As New LoadDataList With {
            .typeName = "ProjectSubItems",
            .className = "Item"
        }
        m_LoadDataList.Add(mprjsubitems)

        '单位工程 20241116
        Dim mdwgctitems As New LoadDataList With {
            .typeName = "DanWeiGongCheng",
            .className = "Item"
        }
        m_LoadDataList.Add(mdwgctitems)
        '区域集合 20240817
        Dim mareaGptitems As New LoadDataList With {
            .typeName = "RegionSet",
            .className = "Item"
        }
        m_LoadDataList.Add(mareaGptitems)
        '区域 20240910
        Dim mareaitems As New LoadDataList With {
            .typeName = "DanTiQuY",
            .className = "Item"
        }
        m_LoadDataList.Add(mareaitems)

        '专业细分	DisciplinesName
        Dim mDisciplines As New LoadDataList With {
            .typeName = "DisciplinesTab",
            .className = "DisciplinesTab"
        }
        m_LoadDataList.Add(mDisciplines)

        '参照部件 20240511
        Dim mRefObj As New LoadDataList With {
            .typeName = "ItemRef",
            .className = "ItemRef"
        }
        m_LoadDataList.Add(mRefObj)
        '标段 20240924
        Dim mBid As New LoadDataList With {
            .typeName = "BiaoDuan",
            .className = "Item"
        }
        m_LoadDataList.Add(mBid)
        ' 设计单位 建设单位 施工单位等 20240922
        Dim murl As New LoadDataList With {
            .typeName = "Units",
            .className = "Item"
        }
        m_LoadDataList.Add(murl)
        Dim mFamItem As New LoadDataList With {
            .typeName = "FamilyCodeClassification",
            .className = "Item"
        }
        m_LoadDataList.Add(mFamItem)
        ' 父子构件	 20241230
        Dim purl As New LoadDataList With {
            .typeName = "ParentFamily",
            .className = "ParentFamily"
        }
        m_LoadDataList.Add(purl)
        Dim curl As New LoadDataList With {
            .typeName = "ChildFamily",
            .className = "Item"
        }
        m_LoadDataList.Add(curl)
    End Sub
End Class

''' <summary>
''' One registered data type. typeName names it and className names its item class; both default to
''' empty strings.
''' </summary>
Public Class LoadDataList
    Public typeName As String = ""
    Public className As String = ""
End Class
