''' <summary>
''' Builds a menu definition in memory and turns it into menu-bar text. Each Add method appends an
''' MxMenuItem to one ordered list. Text commands, numeric command IDs and keywords are also indexed
''' in separate dictionaries, which serve the lookup methods and the duplicate checks. The list
''' order is the output order: GetSerializedString walks Item, a read-only view over that same list,
''' and joins each item's own serialized line under a header built from color, location and name.
''' Clear empties the list and every dictionary together. Context menus restrict command IDs and are
''' wrapped in a popup block when serialized.
''' </summary>
Public Class MxMenu

    ''' <summary>
    ''' 菜单类型
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum MxMenuType
        ''' <summary>
        ''' 工具栏菜单
        ''' </summary>
        ''' <remarks></remarks>
        BarToolMenu

        ''' <summary>
        ''' 右键菜单
        ''' </summary>
        ''' <remarks></remarks>
        ContextMenu
    End Enum

    ''' <summary>
    ''' 菜单位置类型
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum MxMenuLocation

        ''' <summary>
        ''' 浮于顶部
        ''' </summary>
        ''' <remarks></remarks>
        Top

        ''' <summary>
        ''' 浮于左边
        ''' </summary>
        ''' <remarks></remarks>
        Left

        ''' <summary>
        ''' 浮于底部
        ''' </summary>
        ''' <remarks></remarks>
        Bottom

        ''' <summary>
        ''' 浮于右边
        ''' </summary>
        ''' <remarks></remarks>
        Right
    End Enum

    ''' <summary>
    ''' 菜单名称
    ''' </summary>
    ''' <remarks></remarks>
    Private _name As String

    ''' <summary>
    ''' 菜单类型
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _type As MxMenuType = MxMenuType.BarToolMenu

    ''' <summary>
    ''' 菜单所包含的菜单项
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _item As ObjectModel.ReadOnlyCollection(Of MxMenuItem)

    ''' <summary>
    ''' Holds every item in insertion order, which is the order they are serialized in. OK, Cancel
    ''' and separator items live only here and in no dictionary below, so they can be reached only
    ''' through Item.
    ''' </summary>
    Private ReadOnly lisMenuItem As New List(Of MxMenuItem)
    ''' <summary>
    ''' Indexes keyword items by their trimmed keyword, so a lookup with untrimmed text misses.
    ''' </summary>
    Private ReadOnly dicKeywordMenuItem As New Dictionary(Of String, MxMenuItem)
    ''' <summary>
    ''' Indexes text-command items by trimmed command text. It serves GetMenuItemByCommandText and
    ''' rejects a second item with the same text.
    ''' </summary>
    Private ReadOnly dicCommandMenuItem As New Dictionary(Of String, MxMenuItem)
    ''' <summary>
    ''' Indexes numeric command items by ID. It serves GetMenuItemByCommandId and rejects duplicate
    ''' IDs.
    ''' </summary>
    Private ReadOnly dicCommandIdMenuItem As New Dictionary(Of Int16, MxMenuItem)

    ''' <summary>
    ''' 创建指定类型的菜单
    ''' </summary>
    ''' <param name="menuType">菜单类型</param>
    ''' <param name="name">菜单名称</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal menuType As MxMenuType, ByVal name As String)
        ' Goes through the Name setter, so a blank name throws here and a padded one is stored
        ' trimmed.
        Me.Name = name
        _type = menuType
        Float = True
        Location = MxMenuLocation.Top
        BackColor = Color.FromArgb(214, 211, 206)

        ' Wraps lisMenuItem itself rather than a snapshot, so this one collection stays current
        ' after any later Add or Clear call.
        _item = New ObjectModel.ReadOnlyCollection(Of MxMenuItem)(lisMenuItem)
    End Sub

    ''' <summary>
    ''' 获取或设置菜单名称
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            ' Blank or whitespace-only names are refused with a plain Exception. Accepted names
            ' are stored trimmed, so the serialized header carries no padding.
            If String.IsNullOrWhiteSpace(value) Then
                Throw New Exception("菜单名称不能为空！")
            End If
            _name = value.Trim()
        End Set
    End Property

    ''' <summary>
    ''' 获取或设置菜单工具条背景色
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BackColor() As System.Drawing.Color

    ''' <summary>
    ''' 获取或设置菜单工具条停靠状态
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Float() As Boolean

    ''' <summary>
    ''' 获取菜单包含的菜单项集合
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Item As ObjectModel.ReadOnlyCollection(Of MxMenuItem)
        Get
            Return _item
        End Get
    End Property

    ''' <summary>
    ''' 获取或设置菜单工具条显示位置
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Location() As MxMenuLocation

    ''' <summary>
    ''' 获取菜单类型
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Type() As MxMenuType
        Get
            Return _type
        End Get
    End Property

    ''' <summary>
    ''' 添加命令菜单项
    ''' </summary>
    ''' <param name="menuName">菜单项文本</param>
    ''' <param name="commandText">菜单项所触发的命令的提示文本</param>
    ''' <returns>已添加的菜单项</returns>
    ''' <remarks></remarks>
    Public Function AddCommandMenuItem(ByVal menuName As String, ByVal commandText As String) As MxMenuItem
        If String.IsNullOrWhiteSpace(menuName) Then
            Throw New ArgumentNullException("参数""menuName""不能为空！")
        End If
        If String.IsNullOrWhiteSpace(commandText) Then
            Throw New ArgumentNullException("参数""commandText""不能为空！")
        End If
        ' Trimmed before the duplicate check and before use as the dictionary key, so " run" and
        ' "run" count as the same command.
        commandText = commandText.Trim()
        If dicCommandMenuItem.ContainsKey(commandText) Then
            Throw New ArgumentException(String.Format("当前菜单已存在""{0}""命令对应的菜单项！", commandText))
        End If

        Dim menuitem As New MxMenuItem(commandText)
        menuitem.Name = menuName
        ' Derives the icon resource name from the command. Example: "_line" gives
        ' "IDB__LINE_BITMAP", which the Replace turns into "IDB_LINE_BITMAP".
        menuitem.BitmapIndex = String.Format("IDB_{0}_BITMAP", commandText.ToUpper).Replace("__", "_")
        lisMenuItem.Add(menuitem)
        dicCommandMenuItem.Add(commandText, menuitem)

        Return menuitem
    End Function

    ''' <summary>
    ''' 添加命令菜单项
    ''' </summary>
    ''' <param name="commandId">菜单项所触发的命令的唯一标识</param>
    ''' <param name="menuName">菜单项文本</param>
    ''' <returns>已添加的菜单项</returns>
    ''' <remarks></remarks>
    Public Function AddCommandMenuItem(ByVal menuName As String, ByVal commandId As Int16, ByVal executeAsFunction As Boolean) As MxMenuItem
        ' Zero is refused, as it is by the MxMenuItem constructor; item serialization writes an ID
        ' of 0 as an empty field.
        If commandId = 0 Then
            Throw New ArgumentException("""commandId""值不能为0！")
        End If
        ' For a context menu, -100 or anything lower passes, while -99 or any positive ID throws.
        ' Toolbar menus accept any non-zero value.
        If (_type = MxMenuType.ContextMenu AndAlso commandId > -100) Then
            Throw New ArgumentException("菜单类型为""MxMenuType.ContextMenu""时，""commandId""值必须为小于等于-100的整数！")
        End If
        If dicCommandIdMenuItem.ContainsKey(commandId) Then
            Throw New ArgumentException(String.Format("当前菜单已存在命令ID为""{0}""的菜单项！", commandId))
        End If
        ' The name is checked only after the ID rules, so a call with both a bad ID and a blank
        ' name reports the ID.
        If String.IsNullOrWhiteSpace(menuName) Then
            Throw New ArgumentNullException("参数""menuName""不能为空！")
        End If

        Dim menuitem As New MxMenuItem(commandId)
        menuitem.Name = menuName
        menuitem.ExecuteAsFunction = executeAsFunction
        lisMenuItem.Add(menuitem)
        dicCommandIdMenuItem.Add(commandId, menuitem)
        Return menuitem
    End Function

    ''' <summary>
    ''' 添加"取消"按钮
    ''' </summary>
    ''' <param name="menuName">菜单项文本</param>
    ''' <returns>已添加的菜单项</returns>
    ''' <remarks></remarks>
    Public Function AddCancelMenuItem(Optional ByVal menuName As String = "取消") As MxMenuItem
        If String.IsNullOrWhiteSpace(menuName) Then
            Throw New ArgumentNullException("参数""menuName""不能为空！")
        End If

        ' No duplicate check and no dictionary entry is made, so several Cancel items may be
        ' added.
        Dim menuitem As New MxMenuItem(MxMenuItem.MxMenuItemType.ID_CANCLE_BUTTON, "")
        menuitem.Name = menuName
        lisMenuItem.Add(menuitem)
        Return menuitem
    End Function

    ''' <summary>
    ''' 添加关键字菜单项
    ''' </summary>
    ''' <param name="menuName">菜单项文本</param>
    ''' <param name="keyword">菜单项所触发的关键字</param>
    ''' <returns>已添加的菜单项</returns>
    ''' <remarks></remarks>
    Public Function AddKeywordMenuItem(ByVal menuName As String, ByVal keyword As String) As MxMenuItem
        If String.IsNullOrWhiteSpace(menuName) Then
            Throw New ArgumentNullException("参数""menuName""不能为空！")
        End If
        If String.IsNullOrWhiteSpace(keyword) Then
            Throw New ArgumentNullException("参数""keyword""不能为空！")
        End If
        keyword = keyword.Trim()

        ' Finds duplicate keywords by scanning existing keyword items and comparing their Tip
        ' exactly, case-sensitively. The scan runs before anything is added, so a rejected call
        ' leaves the menu unchanged.
        For Each item As MxMenuItem In lisMenuItem
            If item.Type <> MxMenuItem.MxMenuItemType.ID_KEYWORD_BUTTON Then
                Continue For
            End If
            If item.Tip = keyword Then
                Throw New ArgumentException(String.Format("当前菜单已存在关键字为""{0}""的菜单项！", keyword))
            End If
        Next

        Dim menuitem As New MxMenuItem(MxMenuItem.MxMenuItemType.ID_KEYWORD_BUTTON, keyword)
        menuitem.Name = menuName
        lisMenuItem.Add(menuitem)
        dicKeywordMenuItem.Add(keyword, menuitem)
        Return menuitem
    End Function

    ''' <summary>
    ''' 添加"确定"按钮
    ''' </summary>
    ''' <param name="menuName">菜单项文本</param>
    ''' <returns>已添加的菜单项</returns>
    ''' <remarks></remarks>
    Public Function AddOkMenuItem(Optional ByVal menuName As String = "确定") As MxMenuItem
        If String.IsNullOrWhiteSpace(menuName) Then
            Throw New ArgumentNullException("参数""menuName""不能为空！")
        End If

        ' Like Cancel, OK items are neither indexed nor checked for duplicates.
        Dim menuitem As New MxMenuItem(MxMenuItem.MxMenuItemType.ID_OK_BUTTON, "")
        menuitem.Name = menuName
        lisMenuItem.Add(menuitem)
        Return menuitem
    End Function

    ''' <summary>
    ''' 添菜单项分隔栏
    ''' </summary>
    ''' <returns>菜单分隔栏</returns>
    ''' <remarks></remarks>
    Public Function AddSeparator() As MxMenuItem
        ' No name is set, because a separator serializes as a fixed token.
        Dim Separator As New MxMenuItem(MxMenuItem.MxMenuItemType.Separator, "")
        lisMenuItem.Add(Separator)
        Return Separator
    End Function

    ''' <summary>
    ''' 删除菜单中的所有菜单项
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()
        ' All four collections are emptied together; clearing only the list would leave lookups
        ' returning removed items and would block re-adding their commands.
        lisMenuItem.Clear()
        dicCommandMenuItem.Clear()
        dicCommandIdMenuItem.Clear()
        dicKeywordMenuItem.Clear()
    End Sub

    ''' <summary>
    ''' 通过命令文本获取菜单项
    ''' </summary>
    ''' <param name="commandText">命令文本</param>
    ''' <returns>命令对应的菜单项。不存在对应命令的菜单项时，返回空引用（Nothing)</returns>
    ''' <remarks></remarks>
    Public Function GetMenuItemByCommandText(ByVal commandText As String) As MxMenuItem
        Dim menu As MxMenuItem = Nothing
        ' On a miss TryGetValue leaves menu as Nothing. A Nothing key makes the dictionary throw
        ' ArgumentNullException.
        If dicCommandMenuItem.TryGetValue(commandText, menu) Then
            Return menu
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' 通过命令Id获取菜单项
    ''' </summary>
    ''' <param name="commandId">命令Id</param>
    ''' <returns>命令对应的菜单项。不存在对应命令的菜单项时，返回空引用（Nothing)</returns>
    ''' <remarks></remarks>
    Public Function GetMenuItemByCommandId(ByVal commandId As Int16) As MxMenuItem
        Dim menu As MxMenuItem = Nothing
        If dicCommandIdMenuItem.TryGetValue(commandId, menu) Then
            Return menu
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' 通过关键字获取菜单项
    ''' </summary>
    ''' <param name="keyword">关键字</param>
    ''' <returns>关键字对应的菜单项。不存在对应关键字的菜单项时，返回空引用（Nothing)</returns>
    ''' <remarks></remarks>
    Public Function GetMenuItemByKeyword(ByVal keyword As String) As MxMenuItem
        Dim menu As MxMenuItem = Nothing
        If dicKeywordMenuItem.TryGetValue(keyword, menu) Then
            Return menu
        End If
        Return Nothing
    End Function

    Public Function GetSerializedString() As String
        ' Header fields: the quoted file tag and library name, the RGB components of BackColor in
        ' parentheses, the lower-cased Location name (for example "top"), and the menu name.
        Dim strMenu As String = String.Format("""MxDrawMenuBarFile"" ""MxDraw.dll"" ({0} {1} {2}) ""{3}"" ""{4}""", BackColor.R, BackColor.G, BackColor.B, Location.ToString.ToLower, _name)
        Dim strItem As String = Nothing
        For Each menuItem As MxMenuItem In _item
            ' strItem starts as Nothing, which VB concatenates as empty, so each item is added
            ' with a leading CRLF.
            strItem += vbCrLf + menuItem.GetSerializedString()
        Next
        If Not String.IsNullOrEmpty(strItem) Then
            ' Removes the two-character leading CRLF. With items A and B, strItem is CRLF A CRLF B
            ' and becomes A CRLF B. It stays Nothing when there are no items.
            strItem = strItem.Substring(2)
        End If

        If _type = MxMenuType.ContextMenu Then
            ' Context menus put the items between POPMENUS and POPMENUE lines. With no items, an
            ' empty line sits between the two.
            Return strMenu & vbCrLf & """POPMENUS"" ""对象(&O)""" & vbCrLf & strItem & vbCrLf & """POPMENUE"""
        End If
        ' A toolbar menu with no items yields only the header line.
        Return strMenu & If(String.IsNullOrEmpty(strItem), "", vbCrLf & strItem)
    End Function

End Class
