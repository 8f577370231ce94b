' Plain data containers group one column's drawing elements into a record: name and table
' graphics, their text runs, and concentrated-annotation units. PoleDataGroupClass is the root. It
' holds the column group block, the table-line group block and a ColumnDetailsDataClass. That
' class owns one graphics holder, one text holder and a list of annotation entries, each with its
' own text holder and block list. The grouping classes' constructors create their nested lists and
' holders, so callers can add to them at once; nothing here fills them.
Imports System.Windows.Forms
Imports CadLib
Imports GraphicsMathLib
''' <summary>
''' Has no constructor, so TypeIds and the string fields other than name stay Nothing until a caller
''' assigns them, while name starts empty.
''' </summary>
Public Class PoleGJInfo
    Public name As String = ""
    Public PoleObj As GraphicsBlock = Nothing 'Pole分组
    Public gjzsid As Integer
    Public JiaoJin As String
    Public HSize As String
    Public BSize As String
    Public GuJin As String
    Public Zongjin As String
    Public LaJieJin As String
    ''' <summary>
    ''' Nothing until assigned, so it must be created before ids are added.
    ''' </summary>
    Public TypeIds As List(Of Integer)

End Class
''' <summary>
''' 柱名称+柱表+集中标注
''' </summary>
Public Class ColumnDetailsDataClass
    Public ColumnDetailsRebarGraphy As ColumnDetailsRebarGraphyClass
    Public ColumnDetailsPosText As ColumnDetailsTextClass
    Public ColumnDetailsConcentTextList As List(Of ColumnDetailsConcentTextClass)
    ''' <summary>
    ''' Creating all three members here lets callers append graphics, text or annotation entries
    ''' without null checks.
    ''' </summary>
    Public Sub New()
        Me.ColumnDetailsRebarGraphy = New ColumnDetailsRebarGraphyClass
        Me.ColumnDetailsPosText = New ColumnDetailsTextClass
        Me.ColumnDetailsConcentTextList = New List(Of ColumnDetailsConcentTextClass)
    End Sub
End Class
''' <summary>
''' 名称图形+柱表图形
''' </summary>
Public Class ColumnDetailsRebarGraphyClass
    ''' <summary>
    ''' 箍筋参数图形
    ''' </summary>
    Public HoopingGraphys As List(Of GraphyTableClass)
    ''' <summary>
    ''' 纵筋参数图形
    ''' </summary>
    Public ZXSteelGraphys As List(Of GraphyTableClass)
    ''' <summary>
    ''' 柱详图
    ''' </summary>
    Public DetailGraphys As List(Of GraphyTableClass)
    Public Sub New()
        Me.HoopingGraphys = New List(Of GraphyTableClass)
        Me.ZXSteelGraphys = New List(Of GraphyTableClass)
        Me.DetailGraphys = New List(Of GraphyTableClass)
    End Sub
End Class
''' <summary>
''' 名称文字+柱表文字
''' </summary>
Public Class ColumnDetailsTextClass
    ''' <summary>
    ''' 名称文字
    ''' </summary>
    Public NameTexts As List(Of GraphyTableClass)
    ''' <summary>
    ''' 箍筋文字
    ''' </summary>
    Public HoopingTexts As List(Of GraphyTableClass)
    ''' <summary>
    ''' 纵筋文字
    ''' </summary>
    Public ZXSteelTexts As List(Of GraphyTableClass)
    ''' <summary>
    ''' 层段文字
    ''' </summary>
    Public LevelTexts As List(Of GraphyTableClass)
    ''' <summary>
    ''' 截面参数文字
    ''' </summary>
    Public SizeTexts As List(Of GraphyTableClass)
    Public Sub New()
        Me.NameTexts = New List(Of GraphyTableClass)
        Me.HoopingTexts = New List(Of GraphyTableClass)
        Me.ZXSteelTexts = New List(Of GraphyTableClass)
        Me.LevelTexts = New List(Of GraphyTableClass)
        Me.SizeTexts = New List(Of GraphyTableClass)
    End Sub
End Class
''' <summary>
''' 集中标注
''' </summary>
Public Class ColumnDetailsConcentTextClass
    ''' <summary>
    ''' 集中标注类型
    ''' </summary>
    Public type As DataTypeEnum
    ''' <summary>
    ''' 集中标注文字
    ''' </summary>
    Public ColumnDetailsText As ColumnDetailsTextClass
    ''' <summary>
    ''' 集中标注单元图形
    ''' </summary>
    Public GraphyList As List(Of GraphicsBlock)
    ''' <summary>
    ''' Each annotation gets its own text holder, separate from ColumnDetailsPosText on the owning
    ''' ColumnDetailsDataClass.
    ''' </summary>
    Public Sub New()
        ' New on an enum yields its default value, the same as leaving the field unassigned.
        Me.type = New DataTypeEnum
        Me.ColumnDetailsText = New ColumnDetailsTextClass
        Me.GraphyList = New List(Of GraphicsBlock)
    End Sub
End Class

''' <summary>
''' 柱名称+柱表+集中标注+定位
''' </summary>
Public Class PoleDataGroupClass
    ''' <summary>
    ''' Unlike ColumnDetailsData, the two block fields are not created by the constructor and stay
    ''' Nothing until set.
    ''' </summary>
    Public PoleObj As GraphicsBlock '柱名称+柱表分组
    ''' <summary>
    ''' 表格线分组
    ''' </summary>
    Public tableLineGroupObj As GraphicsBlock '表格线分组
    Public ColumnDetailsData As ColumnDetailsDataClass
    Public Sub New()
        Me.ColumnDetailsData = New ColumnDetailsDataClass
    End Sub
End Class
