' Holds two XML-serializable records: a control-panel settings object and a foundation element
' record. BoardSettingItem keeps its shade layer names and its floor numbers as single
' comma-separated strings. Each list is therefore written as one XML attribute, and
' AddShadeGraphy, ToListShadeGraphy, IsContainsFloor and GetFloors split or append to that string
' when called. Floor entries are stored in display form and converted to and from integer ids
' through BelneVia.RegexClass. JCSymbol pairs each property's XML attribute name with a
' DisplayName label.
Imports System.ComponentModel

Namespace DB

    ''' <summary>
    ''' 控制面板配置
    ''' </summary>
    <System.Xml.Serialization.XmlRoot("BoardSettingItem")>
    Public Class BoardSettingItem

        ''' <summary>
        ''' Comma-separated list of layer names. The methods below split and append to this string
        ''' rather than keeping a collection.
        ''' </summary>
        Private pShadeGraphy As String
        Private pShadeThick As Integer
        ''' <summary>
        ''' Starts at 100, so Thick stays 100 when an object is created, or deserialized from XML
        ''' that lacks the Thick attribute.
        ''' </summary>
        Private pThick As Integer = 100
        ''' <summary>
        ''' Comma-separated floor entries in display form, not numeric ids. GetFloors converts them
        ''' back to ids.
        ''' </summary>
        Private pFloorNum As String

        ''' <summary>
        ''' 阴影图层
        ''' </summary>
        ''' <returns></returns>
        <Xml.Serialization.XmlAttribute("ShadeGraphy")>
        Public Property ShadeGraphy As String
            Get
                Return Me.pShadeGraphy
            End Get
            Set(ByVal value As String)
                Me.pShadeGraphy = value
            End Set
        End Property
        ''' <summary>
        ''' 阴影图层厚度
        ''' </summary>
        ''' <returns></returns>
        <Xml.Serialization.XmlAttribute("ShadeThick")>
        Public Property ShadeThick As Integer
            Get
                Return Me.pShadeThick
            End Get
            Set(ByVal value As Integer)
                Me.pShadeThick = value
            End Set
        End Property

        ''' <summary>
        ''' Text view of ShadeThick for editing. It is excluded from XML, so only ShadeThick's
        ''' integer attribute is written.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Property ShadeThickString As String
            Get
                Return Me.pShadeThick.ToString
            End Get
            Set(ByVal value As String)
                ' Null or empty resets the thickness to 0. Text that fails to parse, such as
                ' "12a", leaves the previous value untouched instead of throwing.
                If String.IsNullOrEmpty(value) Then
                    Me.pShadeThick = 0
                Else
                    Dim pOut As Integer
                    If Int32.TryParse(value, pOut) Then
                        Me.pShadeThick = pOut
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' 厚度
        ''' </summary>
        ''' <returns></returns>
        <Xml.Serialization.XmlAttribute("Thick")>
        Public Property Thick As Integer
            Get
                Return Me.pThick
            End Get
            Set(ByVal value As Integer)
                Me.pThick = value
            End Set
        End Property
        ''' <summary>
        ''' 标高
        ''' </summary>
        ''' <returns></returns>
        <Xml.Serialization.XmlAttribute("Sedimentation")>
        Public Property Sedimentation As Double

        ''' <summary>
        ''' 阴影图层标高
        ''' </summary>
        ''' <returns></returns>
        <Xml.Serialization.XmlAttribute("ShadeSedimentation")>
        Public Property ShadeSedimentation As Double


        ''' <summary>
        ''' 当前楼层编号
        ''' </summary>
        ''' <returns></returns>
        <Xml.Serialization.XmlAttribute("FloorNum")>
        Public Property FloorNum As String
            Get
                Return Me.pFloorNum
            End Get
            Set(ByVal value As String)
                Me.pFloorNum = value
            End Set
        End Property

        ''' <summary>
        ''' 添加阴影图层
        ''' </summary>
        ''' <param name="shade">要添加的图层名称</param>
        Public Sub AddShadeGraphy(shade As String)
            ' A null, empty or whitespace-only list is replaced outright, so the result never
            ' starts with a comma.
            If String.IsNullOrEmpty(Me.ShadeGraphy?.Trim()) Then
                Me.ShadeGraphy = shade
            Else
                Dim graphyList = Me.ShadeGraphy.Split(",").ToList()
                ' The duplicate check is an exact, case-sensitive match on the split items. Adding
                ' "B" to "A,B" changes nothing, while adding "C" yields "A,B,C".
                If graphyList.Contains(shade) Then
                    Return
                End If
                Me.ShadeGraphy = Me.ShadeGraphy & "," & shade
            End If
        End Sub


        Public Function ToListShadeGraphy() As List(Of String)
            Dim shadeList As List(Of String) = New List(Of String)()
            ' Only null or empty give an empty list. A whitespace-only value comes back as a
            ' single item, whereas AddShadeGraphy treats it as empty.
            If Me.ShadeGraphy Is Nothing OrElse Me.ShadeGraphy = "" Then
                Return shadeList
            End If

            Dim shade As String() = Me.ShadeGraphy.Split(",")
            Return shade.ToList()
        End Function


        ''' <summary>
        ''' 判断是否包含此楼层
        ''' </summary>
        ''' <param name="floorId">切换之前的楼层ID</param>
        ''' <returns></returns>
        Public Function IsContainsFloor(floorId As Integer) As Boolean
            ' The id is converted to display form first because FloorNum stores display strings.
            ' The check below is an exact string match against each comma-separated item.
            Dim floor As String = BelneVia.RegexClass.GetFloorDisplay(floorId)
            If Me.pFloorNum Is Nothing Then
                Return False
            End If

            Dim floorList = Me.pFloorNum.Split(",").ToList()
            Return floorList.Contains(floor)
        End Function

        ''' <summary>
        ''' 获取所有楼层ID
        ''' </summary>
        Public Function GetFloors() As List(Of Integer)
            Dim listFloor As New List(Of Integer)
            If Me.pFloorNum Is Nothing Then
                Return listFloor
            End If
            ' Each stored display entry is mapped back to an id, so the result keeps FloorNum's
            ' order and any duplicates it contains.
            Dim items As List(Of String) = Me.pFloorNum.Split(",").ToList()
            For Each item As String In items
                Dim floorId As Integer = BelneVia.RegexClass.GetFloorIdByDisplay(item)
                ' Comparing an Integer with Nothing tests for 0, so entries whose lookup yields 0
                ' are dropped and never appear in the list.
                If floorId = Nothing Then
                    Continue For
                End If
                listFloor.Add(floorId)
            Next

            Return listFloor
        End Function


    End Class

    '基础空间元素类
    <Xml.Serialization.XmlRoot("JCSymbol")>
    Public Class JCSymbol

        ''' +++++++++++++++++++顺序不能变++++++++++++++++++++++++=============
        <Xml.Serialization.XmlAttribute("Type")>
        <DisplayName("基础类型")>
        Public Property Type As String
        ''' <summary>
        ''' Each property carries an XML attribute name for serialization and a
        ''' System.ComponentModel DisplayName label for display. Whether XmlAttribute or DisplayName
        ''' is written first on a property makes no difference.
        ''' </summary>
        <Xml.Serialization.XmlAttribute("Name")>
        <DisplayName("基础编号")>
        Public Property Name As String
        <DisplayName("基础底标高")>
        <Xml.Serialization.XmlAttribute("BaseElevation")>
        Public Property BaseElevation As Double
        <DisplayName("基础顶标高")>
        <Xml.Serialization.XmlAttribute("TopElevation")>
        Public Property TopElevation As Double
        ''' <summary>
        ''' Section data comes in three tiers, S1 to S3. Each tier has a text size plus an integer
        ''' width A, height B and thickness H.
        ''' </summary>
        <DisplayName("截面尺寸S1")>
        <Xml.Serialization.XmlAttribute("SectionSizeS1")>
        Public Property SectionSizeS1 As String
        <DisplayName("截面宽A1")>
        <Xml.Serialization.XmlAttribute("WidthA1")>
        Public Property WidthA1 As Integer
        <Xml.Serialization.XmlAttribute("HeightB1")>
        <DisplayName("截面高B1")>
        Public Property HeightB1 As Integer
        <Xml.Serialization.XmlAttribute("ThicknessH1")>
        <DisplayName("厚度H1")>
        Public Property ThicknessH1 As Integer
        <Xml.Serialization.XmlAttribute("SectionSizeS2")>
        <DisplayName("截面尺寸S2")>
        Public Property SectionSizeS2 As String
        <DisplayName("截面宽A2")>
        <Xml.Serialization.XmlAttribute("WidthA2")>
        Public Property WidthA2 As Integer
        <Xml.Serialization.XmlAttribute("HeightB2")>
        <DisplayName("截面高B2")>
        Public Property HeightB2 As Integer
        <Xml.Serialization.XmlAttribute("ThicknessH2")>
        <DisplayName("厚度H2")>
        Public Property ThicknessH2 As Integer
        <Xml.Serialization.XmlAttribute("SectionSizeS3")>
        <DisplayName("截面尺寸S3")>
        Public Property SectionSizeS3 As String
        <DisplayName("截面宽A3")>
        <Xml.Serialization.XmlAttribute("WidthA3")>
        Public Property WidthA3 As Integer
        <Xml.Serialization.XmlAttribute("HeightB3")>
        <DisplayName("截面高B3")>
        Public Property HeightB3 As Integer
        <DisplayName("厚度H3")>
        <Xml.Serialization.XmlAttribute("ThicknessH3")>
        Public Property ThicknessH3 As Integer
        ''' <summary>
        ''' The four reinforcement fields are free text, and their XML attribute names match the
        ''' property names exactly.
        ''' </summary>
        <Xml.Serialization.XmlAttribute("hxdj")>
        <DisplayName("横向底筋")>
        Public Property hxdj As String
        <DisplayName("纵向底筋")>
        <Xml.Serialization.XmlAttribute("zxdj")>
        Public Property zxdj As String
        <Xml.Serialization.XmlAttribute("jdhxmj")>
        <DisplayName("横向面筋")>
        Public Property jdhxmj As String
        <DisplayName("纵向面筋")>
        <Xml.Serialization.XmlAttribute("jdzxmj")>
        Public Property jdzxmj As String


    End Class

End Namespace
