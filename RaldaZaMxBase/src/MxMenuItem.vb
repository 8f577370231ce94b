''' <summary>
''' Describes one entry of an MxMenu and writes it as a single line of quoted fields. Each item is
''' one of three kinds, chosen by its constructor: a command item identified by a non-zero numeric
''' ID or by command text, a keyword item carrying a Tip, or an OK, Cancel or separator item. The
''' kind and its identifying values are read-only once built. The name, icon fields and
''' ExecuteAsFunction flag can be changed afterwards. MxMenu creates these items through its Add
''' methods and calls GetSerializedString on each to build its body.
''' </summary>
Public Class MxMenuItem

    ''' <summary>
    ''' 菜单项类型
    ''' </summary>
    Public Enum MxMenuItemType

        ''' <summary>
        ''' 默认类型
        ''' </summary>
        ''' <remarks></remarks>
        [Defatul]

        ''' <summary>
        ''' 确定按钮
        ''' </summary>
        ''' <remarks></remarks>
        ID_OK_BUTTON

        ''' <summary>
        ''' 取消按钮
        ''' </summary>
        ''' <remarks></remarks>
        ID_CANCLE_BUTTON

        ''' <summary>
        ''' 关键字按钮
        ''' </summary>
        ''' <remarks></remarks>
        ID_KEYWORD_BUTTON

        ''' <summary>
        ''' 分隔条
        ''' </summary>
        ''' <remarks></remarks>
        [Separator]
    End Enum

    ''' <summary>
    ''' 菜单项名称
    ''' </summary>
    ''' <remarks></remarks>
    Private _name As String = "新建项"

    ''' <summary>
    ''' 菜单项所触发的命令的唯一标识
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _commandId As Int16

    ''' <summary>
    ''' 菜单项所触发的命令的提示文本
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _commandText As String = ""

    ''' <summary>
    ''' 菜单项的图标文件名
    ''' </summary>
    ''' <remarks></remarks>
    Private _bitmapIndex As String = ""

    ''' <summary>
    ''' 菜单项图标所在的库文件名
    ''' </summary>
    ''' <remarks></remarks>
    Private _resourceFile As String = ""

    ''' <summary>
    ''' 菜单项所触发的关键字文本
    ''' </summary>
    ''' <remarks>当菜单项类型为"ID_KEYWORD_BUTTON"时必须设置关键字文本</remarks>
    Private ReadOnly _tip As String = ""

    ''' <summary>
    ''' 菜单项类型
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _type As MxMenuItemType = MxMenuItemType.Defatul

    ''' <summary>
    ''' 创建指定类型的菜单项
    ''' </summary>
    ''' <param name="menuItemType">菜单项类型</param>
    ''' <param name="tip">菜单项所触发的关键字文本</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal menuItemType As MxMenuItemType, Optional ByVal tip As String = "")
        ' Only OK, Cancel, Separator and keyword kinds are built here. Defatul is rejected, so
        ' command items must come from the ID or text constructors.
        Select Case menuItemType
            Case MxMenuItemType.ID_OK_BUTTON, MxMenuItemType.ID_CANCLE_BUTTON, MxMenuItemType.Separator
                _type = menuItemType
            Case MxMenuItemType.ID_KEYWORD_BUTTON
                ' A keyword item is meaningless without its keyword. The keyword is stored
                ' trimmed, and MxMenu compares against that trimmed Tip.
                If String.IsNullOrWhiteSpace(tip) Then
                    Throw New ArgumentException("构造函数参数""menuItemType""值为""MxMenuItemType.ID_KEYWORD_BUTTON""时，参数""tip""不能为空！")
                End If
                _tip = tip.Trim()
                _type = MxMenuItemType.ID_KEYWORD_BUTTON
            Case Else
                Throw New ArgumentException(String.Format("不支持""{0}""类型的菜单项构造！", menuItemType))
        End Select
    End Sub

    ''' <summary>
    ''' 创建命令菜单项
    ''' </summary>
    ''' <param name="commandId">菜单项所触发的命令的唯一标识</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal commandId As Int16)
        ' Zero is refused because GetSerializedString treats an ID of 0 as "no ID" and writes an
        ' empty field.
        If commandId = 0 Then
            Throw New ArgumentException("构造函数参数""commandId""不能为0！")
        End If
        _type = MxMenuItemType.Defatul
        _commandId = commandId
    End Sub

    ''' <summary>
    ''' 创建命令菜单项
    ''' </summary>
    ''' <param name="commandText">菜单项所触发的命令的提示文本</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal commandText As String)
        ' Command text is required and stored trimmed. CommandId stays 0, so this item serializes
        ' with an empty ID field.
        If String.IsNullOrWhiteSpace(commandText) Then
            Throw New ArgumentNullException("构造函数参数""commandText""不能为空！")
        End If
        _type = MxMenuItemType.Defatul
        _commandText = commandText.Trim()
    End Sub

    ''' <summary>
    ''' 获取或设置菜单项名称
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            ' Names cannot be blank and are stored trimmed. Until set, the field keeps its
            ' built-in default name.
            If String.IsNullOrWhiteSpace(value) Then
                Throw New ArgumentNullException("菜单显示文本不能为空！")
            End If
            _name = value.Trim()
        End Set
    End Property

    ''' <summary>
    ''' 获取菜单项所触发的命令的提示文本
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CommandText() As String
        Get
            Return _commandText
        End Get
    End Property

    ''' <summary>
    ''' 获取或设置菜单项的图标文件名
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BitmapIndex() As String
        Get
            Return _bitmapIndex
        End Get
        Set(ByVal value As String)
            ' The value is trimmed, so it must not be Nothing.
            _bitmapIndex = value.Trim()
        End Set
    End Property

    ''' <summary>
    ''' 获取或设置菜单项图标所在的库文件名
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ResourceFile() As String
        Get
            Return _resourceFile
        End Get
        Set(ByVal value As String)
            ' Trimmed like BitmapIndex, so Nothing is not accepted here either.
            _resourceFile = value.Trim()
        End Set
    End Property

    ''' <summary>
    ''' 获取菜单项所触发的关键字文本
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>当菜单项类型为"ID_KEYWORD_BUTTON"时必须设置关键字文本</remarks>
    Public ReadOnly Property Tip() As String
        Get
            Return _tip
        End Get
    End Property

    ''' <summary>
    ''' 获取菜单项所触发的命令的唯一标识
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CommandId() As Int16
        Get
            Return _commandId
        End Get
    End Property

    ''' <summary>
    ''' 获取菜单项类型
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Type() As MxMenuItemType
        Get
            Return _type
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Produces a debug form such as "Draw[5,Defatul]": name, command ID (0 for non-ID items)
        ' and kind.
        Return String.Format("{0}[{1},{2}]", _name, CommandId, Type)
    End Function

    ''' <summary>
    ''' 获取或设置菜单项的执行方式
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ExecuteAsFunction() As Boolean

    Public Function GetSerializedString() As String
        ' Separators ignore every other field and emit only a fixed token.
        If Type = MxMenuItemType.Separator Then
            Return """SEPARATOR"""
        End If
        Dim typeName As String = Type.ToString()
        ' Command items leave the kind field empty; the other kinds write their enum name, for
        ' example "ID_OK_BUTTON".
        If Type = MxMenuItemType.Defatul Then
            typeName = ""
        End If

        Dim isFunction As String = ""
        If ExecuteAsFunction Then
            isFunction = "Y"
        End If

        Dim commandId As String = ""
        ' Me. is required because the local commandId hides the property of the same name (VB
        ' names ignore case). A zero ID becomes an empty field.
        If Not Me.CommandId = 0 Then
            commandId = Me.CommandId.ToString
        End If

        ' Eight quoted fields in this order: name, command text, the bitmap index twice, tip, ID,
        ' kind and "Y" when executed as a function. Example: item ID 5 named "Draw" with
        ' ExecuteAsFunction set gives "Draw" "" "" "" "" "5" "" "Y".
        Return String.Format("""{0}"" ""{1}"" ""{2}"" ""{3}"" ""{4}"" ""{5}"" ""{6}"" ""{7}""", _name, _commandText, _bitmapIndex, _bitmapIndex, Tip, commandId, typeName, isFunction)
    End Function

End Class
