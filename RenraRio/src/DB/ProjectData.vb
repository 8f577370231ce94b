Imports System.Xml.Serialization

Namespace DB

    ''' <summary>
    ''' Version stamps of the project database: the program version that made it, the one that
    ''' saved it last, and the times of both.
    ''' </summary>
    Public Class VersionInfo
        <XmlAttribute("Version")>
        Public Property Version As String
        <XmlAttribute("CreateVersion")>
        Public Property CreateVersion As String
        <XmlAttribute("CreateTime")>
        Public Property CreateTime As String
        <XmlAttribute("LastTime")>
        Public Property LastTime As String
    End Class

    ''' <summary>
    ''' The errors found while laying sheets over the model, one text per drawing frame id.
    ''' </summary>
    Public Class ErrorData
        <XmlElement("DwgOverlayErr")>
        Public Property DwgOverlayErrs As New List(Of DwgOverlayErrData)

        ''' <summary>
        ''' Records the error text of a frame; a second call for the same frame replaces it.
        ''' </summary>
        Public Sub AddDwgOverlayErrData(ByVal id As Long, ByVal caption As String)
            Dim d = GetDwgOverlayErrData(id)
            If d Is Nothing Then
                d = New DwgOverlayErrData With {.ID = id}
                DwgOverlayErrs.Add(d)
            End If
            d.ErrCaption = caption
        End Sub

        ''' <summary>
        ''' The error of a frame, or Nothing when it has none.
        ''' </summary>
        Public Function GetDwgOverlayErrData(ByVal id As Long) As DwgOverlayErrData
            For Each d In DwgOverlayErrs
                If d.ID = id Then Return d
            Next
            Return Nothing
        End Function
    End Class

    Public Class DwgOverlayErrData
        <XmlAttribute("ID")>
        Public Property ID As Long
        <XmlAttribute("ErrCaption")>
        Public Property ErrCaption As String
    End Class

    ''' <summary>
    ''' A row of the drawing-catalogue tree: a group header (ParentID -1, no frame) or a drawing
    ''' frame listed under the group of one of its component types.
    ''' </summary>
    Public Class NewBorder
        Public Property ID As Long
        Public Property ParentID As Long
        Public Property Value As String
        Public Property ImageIndex As Integer
        ''' <summary>
        ''' Floors of the frame as display numbers joined by commas; for a header, the floors no
        ''' frame of the group covers.
        ''' </summary>
        Public Property floorStr As String
        ''' <summary>
        ''' A header whose group leaves floors uncovered.
        ''' </summary>
        Public Property IsFloorMissing As Boolean
        Public Property myBorder As Border
        Public Property listComponent As New List(Of String)

        Public Sub New(ByVal id As Long, ByVal parentId As Long, ByVal value As String, ByVal imageIndex As Integer, ByVal floorStr As String, ByVal isFloorMissing As Boolean)
            Me.ID = id
            Me.ParentID = parentId
            Me.Value = value
            Me.ImageIndex = imageIndex
            Me.floorStr = floorStr
            Me.IsFloorMissing = isFloorMissing
        End Sub

        Public Sub New(ByVal id As Long, ByVal parentId As Long, ByVal value As String, ByVal imageIndex As Integer, ByVal floorStr As String, ByVal border As Border, ByVal component As String)
            Me.New(id, parentId, value, imageIndex, floorStr, False)
            myBorder = border
            listComponent.Add(component)
        End Sub

        ''' <summary>
        ''' The component types this row lists the frame under, joined with ",".
        ''' </summary>
        Public Function GetStrComponentTypes() As String
            Return String.Join(",", listComponent)
        End Function
    End Class

    ''' <summary>
    ''' The layers picked as rebar layers for one rebar set, by sample type (sign or side line).
    ''' </summary>
    Public Class RebarLayer
        <XmlAttribute("RebarType")>
        Public Property RebarType As String
        <XmlElement("RebarTypeLayer")>
        Public Property RebarTypeLayers As New List(Of RebarTypeLayer)

        Public Function GetRebarTypeLayer(ByVal sampleType As String) As RebarTypeLayer
            For Each t In RebarTypeLayers
                If t.SampleType = sampleType Then Return t
            Next
            Return Nothing
        End Function

        Public Function AddRebarTypeLayer(ByVal sampleType As String) As RebarTypeLayer
            Dim t As New RebarTypeLayer With {.SampleType = sampleType}
            RebarTypeLayers.Add(t)
            Return t
        End Function
    End Class

    Public Class RebarTypeLayer
        <XmlAttribute("SampleType")>
        Public Property SampleType As String
        <XmlElement("SLayer")>
        Public Property SLayers As New List(Of SLayer)
    End Class

    ''' <summary>
    ''' A picked layer; when pColor or pHandle hold entries only the entities of those colours or
    ''' handles count, otherwise the whole layer.
    ''' </summary>
    Public Class SLayer
        <XmlAttribute("Layer")>
        Public Property pLayer As String
        <XmlElement("Color")>
        Public Property pColor As New List(Of String)
        <XmlElement("Handle")>
        Public Property pHandle As New List(Of String)
    End Class

    ''' <summary>
    ''' The layers picked in one imported sheet, by component type.
    ''' </summary>
    Public Class DwgGjLayer
        <XmlAttribute("DwgName")>
        Public Property DwgName As String
        <XmlElement("GjLayer")>
        Public Property GjLayers As New List(Of GjLayer)

        Public Function GetGjLayer(ByVal type As String) As GjLayer
            For Each g In GjLayers
                If g.Type = type Then Return g
            Next
            Return Nothing
        End Function

        Public Function AddGjLayer(ByVal type As String) As GjLayer
            Dim g As New GjLayer With {.Type = type}
            GjLayers.Add(g)
            Return g
        End Function
    End Class

    ''' <summary>
    ''' The label (sign) layers and the outline (side line) layers of one component type.
    ''' </summary>
    Public Class GjLayer
        <XmlAttribute("Type")>
        Public Property Type As String
        <XmlElement("SignLayer")>
        Public Property SignLayers As New List(Of SignLayer)
        <XmlElement("SideLineLayer")>
        Public Property SideLineLayers As New List(Of SideLineLayer)
    End Class

    Public Class SignLayer
        <XmlAttribute("Layer")>
        Public Property StrLayer As String
    End Class

    Public Class SideLineLayer
        <XmlAttribute("Layer")>
        Public Property StrLayer As String
    End Class

    ''' <summary>
    ''' A component type and a floor, as the current recognition works on them.
    ''' </summary>
    Public Class CTR
        <XmlAttribute("Type")>
        Public Property pType As String
        <XmlAttribute("Floor")>
        Public Property pFloor As Integer
    End Class

End Namespace

''' <summary>
''' Settings of the export of the model to Revit, made fresh for each session; the session sets
''' nothing on it yet.
''' </summary>
Public Class ChangeToRevit
End Class

''' <summary>
''' The rules of the axis component copy: each copies the components between two axes of some
''' drawing frames to other axis ranges. A grid bound to it lists the rules.
''' </summary>
Public Class AxisComponentCopyItem
    Implements System.ComponentModel.IListSource
    <XmlElement("AxisComponentCopyData")>
    Public Property Item As New List(Of AxisComponentCopyData)

    ''' <summary>
    ''' Adds a blank rule.
    ''' </summary>
    Public Function Add() As AxisComponentCopyData
        Dim d As New AxisComponentCopyData
        Item.Add(d)
        Return d
    End Function

    Public Sub Remove(ByVal data As AxisComponentCopyData)
        Item.Remove(data)
    End Sub

    Private ReadOnly Property ContainsListCollection As Boolean Implements System.ComponentModel.IListSource.ContainsListCollection

    Private Function GetList() As System.Collections.IList Implements System.ComponentModel.IListSource.GetList
        Return Item
    End Function
End Class

''' <summary>
''' One copy rule: the frames it reads, the source axis range ("3～12") and the target ranges
''' joined by commas ("15～20,21～26").
''' </summary>
Public Class AxisComponentCopyData
    Public Const RangeSeparator As String = "～"

    <XmlElement("DrawingId")>
    Public Property DrawingIdItem As New HashSet(Of Long)
    <XmlAttribute("SourceAxisCode")>
    Public Property SourceAxisCode As String = ""
    <XmlAttribute("TargetAxisCode")>
    Public Property TargetAxisCode As String = ""

    <XmlIgnore>
    Public ReadOnly Property StartAxisCode As String
        Get
            Return SplitRange(SourceAxisCode).Key
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property EndAxisCode As String
        Get
            Return SplitRange(SourceAxisCode).Value
        End Get
    End Property

    ''' <summary>
    ''' The target ranges as (first axis, last axis) pairs.
    ''' </summary>
    <XmlIgnore>
    Public ReadOnly Property TargetAxisCodeItem As List(Of KeyValuePair(Of String, String))
        Get
            Dim ret As New List(Of KeyValuePair(Of String, String))
            If String.IsNullOrEmpty(TargetAxisCode) Then Return ret
            For Each r In TargetAxisCode.Split(","c)
                If r.Trim() = "" Then Continue For
                ret.Add(SplitRange(r))
            Next
            Return ret
        End Get
    End Property

    Private Shared Function SplitRange(ByVal range As String) As KeyValuePair(Of String, String)
        If range Is Nothing Then range = ""
        Dim i = range.IndexOf(RangeSeparator)
        If i < 0 Then Return New KeyValuePair(Of String, String)(range.Trim(), range.Trim())
        Return New KeyValuePair(Of String, String)(range.Substring(0, i).Trim(), range.Substring(i + RangeSeparator.Length).Trim())
    End Function
End Class

''' <summary>
''' A drawing frame to be mirrored, with the component group it was chosen under.
''' </summary>
Public Class DrawingMirrorData
    <XmlAttribute("ComponentType")>
    Public Property ComponentType As String
    <XmlAttribute("DrawingId")>
    Public Property DrawingId As Long

    Public Sub New()
    End Sub

    Public Sub New(ByVal componentType As String, ByVal drawingId As Long)
        Me.ComponentType = componentType
        Me.DrawingId = drawingId
    End Sub
End Class

''' <summary>
''' A point of the drawing as it is saved in the project database.
''' </summary>
Public Class CADPoint
    <XmlAttribute("X")>
    Public Property X As Double
    <XmlAttribute("Y")>
    Public Property Y As Double

    Public Sub New()
    End Sub

    Public Sub New(ByVal x As Double, ByVal y As Double)
        Me.X = x
        Me.Y = y
    End Sub
End Class
