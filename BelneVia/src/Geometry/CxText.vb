' Wraps an MxDraw text entity, giving access to its string, height and rotation. It lazily caches
' the text's center point and center line from GraphicParameter.
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath
Imports MxDrawXLib
Imports System.Math
Namespace Geometry
    Public Class CxText
        Inherits CxGeometry
        Public Sub New(pText As MxDrawText)
            MyBase.New()
            ' The constructor works on a clone and takes id, layer and true color from the source.
            ' Create instead keeps the given entity itself and sets only its id.
            mText = DirectCast(pText.Clone, MxDrawText)
            SetId(pText.ObjectID)
            Layer = pText.Layer
            ' Color here comes from the true color, not from the color index that CxArc uses.
            Color = pText.TrueColor.EntityColor
        End Sub
        Private Sub New()
            '解析使用
        End Sub
        ''' <summary>
        ''' Uses the private parameterless constructor, so layer and color stay unset.
        ''' </summary>
        Public Shared Function Create(pText As MxDrawText) As CxText
            Dim ret As New CxText
            ret.mText = pText
            ret.SetId(pText.ObjectID)
            Return ret
        End Function
        Public ReadOnly Property Height As Double
            Get
                Return mText.Height
            End Get
        End Property
        Property TextString As String
            Get
                Return mText.TextString
            End Get
            Set(value As String)
                mText.TextString = value
            End Set
        End Property

        Public Function GetCenterPt() As MxDrawPoint
            ' The center point is computed on the first call and reused afterward; a later change
            ' to TextString does not refresh it.
            If pCenterPt Is Nothing Then
                pCenterPt = GraphicParameter.GetTextCenterPt(mText)
            End If
            Return pCenterPt
        End Function
        Public Function GetCenterLine() As MxDrawLine
            ' The center line is cached in the same way as the center point.
            If pCenterLine Is Nothing Then
                pCenterLine = GraphicParameter.GetTextCenterLine(mText)
            End If
            Return pCenterLine
        End Function
        Public ReadOnly Property Rotation As Double
            Get
                Return mText.Rotation
            End Get
        End Property
        Public Function GetTextEntity() As MxDrawText
            Return mText
        End Function
        Public Property RevitId As Long
        Private mText As MxDrawText
        Private pCenterPt As MxDrawPoint
        Private pCenterLine As MxDrawLine

        Public Overrides ReadOnly Property mEntity As MxDrawEntity
            Get
                Return mText
            End Get
        End Property
    End Class
End Namespace
