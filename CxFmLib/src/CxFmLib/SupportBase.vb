' Support types stored by Support. A base class holds an outline polyline, an instance handle and
' angles. A beam support builds its outline from its girder span and takes the span's Id. The
' column, core-wall and SupportIF types wrap a given polyline and take a default id.
Imports MxDrawXLib

Namespace CxFmLib
    Public MustInherit Class SupportBase
        Inherits BelneVia.Geometry.ApiObject
        Dim ListAngle As New List(Of Double)
        Public MustOverride Overloads Function Copy() As SupportBase
        Public Sub AddAngle(pang As Double)
            ' Duplicates are rejected by exact equality, while ContainsAngle matches with
            ' IsSameAngle and a tolerance of 1, so near-equal angles are stored separately but are
            ' still found.
            If ListAngle.Contains(pang) Then Return
            ListAngle.Add(pang)
        End Sub
        Public Function ContainsAngle(pang As Double) As Boolean
            For Each v In ListAngle
                If RaldaZa.MxBase.MxMath.GeometryMath.IsSameAngle(v, pang, 1) Then
                    Return True
                End If
            Next
            Return False
        End Function

        Public Property EageLine As MxDrawPolyline

        Public Property InstanceHandle As String

        Protected Overrides Function GetBoundingBox() As MxDrawPoints
            Return DirectCast(EageLine, MxDrawXLib.IMxDrawPolyline).GetBoundingBox2
        End Function

        ''' <summary>
        ''' Subclasses implement only the parameterless Copy; this overload throws.
        ''' </summary>
        Public Overrides Function Copy(Optional isDeep As Boolean = False) As BelneVia.Geometry.ApiObject
            Throw New NotImplementedException
        End Function
    End Class

    ''' <summary>
    ''' 承台梁支座定义
    ''' </summary>
    Public Class SupportBeam
        Inherits SupportBase
        Dim pGriderSpan As GriderSpan
        Public ReadOnly Property GriderSpan As GriderSpan
            Get
                Return pGriderSpan
            End Get
        End Property
        Public Sub New(ByVal pGriderSpan As GriderSpan)
            Me.pGriderSpan = pGriderSpan
            ' The outline is offset from the span's start-to-end line by half the real width plus
            ' 1; for example, RealWidth 400 gives an offset of 201.
            Dim geometry = RaldaZa.MxBase.MxMath.GeometryMath.GetLineBoundPoints(pGriderSpan.GetStartPt, pGriderSpan.GetEndPt, pGriderSpan.RealWidth / 2 + 1)
            EageLine = RaldaZa.MxBase.MxMath.PolylineUtil.NewPolyline(geometry, True)
            ' Taking the span's Id makes it the key in Support's dictionary, so supports built
            ' from the same span are seen as the same support.
            SetApiObjctId(pGriderSpan.Id)
        End Sub
        ''' <summary>
        ''' 不深拷贝线，内参只会深拷贝一次
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function Copy() As SupportBase
            Return New SupportBeam(pGriderSpan)
        End Function
    End Class
    ''' <summary>
    ''' 柱子支座
    ''' </summary>
    Public Class SupportColumn
        Inherits SupportBase
        Public Sub New(pl As MxDrawPolyline)
            EageLine = pl
            SetApiObjctDefautId()
        End Sub
        Public Overrides Function Copy() As SupportBase
            Return New SupportColumn(EageLine)
        End Function
    End Class
    Public Class SupportCoreWall
        Inherits SupportBase
        Public Sub New(pl As MxDrawPolyline)
            EageLine = pl
            SetApiObjctDefautId()
        End Sub
        Public Overrides Function Copy() As SupportBase
            Return New SupportCoreWall(EageLine)
        End Function
    End Class

    Public Class SupportIF
        Inherits SupportBase
        Public Sub New(pl As MxDrawPolyline)
            EageLine = pl
            SetApiObjctDefautId()
        End Sub
        Public Overrides Function Copy() As SupportBase
            Return New SupportIF(EageLine)
        End Function
    End Class

End Namespace
