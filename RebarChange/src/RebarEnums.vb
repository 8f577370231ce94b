Imports System.ComponentModel
Imports System.Runtime.CompilerServices

' Enums and constant keys the recognisers compare against. Members are only those the code names.

''' <summary>How a name, level or rebar text was split by GJPoleChange.TextProcessMode.</summary>
Public Enum SplitTypeEnum
    ''' <summary>The text holds one value.</summary>
    NonSplit
    ''' <summary>Texts that apply to every split of the other texts.</summary>
    NonSeparatorSplit
    ''' <summary>The text was split on commas.</summary>
    CommaSplit
    ''' <summary>The part of a text outside its brackets.</summary>
    BracketOutside
    ''' <summary>The part of a text inside its brackets.</summary>
    BracketInside
End Enum

''' <summary>Kinds of column-detail text, as RebarCommClass.GetnameType returns them.</summary>
Public Enum NameTypeEnum
    其他 = 0
    桿名 = 1
    內部筋 = 2
    核筋 = 3
    標高 = 4
    截面尺寸 = 5
End Enum

Public Enum KeyWordType
    核筋A
    核筋B
End Enum

Public Enum GJBoardProperty
    BJ_NORMAL
    BJ_MJ
    BJ_DJ
    BJ_FJ
    BJ_DJMBLP
    BJ_YZJ
    BJ_TC
    BJ_ADDSUBSECT
End Enum

''' <summary>Keys of the slab-rebar UI dictionary (ToDescription gives the key).</summary>
Public Enum E_CtrlInfoUI
    GJKJCJSLayer
    GJKJGJYLayer
    GJSDFCNum
    GJSDFCTextDis
    GJSDFGJText
    GJSDFGJTextDis
    GJSDJBZFWBZJ
    GJSDJBZFWFW
    GJSDJBZFWScope
    GJSDKJLayer
    GJSDYCNum
    GJSDYCTextDis
    GJSDYGJText
    GJSDYGJTextDis
    JBZFWQuFanWeiLayer
End Enum

Public Enum E_RebarTypeE
    <Description("正负筋")> ZFYJIN
    <Description("压负筋")> YFYJIN
End Enum

Public Enum BoardPointType
    BegPoint
    EndPoint
End Enum

Public Enum ComponentTypeEnum
    普通板
    斜板
    集水坑
    柱帽
    扣边梁
    非扣边梁
    扣边板
    搭边板
End Enum

Public Enum ComponentDirEnum
    左侧自动扣减
    右侧自动扣减
End Enum

''' <summary>Where a positional beam rebar label sits on its span.</summary>
Public Enum PosRebarType
    Left
    Middle
    Right
    Down
    OverlayDownRight
End Enum

Public Enum LinetypeGenerationEnum
    lx_defalut = 1
End Enum

''' <summary>Pen codes of drawn objects; a hidden object is skipped when ties are collected.</summary>
Public Enum PenCodeEnum
    xtx_color_hide = 0
End Enum

''' <summary>Outline kinds next to SameGraphyClass.GetJMType's names.</summary>
Public NotInheritable Class UnionType
    Public Const OpenEdge As String = "OpenEdge"
End Class

Public Module RebarConstants
    ''' <summary>Separator between tie ids in a saved tie-id string.</summary>
    Public Const gjjjgch As String = ","
    ''' <summary>UI dictionary keys read by the slab-rebar recogniser.</summary>
    Public Const mp_RebarSize2 As String = "mp_RebarSize2"
    Public Const mp_ExtendRebarRow As String = "mp_ExtendRebarRow"
    Public Const XML_FH As String = "XML_FH"
    ''' <summary>Keywords that mark a core (kernel) hoop in a column-detail text.</summary>
    Public ReadOnly NewKeyWordDic As New Dictionary(Of KeyWordType, String) From {
        {KeyWordType.核筋A, "核心"}, {KeyWordType.核筋B, "芯"}}

    ''' <summary>The enum member's Description attribute, or its name when it has none.</summary>
    <Extension>
    Public Function ToDescription(value As [Enum]) As String
        Dim fi = value.GetType().GetField(value.ToString())
        If fi IsNot Nothing Then
            Dim attrs = CType(fi.GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())
            If attrs.Length > 0 Then Return attrs(0).Description
        End If
        Return value.ToString()
    End Function
End Module

Namespace ConstDefine
    Public NotInheritable Class ConstDefine
        ''' <summary>Everything that is not part of a number.</summary>
        Public Const REGULAR_GETNUM As String = "[^\d\.]"
        ''' <summary>A bracketed part, in half- or full-width brackets.</summary>
        Public Const REGULAR_KHTEXT As String = "[\(（][^\)）]*[\)）]"
        ''' <summary>Marks a length measured from the origin of a bar.</summary>
        Public Const ORIGINMARK As String = "*"
    End Class
End Namespace
