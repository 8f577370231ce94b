' Groups the borders placed on one drawing, serialized as repeated Border child elements. Borders
' are looked up and removed by exact, case-sensitive name.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Xml.Serialization

Namespace DB
<XmlRoot("Drawing")>
Public Class Drawing
    Inherits BaseClass


    ''' <summary>
    ''' Without a wrapper element, each Border is written directly under Drawing.
    ''' </summary>
    <XmlElement("Border")>
    Public ReadOnly Property DrawingBorders As List(Of Border) = New List(Of Border)
    Protected Overrides Function DataItems() As IList
        Return DrawingBorders
    End Function
    Public Function GetBorder(name As String) As Border
        For Each brd As Border In DrawingBorders
            ' Returns the first border with that name, so later borders with a duplicate name are
            ' unreachable through this lookup.
            If brd.Name = name Then Return brd
        Next
        Return Nothing
    End Function

    <Xml.Serialization.XmlAttribute("ID")>
    <DisplayName("ID")>
    Public Property ID As Long


    Public Function Add3(value As String) As Border
        Dim brd As New Border
        brd.Name = value
        Add(brd)
        Return brd
    End Function

    Public Sub Add2(pBorder As Border)
        Add(pBorder)
    End Sub

    Public Sub New(id As Long)
        ' Stores id plus one, so DrawingList.Add3 passing the current count gives IDs starting at
        ' 1.
        Me.ID = id + 1

    End Sub
    Public Sub New(name As String)
        Me.Name = name
    End Sub
    Public Sub New()

    End Sub

    ''' <summary>
    ''' 根据名称删除图框对象
    ''' </summary>
    ''' <param name="drawingName"></param>
    ''' <returns></returns>
    Public Function RemoveByName(drawingName As String) As Boolean
        Dim brd = GetBorder(drawingName)
        If brd Is Nothing Then Return False
        Return DrawingBorders.Remove(brd)
    End Function


End Class
End Namespace
