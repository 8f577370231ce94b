Imports System.Text.RegularExpressions
Imports CadLib

Partial Public Class GJPoleChange
    ''' <summary>Per floor, the stored column types (layer name → type outline) matched when saving columns.</summary>
    Public Shared floorPoleTypeObjDic As New Dictionary(Of String, Dictionary(Of String, GraphicsBlock))
    Public Shared changeType_enum As ChangeTypeEnum = ChangeTypeEnum.tradition
    ''' <summary>The floor numbers set by the caller; when empty the floor comes from the level name.</summary>
    Public Shared floorNumbers As String = ""
    Public Shared floorOffsetValue As Double = 0
    Public Shared cadLeveDefinitionList As New List(Of CADFloorDefinition)
    ''' <summary>The level name used when a column's own level gives no floor.</summary>
    Public Shared GenLevel As String = ""

    Private Shared ReadOnly regexComma As New Regex("[,，、]")
    Private Shared ReadOnly regexBracket As New Regex("^(?<out>[^\(（]*)[\(（](?<in>[^\)）]*)[\)）](?<rest>.*)$")

    ''' <summary>
    ''' Sorts texts of one kind (1 name, 2 bars, 3 hoops, 4 levels) by how they split: a text with
    ''' commas gives one entry per part under CommaSplit; a text with brackets gives its outer and
    ''' inner parts under BracketOutside and BracketInside; any other text stays whole under NonSplit.
    ''' Parts are new entries; the source entries are not changed.
    ''' </summary>
    Private Function TextProcessMode(texts As List(Of GraphyTableClass), textType As Integer) As Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass))
        Dim res As New Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass))
        If texts Is Nothing Then Return res
        For Each t In texts
            Dim str As String = TextOf(t)
            If textType <> 3 AndAlso regexComma.IsMatch(str) Then
                For Each part In regexComma.Split(str)
                    If part.Trim() = "" Then Continue For
                    AddTo(res, SplitTypeEnum.CommaSplit, RebarCommClass.NewGraphyTableClass(t, part.Trim()))
                Next
            ElseIf regexBracket.IsMatch(str) Then
                SplitBracket(t, str, res)
            Else
                AddTo(res, SplitTypeEnum.NonSplit, t)
            End If
        Next
        Return res
    End Function

    ''' <summary>
    ''' Adds the outer and inner parts of every bracketed text to dic. Texts without brackets join
    ''' under NonSeparatorSplit, but only when some text was split; otherwise dic is left empty.
    ''' </summary>
    Private Sub GetBracketSplitTextData(texts As List(Of GraphyTableClass), textType As Integer, ByRef dic As Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass)))
        If texts Is Nothing Then Return
        Dim plain As New List(Of GraphyTableClass)
        Dim split As Boolean = False
        For Each t In texts
            Dim str As String = TextOf(t)
            If regexBracket.IsMatch(str) Then
                SplitBracket(t, str, dic)
                split = True
            Else
                plain.Add(t)
            End If
        Next
        If split Then
            For Each t In plain
                AddTo(dic, SplitTypeEnum.NonSeparatorSplit, t)
            Next
        End If
    End Sub

    Private Shared Sub SplitBracket(t As GraphyTableClass, str As String, dic As Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass)))
        Dim m = regexBracket.Match(str)
        Dim outer As String = (m.Groups("out").Value & m.Groups("rest").Value).Trim()
        Dim inner As String = m.Groups("in").Value.Trim()
        If outer <> "" Then AddTo(dic, SplitTypeEnum.BracketOutside, RebarCommClass.NewGraphyTableClass(t, outer))
        If inner <> "" Then AddTo(dic, SplitTypeEnum.BracketInside, RebarCommClass.NewGraphyTableClass(t, inner))
    End Sub

    Private Shared Function TextOf(t As GraphyTableClass) As String
        Dim txt = TryCast(t.obj, TextObjectBlock)
        Return If(txt Is Nothing OrElse txt.TextStr Is Nothing, "", txt.TextStr.Trim())
    End Function

    Private Shared Sub AddTo(dic As Dictionary(Of SplitTypeEnum, List(Of GraphyTableClass)), key As SplitTypeEnum, t As GraphyTableClass)
        If Not dic.ContainsKey(key) Then dic.Add(key, New List(Of GraphyTableClass))
        dic(key).Add(t)
    End Sub
End Class
