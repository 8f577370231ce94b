' Describes one region by its X/Y minimum and maximum bounds, the floor IDs and component type
' names attached to it, and an ID, all stored as XML attributes or arrays. Floor IDs are resolved
' through m_DbM.FloorManager. GetStrFloor and GetMinFloor both drop IDs that resolve to Nothing
' from FloorNums as a side effect. Both then order the resolved floors with the nested comparer,
' so the display string and the lowest floor follow the same ordering.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization

Namespace DB
<XmlRoot("Border")>
Public Class Border
    Inherits BaseClass


    ''' <summary>
    ''' A border has no child item list, unlike Drawing and DrawingList, which return their
    ''' collections here.
    ''' </summary>
    Protected Overrides Function DataItems() As IList
        Return Nothing
    End Function

    <Xml.Serialization.XmlAttribute("XMin")>
    <DisplayName("X最小值")>
    Public Property XMin As Double

    <Xml.Serialization.XmlAttribute("YMin")>
    <DisplayName("Y最小值")>
    Public Property YMin As Double

    <DisplayName("X最大值")>
    <Xml.Serialization.XmlAttribute("XMax")>
    Public Property XMax As Double

    <DisplayName("Y最大值")>
    <Xml.Serialization.XmlAttribute("YMax")>
    Public Property YMax As Double


    ''' <summary>
    ''' Serialized as a FloorNums wrapper element holding one FloorNum element per ID.
    ''' </summary>
    <Xml.Serialization.XmlArrayItem("FloorNum")>
    <Xml.Serialization.XmlArray("FloorNums")>
    Public Property FloorNums As List(Of Integer) = New List(Of Integer)

    <Xml.Serialization.XmlArrayItem("ComponentType")>
    <Xml.Serialization.XmlArray("ComponentTypes")>
    Public Property ComponentTypes As List(Of String) = New List(Of String)


    <DisplayName("ID")>
    <Xml.Serialization.XmlAttribute("ID")>
    Public Property ID As Long

    ''' <summary>
    ''' Runtime-only message, so it is never written to or read from XML.
    ''' </summary>
    <XmlIgnore()>
    Public Property OverlayErrorMsg As String

    ''' <summary>
    ''' Builds a comma-separated list of floor display names in comparer order, for example
    ''' NumDisplay values "2" and "1" give "1,2".
    ''' </summary>
    Public Function GetStrFloor() As String
        Dim lisFloorLevel As New List(Of FloorLevel)
        Dim i = 0
        ' The index only advances when a floor is found, because removing an entry shifts the next
        ' ID into position i.
        Do While i <= FloorNums.Count - 1
            Dim floor = m_DbM.FloorManager.GetFloorLevelByFloorId(FloorNums(i))
            If floor Is Nothing Then
                FloorNums.Remove(FloorNums(i))
                Continue Do
            Else
                lisFloorLevel.Add(floor)
            End If
            i += 1
        Loop
        lisFloorLevel.Sort(New Test())
        Dim strFloorNumDisplay As String = ""
        For Each floor As FloorLevel In lisFloorLevel
            strFloorNumDisplay &= "," & floor.NumDisplay
        Next
        ' Drops the leading comma added by the loop; when no floors resolve, the string is empty
        ' and stays empty.
        strFloorNumDisplay = Mid(strFloorNumDisplay, 2)
        Return strFloorNumDisplay
    End Function

    ''' <summary>
    ''' 获取图元所在的最下面的楼层
    ''' </summary>
    ''' <returns></returns>
    Public Function GetMinFloor() As FloorLevel
        ' Returns Nothing when there are no IDs or when every ID fails to resolve and is pruned.
        If Me.FloorNums.Count = 0 Then Return Nothing
        Dim lisFloorLevel As New List(Of FloorLevel)
        Dim i = 0
        Do While i <= FloorNums.Count - 1
            Dim floor = m_DbM.FloorManager.GetFloorLevelByFloorId(FloorNums(i))
            If floor Is Nothing Then
                FloorNums.Remove(FloorNums(i))
                Continue Do
            Else
                lisFloorLevel.Add(floor)
            End If
            i += 1
        Loop
        If lisFloorLevel.Count = 0 Then Return Nothing
        lisFloorLevel.Sort(New Test())
        ' After sorting, index 0 holds the floor with the smallest Level, with ties broken by
        ' NumDisplay as in the comparer.
        Return lisFloorLevel(0)
    End Function
    Private Class Test
        Implements IComparer(Of FloorLevel)

        Public Function Compare(x As FloorLevel, y As FloorLevel) As Integer Implements IComparer(Of FloorLevel).Compare

            ' Level decides first; NumDisplay is consulted only when both floors share the same
            ' Level.
            If x.Level > y.Level Then
                Return 1
            ElseIf x.Level < y.Level Then
                Return -1
            Else
                ' Matches leading digits followed by a non-digit: "3F" yields 3, while a pure
                ' number such as "12" or a name such as "B1" does not match.
                Dim m1 As Match = Regex.Match(x.NumDisplay, $"(?<num1>^\d+)\D")
                Dim m2 As Match = Regex.Match(y.NumDisplay, $"(?<num1>^\d+)\D")
                If Not m1.Success AndAlso Not m2.Success Then
                    ' When neither name has a digit prefix, plain numbers compare by value and
                    ' non-numeric names sort first, so "B1" comes before "2".
                    If IsNumeric(x.NumDisplay) AndAlso IsNumeric(y.NumDisplay) Then
                        If CInt(x.NumDisplay) > CInt(y.NumDisplay) Then
                            Return 1
                        ElseIf CInt(x.NumDisplay) < CInt(y.NumDisplay) Then
                            Return -1
                        Else
                            Return 0
                        End If
                    ElseIf Not IsNumeric(x.NumDisplay) AndAlso IsNumeric(y.NumDisplay) Then
                        Return -1
                    ElseIf IsNumeric(x.NumDisplay) Then
                        Return 1
                    Else
                        Return 0
                    End If
                ElseIf m1.Success AndAlso m2.Success Then
                    Dim num1 As Integer = CInt(m1.Groups("num1").Value)
                    Dim num2 As Integer = CInt(m2.Groups("num1").Value)
                    If num1 > num2 Then
                        Return 1
                    ElseIf num1 < num2 Then
                        Return -1
                    Else
                        ' When the prefixes are equal, an ordinal string comparison decides, so
                        ' "3A" sorts before "3B".
                        Dim num3 As Integer = String.CompareOrdinal(x.NumDisplay, y.NumDisplay)
                        Dim num4 As Integer = 0
                        If num3 > num4 Then
                            Return 1
                        ElseIf num3 < num4 Then
                            Return -1
                        Else
                            Return 0
                        End If
                    End If
                ElseIf m1.Success Then
                    ' Here only x has a digit prefix: against a plain number y, x sorts after it
                    ' when the numbers are equal, so "3" comes before "3F". Against a non-numeric
                    ' y, x always sorts after.
                    If IsNumeric(y.NumDisplay) Then
                        Dim num1 As Integer = CInt(m1.Groups("num1").Value)
                        If num1 > CInt(y.NumDisplay) Then
                            Return 1
                        ElseIf num1 < CInt(y.NumDisplay) Then
                            Return -1
                        Else
                            Return 1
                        End If

                    Else
                        Return 1
                    End If
                Else
                    ' This is the mirror case where only y has a digit prefix, and it returns the
                    ' opposite signs of the branch above.
                    If IsNumeric(x.NumDisplay) Then
                        Dim num2 As Integer = CInt(m2.Groups("num1").Value)
                        If num2 > CInt(x.NumDisplay) Then
                            Return -1
                        ElseIf num2 < CInt(x.NumDisplay) Then
                            Return 1
                        Else
                            Return -1
                        End If

                    Else
                        Return -1
                    End If

                End If


            End If

        End Function
    End Class
    ''' <summary>
    ''' 获取构件的类型
    ''' </summary>
    Public Function GetBorderComponentTypes() As List(Of String)
        ' Builds a new list, so ComponentTypes itself is left unchanged.
        Dim lisTypes As New List(Of String)
        For Each t In ComponentTypes
            If t = "砌体" Then
                Dim ts = t.Split("、"c)
                For i = 0 To ts.Length - 1
                    lisTypes.Add(ts(i))
                Next
            Else
                lisTypes.Add(t)
            End If

        Next
        Return lisTypes
    End Function
End Class
End Namespace
