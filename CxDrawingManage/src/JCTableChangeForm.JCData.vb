' Defines two helpers nested in JCTableChangeForm. PutOnSign is a point-picking sub-command: it
' shows a yellow "1" text that follows the cursor, and it places a real text entity at each picked
' point until the prompt stops returning a normal status. JCData is a row object whose
' DisplayName-labelled properties describe one foundation. It derives the foundation type from
' whichever section group is filled in. It keeps the base and top elevations mutually exclusive.
' It normalises the four reinforcement strings against a regex pattern read from the system
' database.
Imports System.Runtime.CompilerServices
Imports CxDrawingManage.cad
Imports BelneVia.Command
Imports CxFmUIDM
Imports Microsoft.VisualBasic.CompilerServices
Imports MxDrawXLib
Imports RaldaZa.MxBase.MxGraphic
Imports RenraRio.DB
Imports System.Text.RegularExpressions
Imports RaldaZa.MxBase
Imports System.ComponentModel
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraEditors.Repository

Partial Public Class JCTableChangeForm
    Inherits ExcuteFormCmdBase
    Implements PickBoxChange1

    ''' <summary>
    ''' Each accepted pick adds one text entity to the drawing, so the user can place several in one
    ''' run.
    ''' </summary>
    Private Class PutOnSign
        Inherits ExcuteSingleSubCmdBase
        Public Sub New(ByVal parentExcute As IExcuteCommand)
            MyBase.New(parentExcute, False)
        End Sub

        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            ' Dynamic drawing is started before the prompt so that the preview in DynWorldDrawing
            ' can follow the cursor while points are picked.
            Me.StartDynDraw()
            Dim enableInputYB As Boolean = False
            Dim ptUI As MxDrawUiPrPoint = New MxDrawUiPrPointClass()
            ptUI.DynamicInputType = MCAD_DynamicInputType.McDb_DynamicInputAllPoint
            ptUI.InitUserDraw("选择位置：")

            ' The loop ends on the first status other than McPrNormal, such as a cancelled prompt.
            ' Points already placed stay in the drawing.
            While ptUI.go() = MCAD_McUiPrStatus.McPrNormal
                ' The text is built with the same arguments as the preview, so the placed entity
                ' matches what the user saw.
                Dim mxFd As MxDrawText = GraphicConstruct.ConstructText("1", ptUI.value(), 0, 300)
                ' The layer name carries the current drawing id. For example, id 7 gives layer
                ' "AiDwgFd_7".
                mxFd.Layer = "AiDwgFd_" & CStr(projUiManage.ActivityDwgNode.GetCurrentDrawingId()) & ""
                projDBManage.DrawingCadObj.DrawEntity(mxFd)
            End While
        End Sub

        ''' <summary>
        ''' The preview is rebuilt on every dynamic-draw event at the reported cursor coordinates.
        ''' </summary>
        Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            Dim mxWorldDraw As MxDrawWorldDraw = e.pWorldDraw
            Dim ipt As MxDrawPoint = New MxDrawPointClass()
            ipt.x = e.dX
            ipt.y = e.dY
            Dim mxFd As MxDrawText = GraphicConstruct.ConstructText("1", ipt, 0, 300)
            ' The yellow colour (255, 255, 0) is set on the world-draw context only, so it applies
            ' to the preview and not to the placed entities.
            mxWorldDraw.Color = Layer.LayerOperate.ConvertColorToInt32(255, 255, 0)
            mxWorldDraw.DrawEntity(mxFd)
        End Sub
    End Class

    Private Class JCData
        Public ID As Integer
        Public Visible As Boolean


        ''' <summary>
        ''' 基础类型
        ''' </summary>
        <DisplayName("基础类型")>
        Public Property Type As String
            Get
                ' A type stored through the setter always wins. Otherwise the type is inferred by
                ' checking group 3, then group 2, then group 1, and the first group that has data
                ' decides.
                If pType IsNot Nothing Then
                    Return pType
                End If
                If SectionSizeS3 IsNot Nothing AndAlso SectionSizeS3 <> "" Then
                    Return "独立基础"
                ElseIf WidthA3 IsNot Nothing AndAlso WidthA3 <> "" Then
                    If HeightB3 IsNot Nothing AndAlso HeightB3 <> "" Then
                        Return "独立基础"
                    End If
                    Return pType
                End If
                If SectionSizeS2 IsNot Nothing AndAlso SectionSizeS2 <> "" Then
                    Return "条形基础"
                ElseIf WidthA2 IsNot Nothing AndAlso WidthA2 <> "" Then
                    If HeightB2 IsNot Nothing AndAlso HeightB2 <> "" Then
                        Return "条形基础"
                    End If
                    Return pType
                End If
                If SectionSizeS1 IsNot Nothing AndAlso SectionSizeS1 <> "" Then
                    Return "筏板基础"
                ElseIf WidthA1 IsNot Nothing AndAlso WidthA1 <> "" Then
                    If HeightB1 IsNot Nothing AndAlso HeightB1 <> "" Then
                        Return "筏板基础"
                    End If
                End If
                Return pType
            End Get
            Set(value As String)
                ' Only labels in this list are stored. Any other value returns early and leaves
                ' pType as it was.
                Dim valueList As New List(Of String)
                valueList.Add("筏板基础")
                valueList.Add("条形基础")
                valueList.Add("独立基础")
                valueList.Add("桩承台")
                valueList.Add("筏板基础")
                If Not valueList.Contains(value) Then
                    value = ""
                    Return
                End If
                pType = value
            End Set
        End Property

        <DisplayName("基础编号")>
        Public Property JCName As String

        <DisplayName("基础底标高")>
        Public Property BaseElevation As String
            Get
                ' Base and top elevation are mutually exclusive: while topStr is non-empty, base
                ' reads as "" unless baseStr already holds text.
                If baseStr IsNot Nothing AndAlso baseStr <> "" Then
                    Return baseStr
                ElseIf topStr <> "" Then
                    Return ""
                End If
                Return baseStr
            End Get
            Set(value As String)
                ' The setter ignores new values while a top elevation exists. In VB string
                ' comparison Nothing equals "", so an unset topStr does not block it.
                If topStr <> "" Then
                    value = ""
                    Return
                End If
                baseStr = value
            End Set
        End Property

        <DisplayName("基础顶标高")>
        Public Property TopElevation As String
            Get
                ' This mirrors BaseElevation. Because each setter refuses once the other field is
                ' non-empty, at most one of the two fields can hold text when both are set only
                ' through these properties.
                If topStr IsNot Nothing AndAlso topStr <> "" Then
                    Return topStr
                ElseIf baseStr <> "" Then
                    Return ""
                End If
                Return topStr
            End Get
            Set(value As String)
                If baseStr <> "" Then
                    value = ""
                    Return
                End If
                topStr = value
            End Set
        End Property

        ''' <summary>
        ''' pType, baseStr and topStr are the backing fields for the three computed properties above
        ''' and start out as Nothing.
        ''' </summary>
        Private pType As String
        Private baseStr As String
        Private topStr As String

        ''' <summary>
        ''' Each S/A/B/H group (1, 2, 3) is only read by the Type getter. A group counts as present
        ''' when its S value is filled, or when both its A and B values are filled.
        ''' </summary>
        <DisplayName("截面尺寸S1")>
        Public Property SectionSizeS1 As String


        <DisplayName("截面宽A1")>
        Public Property WidthA1 As String

        <DisplayName("截面高B1")>
        Public Property HeightB1 As String

        <DisplayName("厚度H1")>
        Public Property ThicknessH1 As String

        <DisplayName("截面尺寸S2")>
        Public Property SectionSizeS2 As String

        <DisplayName("截面宽A2")>
        Public Property WidthA2 As String

        <DisplayName("截面高B2")>
        Public Property HeightB2 As String

        <DisplayName("厚度H2")>
        Public Property ThicknessH2 As String

        <DisplayName("截面尺寸S3")>
        Public Property SectionSizeS3 As String


        <DisplayName("截面宽A3")>
        Public Property WidthA3 As String

        <DisplayName("截面高B3")>
        Public Property HeightB3 As String

        <DisplayName("厚度H3")>
        Public Property ThicknessH3 As String

        ''' <summary>
        ''' These backing fields hold either the matched rebar text or "", never the raw input.
        ''' </summary>
        Private changeHxdj As String
        Private changeZxdj As String
        Private changeJdhxmj As String
        Private changeJdzxmj As String

        <DisplayName("横向底筋")>
        Public Property hxdj As String
            Get
                Return changeHxdj
            End Get
            Set(value As String)
                ' Nothing or an empty string clears the field without validation or a message.
                If Nothing Is value Then
                    changeHxdj = ""
                    Return
                End If
                If value = "" Then
                    changeHxdj = ""
                    Return
                End If
                ' Input is upper-cased and each "H" is replaced with "Ⅱ" before matching, so
                ' lower-case entries are treated the same as upper-case ones.
                value = value.ToUpper()
                value = value.Replace("H", "Ⅱ")
                ' The pattern is fetched on every assignment under the key "reTTTT". Its Value is
                ' the regex, and its Explain is the hint shown on failure.
                Dim rebarMatch As AiFmSysDataConfig.RebarRegexClass = projDBManage.SystemDb.GetRebarMatchItem("reTTTT")
                Dim mth As Match = Regex.Match(value, rebarMatch.Value)
                If mth.Success Then
                    ' Only the matched substring is kept, so any text outside the match is dropped
                    ' from the stored value.
                    changeHxdj = mth.Value
                Else
                    ' When isNoEditAdding is set, a failed match clears the field silently instead
                    ' of showing the hint.
                    If Not isNoEditAdding Then
                        MsgBox(rebarMatch.Explain, vbOKOnly, "提示")
                    End If
                    changeHxdj = ""
                End If
            End Set
        End Property

        <DisplayName("纵向底筋")>
        Public Property zxdj As String
            Get
                Return changeZxdj
            End Get
            Set(value As String)
                ' Same rules as hxdj: empty input clears, input is upper-cased and "H" becomes
                ' "Ⅱ", only the regex match is kept, and a failed match clears the field.
                If Nothing Is value Then
                    changeZxdj = ""
                    Return
                End If
                If value = "" Then
                    changeZxdj = ""
                    Return
                End If
                value = value.ToUpper()
                value = value.Replace("H", "Ⅱ")
                Dim rebarMatch As AiFmSysDataConfig.RebarRegexClass = projDBManage.SystemDb.GetRebarMatchItem("reTTTT")
                Dim mth As Match = Regex.Match(value, rebarMatch.Value)
                If mth.Success Then
                    changeZxdj = mth.Value
                Else
                    If Not isNoEditAdding Then
                        MsgBox(rebarMatch.Explain, vbOKOnly, "提示")
                    End If
                    changeZxdj = ""
                End If
            End Set
        End Property


        <DisplayName("横向面筋")>
        Public Property jdhxmj As String
            Get
                Return changeJdhxmj
            End Get
            Set(value As String)
                ' Same normalisation and validation as hxdj, stored in changeJdhxmj.
                If Nothing Is value Then
                    changeJdhxmj = ""
                    Return
                End If
                If value = "" Then
                    changeJdhxmj = ""
                    Return
                End If
                value = value.ToUpper()
                value = value.Replace("H", "Ⅱ")
                Dim rebarMatch As AiFmSysDataConfig.RebarRegexClass = projDBManage.SystemDb.GetRebarMatchItem("reTTTT")
                Dim mth As Match = Regex.Match(value, rebarMatch.Value)
                If mth.Success Then
                    changeJdhxmj = mth.Value
                Else
                    If Not isNoEditAdding Then
                        MsgBox(rebarMatch.Explain, vbOKOnly, "提示")
                    End If
                    changeJdhxmj = ""
                End If
            End Set
        End Property

        <DisplayName("纵向面筋")>
        Public Property jdzxmj As String
            Get
                Return changeJdzxmj
            End Get
            Set(value As String)
                ' Same normalisation and validation as hxdj, stored in changeJdzxmj. A failed
                ' match prompts only when isNoEditAdding is false.
                If Nothing Is value Then
                    changeJdzxmj = ""
                    Return
                End If
                If value = "" Then
                    changeJdzxmj = ""
                    Return
                End If
                value = value.ToUpper()
                value = value.Replace("H", "Ⅱ")
                Dim rebarMatch As AiFmSysDataConfig.RebarRegexClass = projDBManage.SystemDb.GetRebarMatchItem("reTTTT")
                Dim mth As Match = Regex.Match(value, rebarMatch.Value)
                If mth.Success Then
                    changeJdzxmj = mth.Value
                Else
                    If Not isNoEditAdding Then
                        MsgBox(rebarMatch.Explain, vbOKOnly, "提示")
                    End If
                    changeJdzxmj = ""
                End If
            End Set
        End Property

    End Class

End Class
