' Holds beams in a spatial BoxManager and turns them into a Collection, adjusting the end supports
' of cantilever beams along the way. Beams enter through Add, or through AddBeam, which also
' registers every paragraph's layer in ColorLayer. ToCollection walks the beams once and handles
' those whose SpanNum equals their span count. For those beams it either clears column or
' core-wall supports, or searches neighbouring beams for a supporting span through
' SetBeamStartSupport and SetBeamEndSupport. Those searches query the same MgrBox, so the
' neighbouring beams must already be added before ToCollection runs.
Option Strict Off
Option Explicit On
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports BelneVia
Imports BelneVia.Geometry
Imports BelneVia.Box
Imports DorroVio

Namespace CxFmLib
Public Class BeamArray
    Implements IEnumerable
    '梁构件集合管理器
    Public MgrBox As BoxManager
    Public Property ColorLayer As New CalLayerColor
    Public Sub New()
        ' The manager's boxes come from the drawing bounds read at construction time, split by
        ' GetSplitBoxs3 with 5000.
        Dim vbound = MxCustomMethod.GetMxDbBound(m_DbM.CptCadObj)
        Dim bs = CxBoxUtity.GetSplitBoxs3(vbound.Item(0), vbound.Item(1), 5000)
        MgrBox = New BoxManager(bs)
    End Sub

    Public Sub New(pMgrBox As BoxManager)
        ' A new BoxManager is built from the given one rather than keeping the passed instance.
        MgrBox = New BoxManager(pMgrBox)
    End Sub

    Public Function ToCollection() As Collection
        Dim pColl As New Collection
        For Each pBeam As Beam In MgrBox.GetAll(False)
            ' The beam is added before its supports are changed, so the collection holds the same
            ' objects that the rest of the loop edits.
            pColl.Add(pBeam)
            '非悬挑梁
            If pBeam.BeamDim.SpanNum <> pBeam.Count Then Continue For
            Dim pFirst = pBeam.Item(0)
            Dim pEnd = pBeam.Item(pBeam.Count - 1)
            Dim nCantilever = pBeam.BeamDim.GetCantileverBeam
            Select Case nCantilever
                ' Type B: at each end a column or core-wall support is cleared, and any other kind
                ' of support is kept.
                Case BeamInfo.ECantileverBeam.B
                    If pFirst.StartSupport.IsColumnSupport OrElse pFirst.StartSupport.IsCoreWallSupport() Then
                        pFirst.StartSupport.Clear()
                    End If
                    If pEnd.EndSupport.IsColumnSupport OrElse pEnd.EndSupport.IsCoreWallSupport() Then
                        pEnd.EndSupport.Clear()
                    End If
                ' Type A: if only one end already has a support, a column or core-wall support at
                ' the other end is cleared. If neither end has one, only the start search runs,
                ' because the start is then known to be empty.
                Case BeamInfo.ECantileverBeam.A
                    If Not pFirst.StartSupport.IsNothing Then
                        If pEnd.EndSupport.IsColumnSupport OrElse pEnd.EndSupport.IsCoreWallSupport() Then
                            pEnd.EndSupport.Clear()
                        End If
                    ElseIf Not pEnd.EndSupport.IsNothing Then
                        If pFirst.StartSupport.IsColumnSupport OrElse pFirst.StartSupport.IsCoreWallSupport() Then
                            pFirst.StartSupport.Clear()
                        End If
                    Else
                        If pFirst.StartSupport.IsNothing Then
                            SetBeamStartSupport(pBeam)
                        Else
                            If pEnd.EndSupport.IsNothing Then
                                SetBeamEndSupport(pBeam)
                            End If
                        End If
                    End If
                Case BeamInfo.ECantileverBeam.A
                    If pFirst.StartSupport.IsNothing Then
                        SetBeamStartSupport(pBeam)
                    End If
                    If pEnd.EndSupport.IsNothing Then
                        SetBeamEndSupport(pBeam)
                    End If
            End Select
        Next
        Return pColl
    End Function

    ''' <summary>
    ''' 设置悬挑梁的起始支座
    ''' </summary>
    ''' <param name="arg"></param>
    ''' <remarks></remarks>
    Private Sub SetBeamStartSupport(arg As Beam)
        ' The search is centred on the first span's start point, and the same span is also the one
        ' whose direction is compared below.
        Dim pFirst = arg.Item(0)
        Dim pStartPt = pFirst.GetStartPt
        Dim pCxBox As New CxBox(pStartPt, 200)
        ' The manager gives candidate beams near the box; each candidate is then checked again for
        ' a real intersection.
        Dim pBeams = MgrBox.FiltleByBox(pCxBox)
        For Each pBeam As Beam In pBeams
            If Not pBeam.GetCxBox.InsertctBox(pCxBox) Then Continue For
            ' Skips a beam whose first span has the same Id as this beam's first span, which keeps
            ' the beam from supporting itself.
            If pFirst.Id = pBeam.Item(0).Id Then Continue For
            For i = 0 To pBeam.Count - 1
                Dim pSpan = pBeam.Item(i)
                Dim pCADFile = pSpan.ToPolyline
                Dim pBox = pCADFile.GetBoundingBox2
                If Not pCxBox.InsertctBox(pBox.Item(0), pBox.Item(1)) Then Continue For
                ' Spans parallel to the cantilever span, within 0.001, are skipped, so only a
                ' crossing span can become its support.
                If GeometryMath.IsParallel(pSpan.GetStartPt, pSpan.GetEndPt, pFirst.GetStartPt, pFirst.GetEndPt, 0.001, False) Then Continue For
                ' Only the first matching span is used and the search stops; if none matches, the
                ' start support stays empty.
                arg.Item(0).StartSupport.AddSupport(New SupportBeam(pSpan))
                Exit Sub
            Next
        Next
    End Sub

    ''' <summary>
    ''' 设置悬挑梁的结尾支座
    ''' </summary>
    ''' <param name="arg"></param>
    ''' <remarks></remarks>
    Private Sub SetBeamEndSupport(arg As Beam)
        ' Mirrors SetBeamStartSupport, but uses the last span's end point and compares against
        ' each candidate's last span.
        Dim pEnd = arg.Item(arg.Count - 1)
        Dim pEndPt = pEnd.GetEndPt
        Dim pCxBox As New CxBox(pEndPt, 200)
        Dim pBeams = MgrBox.FiltleByBox(pCxBox)
        For Each pBeam As Beam In pBeams
            If Not pBeam.GetCxBox.InsertctBox(pCxBox) Then Continue For
            If pEnd.Id = pBeam.Item(pBeam.Count - 1).Id Then Continue For
            For i = 0 To pBeam.Count - 1
                Dim pSpan = pBeam.Item(i)
                Dim pCADFile = pSpan.ToPolyline
                Dim pBox = pCADFile.GetBoundingBox2
                If Not pCxBox.InsertctBox(pBox.Item(0), pBox.Item(1)) Then Continue For
                If GeometryMath.IsParallel(pSpan.GetStartPt, pSpan.GetEndPt, pEnd.GetStartPt, pEnd.GetEndPt, 0.001, False) Then Continue For
                pEnd.EndSupport.AddSupport(New SupportBeam(pSpan))
                Exit Sub
            Next
        Next
    End Sub

    Public Sub AddBeam(arg As Beam)
        ' Add only stores the beam; the loops below register the layer of every paragraph in every
        ' span for colouring.
        Me.Add(arg)
        For i = 0 To arg.Count - 1
            For j = 0 To arg.Item(i).Count - 1
                Dim pGP = arg.Item(i).Item(j)
                ColorLayer.AddLayers(pGP.Layer)
            Next
        Next
    End Sub

    Public Sub Add(arg As Beam)
        MgrBox.Add(arg)
    End Sub

    Public Function GetAllBeam() As List(Of Beam)
        Dim pList As New List(Of Beam)
        For Each obj In MgrBox.GetAll(False)
            pList.Add(obj)
        Next
        Return pList
    End Function

#Region "迭代器接口"
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return MgrBox.GetAll(False).GetEnumerator
    End Function
#End Region
End Class
End Namespace
