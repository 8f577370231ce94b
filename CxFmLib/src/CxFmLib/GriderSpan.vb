' Represents one beam span as an ordered list of GriderParagraph segments and takes its endpoints,
' supports, bulge and outline from the first and last segments. Add copies RealWidth, BeamDim and
' the site size from the first segment that supplies each, and later segments never overwrite
' them. Drawing size uses the site dimensions first, then BeamDim, then RealWidth for width or 1
' for height. Most members index the first or last paragraph, so at least one paragraph must be
' added before they are used.
Option Strict Off
Option Explicit On
Imports MxDrawXLib
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath
Imports BelneVia
Imports BelneVia.Box
Imports DorroVio
Imports AlriDor

Namespace CxFmLib
Public Class GriderSpan : Inherits ComponentBase : Implements Box.IADUS(Of GriderParagraph) : Implements IGriderDim
    ''' <summary>
    ''' Paragraphs stay in insertion order; start and end values come from the first and last
    ''' entries.
    ''' </summary>
    Private mListGP As List(Of GriderParagraph)
    Public ReadOnly Property Id As Long
    Public Sub New()
        mListGP = New List(Of GriderParagraph)
        ' The Id is set once from AIApplication.GetMaxUpId when the span is constructed.
        _Id = AIApplication.GetMaxUpId
    End Sub
    ''' <summary>
    ''' 获取跨的所有段
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetParagraphIds() As HashSet(Of Long)
        Dim pIds As New HashSet(Of Long)
        For Each gp In mListGP
            pIds.Add(gp.Id)
        Next
        Return pIds
    End Function
    '起始支座-----------------------
    Public ReadOnly Property StartSupport As Support
        Get
            ' Returns the first paragraph's own Support object, so clearing it or adding to it
            ' changes that paragraph.
            Return mListGP.Item(0).StartSupport
        End Get
    End Property
    '结尾支座
    Public ReadOnly Property EndSupport As Support
        Get
            Return mListGP.Item(mListGP.Count - 1).EndSupport
        End Get
    End Property

    ''' <summary>
    ''' 获取起始点
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetStartPt() As MxDrawPoint
        Return mListGP.Item(0).StartPt
    End Function

    ''' <summary>
    ''' 结束点
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEndPt() As MxDrawPoint
        Return mListGP.Item(mListGP.Count - 1).EndPt
    End Function

    ''' <summary>
    ''' 获取弧度
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetBugle() As Double
        ' A straight first paragraph makes the whole span straight, and a single paragraph's bulge
        ' is used as it is.
        If mListGP.Item(0).Bulge = 0 Then Return 0
        If mListGP.Count = 1 Then Return mListGP.Item(0).Bulge
        Dim pStart = mListGP.Item(0).StartPt
        Dim pSatartPt = mListGP.Item(0).EndPt
        Dim pEndPt = mListGP.Item(mListGP.Count - 1).EndPt
        ' The arc is fitted through the first paragraph's start, the first paragraph's end and the
        ' last paragraph's end, then turned back into one bulge value; if no arc can be built, 0
        ' is returned.
        Dim pArc = GraphicConstruct.ConstructArc(pStart, pSatartPt, pEndPt)
        If pArc Is Nothing Then Return 0
        Return PolylineUtil.GetBulge(pArc.StartAngle, pArc.EndAngle)
    End Function

    ''' <summary>
    ''' 获取中心线
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCenterPolyline() As MxDrawPolyline
        Dim dBugle = GetBugle()
        Dim pPolyline As MxDrawPolyline = New MxDrawPolylineClass
        ' A bulge on a vertex applies to the segment that follows it, so it goes on the start
        ' vertex and the end vertex gets 0.
        pPolyline.AddVertexAt(Me.GetStartPt, dBugle, -1, -1)
        pPolyline.AddVertexAt(Me.GetEndPt, 0, -1, -1)
        Return pPolyline
    End Function

    ''' <summary>
    ''' Example: with site size 300×600 the result is 300; with no site size, BeamDim.Width 0 and
    ''' RealWidth 250, the result is 250.
    ''' </summary>
    Public Function GetDrawWidth() As Integer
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
            ' Falls back to 1 when there is neither a site size nor a BeamDim.
            Return 1
        End If
    End Function

#Region "属性"
    '段数
    Public ReadOnly Property Count As Integer Implements IADUS(Of GriderParagraph).Count
        Get
            Return mListGP.Count
        End Get
    End Property
    '梁跨信息
    Public Property BeamDim As BeamInfo.BeamDim Implements IGriderDim.BeamDim
    '实际宽度 
    Public Property RealWidth As Integer Implements IGriderDim.RealWidth
    '现场宽度
    Public Property SituWidth As Integer Implements IGriderDim.SituWidth
    '现场高度
    Public Property SituHeight As Integer Implements IGriderDim.SituHeight

    '是否有现场标注
    Public ReadOnly Property HasSituDim As Boolean Implements IGriderDim.HasSituDim
        Get
            ' Both values must be nonzero, so width 300 with height 0 counts as having no site
            ' dimension.
            If SituWidth = 0 OrElse SituHeight = 0 Then Return False
            Return True
        End Get
    End Property

    Public Sub SetSituSize(w As Integer, h As Integer)
        ' A complete site size is never replaced; a partial one is overwritten in both values.
        If HasSituDim Then Exit Sub
        SituHeight = h
        SituWidth = w
    End Sub


#End Region

#Region "方法"
    Public Sub Add(arg As GriderParagraph) Implements IADUS(Of GriderParagraph).Add
        mListGP.Add(arg)
        ' Only the first nonzero RealWidth is kept, and likewise only the first BeamDim and the
        ' first complete site size.
        If RealWidth = 0 Then RealWidth = arg.RealWidth
        If BeamDim Is Nothing Then
            If arg.BeamDim IsNot Nothing Then
                BeamDim = arg.BeamDim
            End If
        End If
        If Not HasSituDim Then
            If arg.HasSituDim Then
                SituHeight = arg.SituHeight
                SituWidth = arg.SituWidth
            End If
        End If
    End Sub

    Public Sub Remove(index As Integer) Implements IADUS(Of GriderParagraph).Remove
        ' Removing a paragraph does not reset the values copied in by Add.
        mListGP.RemoveAt(index)
    End Sub

    Public Function Item(index As Integer) As GriderParagraph Implements IADUS(Of GriderParagraph).Item
        Return mListGP.Item(index)
    End Function
#End Region
    '获取多段线
    Private _plofile As MxDrawPolyline
    Public Function ToPolyline() As MxDrawPolyline
        ' The outline is a closed polygon built around the straight start-to-end line at half
        ' RealWidth on each side, so any bulge is ignored; _plofile is overwritten on every call.
        Dim pListPts = MxMath.GeometryMath.GetLineBoundPoints(GetStartPt, GetEndPt, RealWidth / 2)
        _plofile = PolylineUtil.NewPolyline(pListPts, True)
        Return _plofile
    End Function

    Public Function DimNotSure() As Boolean
        For Each pG In mListGP
            ' One paragraph with an uncertain dimension makes the whole span uncertain.
            If pG.DimNotSure Then Return True
        Next
        Return False
    End Function
End Class
End Namespace
