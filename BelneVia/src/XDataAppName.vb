''' <summary>
''' String constants that name data entries: the text-recognized tag type, column mirror axis,
''' recognized data, wall-opening group name, helper-line angle, error text and width.
''' </summary>
Public Class XDataAppName
    ''''<summary>文字识别出来的标签类型</summary>
    Public Const TaggedTypeName = "TaggedTypeName"

    ''''<summary>柱镜像轴线 </summary>
    Public Const MirrorAxis As String = "MirrorAxis"

    Public Const RecognizedData As String = "RecognizedData"

    ''' <summary>
    ''' 墙洞组名
    ''' </summary>
    ''' <remarks></remarks>
    Public Const McdGroupName As String = "McdGroupName"


    ''' <summary>
    ''' 角度用于辅助线分类用
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Angle As String = "Angle"

    Public Const ErrorStr As String = "ErrorStr"

    Public Const Width As String = "Width"

End Class
