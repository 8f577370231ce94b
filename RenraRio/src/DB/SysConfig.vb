Imports System.Xml.Serialization

Namespace DB

    ''' <summary>
    ''' Settings of the whole program kept in SysData.pre.
    ''' </summary>
    Public Class SystemConfig
        ''' <summary>
        ''' Text height of beam and column rebar labels, in drawing units.
        ''' </summary>
        <XmlAttribute("RebarTextHeigh")>
        Public Property RebarTextHeigh As Double = 300
        ''' <summary>
        ''' Text height of board rebar labels, in drawing units.
        ''' </summary>
        <XmlAttribute("BoardRebarTextHeigh")>
        Public Property BoardRebarTextHeigh As Double = 250
        ''' <summary>
        ''' Interval of the auto-save timer, in milliseconds.
        ''' </summary>
        <XmlAttribute("AutoSaveTime")>
        Public Property AutoSaveTime As Integer = 600000
        ''' <summary>
        ''' Whether a component is picked by a click inside its face rather than on its outline.
        ''' </summary>
        <XmlAttribute("IsSelectFace")>
        Public Property IsSelectFace As Boolean = True
    End Class

    ''' <summary>
    ''' Keywords that mark a label as not being a component of a kind, joined by commas.
    ''' </summary>
    Public Class UserlessTypeKey
        <XmlAttribute("UselessBeam")>
        Public Property UselessBeam As String = ""
        <XmlAttribute("UselessColumn")>
        Public Property UselessColumn As String = ""
        <XmlAttribute("UselessIF")>
        Public Property UselessIF As String = ""
        <XmlAttribute("UselessFB")>
        Public Property UselessFB As String = ""
        <XmlAttribute("UselessCoreWall")>
        Public Property UselessCoreWall As String = ""
        <XmlAttribute("UselessDoorWindowHole")>
        Public Property UselessDoorWindowHole As String = ""
    End Class

    ''' <summary>
    ''' Other names of floors (aliases of a floor's display number).
    ''' </summary>
    Public Class NumKeyWord
        <XmlElement("NumKeyWordItem")>
        Public Property ListNumKeyWordItem As New List(Of NumKeyWordItem)

        ''' <summary>
        ''' The digit a numeral character stands for (the Name of the item whose KeyWord holds it),
        ''' or Nothing when it is no numeral.
        ''' </summary>
        Public Function GetNumMapping(ByVal c As Char) As String
            For Each it In ListNumKeyWordItem
                If it.KeyWord IsNot Nothing AndAlso it.KeyWord.IndexOf(c) >= 0 Then Return it.Name
            Next
            Return Nothing
        End Function
    End Class

    Public Class NumKeyWordItem
        <XmlAttribute("Name")>
        Public Property Name As String
        <XmlAttribute("KeyWord")>
        Public Property KeyWord As String
    End Class

    ''' <summary>
    ''' The component types: which are recognised, which labels show on the drawing, and the
    ''' types added under one drawing (keyed by the drawing's name).
    ''' </summary>
    Public Class ComponentType
        <XmlElement("ComponentTypeItem")>
        Public Property Items As New List(Of ComponentTypeItem)

        Private Function GetItem(ByVal type As String, ByVal create As Boolean) As ComponentTypeItem
            For Each it In Items
                If it.Name = type AndAlso String.IsNullOrEmpty(it.Key) Then Return it
            Next
            If Not create Then Return Nothing
            Dim n As New ComponentTypeItem With {.Name = type}
            Items.Add(n)
            Return n
        End Function

        Public Sub SetIsDisplayName(ByVal type As String, ByVal value As Boolean)
            GetItem(type, True).IsDisplayName = value
        End Sub

        Public Sub SetIsDisplaySize(ByVal type As String, ByVal value As Boolean)
            GetItem(type, True).IsDisplaySize = value
        End Sub

        Public Sub SetIsDisplayFullName(ByVal type As String, ByVal value As Boolean)
            GetItem(type, True).IsDisplayFullName = value
        End Sub

        Public Function GetIsDisplayName(ByVal type As String) As Boolean
            Dim it = GetItem(type, False)
            Return it IsNot Nothing AndAlso it.IsDisplayName
        End Function

        Public Function GetIsDisplaySize(ByVal type As String) As Boolean
            Dim it = GetItem(type, False)
            Return it IsNot Nothing AndAlso it.IsDisplaySize
        End Function

        Public Function GetIsDisplayFullName(ByVal type As String) As Boolean
            Dim it = GetItem(type, False)
            Return it IsNot Nothing AndAlso it.IsDisplayFullName
        End Function

        ''' <summary>
        ''' The program's component types (those added under a drawing not included), in file
        ''' order.
        ''' </summary>
        Public Function GetListType() As List(Of String)
            Dim ret As New List(Of String)
            For Each it In Items
                If String.IsNullOrEmpty(it.Key) AndAlso it.IsListed AndAlso Not ret.Contains(it.Name) Then ret.Add(it.Name)
            Next
            Return ret
        End Function

        ''' <summary>
        ''' The program's component types followed by those added under the drawing nodeName.
        ''' </summary>
        Public Function NewGetListType(ByVal nodeName As String) As List(Of String)
            Dim ret = GetListType()
            For Each it In Items
                If Not String.IsNullOrEmpty(it.Key) AndAlso it.Key = nodeName AndAlso Not ret.Contains(it.Name) Then ret.Add(it.Name)
            Next
            Return ret
        End Function

        ''' <summary>
        ''' The component types that the one-click recognition goes through.
        ''' </summary>
        Public Function GetListTypeByReco() As List(Of String)
            Dim ret As New List(Of String)
            For Each it In Items
                If String.IsNullOrEmpty(it.Key) AndAlso it.IsReco AndAlso Not ret.Contains(it.Name) Then ret.Add(it.Name)
            Next
            Return ret
        End Function

        ''' <summary>
        ''' Adds a type found in the drawing key (a drawing's name).
        ''' </summary>
        Public Sub AddComponentType(ByVal key As String, ByVal type As String)
            For Each it In Items
                If it.Name = type AndAlso it.Key = key Then Return
            Next
            Items.Add(New ComponentTypeItem With {.Key = key, .Name = type})
        End Sub
    End Class

    Public Class ComponentTypeItem
        <XmlAttribute("Name")>
        Public Property Name As String
        ''' <summary>
        ''' Empty for the program's own types; the drawing's name for a type added under it.
        ''' </summary>
        <XmlAttribute("Key")>
        Public Property Key As String = ""
        ''' <summary>
        ''' Whether the type shows in the type lists (the display switches of label-only types are
        ''' kept in items that are not listed).
        ''' </summary>
        <XmlAttribute("IsListed")>
        Public Property IsListed As Boolean = False
        <XmlAttribute("IsReco")>
        Public Property IsReco As Boolean = False
        <XmlAttribute("IsDisplayName")>
        Public Property IsDisplayName As Boolean = False
        <XmlAttribute("IsDisplaySize")>
        Public Property IsDisplaySize As Boolean = False
        <XmlAttribute("IsDisplayFullName")>
        Public Property IsDisplayFullName As Boolean = False
    End Class

End Namespace
