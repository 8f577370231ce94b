' Filters closed outlines and dimension objects into two spatial box managers, and keeps a
' separate list for outlines accepted in fuzzy layer mode. Both managers are built over the same
' split of a rectangle. RuleParam must be set before AddClose is called, and IsTagged before
' AddDim. GetSurplusData then returns what the caller's id set has not already handled, plus every
' fuzzy-mode outline.
Imports RaldaZa.MxBase

Namespace CxFmLib

    Public Class ManagePointParam

        Public RuleParam As BasePole.RecoRuleParam
        Public mMgrPoleEage As BelneVia.Box.BoxManager
        Public mMgrPoleDim As BelneVia.Box.BoxManager

        ''' <summary>
        ''' Fuzzy-mode outlines never enter mMgrPoleEage. Any later non-fuzzy outline that lies
        ''' inside one of them is dropped.
        ''' </summary>
        Private pRecoEages As New List(Of PoleEage) '识别出来的


        Public Sub New(minPt As MxDrawXLib.MxDrawPoint, maxPt As MxDrawXLib.MxDrawPoint)
            Dim pBoxs(,) As BelneVia.Box.CxBox
            ' Both managers receive this same box array.
            pBoxs = BelneVia.Box.CxBoxUtity.GetSplitBoxs3(minPt, maxPt, 5000)
            mMgrPoleEage = New BelneVia.Box.BoxManager(pBoxs)
            mMgrPoleDim = New BelneVia.Box.BoxManager(pBoxs)
        End Sub

        Public Property IsLayerFuzzyReco As Boolean
        Public Property LineCol As New Collection '范围定位线

        Public Sub AddClose(pPoleEage As PoleEage)
            Dim pPline = pPoleEage.Profile

            ' A circle outline passes only with exactly 3 vertices. Other outlines must fall
            ' within the minimum and maximum vertex counts.
            If pPoleEage.IsCircle Then
                If pPline.NumVerts <> 3 Then
                    Return
                End If
            Else
                If pPline.NumVerts > RuleParam.EageMaxPointNum Then
                    Return
                End If
                If pPline.NumVerts < RuleParam.EageMinPointNum Then
                    Return
                End If
            End If

            ' The minimum area is relaxed by 599 and the minimum perimeter by 2 before comparing.
            If pPline.GetArea2() < RuleParam.EageMinArea - 599 Then
                Return
            End If

            If pPline.GetLength2 < (RuleParam.EageMinCircumference - 2) Then
                Return
            End If

            If pPline.GetArea2() > RuleParam.EageMaxArea Then
                Return
            End If

            '判断概念板
            If pPline.NumVerts = 4 AndAlso RuleParam.EageLengthWidthRatio < 1 Then
                ' Divides the shorter of the first two sides by the longer, so the ratio is at
                ' most 1. Sides 2 and 8 give 0.25, which is rejected when the parameter is 0.3.
                Dim pLen1 As Double = pPline.GetPointAt(0).DistanceTo(pPline.GetPointAt(1))
                Dim pLen2 As Double = pPline.GetPointAt(1).DistanceTo(pPline.GetPointAt(2))
                Dim pRate As Double
                If pLen1 > pLen2 Then
                    pRate = pLen2 / pLen1
                Else
                    pRate = pLen1 / pLen2
                End If
                If pRate < RuleParam.EageLengthWidthRatio Then
                    Return
                End If
            End If

            If IsLayerFuzzyReco Then
                pRecoEages.Add(pPoleEage)
            Else
                ' Rejects the outline when a fuzzy-mode profile contains it. Fuzzy outlines
                ' therefore have to be added first for this check to have any effect.
                If pRecoEages.Count <> 0 Then
                    For Each pTmp In pRecoEages
                        Dim pRelaPline As MxDrawXLib.MxDrawPolyline
                        pRelaPline = pTmp.Profile

                        If MxMath.PolylineUtil.IsContains(pRelaPline, pPoleEage.Profile, True, 1) Then
                            Return
                        End If
                    Next
                End If


                mMgrPoleEage.Add(pPoleEage)

            End If

        End Sub


        Public Sub AddDim(pDim As PoleDim)
            ' Stamps the current IsTagged value at add time. Changing IsTagged later does not
            ' affect dims already added.
            pDim.IsTagged = IsTagged
            mMgrPoleDim.Add(pDim)
        End Sub


        ''' <summary>
        ''' Copies only the manager's contents, so fuzzy-mode outlines are not included.
        ''' </summary>
        Public Function GetAllPoleEage() As List(Of PoleEage)
            Dim lst As New List(Of PoleEage)
            For Each tmp As PoleEage In mMgrPoleEage.GetAll(False)
                lst.Add(tmp)
            Next
            Return lst
        End Function


        Public Property IsTagged As Boolean

        Public Sub GetSurplusData(idset As HashSet(Of Long),
                                  ByRef reLsPoleEage As List(Of PoleEage),
                                  ByRef reLsPoleDim As List(Of PoleDim))
            ' An outline is skipped only when its id is in idset and it is untagged, so tagged
            ' ones are returned again. Results are appended to the caller's lists.
            For Each tmp As PoleEage In mMgrPoleEage.GetAll(False)
                '判断是否已经处理

                If idset.Contains(tmp.Id) AndAlso tmp.IsTagged = False Then
                    '已经在原先处理过。
                Else
                    reLsPoleEage.Add(tmp)
                End If
            Next
            '识别的继续显示
            For Each tmp In pRecoEages
                ' Fuzzy-mode outlines are returned regardless of idset.
                reLsPoleEage.Add(tmp)
            Next
            For Each tmp As PoleDim In mMgrPoleDim.GetAll(False)
                ' Dims are filtered by id alone; their tag is not checked.
                If idset.Contains(tmp.Id) Then

                Else
                    reLsPoleDim.Add(tmp)
                End If
            Next
        End Sub
    End Class
End Namespace
