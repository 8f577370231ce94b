' Recognises core walls and beams from drawing geometry and attaches dimension text to them,
' working on the wall array, line indexes, claimed-id set and follow parameters inherited from
' BaseWall. Wall growth starts either from walls already in the array or from support-column
' outlines. Lines found around each outline are grouped into new walls, which are appended to the
' array and have their line ids recorded in mIdSet. Dimension recognition collects matching label
' text, pairs each text with a nearby leader line and queues it as a core or beam dimension.
' MappingWallDim and DelBeamLineDim then match those queued dimensions to the walls held in the
' follow parameters' wall boxes, so the Reco*Dim methods must fill the queues first.
Imports NetExtension.NetExtension
Imports System.Runtime.InteropServices
Imports CxFmCADLib
Imports MxDrawXLib
Imports CxFmBaseLib
Imports RaldaZa.CAD.Common.MathBase
Imports RenraRio
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxGraphic.GraphicDraw
Imports CxFmBaseLib.XclsUtil
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxMath.GeometryMath
Imports RaldaZa.MxBase.MxMath.PolylineUtil
Imports MxBase.MxGraphic
Imports BelneVia
Imports BelneVia.Geometry
Imports BelneVia.Box
Imports BelneVia.GraphicFilterTagged
Namespace CxFmLib
Public Class RecoCoreWall
    Inherits BaseWall
    Protected mCoreWallHandle As CoreWallHandle
    Public Sub New()
        MyBase.New()
        mCoreWallHandle = New CoreWallHandle
    End Sub
    ''' <summary>
    ''' 将弧线化为墙
    ''' </summary>
    ''' <param name="listArc"></param>
    ''' <remarks></remarks>
    Protected Sub RecoArcWall(listArc As List(Of CxArc))
        ' Nothing or an empty list leaves LastWallCol untouched.
        If listArc Is Nothing OrElse listArc.Count = 0 Then Return
        Dim groups As Collection = GetGroupByParallelArc(listArc)
        Dim tempArcs As List(Of CxArc)
        For Each tempArcs In groups
            ' A wall is only built from a group of two or more arcs; single arcs are skipped.
            If tempArcs.Count < 2 Then Continue For
            Dim updataCurrency As New UpdataCurrency
            Dim llistData As List(Of UpdataCurrency.OutPutDataArcALL) = updataCurrency.GetArcGJ(tempArcs)

            For Each dataArcAll In llistData
                ' Each output arc becomes one core wall from its start to its end point. Bulge
                ' keeps the wall curved, and Width is the thickness derived for the group. These
                ' walls go to LastWallCol, not mWallArray.
                Dim wall As CxWall = CxWall.NewCoreWall(dataArcAll.OutArc.GetStartPoint, dataArcAll.OutArc.GetEndPoint, dataArcAll.Width, "", dataArcAll.Bulge)
                mFollowParam.LastWallCol.Add(wall)
            Next
        Next

    End Sub
    ''' <summary>
    ''' 获取所有的剔除墙
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub GetAllRemoveLines()
        ' The lines found for the wall layer and colour set are added to the line box index, so
        ' later box queries over mRecoLineArc also return them.
        Dim listRec As List(Of CxLine) = GetRemoveLines(mWallArray.WallLayerColor)
        If listRec Is Nothing OrElse listRec.Count = 0 Then Return
        For Each tline In listRec
            mRecoLineArc.BoxLineArry.Add(tline)
        Next
    End Sub
    ''' <summary>
    ''' Grows walls outward from the existing ones in two phases. The first phase scans the walls
    ''' already in mWallArray, and the second treats every newly found wall as a new seed until no
    ''' more are produced.
    ''' </summary>
    Protected Sub GetWallByWall()
        Dim listFinishWall As New Collection
        Dim listFollowWall As New Collection
        ' The upper bound is read once, so walls appended later in this method are not visited by
        ' this loop; the queue below covers them.
        For i As Integer = 0 To mWallArray.Count - 1
            Dim wallPl As MxDrawXLib.MxDrawPolyline = mWallArray.Item(i).ToPolyline(300)
            Dim wallAngle As Double = mWallArray.Item(i).Angle
            ' The outline from ToPolyline(300) is enlarged by 10, so lines lying just outside the
            ' wall still fall inside the search polygon.
            Dim wallPl2 As MxDrawPolyline = ScalePolyline(wallPl, 10)
            Dim listLine As List(Of CxLine) = GetLinesByWall(wallPl2, wallAngle, mWallArray.Item(i).LayerColor.GetLayer)
            If listLine Is Nothing OrElse listLine.Count = 0 Then Continue For
            ' Lines are grouped along the outline, and each group can yield follow-on walls, which
            ' are queued in listFollowWall.
            Dim wallCollection As Collection = GetGroupByPath(wallPl2, listLine)
            If wallCollection Is Nothing Then Continue For
            For Each pBeamEages In wallCollection
                GetPricetionBeamEage1(pBeamEages, listFollowWall)
            Next
        Next
        ' The Collection is 1-based. Because j stays 1 and the head is removed on every pass, this
        ' works as a queue that ends only once no seed produces another wall.
        Dim j As Integer = 1
        Do While j <= listFollowWall.Count
            Dim tempWall As Wall = listFollowWall(j)
            mIdSet.AddRange(tempWall.GetAllLineId)
            mWallArray.Add(tempWall)
            listFollowWall.Remove(j)
            Dim wallPl As MxDrawXLib.MxDrawPolyline = tempWall.ToPolyline(300)
            Dim wallAngle As Double = tempWall.Angle
            Dim wallPl2 As MxDrawPolyline = ScalePolyline(wallPl, 10)
            Dim listLine As List(Of CxLine) = GetLinesByWall(wallPl2, wallAngle, tempWall.LayerColor.GetLayer)
            ' The head was already removed above, so skipping here still lets the loop advance.
            If listLine Is Nothing OrElse listLine.Count = 0 Then Continue Do
            Dim wallCollection As Collection = GetGroupByPath(wallPl2, listLine)
            If wallCollection Is Nothing Then Continue Do
            For Each pBeamEages In wallCollection
                GetPricetionBeamEage1(pBeamEages, listFollowWall)
            Next
        Loop

    End Sub
    ''' <summary>
    ''' Finds walls that start at support columns. Each column outline is enlarged by 5 to collect
    ''' nearby lines, but grouping uses the original outline. Found walls are added to mWallArray
    ''' and mIdSet only after all columns are processed, and they are not searched further for
    ''' follow-on walls.
    ''' </summary>
    Protected Sub GetWallByPole()
        Dim listPl As List(Of MxDrawPolyline) = mRecoLineArc.DrawObj.GetAllEage(GetType(SupportColumn))
        Dim listWall As New Collection
        For Each pl In listPl
            Dim pl2 As MxDrawPolyline = ScalePolyline(pl, 5)
            Dim lineS As List(Of CxLine) = GetLinesByPole(pl2, False)
            If lineS Is Nothing OrElse lineS.Count = 0 Then Continue For
            Dim wallCollection As Collection = GetGroupByPath(pl, lineS)
            For Each pBeamEages In wallCollection
                GetPricetionBeamEage1(pBeamEages, listWall)
            Next
        Next
        For Each tempWall As Wall In listWall
            mIdSet.AddRange(tempWall.GetAllLineId)
            mWallArray.Add(tempWall)
        Next
    End Sub
    ''' <summary>
    ''' Appends each line from the dimension-line index whose box meets the box of the given points.
    ''' The index query is a coarse pass, and InsertctBox then confirms each candidate. Results
    ''' accumulate, so one list can collect both sides of a text.
    ''' </summary>
    Private Sub GetCurveByPs(firstPs As MxDrawPoints, ByRef listle As List(Of CxCurve))
        Dim j As Integer = 0
        Dim firstBox As New CxBox(firstPs)
        Dim listLc As List(Of ApiObject) = mDimRecoLineArc.BoxLineArry.GetInsectBox(firstBox.mMinPt, firstBox.mMaxPt)
        For Each tempLine As CxLine In listLc
            If Not firstBox.InsertctBox(tempLine.GetCxBox) Then Continue For
            listle.Add(tempLine)
        Next
    End Sub
    ''' <summary>
    ''' Finds candidate leader lines for a dimension text in the point regions
    ''' GetTextFilterLeftRightPs builds around it with 150 passed. Only if that finds nothing are
    ''' the regions from GetTextFilterTopBottomPs tried. Lines already claimed in mIdSet are
    ''' dropped. FirstLines is replaced only when something remains, so with no candidates it keeps
    ''' its earlier value. The same object is returned.
    ''' </summary>
    Protected Function GetDimFirstLines(ByRef pWallDim As WallDim) As WallDim
        Dim ps1 As New MxDrawPoints
        Dim ps2 As New MxDrawPoints
        GetTextFilterLeftRightPs(pWallDim.EntityText, ps1, ps2, 150)
        Dim listLines As New List(Of CxCurve)
        GetCurveByPs(ps1, listLines)
        GetCurveByPs(ps2, listLines)
        If listLines.Count = 0 Then
            ps1.RemoveAll()
            ps2.RemoveAll()
            GetTextFilterTopBottomPs(pWallDim.EntityText, ps1, ps2, 150)
            listLines.Clear()
            GetCurveByPs(ps1, listLines)
            GetCurveByPs(ps2, listLines)
        End If
        Dim num As Integer = 0
        ' The index advances only when nothing was removed, so consecutive claimed lines are all
        ' dropped.
        Do While num < listLines.Count
            Dim tempLine As CxCurve = listLines(num)
            If mIdSet.Contains(tempLine.Id) Then
                listLines.RemoveAt(num)
            Else
                num += 1
            End If
        Loop
        If listLines.Count <> 0 Then
            pWallDim.FirstLines = listLines
        End If
        Return pWallDim
    End Function
    ''' <summary>
    ''' Collects core-wall label texts inside the mMinPt–mMaxPt window on layerStr. Contains tests
    ''' the trimmed string and hands back the structure type name. A text that
    ''' mSameTextEntityCalss.AddText refuses is skipped, so that registry decides which texts count
    ''' as duplicates.
    ''' </summary>
    Protected Function GetCordeWallDimText(Optional layerStr As String = "") As List(Of WallDim)
        Dim restults As New List(Of WallDim)
        ' The filter is stored in the inherited field, whereas GetBeamDimText uses a local of the
        ' same name.
        mFilterClass = RenraRio.FilterClassUtil.GetCoreWallTypeFilter(True)
        Dim mxdFilterCol As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfRect(mMinPt, mMaxPt, layerStr, RenraRio.ApiConstants.DxfTextName, True, False)
        If mxdFilterCol Is Nothing Then Return restults
        For Each tempText As MxDrawText In mxdFilterCol
            Dim name As String = Nothing
            Dim tempStr As String = tempText.TextString.Trim
            If mFilterClass.Contains(tempStr, name) Then
                If Not mSameTextEntityCalss.AddText(tempText) Then Continue For
                Dim tempWallDim As New WallDim
                tempWallDim.EntityText = tempText
                tempWallDim.StructureType = name
                tempWallDim.Name = tempStr
                restults.Add(tempWallDim)
            End If
        Next
        Return restults
    End Function
    ''' <summary>
    ''' Same collection as GetCordeWallDimText, but with the beam filter and all layers. Its local
    ''' filter leaves the mFilterClass field unchanged.
    ''' </summary>
    Protected Function GetBeamDimText() As List(Of WallDim)
        Dim restults As New List(Of WallDim)
        Dim mFilterClass As FilterClass = RenraRio.FilterClassUtil.GetBeamTypeFilter(True)
        Dim mxdFilterCol As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfRect(mMinPt, mMaxPt, "", RenraRio.ApiConstants.DxfTextName, True, False)
        If mxdFilterCol Is Nothing Then Return restults
        For Each tempText As MxDrawText In mxdFilterCol
            Dim tempStr As String = tempText.TextString.Trim
            Dim name As String = Nothing
            If mFilterClass.Contains(tempStr, name) Then
                If Not mSameTextEntityCalss.AddText(tempText) Then Continue For
                Dim tempWallDim As New WallDim
                tempWallDim.EntityText = tempText
                tempWallDim.Name = tempStr
                tempWallDim.StructureType = name
                restults.Add(tempWallDim)
            End If
        Next
        Return restults
    End Function

    ''' <summary>
    ''' Matches a dimension that has no usable line by position. Only walls in boxes that meet the
    ''' text box, enlarged by 1000, are checked. A wall qualifies when the text centre projects onto
    ''' its curve segment, and the one with the smallest perpendicular distance wins. Example:
    ''' distances 300 and 650 pick the 300 wall, while a lone 900 candidate fails the 800 limit and
    ''' reCxWall keeps its incoming value.
    ''' </summary>
    Protected Sub GetWallDimByNoDimLine(pDim As WallDim, ByRef reCxWall As CxWall)
        Dim textCenterPt As MxDrawPoint = MxGraphic.GraphicParameter.GetTextCenterPt(pDim.EntityText)
        Dim resultI As Integer = -1
        Dim resultJ As Integer = -1
        Dim resultMin As Double = Double.MaxValue
        Dim textBox As CxBox = pDim.CxBox
        textBox.ScaleBox(1000)
        For i As Integer = 0 To mFollowParam.ListBoxWall.Count - 1
            Dim boxCol As BoxCxWall = mFollowParam.ListBoxWall(i)
            If Not boxCol.InsertctBox(textBox) Then Continue For
            For j As Integer = 0 To boxCol.Count - 1
                Dim tempWall As CxWall = boxCol.Item(j)
                Dim tempCurve As CxCurve = tempWall.Curve
                If Not IsPointProjectOnSegment(textCenterPt, tempCurve.GetStartPoint, tempCurve.GetEndPoint) Then Continue For
                Dim tempDis As Double = GetPointToLineDistance(textCenterPt, tempCurve.GetStartPoint, tempCurve.GetEndPoint, True)
                If resultMin > tempDis Then
                    resultMin = tempDis
                    resultI = i
                    resultJ = j
                End If
            Next
        Next
        If resultI = -1 OrElse resultMin >= 800 Then
            Return
        End If
        ' Only the wall is returned; unlike GetWallDimByMDimLine, WallDim is not set here.
        reCxWall = mFollowParam.ListBoxWall(resultI).Item(resultJ)
    End Sub
    ''' <summary>
    ''' Picks the wall in listWall whose profile lies closest to the text centre and sets its
    ''' WallDim to pDim. An empty list leaves reCxWall as passed in. DelBeamLineDim undoes the
    ''' WallDim assignment after calling this.
    ''' </summary>
    Protected Sub GetWallDimByMDimLine(listWall As List(Of CxWall), pDim As WallDim, ByRef reCxWall As CxWall)
        Dim textCenterPt As MxDrawPoint = MxGraphic.GraphicParameter.GetTextCenterPt(pDim.EntityText)
        Dim resultI As Integer = -1
        Dim resultMin As Double = Double.MaxValue
        For i As Integer = 0 To listWall.Count - 1
            Dim tempWall As CxWall = listWall(i)
            Dim tempProfile As MxDrawPolyline = tempWall.GetProfile(False)
            Dim tempDis As Double = GetPointToCurveDistance(tempProfile, textCenterPt, False)
            If resultMin > tempDis Then
                resultMin = tempDis
                resultI = i
            End If
        Next
        If resultI < 0 Then
            Return
        End If
        reCxWall = listWall(resultI)
        reCxWall.WallDim = pDim
    End Sub
    ''' <summary>
    ''' Returns every wall whose profile, enlarged by LeadExtensionLen, crosses the dimension line.
    ''' With mcExtendNone neither entity is extended, so a line stopping short of an outline is
    ''' caught only through that enlargement.
    ''' </summary>
    Private Function GetWallByDim(pDim As WallDim, Optional LeadExtensionLen As Double = 0.0) As List(Of CxWall)
        Dim tempPdimBox As CxBox = pDim.CxBox
        Dim tempDimMxEntity As MxDrawEntity = pDim.CxLine.mEntity
        Dim restult As New List(Of CxWall)
        For Each bolxsCxWall As BoxCxWall In mFollowParam.ListBoxWall
            For i As Integer = 0 To bolxsCxWall.Count - 1
                Dim tempwall As CxWall = bolxsCxWall.Item(i)
                Dim tempProfiles As MxDrawPolyline = tempwall.GetProfile(False)
                Dim tempProfiles2 As MxDrawPolyline = ScalePolyline(tempProfiles, LeadExtensionLen)
                Dim tempPoints As MxDrawPoints = tempProfiles2.IntersectWith(tempDimMxEntity, MCAD_McExtendOption.mcExtendNone)
                If tempPoints.Count = 0 Then Continue For
                restult.Add(tempwall)
            Next
        Next
        Return restult
    End Function
    ''' <summary>
    ''' Matches each queued core dimension to a wall and removes it from ListCoreDim; unmatched
    ''' dimensions stay queued. With a line, exactly one crossed wall is taken directly and several
    ''' go to the nearest-profile choice. When no wall is crossed, the position search is used only
    ''' if LeadExtensionLen is non-zero. With zero, GetWallDimByMDimLine receives an empty list and
    ''' the dimension stays unmatched.
    ''' </summary>
    Protected Sub MappingWallDim(Optional LeadExtensionLen As Double = 0.0)
        Dim index As Integer = 0
        Do While index < mFollowParam.ListCoreDim.Count
            Dim tempDim As WallDim = mFollowParam.ListCoreDim(index)
            Dim resuletCxWall As CxWall = Nothing
            If tempDim.CxLine Is Nothing Then
                GetWallDimByNoDimLine(tempDim, resuletCxWall)
            Else
                Dim listWallS As List(Of CxWall) = GetWallByDim(tempDim, LeadExtensionLen)
                If listWallS.Count = 0 AndAlso LeadExtensionLen <> 0.0 Then
                    GetWallDimByNoDimLine(tempDim, resuletCxWall)
                ElseIf listWallS.Count = 1 Then
                    resuletCxWall = listWallS(0)
                Else
                    GetWallDimByMDimLine(listWallS, tempDim, resuletCxWall)
                End If
            End If
            If resuletCxWall IsNot Nothing Then
                resuletCxWall.WallDim = tempDim
                ' The index is not advanced after RemoveAt, because the next dimension now sits at
                ' the same index.
                mFollowParam.ListCoreDim.RemoveAt(index)
                ' The matched text id is tagged as wall text so it is recorded against the CAD
                ' object.
                SetTagged(m_DbM.CptCadObj, RenraRio.ApiConstants.CxWallFormName, ETaggedType.eCxWallText, New Long() {tempDim.TextId})

            Else
                index = index + 1
            End If

        Loop
    End Sub
    ''' <summary>
    ''' Drains ListBeamDim completely. Each dimension is removed before matching, so j stays 0 and
    ''' the list ends empty whether or not a wall was found. A matched wall is only flagged IsBeam,
    ''' and its WallDim keeps its previous value on every path.
    ''' </summary>
    Protected Sub DelBeamLineDim()
        Dim j As Integer = 0
        Do While j < mFollowParam.ListBeamDim.Count
            Dim tempDim As WallDim = mFollowParam.ListBeamDim(j)
            mFollowParam.ListBeamDim.RemoveAt(j)
            Dim resuletCxWall As CxWall = Nothing
            If tempDim.CxLine Is Nothing Then
                GetWallDimByNoDimLine(tempDim, resuletCxWall)
            Else
                Dim listWallS As List(Of CxWall) = GetWallByDim(tempDim, 0)
                If listWallS.Count = 0 Then
                    GetWallDimByNoDimLine(tempDim, resuletCxWall)
                ElseIf listWallS.Count = 1 Then
                    resuletCxWall = listWallS(0)
                Else
                    ' GetWallDimByMDimLine overwrites WallDim on the chosen wall, so the prior
                    ' values are captured first and the chosen wall's value is restored by its
                    ' index.
                    Dim oldDims As List(Of WallDim) = listWallS.Select(Function(o) o.WallDim).ToList
                    GetWallDimByMDimLine(listWallS, tempDim, resuletCxWall)
                    If resuletCxWall IsNot Nothing Then resuletCxWall.WallDim = oldDims(listWallS.IndexOf(resuletCxWall))
                End If
            End If
            If resuletCxWall IsNot Nothing Then
                resuletCxWall.IsBeam = True
            End If

        Loop
    End Sub
    Public Overrides Function GetComponentType() As String
        Return RenraRio.ApiConstants.CxCoreWallFormName
    End Function
    ''' <summary>
    ''' 识别墙的标注
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub RecoWallDim()
        ' Works in two passes. In the first, each text with exactly one candidate line gets it at
        ' once, and the line id goes into mIdSet so texts handled later no longer see that line.
        ' Texts with zero or several candidates stay in listDims for the second pass.
        Dim listDims As List(Of WallDim) = GetCordeWallDimText("")
        If listDims.Count = 0 Then Return
        Dim i As Integer = 0
        Dim tempWallDim As WallDim
        Do While i < listDims.Count
            tempWallDim = listDims(i)
            GetDimFirstLines(tempWallDim)
            If tempWallDim.FirstLines.Count = 1 Then
                tempWallDim.CxLine = tempWallDim.FirstLines(0)
                mFollowParam.AddCoreDim(tempWallDim)
                tempWallDim.LineLayer = tempWallDim.CxLine.Layer
                mIdSet.Add(tempWallDim.CxLine.Id)
                listDims.RemoveAt(i)
            Else
                i = i + 1
            End If
        Loop
        For Each tempDim In listDims
            ' The second pass prefers candidates on the core dimension layers, and a single one
            ' wins. If none are on those layers, all candidates are tried, first perpendicular to
            ' the text, then parallel. A text with no chosen line is still queued without CxLine,
            ' so MappingWallDim places it by position.
            Dim temps As List(Of CxCurve) = tempDim.FirstLines.Where(Function(o) mFollowParam.CoreDimLayerColor.IsContainsLayer(o.Layer)).ToList
            If temps.Count = 1 Then
                tempDim.CxLine = temps(0)
                mFollowParam.AddCoreDim(tempDim)
                mIdSet.Add(tempDim.CxLine.Id)
                Continue For
            End If
            If temps.Count = 0 Then temps = tempDim.FirstLines
            Dim resultIndex As Integer = GetOptimalVerticalCurve(tempDim, temps)
            If resultIndex = -1 Then resultIndex = GetOptimalParallelCurve(tempDim, temps)
            If resultIndex = -1 Then
                mFollowParam.AddCoreDim(tempDim)
                Continue For
            End If
            tempDim.CxLine = temps(resultIndex)
            tempDim.LineLayer = tempDim.CxLine.Layer
            mFollowParam.AddCoreDim(tempDim)
            mIdSet.Add(tempDim.CxLine.Id)
        Next
    End Sub
    ''' <summary>
    ''' Returns the index of the nearest unclaimed straight line that runs parallel or opposite to
    ''' the text, within 1 of the rotation converted by RadianToAngle. Arcs are ignored, and -1
    ''' means none was found.
    ''' </summary>
    Private Function GetOptimalParallelCurve(pDim As WallDim, temps As List(Of CxCurve)) As Integer
        Dim textAngle As Double = RadianToAngle(pDim.EntityText.Rotation)
        Dim resultIndex As Integer = -1
        Dim resultMin As Double = Double.MaxValue
        Dim textCenterPt As MxDrawPoint = MxGraphic.GraphicParameter.GetTextCenterPt(pDim.EntityText)
        For i As Integer = 0 To temps.Count - 1
            Dim tempCurve As CxCurve = temps(i)
            If mIdSet.Contains(tempCurve.Id) Then Continue For
            If TypeOf (tempCurve) Is CxLine Then
                Dim tempLine As CxLine = temps(i)
                ' The arguments differ from GetWallDimByNoDimLine: the line's end point is the
                ' tested point, against the text centre and the line's start point.
                Dim tempDis As Double = GetPointToLineDistance(tempLine.GetEndPoint, textCenterPt, tempLine.GetStartPoint, True)
                If Not IsSameOrInverseAngle(textAngle, tempLine.Angle, 1) Then Continue For
                If resultMin > tempDis Then
                    resultMin = tempDis
                    resultIndex = i
                End If
            End If
        Next
        Return resultIndex
    End Function
    ''' <summary>
    ''' Uses the same selection as GetOptimalParallelCurve but keeps lines perpendicular to the
    ''' text, within 0.5.
    ''' </summary>
    Private Function GetOptimalVerticalCurve(pDim As WallDim, temps As List(Of CxCurve)) As Integer
        Dim textAngle As Double = RadianToAngle(pDim.EntityText.Rotation)
        Dim resultIndex As Integer = -1
        Dim resultMin As Double = Double.MaxValue
        Dim textCenterPt As MxDrawPoint = MxGraphic.GraphicParameter.GetTextCenterPt(pDim.EntityText)
        For i As Integer = 0 To temps.Count - 1
            Dim tempCurve As CxCurve = temps(i)
            If mIdSet.Contains(tempCurve.Id) Then Continue For
            If TypeOf (tempCurve) Is CxLine Then
                Dim tempLine As CxLine = temps(i)
                Dim tempDis As Double = GetPointToLineDistance(tempLine.GetEndPoint, textCenterPt, tempLine.GetStartPoint, True)
                If Not IsTwoAngleVerticle(textAngle, tempLine.Angle, 0.5) Then Continue For
                If resultMin > tempDis Then
                    resultMin = tempDis
                    resultIndex = i
                End If
            End If
        Next
        Return resultIndex
    End Function
    ''' <summary>
    ''' Beam counterpart of RecoWallDim, queuing into the beam list and preferring the beam
    ''' dimension layers. There is no parallel fallback.
    ''' </summary>
    Protected Sub RecoBeamDim()
        Dim listDims As List(Of WallDim) = GetBeamDimText()
        If listDims.Count = 0 Then Return
        Dim i As Integer = 0
        Dim tempWallDim As WallDim
        Do While i < listDims.Count
            tempWallDim = listDims(i)
            GetDimFirstLines(tempWallDim)
            If tempWallDim.FirstLines.Count = 1 Then
                tempWallDim.CxLine = tempWallDim.FirstLines(0)
                mFollowParam.AddBeamDim(tempWallDim)
                tempWallDim.LineLayer = tempWallDim.CxLine.Layer
                mIdSet.Add(tempWallDim.CxLine.Id)
                listDims.RemoveAt(i)
            Else
                i = i + 1
            End If
        Loop
        For Each tempDim In listDims
            Dim temps As List(Of CxCurve) = tempDim.FirstLines.Where(Function(o) mFollowParam.BeamDimLayerColor.IsContainsLayer(o.Layer)).ToList
            If temps.Count = 1 Then
                tempDim.CxLine = temps(0)
                mFollowParam.AddBeamDim(tempDim)
                mIdSet.Add(tempDim.CxLine.Id)
                Continue For
            End If
            If temps.Count = 0 Then temps = tempDim.FirstLines
            Dim resultIndex As Integer = GetOptimalVerticalCurve(tempDim, temps)
            ' A beam text with no perpendicular candidate is dropped rather than queued without a
            ' line, unlike core dimensions.
            If resultIndex = -1 Then
                Continue For

            End If
            tempDim.CxLine = temps(resultIndex)
            tempDim.LineLayer = tempDim.CxLine.Layer
            mFollowParam.AddBeamDim(tempDim)
            mIdSet.Add(tempDim.CxLine.Id)
        Next
    End Sub
End Class
End Namespace
