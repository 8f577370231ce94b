' Wraps an MxDraw arc as a CxCurve. It is built either from an existing drawing arc, taking that
' arc's id, layer and color index, or from start and end angles, a center and a radius. The angle
' properties read and write straight through to the wrapped arc. GetArcAngle turns the angular
' sweep into degrees in the range 0 to below 360.
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath
Imports MxDrawXLib
Imports System.Math

Namespace Geometry
    Public Class CxArc
        Inherits CxCurve
        Private mArc As MxDrawArc
        Public Sub New(pArc As MxDrawArc)
            MyBase.New()

            mArc = pArc.Clone
            SetId(pArc.ObjectID)
            Layer = pArc.Layer
            Color = pArc.colorIndex
        End Sub
        ''' <summary>
        ''' Builds a new arc, and unlike the other constructor it sets no id, layer or color.
        ''' </summary>
        Public Sub New(sAng As Double, eAng As Double, center As MxDrawPoint, radius As Double)
            MyBase.New()
            Dim pArc = GraphicConstruct.ConstructArc(sAng, eAng, center, radius)
            mArc = pArc
        End Sub
        Property StartAngle As Double
            Get
                Return mArc.StartAngle
            End Get
            Set(value As Double)
                mArc.StartAngle = value
            End Set
        End Property
        Property EndAngle As Double
            Get
                Return mArc.EndAngle
            End Get
            Set(value As Double)
                mArc.EndAngle = value
            End Set
        End Property
        Public ReadOnly Property Center As MxDrawPoint
            Get
                Return mArc.Center
            End Get
        End Property
        Public ReadOnly Property Radius As Double
            Get
                Return mArc.Radius
            End Get
        End Property
        Public Overrides ReadOnly Property mEntity As MxDrawEntity
            Get
                Return mArc
            End Get
        End Property

        ''' <summary>  获取圆弧的角度 </summary>
        Public Function GetArcAngle() As Double
            ' The sweep is end minus start, converted to degrees. A negative result means the arc
            ' passes through zero, so 360 is added: end 30° minus start 300° gives -270, which is
            ' returned as 90.
            Dim ret = EndAngle - StartAngle
            ret = GeometryMath.RadianToAngle(ret)
            If ret < 0 Then
                Return ret + 360
            Else
                Return ret
            End If
        End Function

    End Class
End Namespace
