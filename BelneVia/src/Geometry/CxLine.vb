' Wraps an MxDraw line as a CxCurve whose points are flattened to z = 0, and caches its angle. The
' CreateSC factories order the endpoints through OrderClass. Reverse returns a new line with the
' same id, layer, color and tag, while Reverse2 swaps the endpoints in place.
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath
Imports BelneVia.Sort
Imports MxDrawXLib
Imports System.Math

Namespace Geometry
    Partial Public Class CxLine
        Inherits CxCurve
        Private mline As MxDrawLine
        ''' <summary>
        ''' The cached angle is NaN when it is stale. Every change to an endpoint resets it, and
        ''' Angle recomputes it on the next read.
        ''' </summary>
        Private pAngle As Double
        Public Property RevitId As Long

        Public Sub New(spt As MxDrawPoint, ept As MxDrawPoint)
            MyBase.New()
            pAngle = Double.NaN
            ' Zeroing z keeps every line built here in the XY plane.
            spt.z = 0
            ept.z = 0
            mline = GraphicConstruct.ConstructLine(spt, ept)
        End Sub

        Public Shared Function CreateSC(line As MxDrawLine) As CxLine
            Dim ret As New CxLine(line)
            ' When OrderClass reports that the start point is the larger one, the endpoints are
            ' swapped in place, which leaves the line in ascending order.
            If OrderClass.IsMaxPt(line.GetStartPoint, line.GetEndPoint, 2) Then
                ret.Reverse2()
            End If
            Return ret
        End Function
        Public Shared Function CreateSC(pt1 As MxDrawPoint, pt2 As MxDrawPoint) As CxLine
            Dim ret As New CxLine(pt1, pt2)
            OrderClass.PtOrder(ret.StartPt, ret.EndPt, 2)
            Return ret
        End Function

        Property StartPt As MxDrawPoint
            Get
                Return mline.StartPoint
            End Get
            Set(value As MxDrawPoint)
                mline.StartPoint = value
                pAngle = Double.NaN
            End Set
        End Property
        Property EndPt As MxDrawPoint
            Get
                Return mline.EndPoint
            End Get
            Set(value As MxDrawPoint)
                mline.EndPoint = value
                pAngle = Double.NaN
            End Set
        End Property
        Public ReadOnly Property Angle As Double
            Get
                ' The angle is computed lazily once per endpoint change rather than on each read.
                If Double.IsNaN(pAngle) Then
                    pAngle = GeometryMath.GetLineAngle(StartPt, EndPt)
                End If
                Return pAngle
            End Get
        End Property
        Public Function GetRadian() As Double
            Return GeometryMath.AngleToRadian(Angle)
        End Function

        Public Overrides ReadOnly Property mEntity As MxDrawEntity
            Get
                Return mline
            End Get
        End Property

        Public Function Reverse() As CxLine
            ' Builds a separate line with the endpoints exchanged, so the original line is left as
            ' it was.
            Dim pline As New CxLine(EndPt, StartPt)
            pline.SetId(Id)
            pline.Layer = Layer
            pline.Color = Color
            pline.Tag = Tag
            Return pline
        End Function
        Public Sub Reverse2()
            Dim sPt = mline.StartPoint
            mline.StartPoint = mline.EndPoint
            mline.EndPoint = sPt
            pAngle = Double.NaN
        End Sub
        Public Function ToMxDrawLine() As MxDrawLine
            Return mline
        End Function

        Public Overrides Function Copy(Optional isDeep As Boolean = False) As ApiObject

            ' Only deep copies are built, so a non-deep call yields Nothing. The copy carries the
            ' id, layer and tag flag but not the color.
            If isDeep = False Then
                Return Nothing
            End If

            Dim pline As New CxLine(StartPt, EndPt)
            pline.SetId(Me.Id)
            pline.Layer = Me.Layer
            pline.IsTageed = Me.IsTageed

            Return pline
        End Function
    End Class
End Namespace
