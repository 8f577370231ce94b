' Groups consecutive GriderSpan objects into one run, using the first span's start and the last
' span's end as its endpoints. It builds a centre polyline whose single bulge is fitted across the
' whole run. Like GriderSpan, Add keeps the RealWidth, BeamDim and site size of the first span
' that supplies each. Endpoints and bulge index the first and last spans, so at least one span
' must be present.
Option Strict Off
Option Explicit On

Imports MxDrawXLib
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath
Imports BelneVia
Imports BelneVia.Box
Imports DorroVio

Namespace CxFmLib
Public Class GriderSpanArray : Implements Box.IADUS(Of GriderSpan) : Implements IGriderDim
    Private mListGP As List(Of GriderSpan)
    Public Sub New()
        mListGP = New List(Of GriderSpan)
    End Sub

    Public Function GetEndPt() As MxDrawPoint
        Return mListGP(mListGP.Count - 1).GetEndPt
    End Function

    Public Function GetSatartPt() As MxDrawPoint
        Return mListGP(0).GetStartPt
    End Function


    ''' <summary>
    ''' 获取弧度
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetBugle() As Double
        ' The first span's own bulge decides whether the run is curved; if it is 0, the whole run
        ' is drawn straight.
        Dim last = mListGP(0).GetBugle
        If last = 0 Then Return 0
        If mListGP.Count = 1 Then Return last
        Dim pStart = mListGP(0).GetStartPt
        Dim pSatartPt = mListGP(0).GetEndPt
        Dim pEndPt = mListGP((mListGP.Count - 1)).GetEndPt
        ' The arc goes through the first span's start, the first span's end and the last span's
        ' end; a failed construction gives bulge 0.
        Dim pArc = GraphicConstruct.ConstructArc(pStart, pSatartPt, pEndPt)
        If pArc Is Nothing Then Return 0
        Return PolylineUtil.GetBulge(pArc.StartAngle, pArc.EndAngle)
    End Function
    Public Function GetCenterPolyline() As MxDrawPolyline
        Dim dBugle = GetBugle()
        Dim pPolyline As MxDrawPolyline = New MxDrawPolylineClass
        ' The bulge sits on the start vertex because it describes the segment from start to end.
        pPolyline.AddVertexAt(Me.GetSatartPt, dBugle, -1, -1)
        pPolyline.AddVertexAt(Me.GetEndPt, 0, -1, -1)
        Return pPolyline
    End Function

    Public Function GetDrawWidth() As Integer
        ' Width order is site width, then a nonzero BeamDim.Width, then RealWidth.
        If HasSituDim Then
            Return SituWidth
        Else
            If BeamDim IsNot Nothing Then
                If BeamDim.Width <> 0 Then Return BeamDim.Width
            End If
            Return RealWidth
        End If
    End Function

    Public Function GetDrawHeight() As Integer
        If HasSituDim Then
            Return SituHeight
        Else
            If BeamDim IsNot Nothing Then
                Return BeamDim.Height
            End If
            ' Height falls back to 1 only when there is neither a site size nor a BeamDim.
            Return 1
        End If
    End Function
#Region "属性"
    '梁跨信息
    Public Property BeamDim As BeamInfo.BeamDim Implements IGriderDim.BeamDim

    Public ReadOnly Property Count As Integer Implements IADUS(Of GriderSpan).Count
        Get
            Return mListGP.Count
        End Get
    End Property

    Public ReadOnly Property HasSituDim As Boolean Implements IGriderDim.HasSituDim
        Get
            ' Here either nonzero value counts; example: SituWidth 300 with SituHeight 0 gives
            ' True, so GetDrawWidth returns 300 and GetDrawHeight returns 0.
            If SituHeight = 0 AndAlso SituWidth = 0 Then Return False
            Return True
        End Get
    End Property

    '实际宽度 
    Public Property RealWidth As Integer Implements IGriderDim.RealWidth
    '现场高度
    Public Property SituHeight As Integer Implements IGriderDim.SituHeight
    '现场宽度
    Public Property SituWidth As Integer Implements IGriderDim.SituWidth
#End Region

#Region "方法"
    Public Sub Add(arg As GriderSpan) Implements IADUS(Of GriderSpan).Add
        mListGP.Add(arg)
        If RealWidth = 0 Then RealWidth = arg.RealWidth
        If BeamDim Is Nothing Then
            If arg.BeamDim IsNot Nothing Then
                BeamDim = arg.BeamDim
            End If
        End If
        ' Because HasSituDim is True once either value is set, a partial site size from an earlier
        ' span blocks later spans from filling the missing value.
        If Not HasSituDim Then
            If arg.HasSituDim Then
                SituHeight = arg.SituHeight
                SituWidth = arg.SituWidth
            End If
        End If
    End Sub

    Public Sub Remove(index As Integer) Implements IADUS(Of GriderSpan).Remove
        ' Removing a span leaves the inherited dimension values as they were.
        mListGP.RemoveAt(index)
    End Sub

    Public Function Item(index As Integer) As GriderSpan Implements IADUS(Of GriderSpan).Item
        Return mListGP.Item(index)
    End Function
#End Region
End Class
End Namespace
