''' <summary>
''' Plain data holders without logic: GirderKsDataClass gathers one element's drawing entities as
''' GraphsKsDataClass items, each pairing a GirderGraphsClass with a further list of them, plus one
''' centralized annotation record and in-situ annotation records keyed by integer.
''' </summary>
Public Class GirderKsDataClass
    '构件ID
    Public curEleId As Integer
    Public GraphsKsDataList As New List(Of GraphsKsDataClass)
    Public JZRebarInfo As New CentralizedAnnotationInfo
    Public YWRebarInfo As New Dictionary(Of Integer, InsituAnnotationInfo)
End Class

Public Class GraphsKsDataClass

    '梁图元
    Public GirderGraphs As New GirderGraphsClass

    ''' <summary>
    ''' Created empty, like the other New fields here, so callers can add items without a Nothing
    ''' check.
    ''' </summary>
    Public GirderGraphsList As New List(Of GirderGraphsClass)

End Class

Public Class GirderGraphsClass

    '基础图元
    Public elemId As Integer
    Public lineObj As CadLib.GraphicsBlock
    Public width As Double

End Class


Public Class AnnotationInfo

    ''' <summary>
    ''' Holds CAD text and graphics objects, whereas the two annotation classes below store plain
    ''' strings.
    ''' </summary>
    Public nameText As CadLib.TextObjectBlock
    Public hoopingList As New List(Of CadLib.TextObjectBlock)
    Public zxSteelList As New List(Of CadLib.TextObjectBlock)
    Public waistSteelList As New List(Of CadLib.TextObjectBlock)
    Public graphyList As New List(Of CadLib.GraphicsBlock)
End Class
'集中标注信息
Public Class CentralizedAnnotationInfo
    Public elemID As Integer
    ''' <summary>
    ''' Unlike the string fields below, which default to "", namestr stays Nothing until assigned.
    ''' </summary>
    Public namestr As String
    Public gjstr As String = "" '箍筋
    Public upzjstr As String = "" '上部通长筋
    Public downzjstr As String = "" '下部通长筋
    Public yjstr As String = "" '腰筋
    Public gjzs As String = ""
End Class
Public Class InsituAnnotationInfo
    Public elemID As Integer
    '左侧墩
    Public leftstr As String = ""
    '右侧墩
    Public rightstr As String = ""
    '梁中
    Public midstr As String = ""
    '上部中间
    Public upzjstr As String = ""
    '下部中间
    Public downzjstr As String = ""
    '跨中区
    Public downstr As String = ""

    '箍筋
    Public gjstr As String = ""
    '腰筋
    Public yjstr As String = ""
    Public gjzs As String = ""

End Class
