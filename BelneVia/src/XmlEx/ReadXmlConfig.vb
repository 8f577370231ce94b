' Loads UI settings from XML files in an XmlConfig folder beside the executing assembly and turns
' them into plain data objects. Each public reader builds its own file path through
' GetCurrentDllPath, loads one document, walks fixed element paths under the Datas root, and fills
' lists or dictionaries from the Name attributes. The readers share no state and can be called in
' any order. Missing files, missing sections and malformed values surface as exceptions. The
' Boolean results are False only where ReadFrmConfigData finds its gate flag off.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.IO
Imports System.Xml

Namespace XmlEx
Public Class ReadXmlConfig

    ''' <summary>
    ''' Returns the assembly's folder with a trailing backslash so callers can append a relative
    ''' name directly; a location of ...\bin\X.dll yields ...\bin\.
    ''' </summary>
    Private Shared Function GetCurrentDllPath() As String
        Dim dllPath As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        Dim folderPath = Path.GetDirectoryName(dllPath)
        Return folderPath + "\"
    End Function

    Public Shared Function ReadCategryComponetData(ByRef listCpt As List(Of CcComponentData), ByRef listCategry As List(Of CcCategryData)) As Boolean
        ' Both outputs are replaced before loading, so if Load throws the caller is left holding
        ' empty lists rather than its previous ones.
        listCpt = New List(Of CcComponentData)
        listCategry = New List(Of CcCategryData)

        Dim componentPath As String = GetCurrentDllPath()
        componentPath += "XmlConfig\readComponent.xml"

        Dim doc As XmlDocument = New XmlDocument()
        doc.Load(componentPath)

        ' Every child of Categry is cast to XmlElement, so a comment or text node there throws;
        ' entries with a blank Name are skipped and document order is kept.
        Dim xnCategryRoot As XmlNode = doc.SelectSingleNode("Datas/Categry")
        '遍历分类名录
        For Each node As XmlElement In xnCategryRoot.ChildNodes
            Dim categryData As CcCategryData = New CcCategryData()

            '节点名
            categryData.Name = node.GetAttribute("Name")

            If String.IsNullOrWhiteSpace(categryData.Name) Then
                Continue For
            End If

            '图标
            categryData.Jpg = node.GetAttribute("Jpg")

            listCategry.Add(categryData)
        Next

        '遍历 Componet
        Dim xnDataRoot As XmlNode = doc.SelectSingleNode("Datas/ComponentLib")
        For Each node As XmlElement In xnDataRoot.ChildNodes
            Dim componentData As CcComponentData = New CcComponentData()

            '节点名
            componentData.Name = node.GetAttribute("Name")
            ' Blank-named components are dropped, but Categry is not checked against the category
            ' list, so a component may name a category that was never loaded.
            If String.IsNullOrWhiteSpace(componentData.Name) Then
                Continue For
            End If

            '可见性
            Dim isFrozen As String = node.GetAttribute("IsFrozen")
            ' TryParse accepts only True or False text, in any case and with surrounding spaces;
            ' anything else, such as 1 or an absent attribute, leaves IsFrozen False.
            Boolean.TryParse(isFrozen, componentData.IsFrozen)

            '分类名
            componentData.Categry = node.GetAttribute("Categry")

            '图标路径
            componentData.Jpg = node.GetAttribute("Jpg")
            listCpt.Add(componentData)
        Next

        ' Always True; any failure arrives as an exception instead.
        Return True
    End Function

    Public Shared Function ReadConfigToolTipsData() As Dictionary(Of String, ToolTipsData)
        Dim cfgPath As String = GetCurrentDllPath() + "XmlConfig\readConfig.xml"
        Dim doc As XmlDocument = New XmlDocument()
        doc.Load(cfgPath)

        Dim tipsDic As Dictionary(Of String, ToolTipsData) = New Dictionary(Of String, ToolTipsData)
        Dim xnDataRoot As XmlNode = doc.SelectSingleNode("Datas/ToolTips")

        ' Tips sit two levels down: each child of ToolTips is a group whose own children are the
        ' tips, and all groups feed one dictionary.
        For Each node As XmlElement In xnDataRoot.ChildNodes
            For Each item As XmlElement In node.ChildNodes
                Dim tipsData As ToolTipsData = New ToolTipsData
                '节点名
                tipsData.Name = item.GetAttribute("Name")
                '模块Chm路径
                tipsData.ChmPath = item.GetAttribute("Chm")
                '标题
                tipsData.Caption = item.GetAttribute("Caption")
                '描述
                tipsData.Description = item.GetAttribute("Description")
                '图片
                tipsData.Gif = item.GetAttribute("Gif")
                ' Add throws on a Name repeated anywhere in the file, including across groups, and
                ' on two tips that both lack Name, since both give an empty key.
                tipsDic.Add(tipsData.Name, tipsData)
            Next
        Next
        Return tipsDic
    End Function

    Public Shared Function ReadUIBtnVisibleDic() As Dictionary(Of String, UIBtnData)

        Dim btnVisiblePath As String = GetCurrentDllPath()
        btnVisiblePath += "XmlConfig\readBtnVisible.xml"

        Dim doc As XmlDocument = New XmlDocument()
        doc.Load(btnVisiblePath)

        Dim dic As Dictionary(Of String, UIBtnData) = New Dictionary(Of String, UIBtnData)
        Dim xnDataRoot As XmlNode = doc.SelectSingleNode("Datas/UIBtnVisible")

        For Each node As XmlElement In xnDataRoot.ChildNodes
            Dim nodeUIData As UIBtnData = New UIBtnData()

            '节点名
            Dim btnName As String = node.GetAttribute("Name")
            ' Unlike the tooltip reader, a repeated Name keeps the first entry and silently skips
            ' later ones.
            If dic.ContainsKey(btnName) Then
                Continue For
            End If

            nodeUIData.Name = btnName

            '是否单法
            Dim isSinglePress As String = node.GetAttribute("IsSinglePress")

            ' A blank flag means False; otherwise CBool accepts True/False text or a number, so 1
            ' gives True and 0 gives False, while other text throws InvalidCastException.
            If String.IsNullOrWhiteSpace(isSinglePress) Then
                nodeUIData.IsSinglePress = False
            Else
                nodeUIData.IsSinglePress = CBool(isSinglePress)
            End If

            Dim isAllFrozen As String = node.GetAttribute("IsAllFrozen")
            If String.IsNullOrWhiteSpace(isAllFrozen) Then
                nodeUIData.IsAllFrozen = False
            Else
                nodeUIData.IsAllFrozen = CBool(isAllFrozen)
            End If

            Dim isReverse As String = node.GetAttribute("IsReverseFrozen")
            If String.IsNullOrWhiteSpace(isReverse) Then
                nodeUIData.IsReverseFrozen = False
            Else
                nodeUIData.IsReverseFrozen = CBool(isReverse)
            End If

            Dim list As List(Of String) = New List(Of String)

            ' Each child element contributes its Name in document order, and a child without one
            ' adds an empty string.
            For Each item As XmlElement In node.ChildNodes
                Dim frozenName As String = item.GetAttribute("Name")
                list.Add(frozenName)
            Next
            nodeUIData.FrozenBtnNames = list

            dic.Add(btnName, nodeUIData)
        Next
        Return dic
    End Function

    Public Shared Function ReadPropertyColorData(ByRef dicIns As Dictionary(Of String, Dictionary(Of String, Color)), ByRef dicSy As Dictionary(Of String, Dictionary(Of String, Color))) As Boolean
        dicIns = New Dictionary(Of String, Dictionary(Of String, Color))
        dicSy = New Dictionary(Of String, Dictionary(Of String, Color))
        Dim doc As XmlDocument = New XmlDocument()
        Dim cfgPath As String = GetCurrentDllPath() + "XmlConfig\readColor.xml"
        doc.Load(cfgPath)

        '先遍历Ins
        Dim xnDataRoot As XmlNode = doc.SelectSingleNode("Datas/PropertyColor/Ins")
        '遍历Page节点
        For Each node As XmlNode In xnDataRoot.ChildNodes
            ' GetNamedItem returns Nothing for a missing attribute, so a Page or entry without
            ' Name or RGB throws NullReferenceException.
            Dim pgName As String = node.Attributes.GetNamedItem("Name").Value

            Dim dicGroup As Dictionary(Of String, Color) = New Dictionary(Of String, Color)

            '遍历Frm节点
            For Each item As XmlNode In node.ChildNodes
                Dim sClr As String = item.Attributes.GetNamedItem("RGB").Value
                Dim sArr As String() = sClr.Split(","c)
                ' RGB is split on commas and the first three parts become red, green and blue at
                ' full opacity, so 255,128,0 gives opaque orange. Fewer than three parts throws,
                ' and a part outside 0 to 255 makes FromArgb throw.
                Dim clr As Color = Color.FromArgb(CInt(sArr(0)), CInt(sArr(1)), CInt(sArr(2)))
                dicGroup.Add(item.Attributes.GetNamedItem("Name").Value, clr)
            Next
            ' Duplicate Page names, or duplicate entry names within one Page, make Add throw.
            dicIns.Add(pgName, dicGroup)
        Next

        '再遍历Sy
        xnDataRoot = doc.SelectSingleNode("Datas/PropertyColor/Sys")
        '遍历Page节点
        For Each node As XmlNode In xnDataRoot.ChildNodes
            ' Same parsing as the Ins section, but read from Sys into dicSy.
            Dim pgName As String = node.Attributes.GetNamedItem("Name").Value

            Dim dicGroup As Dictionary(Of String, Color) = New Dictionary(Of String, Color)

            '遍历Frm节点
            For Each item As XmlNode In node.ChildNodes
                Dim sClr As String = item.Attributes.GetNamedItem("RGB").Value
                Dim sArr As String() = sClr.Split(","c)
                Dim clr As Color = Color.FromArgb(CInt(sArr(0)), CInt(sArr(1)), CInt(sArr(2)))
                dicGroup.Add(item.Attributes.GetNamedItem("Name").Value, clr)
            Next
            dicSy.Add(pgName, dicGroup)
        Next
        Return True
    End Function

    Public Shared Function ReadFrmConfigData(ByRef listPage As List(Of FrmPage), ByRef dicHelpBtn As Dictionary(Of String, HelpBtn)) As Boolean
        Dim cfgPath As String = GetCurrentDllPath() + "XmlConfig\readFrm.xml"
        Dim doc As XmlDocument = New XmlDocument()
        doc.Load(cfgPath)
        Dim eleroot As XmlElement = CType(doc.SelectSingleNode("Datas/UIBtnVisible"), XmlElement)
        Dim IsExistCfg As Boolean = False
        ' The gate is read from UIBtnVisible in readFrm.xml, and only a value parsing as True
        ' continues. Returning False here leaves both ByRef outputs untouched, so callers must not
        ' rely on them being set.
        Boolean.TryParse(eleroot.GetAttribute("IsExist"), IsExistCfg)
        If IsExistCfg = False Then Return False
        dicHelpBtn = New Dictionary(Of String, HelpBtn)

        Dim xnBtnRoot As XmlNode = doc.SelectSingleNode("Datas/Btn")
        For Each item As XmlElement In xnBtnRoot.ChildNodes
            Dim helpBtn As HelpBtn = New HelpBtn()
            helpBtn.Name = item.GetAttribute("Name")
            helpBtn.ChmPath = item.GetAttribute("Chm")
            helpBtn.Caption = item.GetAttribute("Caption")
            helpBtn.Description = item.GetAttribute("Description")
            helpBtn.Gif = item.GetAttribute("Gif")
            ' Add throws on duplicate button names, including two buttons that both lack Name.
            dicHelpBtn.Add(helpBtn.Name, helpBtn)
        Next

        Dim _NodeFUI = doc.SelectSingleNode("Datas/UI")

        listPage = New List(Of FrmPage)
        For Each PageItem As XmlElement In _NodeFUI.ChildNodes
            ' page信息
            Dim _Page As New FrmPage
            _Page.Name = PageItem.GetAttribute("Name")
            _Page.PageName = PageItem.GetAttribute("PageName")
            ' group
            For Each GroupItem As XmlElement In PageItem.ChildNodes
                Dim _Group As New FrmGroup
                _Group.Name = GroupItem.GetAttribute("Name")
                ' GetAttribute returns an empty string when ItemsLayout is absent, which replaces
                ' the class default.
                _Group.ItemsLayout = GroupItem.GetAttribute("ItemsLayout")
                ' The group is attached before its buttons are read; it is the same object, so the
                ' buttons added below still appear in the page.
                _Page.ListGroup.Add(_Group)
                For Each BtnItem As XmlElement In GroupItem.ChildNodes
                    Dim _BtnName As New FrmBtn
                    _BtnName.Name = BtnItem.GetAttribute("Name")
                    _Group.ListBtn.Add(_BtnName)
                Next
            Next
            listPage.Add(_Page)
        Next
        Return True
    End Function
End Class

Public Class VisibleComponentData
    Public Name As String
    Public Categry As String
    Public VisibleCpts As List(Of String) = New List(Of String)()
End Class
Public Class CcComponentData
    '节点名
    Public Name As String
    '分类名
    Public Categry As String
    '图标
    Public Jpg As String
    '锁定属性
    Public IsFrozen As Boolean
End Class

Public Class CcCategryData
    '节点名
    Public Name As String
    '图标
    Public Jpg As String
End Class

Public Class ToolTipsData
    Public Property Name As String
    Public Property ChmPath As String
    Public Property Gif As String
    Public Property Description As String
    Public Property Caption As String
End Class

''' <summary>
''' Visibility rule for one UI button: FrozenBtnNames lists the buttons named by its child elements,
''' and the three flags default to False when blank.
''' </summary>
Public Class UIBtnData
    Public Name As String
    Public FrozenBtnNames As List(Of String)
    Public IsSinglePress As Boolean
    Public IsAllFrozen As Boolean
    Public IsReverseFrozen As Boolean
End Class
End Namespace
