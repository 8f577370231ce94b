' Holds a pole label: its text, dimension line, size text, width and length, a cleaned name and
' the ids of the entities it consumed. All three constructors assign the default API id. GetAllPs
' and GetBoundingBox both collect geometry from the text and the dimension line, and
' GetBoundingBox also uses the size text.
Imports CxFmCommon.Constant
Imports BelneVia.Geometry
Imports DorroVio.BeamInfo


Namespace CxFmLib
Public Class PoleDim
    Inherits BelneVia.Geometry.ApiObject
    Public Property NameMode As DorroVio.BeamInfo.ENameMode = ENameMode.无名
    Public Text As MxDrawXLib.MxDrawText
    Public DimLine As MxDrawXLib.MxDrawPolyline

    Public SizeText As MxDrawXLib.MxDrawText

    Public ListDimLine As New List(Of MxDrawXLib.MxDrawCurve)
    Public ListDimCxLine As New List(Of BelneVia.Geometry.CxLine)
    Public DimRecoWay As New List(Of Integer)

    Public Property Width As Integer
    Public Property Length As Integer

    Public Property Thick As Integer
    Public Property Type As String
    Public Property StructureType As String

    Private pName As String
    Public Property Name As String
        Get
            Return pName
        End Get
        Set(value As String)
            ' Cleaning runs in order: the backslash, slash and brace characters go to the Replace
            ' helper, then ReplaceRvtUserlessChar with an empty replacement, then Trim. The getter
            ' returns only the cleaned value.
            pName = BelneVia.RegexClass.Replace(value, {"\\", "/", "{", "}"})
            pName = BelneVia.RegexClass.ReplaceRvtUserlessChar(pName, "")
            pName = pName.Trim()
        End Set
    End Property
    Public Property RecoedIds As New List(Of Long)

    Public Sub New()
        MyBase.New()
        SetApiObjctDefautId()
    End Sub

    Public Sub New(name As String)
        MyBase.New()
        Me.Name = name
        SetApiObjctDefautId()
    End Sub

    ''' <summary>
    ''' Name goes through the cleaning setter, and the text's object id is recorded as consumed.
    ''' </summary>
    Public Sub New(pText As MxDrawXLib.MxDrawText)
        MyBase.New()
        Me.Text = pText
        Name = pText.TextString
        RecoedIds.Add(pText.ObjectID)
        SetApiObjctDefautId()
    End Sub

    ''' <summary>
    ''' A zero width or a zero length means no size; any nonzero pair counts, negative values
    ''' included.
    ''' </summary>
    Public Function IsHasSize() As Boolean
        If Length = 0 OrElse Width = 0 Then Return False
        Return True
    End Function
    Public Property IsTagged As Boolean

    Public Function GetCenterPt() As MxDrawXLib.MxDrawPoint
        Return RaldaZa.MxBase.MxGraphic.GraphicParameter.GetTextCenterPt(Text)
    End Function

    ''' <summary>
    ''' Returns the dimension line's start and end points first, followed by the text's bound
    ''' points. It is empty when both are Nothing.
    ''' </summary>
    Public Function GetAllPs() As MxDrawXLib.MxDrawPoints
        Dim result As MxDrawXLib.MxDrawPoints = New MxDrawXLib.MxDrawPointsClass
        If Not DimLine Is Nothing Then
            result.Add2(DimLine.GetStartPoint())
            result.Add2(DimLine.GetEndPoint())
        End If
        If Not Text Is Nothing Then
            Dim TextBounds As MxDrawXLib.MxDrawPoint() = RaldaZa.MxBase.MxGraphic.GraphicParameter.GetTextBoundPts(Text)
            For index = 0 To TextBounds.Length - 1
                result.Add2(TextBounds(index))
            Next
        End If
        Return result
    End Function
    ''' <summary>
    ''' Expects Text to be set. Text is added without the Nothing check applied to DimLine and
    ''' SizeText.
    ''' </summary>
    Protected Overrides Function GetBoundingBox() As MxDrawXLib.MxDrawPoints
        Dim ents As New List(Of MxDrawXLib.MxDrawEntity)
        ents.Add(Text)
        If Not DimLine Is Nothing Then ents.Add(DimLine)
        If Not SizeText Is Nothing Then ents.Add(SizeText)
        Return BelneVia.Geometry.FMMath.GetMaxBoundingBox(ents)
    End Function

    Public Overrides Function Copy(Optional isDeep As Boolean = False) As BelneVia.Geometry.ApiObject
        Throw New NotImplementedException()
    End Function

End Class


End Namespace
