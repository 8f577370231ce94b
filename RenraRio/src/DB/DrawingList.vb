' Holds the full set of drawings, serialized as repeated Drawing child elements. Drawings are
' found and removed by name without regard to case. New drawings created by Add3 take an ID of the
' current count plus one. GetMaxDrawingId reports the largest stored ID.
Imports System.Drawing.Design
Imports System.Xml.Serialization

Namespace DB
<XmlRoot("DrawingList")>
Public Class DrawingList
    Inherits BaseClass
    <XmlElement("Drawing")>
    Public ReadOnly Property DrawingDrawings As List(Of Drawing) = New List(Of Drawing)
    Protected Overrides Function DataItems() As IList
        Return DrawingDrawings
    End Function
    Public Function GetDrawing(name As String) As Drawing
        ' Both sides are lowercased, so "A1.dwg" and "a1.DWG" match.
        name = LCase(name)
        For Each dwg As Drawing In DrawingDrawings
            Dim t = LCase(dwg.Name)
            If t = name Then Return dwg
        Next
        Return Nothing
    End Function


    Public Sub Add3(value As String)
        ' With three drawings already present, the new drawing gets ID 4 through the Drawing
        ' constructor.
        Dim dwg As Drawing = New Drawing(DrawingDrawings.Count)
        dwg.Name = value
        Add(dwg)
        DrawingDrawings.Add(dwg)
    End Sub

    Public Sub Add2(pDrawing As Drawing)
        Add(pDrawing)
    End Sub

    Public Sub New()

    End Sub
    Public Sub New(name As String)
        Me.Name = name
    End Sub
    ''' <summary>
    ''' 根据图纸名称删除图纸对象
    ''' </summary>
    ''' <param name="drawingName"></param>
    ''' <returns></returns>
    Public Function RemoveByName(drawingName As String) As Boolean
        Dim dwg = GetDrawing(drawingName)
        If dwg Is Nothing Then Return False
        Return DrawingDrawings.Remove(dwg)
    End Function
    Public Function GetMaxDrawingId() As Long
        ' The result is never below 1: an empty list gives 1, and IDs 0 and 3 give 3.
        If Me.DrawingDrawings.Count = 0 Then Return 1
        Dim max As Long = 1
        For Each drawing As Drawing In Me.DrawingDrawings
            If drawing.ID > max Then
                max = drawing.ID
            End If
        Next
        Return max
    End Function

End Class
End Namespace
