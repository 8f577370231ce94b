' Collects text labels that a type filter recognises from the given drawing regions and returns
' them as McdDim items. GetDoorWindowHoleDim gathers each region's entities, indexes them
' spatially in arr, and passes each text or visible block attribute that survives its filters to
' CreateMcdDim. CreateMcdDim grows the label outward from both ends of the seed text, using
' GetOtherPartFilterText to find neighbouring fragments on the same layer and colour. mIdSet and
' mSameTextEntityCalss live on the instance and are not reset between calls, so an entity used
' once stays excluded.
Imports BelneVia.Box
Imports RenraRio
Imports DorroVio
Imports MxDrawXLib
Imports System.Text.RegularExpressions

Namespace CxFmLib
Public Class FindDoorWindowHoleDim
    ''' <summary>
    ''' Holds ids already used as a seed or inspected as a fragment; GetOtherPartFilterText skips
    ''' them, which is what lets the fragment loops in CreateMcdDim end.
    ''' </summary>
    Private mIdSet As BelneVia.CXObjIdSet
    Private mFilterClass As FilterClass
    ''' <summary>
    ''' When AddText returns False, the text is skipped both as a seed and as a fragment.
    ''' </summary>
    Private mSameTextEntityCalss As SameTextEntityCalss
    Public Sub New()
        mIdSet = New BelneVia.CXObjIdSet
        mFilterClass = FilterClassUtil.GetMCDTypeFilter(False)
        mSameTextEntityCalss = New SameTextEntityCalss
    End Sub
    ''' <summary>
    ''' Spatial index over the entities of the latest call; it must be built before CreateMcdDim or
    ''' GetOtherPartFilterText run.
    ''' </summary>
    Private arr As BelneVia.Box.BoxManager
    Public Function GetDoorWindowHoleDim(ByVal listGp As List(Of RenraRio.DrawingRegion)) As List(Of McdDim)
        Dim listMcdDim As New List(Of McdDim)
        Dim shapeName As String = "INSERT,INSERT_"
        Dim listText As New List(Of MxDrawEntity)
        Dim listTemp As New List(Of MxDrawEntity)
        For Each gp In listGp
            listTemp = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetAllEntity1(gp.ToStr(), shapeName, Nothing)
            If listTemp IsNot Nothing Then
                listText.AddRange(listTemp)
            End If
        Next
        ' With no entities the method returns before arr is rebuilt, so arr keeps any earlier
        ' index.
        If listText Is Nothing OrElse listText.Count = 0 Then
            Return listMcdDim
        End If
        arr = BelneVia.Box.CxBoxUtity.CreateBoxManager(listText)
        For Each ent In listText
            If TypeOf ent Is MxDrawText Then
                Dim mText = CType(ent, MxDrawText)
                Dim type As String = Nothing
                ' Contains also hands back the matched type through type; text the filter doesn't
                ' recognise cannot start a label.
                If mFilterClass.Contains(mText.TextString, type) = False Then Continue For
                If mText.TextString.Length <= 1 Then Continue For
                ' Plain numbers such as 900 or (1200) are skipped, while text such as A1 goes on.
                If Regex.IsMatch(mText.TextString, "^\s*[(]?\d+(\.\d+)?\s*[)]?\s*$") Then Continue For
                If BelneVia.MxDbOperation.FiltTextAboutChinese(mText.TextString, 3) Then Continue For
                If mSameTextEntityCalss.AddText(mText) = False Then Continue For

                Dim dimItem = CreateMcdDim(mText, type)
                If dimItem Is Nothing Then Continue For
                ' Checked again because the joined text can differ from the seed text.
                If BelneVia.MxDbOperation.FiltTextAboutChinese(dimItem.Text, 3) Then Continue For
                listMcdDim.Add(dimItem)

            ElseIf TypeOf ent Is MxDrawBlockReference Then
                Dim mblock = CType(ent, MxDrawBlockReference)
                Dim dimItem As McdDim = Nothing
                ' At most one item per block: Exit For stops at the first attribute that yields
                ' one.
                For ii As Integer = 0 To mblock.AttributeCount - 1
                    Dim mAttrib = mblock.AttributeItem(ii)
                    If mAttrib.IsInvisible Then Continue For
                    Dim type As String = Nothing
                    If mFilterClass.Contains(mAttrib.TextString, type) = False Then Continue For
                    If mAttrib.TextString.Length <= 1 Then Continue For
                    If Regex.IsMatch(mAttrib.TextString, "^\s*[(]?\d+(\.\d+)?\s*[)]?\s*$") Then Continue For
                    If BelneVia.MxDbOperation.FiltTextAboutChinese(mAttrib.TextString, 3) Then Continue For
                    If mSameTextEntityCalss.AddText(CType(mAttrib, MxDrawText)) = False Then Continue For
                    dimItem = CreateMcdDim(CType(mAttrib, MxDrawText), type)
                    If dimItem Is Nothing Then Continue For
                    If BelneVia.MxDbOperation.FiltTextAboutChinese(dimItem.Text, 3) Then Continue For
                    listMcdDim.Add(dimItem)
                    Exit For
                Next
            End If
        Next
        Return listMcdDim
    End Function

    Private Function CreateMcdDim(ByVal pText As MxDrawText, ByVal type As String) As McdDim
        mIdSet.Add(pText.ObjectID)
        Dim nContent As String = pText.TextString
        Dim refLine = RaldaZa.MxBase.MxGraphic.GraphicParameter.GetTextCenterLine(pText)
        ' Search boxes built from each end of the seed's centre line with size 200; fragments
        ' beyond them are not joined.
        Dim cxBoxStart = New CxBox(refLine.StartPoint, 200)
        Dim cxBoxEnd = New CxBox(refLine.EndPoint, 200)
        '求在这个区域内，选择与尺寸线路标注同一个图层的文字
        Dim mText1 = GetOtherPartFilterText(cxBoxStart, pText.Layer, pText.colorIndex)
        ' Stops at a neighbour the filter recognises, as that would be a label of its own. Each
        ' neighbour found goes into mIdSet, so it is never returned again and the loop ends.
        While mText1 IsNot Nothing AndAlso mFilterClass.Contains(mText1.TextString) = False
            mIdSet.Add(mText1.ObjectID)
            '需要保证与自身不是相同的文字对象
            If mSameTextEntityCalss.AddText(mText1) = False Then
            Else
                ' Example: seed B with fragment A just before it gives AB, and the box moves to
                ' A's start so a piece before A can join next.
                nContent = mText1.TextString & nContent
                '已经发现一个，继续在更前面的查找
                refLine = RaldaZa.MxBase.MxGraphic.GraphicParameter.GetTextCenterLine(mText1)
                cxBoxStart = New CxBox(refLine.StartPoint, 200)
            End If
            mText1 = GetOtherPartFilterText(cxBoxStart, pText.Layer, pText.colorIndex)
        End While
        Dim dimElement_ As MxDrawText
        While True
            dimElement_ = GetOtherPartFilterText(cxBoxEnd, pText.Layer, pText.colorIndex)
            If dimElement_ IsNot Nothing AndAlso Not mFilterClass.Contains(dimElement_.TextString) Then
                mIdSet.Add(dimElement_.ObjectID)
                If mSameTextEntityCalss.AddText(dimElement_) = False Then
                Else
                    ' Mirror of the start side: fragments after the seed are appended, and the box
                    ' moves to the fragment's end.
                    nContent += dimElement_.TextString
                    refLine = RaldaZa.MxBase.MxGraphic.GraphicParameter.GetTextCenterLine(dimElement_)
                    cxBoxEnd = New CxBox(refLine.EndPoint, 200)
                End If
            Else
                Exit While
            End If
        End While
        '将天正格式的<>﹪﹪p 转换为%%p
        Dim content = nContent.Trim.Replace("<>", "%%p").Replace("﹪﹪", "%%")

        Dim [dim] As New McdDim
        [dim].Type = type
        [dim].EntityText = pText
        [dim].Text = content
        ' Id and EntityText refer to the seed only, not to the joined fragments.
        [dim].Id = pText.ObjectID
        Return [dim]
    End Function

    Private Function GetOtherPartFilterText(ByVal inBox As CxBox, ByVal layerStr As String, ByVal mcad_ As MCAD_COLOR) As MxDrawText
        ' Returns the first candidate in the order arr gives, not the nearest one.
        Dim listApiObject = arr.FiltleByBox(inBox)
        For Each item In listApiObject
            Dim cxEntity = CType(item, TalteTro)
            Dim e = cxEntity.Entity '缓存实体
            If mIdSet.Contains(e.ObjectID) Then
                Continue For
            End If

            ' Fragments must match the seed's colour and layer exactly.
            If mcad_ <> e.colorIndex Then Continue For
            If e.Layer <> layerStr Then Continue For
            If TryCast(e, MxDrawText) Is Nothing Then Continue For
            Dim mText = CType(e, MxDrawText)
            Dim ptNs() = RaldaZa.MxBase.MxGraphic.GraphicParameter.GetTextBoundPts(mText)
            If ptNs Is Nothing Then Continue For
            Dim box1 = New CxBox(ptNs)
            Dim lineBox = box1.ToPolyline
            ' A candidate counts only when its bounding outline crosses the search box outline,
            ' since IntersectWith is called on the two outlines without extension.
            Dim result = inBox.ToPolyline.IntersectWith(lineBox, MCAD_McExtendOption.mcExtendNone)
            If result Is Nothing OrElse result.Count = 0 Then Continue For
            Return mText
        Next
        Return Nothing
    End Function
End Class

End Namespace
