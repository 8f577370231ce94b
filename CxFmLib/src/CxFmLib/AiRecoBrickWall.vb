' Recognizes brick walls for one floor inside the mMinPt to mMaxPt box and returns them as a brick
' wall handle. GetHandle runs the stages in a fixed order. Doors, windows and holes are found
' first because their outlines join the column outlines as edges in GetAllCurves. Candidate walls
' then collect in mWallArray and are moved into mFollowParam. CombineRecoMcd then joins the
' openings to those walls. The stages share state through the inherited fields mMcdCol,
' mWallArray, mFollowParam, mRecoLineArc and mIdSet, so moving a stage changes what the later ones
' see.
Imports AlriDor
Imports RenraRio
Imports RenraRio.WallTypeClass
Imports CxFmToolDM
Imports BelneVia
Imports RaldaZa.MxBase
Imports BelneVia.Geometry
Imports BelneVia.Box
Imports CxFmFunctionLibraryDM
Imports MxDrawXLib
Imports CxFmCommon.CxDraw
Imports CxFmCommon.CxException
Imports CxFmUIDM
Imports CadLibDM
Imports RaldaZa.MxBase.MxMath

Namespace CxFmLib
Public Class AiRecoBrickWall
    Inherits RecoBrickWall

    ''' <summary>
    ''' Each stage first sets its progress label, then runs. Arc walls are built and walls are set
    ''' only after openings have been merged. The wall colour comes from the final mFollowParam.
    ''' </summary>
    Public Overrides Function GetHandle() As CxDrawHandle
        InitData()
        DevControlEx.DoubleProgress.SetProgressCPT("砌体墙智能识别", DevControlEx.DoubleProgress.GetCurProgressCPT)
        RecoMcd()
        DevControlEx.DoubleProgress.SetProgressCPT("图元识别", DevControlEx.DoubleProgress.GetCurProgressCPT)
        GetAllCurves()
        GetAllBreakWall()
        DevControlEx.DoubleProgress.SetProgressCPT("连接墙体", DevControlEx.DoubleProgress.GetCurProgressCPT)
        CombineRecoMcd()

        DevControlEx.DoubleProgress.SetProgressCPT("圆弧墙体构建", DevControlEx.DoubleProgress.GetCurProgressCPT)
        RecoArcWall()
        SettingWall()
        mWallHandle.SetObjCol(mFollowParam.LastWallCol)
        Return mWallHandle
    End Function

    ''' <summary>
    ''' Creates a new FollowRecoWallParam and a new spatial line box over the same bounds, so walls
    ''' from an earlier run are not carried over.
    ''' </summary>
    Protected Sub InitData()
        mWidthSet = FilterClassUtil.GetBrickWallWith()
        mFollowParam = New FollowRecoWallParam(mMinPt, mMaxPt)


        mWallArray.BoxCxLineArry = New BoxObjectArry(mMinPt, mMaxPt)
    End Sub

    ''' <summary>
    ''' Three recognizers add candidates to mWallArray: by column, by neighbouring wall, and fuzzy
    ''' recognition of partition right-hand edges. The loop then hands every candidate to
    ''' mFollowParam.
    ''' </summary>
    Private Sub GetAllBreakWall()
        DevControlEx.DoubleProgress.SetProgressCPT("按柱子识别墙", DevControlEx.DoubleProgress.GetCurProgressCPT)
        RecoWallByPole()
        DevControlEx.DoubleProgress.SetProgressCPT("按墙识别墙", DevControlEx.DoubleProgress.GetCurProgressCPT)
        DevControlEx.DoubleProgress.SetProgressCPT("砖混墙体构建", DevControlEx.DoubleProgress.GetCurProgressCPT)
        RecoWallByWall()
        DevControlEx.DoubleProgress.SetProgressCPT("缺失墙体构建", DevControlEx.DoubleProgress.GetCurProgressCPT)
        FuzzyRecoWall(GetFuzzyLines(False)) '隔断右边线的模糊识别
        ' The loop bound is read once. Each pass takes item 0 and then removes it, so with 3 walls
        ' the body runs 3 times, front to back.
        For i As Integer = 0 To mWallArray.Count - 1
            Dim firLine As Wall = mWallArray.Item(0)
            GetOtherWallEageLine(firLine)
            Dim line As MxDrawLine = firLine.ToLine
            ' The new brick wall keeps the candidate's width and uses its line ends. The last
            ' argument is passed as 0.
            Dim newWall As CxWall = CxWall.NewBrickWall(line.StartPoint, line.EndPoint, firLine.Width, 0)
            mFollowParam.AddWall(firLine, newWall)
            mWallArray.Remove(0)
        Next
        mWallArray.Clear()
    End Sub

    ''' <summary>
    ''' Each column outline is scaled with 15 to gather lines near it. A column with fewer than two
    ''' nearby lines is skipped. The remaining lines are grouped along the outline, and wallCol
    ''' collects the walls found from each group.
    ''' </summary>
    Protected Sub RecoWallByPole()

        Dim polyLineList As List(Of MxDrawPolyline) = mRecoLineArc.DrawObj.GetAllEage(GetType(SupportColumn))
        Dim wallCol As New Collection
        For Each plineP As MxDrawPolyline In polyLineList
            Dim plineScale As MxDrawPolyline = PolylineUtil.ScalePolyline(plineP, 15)
            Dim linearray As List(Of CxLine) = GetLinesByPole(plineScale, False)
            If linearray.Count < 2 Then Continue For
            Dim group As Collection = GetGroupByPath(plineP, linearray)
            For Each lineCol As List(Of CxLine) In group
                GetPricetionBeamEage1(lineCol, wallCol)
            Next
        Next
        For Each recoWall As Wall In wallCol
            mWallArray.Add(recoWall)
        Next
    End Sub

    ''' <summary>
    ''' Sets up the line recognizer to split curves, keep closed curves, read column-edge data and
    ''' stay inside the box. It needs column outlines for mFloorNum.
    ''' </summary>
    Private Sub GetAllCurves()
        mWallHandle = New BrickWallHandle
        mIdSet.UnionWith(AxisHandle.RecoIds)
        Dim recoLineParam As New RecoLineArcParam
        recoLineParam.IsSplitCurve = True
        recoLineParam.IsGetClose = True
        recoLineParam.IsGetDataByColumnEage = True
        recoLineParam.MinPt = mMinPt
        recoLineParam.MaxPt = mMaxPt
        recoLineParam.IsGetHasLineWidth = False
        recoLineParam.TaggedType = ETaggedType.灰度
        mRecoLineArc = New RecoLineArc(recoLineParam)
        Dim eageCol As Collection = GetAllPointCptEageLineCol("柱外边线", mFloorNum)
        ' Column recognition for the floor must already exist, otherwise the message exception
        ' stops the whole run.
        If eageCol Is Nothing Then
            Throw New MessageException("未进行第" & mFloorNum & "层竖向构件识别,请进行竖向构件追踪或识别。")
        End If
        Dim wallProfCol As Collection = GetWallProfileCol("墙外边线", mFloorNum)
        If wallProfCol IsNot Nothing Then
            ExcludePoleInCorewall(eageCol, wallProfCol)
        End If
        '先取MCD 的边线 然后取边线  
        For Each mcd As CxMcd In mMcdCol
            Dim prof As MxDrawPolyline = mcd.GetProf
            If prof Is Nothing Then Continue For
            eageCol.Add(prof)
        Next
        mRecoLineArc.DrawObj.DrawColumn(eageCol)
        recoLineParam.IdSet = mIdSet
        EliminateTageedData(ETaggedType.灰度)
        mRecoLineArc.GetAllLines()
        ' Removes lines inside the closed edge curves using tolerance 20.
        RemoveInCloseCurve(mRecoLineArc, eageCol, 20)
    End Sub

    ''' <summary>
    ''' Drops every column outline that lies inside a core wall outline scaled with 20. It then
    ''' appends the core outlines, so they act as edges themselves.
    ''' </summary>
    Private Sub ExcludePoleInCorewall(ByVal EageCol As Collection, ByVal coreWallCol As Collection)
        '柱优先，在识别核心筒时已经对坚向构件识别过，去掉边线时，将柱也去掉，以免识别为柱内的线
        For Each mcdPolyLine As MxDrawPolyline In coreWallCol
            Dim mcdPolyLineScale As MxDrawPolyline = PolylineUtil.ScalePolyline(mcdPolyLine, 20)
            Dim index As Integer = 1
            ' The Collection is 1-based. After a removal the index stays put, because the next
            ' item shifts into that slot.
            While index <= EageCol.Count
                Dim tmppline As MxDrawPolyline = EageCol.Item(index)
                If PolylineUtil.IsContains(mcdPolyLineScale, tmppline) Then
                    EageCol.Remove(index)
                Else
                    index += 1
                End If
            End While
        Next
        For Each mcdPolyLine As MxDrawPolyline In coreWallCol
            EageCol.Add(mcdPolyLine)
        Next
    End Sub

    ''' <summary>
    ''' Openings with a start line are merged as windows and dropped. Openings that merge with
    ''' another are dropped too. The rest are turned into walls once mFollowParam has been rebuilt.
    ''' </summary>
    Protected Sub CombineRecoMcd()
        Dim i As Integer = 1
        While i <= mMcdCol.Count
            Dim mcd As CxMcd = mMcdCol.Item(i)
            If mcd.StartLine IsNot Nothing Then
                CombineWindow(mcd)
                mMcdCol.Remove(i)
                Continue While
            End If
            i += 1
        End While
        i = 1
        While i < mMcdCol.Count
            Dim mcd As CxMcd = mMcdCol.Item(i)
            If CombineOtherCxMcd(mcd) Then
                mMcdCol.Remove(i)
                Continue While
            End If
            i += 1
        End While

        ' Rebuilds the follow parameters from the boxed walls and the opening walls. The bounding
        ' box is initialized before the remaining openings are connected.
        Dim newParam = New FollowRecoWallParam(mMinPt, mMaxPt)
        For Each wallList As BoxCxWall In mFollowParam.ListBoxWall
            For i = 0 To wallList.Count - 1
                newParam.AddRealCxWall(wallList.Item(i))
            Next
        Next
        For Each mcdWall In mFollowParam.ListMcdCxWall
            newParam.AddRealCxWall(mcdWall)
        Next
        mFollowParam = newParam
        mFollowParam.InitMaxBouding()
        DevControlEx.DoubleProgress.SetProgressCPT("门窗连接墙体", DevControlEx.DoubleProgress.GetCurProgressCPT)
        CreateCxWallByUnionSurplusCxMcd(mMcdCol)
        ConnectCxWall1()
    End Sub

    ''' <summary>
    ''' Opening recognition uses the same axis handle, original box, floor and id set as the wall
    ''' recognition.
    ''' </summary>
    Private Sub RecoMcd()
        mIdSet.UnionWith(AxisHandle.RecoIds)
        Dim recoDoorWindow As AiRecoDoorWindowHole = New AiRecoDoorWindowHole
        recoDoorWindow.SetAxisHandle(AxisHandle, mOriBox)
        recoDoorWindow.mFloorNum = mFloorNum
        recoDoorWindow.SetIdSet(mIdSet)
        mMcdCol = recoDoorWindow.RecoAllDoorWindowHole()
    End Sub

End Class
End Namespace
