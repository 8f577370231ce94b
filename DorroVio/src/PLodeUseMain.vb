' Reads text labels and line and arc geometry from a drawing and attaches the recognised dimension
' labels to a list of GroupBeam objects. GetBeamInfo drives the work in a fixed order: it indexes
' the texts by id, creates the dimension array for the given bounds, rebuilds the filter, picks
' matching labels, pairs each label with dimension lines, and then runs several span-assignment
' passes over the beams. mBeamDimParam, mDimArray and mIdSet carry the results between these
' steps. McdDim holds one door or window label and builds lines around its text.
Imports RaldaZa.MxBase.MxMath.GeometryMath
Imports BelneVia.Geometry
Imports RenraRio.DB
Imports MxDrawXLib

Public Class PlodUseMain
    Inherits BaseBeam
    Protected mBeamDimParam As New BeamDimParam
    Protected mDimArray As BeamInfo.BeamDimArray
    ''' <summary>
    ''' Ids of lines already taken by a label; it is passed to every line search, and the second
    ''' pass adds each newly matched line to it.
    ''' </summary>
    Public mIdSet As New BelneVia.CxObjIdSet
    Protected mFilterClass As New RenraRio.FilterClass
    Protected Property mSameTextEntityCalss As New SameTextEntityCalss
    Private mUserlessList As New List(Of String)
    Private mUserFilterList As New List(Of KeyValuePair(Of String, String))
    ''' <summary>
    ''' Each value is kept in a list as well as added to the current filter, so GetFilter can apply
    ''' it again after rebuilding the filter.
    ''' </summary>
    Public Sub AddUserless(inv As String)
        mUserlessList.Add(inv)
        mFilterClass.AddUserless(inv)
    End Sub
    Public Sub AddFilter(pType As String, filter As String)
        mUserFilterList.Add(New KeyValuePair(Of String, String)(pType, filter))
        mFilterClass.Add(pType, filter)
    End Sub
    Public Function GetBeamInfo(ByRef CxtextList As List(Of CxText), ByRef LineList As List(Of CxLine), ByRef ArcList As List(Of CxArc), BeamList As List(Of GroupBeam), mMinPt As MxDrawPoint, mMaxPt As MxDrawPoint) As List(Of GroupBeam)
        Dim textDict As New Dictionary(Of Long, MxDrawText)
        For Each mtext In CxtextList
            ' Dictionary.Add throws if two texts share a RevitId, so ids must be unique.
            textDict.Add(mtext.RevitId, mtext.GetTextEntity)
        Next
        ' Must come before GetDim, which records label widths into this array.
        mDimArray = New BeamInfo.BeamDimArray(mMinPt, mMaxPt)
        GetFilter()
        GetDim(textDict)
        RecoAllBeamDim(LineList, ArcList)

        ''先对所有的按钢筋取跨距标记
        GetNoDimLineBeamSpanDim(BeamList, mBeamDimParam, False)
        ' Runs the same call twice, first with last argument 2 and then 80, before the fuzzy pass.
        ' The span step at the end repeats the first call with True.
        GetBeamDimBy1DimTo1Span(BeamList, mDimArray, True, 2)
        '进行第一次对齐，即对齐有尺寸标注的
        GetBeamDimBy1DimTo1Span(BeamList, mDimArray, True, 80)
        ''进行匹配显示范围颜色接近的，并对齐之
        GetBeamDimByFuzz(BeamList, mDimArray, 80)
        GetNoDimLineBeamSpanDim(BeamList, mBeamDimParam, True)
        Return BeamList
    End Function
    Private Sub GetFilter()
        Dim defaultdb = ProjectDefaultDb.DeSerialize(1052)
        ' This replaces the filter object outright, so anything passed to AddFilter or
        ' AddUserless before GetBeamInfo is applied again to the new object.
        mFilterClass = RenraRio.FilterClassUtil.GetTypeFilterBySpecifiedDb(defaultdb, 1144, False)
        mFilterClass.AddUserless(1150)
        For Each inv In mUserlessList
            mFilterClass.AddUserless(inv)
        Next
        For Each f In mUserFilterList
            mFilterClass.Add(f.Key, f.Value)
        Next
    End Sub
    Private Sub GetDim(TextList As Dictionary(Of Long, MxDrawText))
        Dim TextSelcom As New List(Of MxDrawText)
        For Each mtext In TextList
            ' TypeOf returns False for Nothing, so empty dictionary entries are skipped.
            If TypeOf mtext.Value Is MxDrawText Then
                If mFilterClass.Contains(mtext.Value.TextString) Then
                    ' A text can pass the filter and still yield no dimension. It is skipped when
                    ' GetDimText returns Nothing.
                    Dim mBeamDim = GetDimText(mtext.Value, mFilterClass, mSameTextEntityCalss)
                    If mBeamDim Is Nothing Then
                        Continue For
                    End If
                    mBeamDim.RevitId = mtext.Key
                    mBeamDimParam.AddStartBeamDim(mBeamDim)
                    ' Only positive widths go into WidthArray. Its bounds are built once, after
                    ' every text has been read.
                    If mBeamDim.Width > 0 Then
                        mDimArray.WidthArray.Add(mBeamDim.Width)
                    End If
                End If
            End If
        Next
        mDimArray.InitMaxSituDimBouding()

    End Sub
    Private Sub RecoAllBeamDim(ByRef LineList As List(Of CxLine), ByRef ArcList As List(Of CxArc))
        ' With no labels, this returns before InitMaxBeamDimBouding runs.
        If mBeamDimParam.StartBeamDims.Count = 0 Then
            Exit Sub
        End If
        For Each mBeamDim In mBeamDimParam.StartBeamDims
            Dim mDimLines As List(Of CxLine) = Nothing
            mDimLines = GetDimLineByText(LineList, mBeamDim, mIdSet, 200)
            ' One candidate line within 200 leads to a search for a second line. Success records
            ' the label and its line's layer and colour. No line, or a failed second search,
            ' defers the label. Several candidates are kept unresolved with their lines.
            If mDimLines.Count = 0 Then
                mBeamDimParam.NoDimLineBeamDimCol.Add(mBeamDim)
            ElseIf mDimLines.Count = 1 Then
                Dim mdimLine = mDimLines(0)
                mBeamDim.AddDimLines(mdimLine)
                If RecoDimSecondLineByText2(mBeamDim, mdimLine, mIdSet, LineList, ArcList) Then
                    mBeamDimParam.AddBeamDim(mBeamDim)
                    mBeamDimParam.LayerColor.AddLayerColor(mdimLine.Layer, mdimLine.Color)
                Else
                    mBeamDimParam.NoDimLineBeamDimCol.Add(mBeamDim)
                End If
            Else
                mBeamDim.DimFirstCxLines = mDimLines
                mBeamDimParam.NoRecoDimCol.Add(mBeamDim)
            End If
        Next

        '对未匹配的仅用foot匹配
        Dim mIndex As Integer = 1
        ' The collection is 1-based. A removed item is not followed by an index step, because the
        ' next item moves into its slot. Example: with 3 items, if item 1 is matched and removed,
        ' the former item 2 is checked next at index 1.
        Do While mIndex <= mBeamDimParam.NoDimLineBeamDimCol.Count
            Dim mBeamDim As BeamInfo.BeamDim = mBeamDimParam.NoDimLineBeamDimCol(mIndex)
            Dim mDimLines As List(Of CxLine) = Nothing
            ' Deferred labels are searched again with 350 instead of 200.
            mDimLines = GetDimLineByText(LineList, mBeamDim, mIdSet, 350)
            If mDimLines.Count = 0 Then
                mIndex += 1
            ElseIf mDimLines.Count = 1 Then
                Dim mdimLine = mDimLines(0)
                mBeamDim.AddDimLines(mdimLine)
                mIdSet.Add(mdimLine.Id)
                If RecoDimSecondLineByText2(mBeamDim, mdimLine, mIdSet, LineList, ArcList) Then
                    mBeamDimParam.AddBeamDim(mBeamDim)
                    mBeamDimParam.LayerColor.AddLayerColor(mdimLine.Layer, mdimLine.Color)
                    mBeamDimParam.NoDimLineBeamDimCol.Remove(mIndex)
                Else
                    mIndex += 1
                End If
            Else
                mBeamDim.DimFirstCxLines = mDimLines
                mBeamDimParam.NoRecoDimCol.Add(mBeamDim)
                mBeamDimParam.NoDimLineBeamDimCol.Remove(mIndex)
            End If
        Loop
        GetCloseDimLine2(mBeamDimParam, mIdSet, LineList, ArcList)
        ' Size dimensions are gathered only after the close-line search, then copied into
        ' mDimArray before its bounds are set.
        Dim dims = GetSizeDimCol(mBeamDimParam, mDimArray)
        For Each mdim As BeamInfo.BeamDim In dims
            mDimArray.AddBeamDim(mdim)
        Next
        mDimArray.InitMaxBeamDimBouding()
    End Sub

End Class

Public Class McdDim
    ''' <summary>Type of a door label, and the key of the door labels</summary>
    Public Const TEXT_DOOR As String = "TEXT_DOOR"
    ''' <summary>Type of a window label, and the key of the window labels</summary>
    Public Const TEXT_WINDOW As String = "TEXT_WINDOW"
    ''' <summary>
    ''' Default size used until set otherwise.
    ''' </summary>
    Public Width As Double = 800
    Public Height As Double = 1000
    Public Type As String
    Public Property Text As String
    Public EntityText As MxDrawText
    Public Property TextIds As New List(Of Long)
    Public Property IsDefault As Boolean
    Public Property ListText As New List(Of MxDrawText)
    Public Id As Long

    ''' <summary>
    ''' EntityText.Rotation is in radians. This returns it in degrees.
    ''' </summary>
    Public ReadOnly Property GetAngle As Double
        Get
            Return RadianToAngle(EntityText.Rotation)
        End Get
    End Property

    Public Function GetCenterPt() As MxDrawPoint
        ' The center is measured on a clone whose string is set to Text, so the result follows
        ' Text and not the entity's own string.
        Dim mtext = CType(EntityText.Clone, MxDrawText)
        mtext.TextString = Text
        Return RaldaZa.MxBase.MxGraphic.GraphicParameter.GetTextCenterPt(mtext)
    End Function
    Public Function GetVerticalTextFilterLine(expendLen As Double) As MxDrawLine
        Dim mtextpt = GetCenterPt()
        Dim mangle = RadianToAngle(EntityText.Rotation)
        Dim mPt1 = GetExtendPoint(mtextpt, AngleToRadian(AddAngle(mangle, 90)), expendLen)
        Dim mPt2 = GetExtendPoint(mtextpt, AngleToRadian(AddAngle(mangle, -90)), expendLen)
        Return RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructLine(mPt1, mPt2)
    End Function

    Public Function GetParallelTextFilterLine(expendLen As Double) As MxDrawLine
        Dim mtext = CType(EntityText.Clone, MxDrawText)
        mtext.TextString = Text
        Dim mline = RaldaZa.MxBase.MxGraphic.GraphicParameter.GetTextCenterLine(mtext)
        ' The end is moved first, using the start as reference. The start is then moved using the
        ' new end, so both ends of the center line are lengthened by expendLen.
        mline.EndPoint = GetExtendPoint(mline.StartPoint, mline.EndPoint, expendLen)
        mline.StartPoint = GetExtendPoint(mline.EndPoint, mline.StartPoint, expendLen)
        Return mline
    End Function

End Class
