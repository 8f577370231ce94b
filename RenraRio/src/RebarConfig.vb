' Builds rebar records from the drawing's column, independent foundation, core wall, beam and
' foundation beam symbols, then serializes the whole object as XML into the project file. Save
' calls GetListRebarData first, so every save rebuilds the lists from the current drawing before
' the serializer reads them through the read-only properties. Beam and foundation beam records are
' filled by matching drawing instances to their symbols on the key floor id plus full name, and
' each instance's spans become numbered span records. Board rebar comes from the caller, and beam
' support data is taken unchanged from the project database.
Imports RenraRio.DB
Imports System.Xml.Serialization
Imports System.IO
Imports System.Xml
Imports BelneVia
Imports RenraRio.XDbInstance
Imports RaldaZa.MxBase.MxGraphic

''' <summary>
''' The root element is named RebarConfig; the serializer writes the public list properties below,
''' which have no setters, so the lists themselves must never be Nothing.
''' </summary>
<XmlRoot("RebarConfig")>
Public Class RebarConfig
    ''' <summary>
    ''' These lists hold the result of the last GetListRebarData call; each element section clears
    ''' its own list before refilling it.
    ''' </summary>
    Private _listColumnRebar As New List(Of ColumnRebar)
    Private _listIndependentFoundationRebar As New List(Of IndependentFoundationRebar)
    Private _listCoreWallRebar As New List(Of CoreWallRebar)
    Private _listBeamXsymbleRebar As New List(Of BeamXsymbleRebar)
    Private _listFBeamXsymbleRebar As New List(Of FBeamXsymbleRebar)
    Private _listBoardRebar As New List(Of BoardRebar)
    Private _listBeamZzData As New List(Of AiFmDataConfig.BeamZzData)
    ''' <summary>
    ''' Rebuilds every list, serializes this object into memory and adds it to the project file as
    ''' RebarConfig.xml, then saves the project.
    ''' </summary>
    Public Sub Save(ByVal listBoardRebar As List(Of BoardRebar))
        GetListRebarData(listBoardRebar)

        Dim ms As MemoryStream = New MemoryStream()
        ' The Using block disposes the writer before AddStream runs, which flushes its buffered
        ' XML into ms; reading the stream inside the block could miss output.
        Using w As XmlWriter = XmlWriter.Create(ms)
            Dim ns = New XmlSerializerNamespaces()
            ns.Add("", "")
            Dim serializer As XmlSerializer = New XmlSerializer(Me.GetType)
            serializer.Serialize(w, Me)
        End Using

        ' The stream is stored under a fixed name, so each save stores the same entry name again.
        m_DbM.FileManager.AddStream("RebarConfig.xml", ms, True)
        m_DbM.FileManager.ProjectSave()
    End Sub
    ''' <summary>
    ''' XmlElement on a list writes each item as its own ColumnRebars element directly under the
    ''' root, with no wrapping element; the other list properties follow the same pattern.
    ''' </summary>
    <XmlElement("ColumnRebars")>
    Public ReadOnly Property ColumnRebars As List(Of ColumnRebar)
        Get
            Return _listColumnRebar
        End Get
    End Property
    <XmlElement("IndependentFoundationRebars")>
    Public ReadOnly Property IndependentFoundationRebars As List(Of IndependentFoundationRebar)
        Get
            Return _listIndependentFoundationRebar
        End Get
    End Property
    <XmlElement("CoreWallRebars")>
    Public ReadOnly Property CoreWallRebars As List(Of CoreWallRebar)
        Get
            Return _listCoreWallRebar
        End Get
    End Property
    <XmlElement("BeamXsymbleRebars")>
    Public ReadOnly Property BeamXsymbleRebars As List(Of BeamXsymbleRebar)
        Get
            Return _listBeamXsymbleRebar
        End Get
    End Property
    <XmlElement("FBeamXsymbleRebars")>
    Public ReadOnly Property FBeamXsymbleRebars As List(Of FBeamXsymbleRebar)
        Get
            Return _listFBeamXsymbleRebar
        End Get
    End Property
    <XmlElement("BoardRebars")>
    Public ReadOnly Property BoardRebars As List(Of BoardRebar)
        Get
            Return _listBoardRebar
        End Get
    End Property
    <XmlElement("BeamZzDatas")>
    Public ReadOnly Property BeamZzDatas As List(Of AiFmDataConfig.BeamZzData)
        Get
            Return _listBeamZzData
        End Get
    End Property
    ''' <summary>
    ''' Returns the floor's ElementId as text, or an empty string when the floor lookup gave
    ''' Nothing, so a symbol whose floor id has no level still gets a record with an empty pFloor.
    ''' </summary>
    Private Function GetFloorRevitId(ByVal floorLevel As FloorLevel) As String
        If floorLevel Is Nothing Then Return ""
        Return floorLevel.ElementId.ToString
    End Function
    ''' <summary>
    ''' Same guard as GetFloorRevitId, giving the floor's display number or an empty string.
    ''' </summary>
    Private Function GetFloorNumDisplay(ByVal floorLevel As FloorLevel) As String
        If floorLevel Is Nothing Then Return ""
        Return floorLevel.NumDisplay
    End Function
    ''' <summary>
    ''' Refills the column, foundation, core wall and both beam lists from drawing symbols, then
    ''' takes the board list from the argument and the support data from the project database.
    ''' </summary>
    Public Sub GetListRebarData(ByVal listBoardRebar As List(Of BoardRebar))
        _listColumnRebar.Clear()
        Dim listSin = m_DbM.MxDraw.GetXSymbleOfType(PelleVan.MxWork.ConstString.JzColunm)
        If Not listSin Is Nothing AndAlso listSin.Count > 0 Then
            For Each jz In listSin
                ' Symbols with a RevitID of 0 are skipped here and in every other section, so only
                ' symbols carrying a nonzero Revit id produce a record.
                If jz.RevitID = 0 Then Continue For
                Dim col = CType(jz, XDbSymble.XSymbleColunm)
                ' Unlike the other sections, the column record is not created here but taken from
                ' the symbol's ColumnRebar, and its name, id, floor and type are set on that
                ' object before it is listed.
                Dim rebarData = col.ColumnRebar
                rebarData.pFullName = col.FullName
                rebarData.RevitId = col.RevitID
                rebarData.pFloor = GetFloorRevitId(m_DbM.FloorManager.GetFloorLevelByFloorId(col.FloorId))
                rebarData.StructureType = col.StructureType
                ' Longitudinal rebar is checked and the shape is computed from the column's
                ' geometry before the record goes into the list.
                rebarData.pRebarManage.checkLongitudinalRebar()
                rebarData.pRebarManage.GetShape(col.GetGeometry)
                Me._listColumnRebar.Add(rebarData)
            Next
        End If
        _listIndependentFoundationRebar.Clear()
        ' Independent foundations get a new record each, copying the four rebar properties of the
        ' symbol along with its name, id, floor and structure type.
        listSin = m_DbM.MxDraw.GetXSymbleOfType(PelleVan.MxWork.ConstString.JzIndependentFoundation)
        If Not listSin Is Nothing AndAlso listSin.Count > 0 Then
            For Each jz In listSin
                If jz.RevitID = 0 Then Continue For
                Dim col = CType(jz, XDbSymble.XSymbleIndependentFoundation)
                Dim rebarData = New IndependentFoundationRebar()
                rebarData.Name = col.FullName
                rebarData.zxdj = col.zxdj
                rebarData.hxdj = col.hxdj
                rebarData.jdzxmj = col.jdzxmj
                rebarData.jdhxmj = col.jdhxmj
                rebarData.RevitId = jz.RevitID
                Dim floorLevel = m_DbM.FloorManager.GetFloorLevelByFloorId(col.FloorId)
                rebarData.pFloor = GetFloorRevitId(floorLevel)
                rebarData.StructureType = col.StructureType
                Me._listIndependentFoundationRebar.Add(rebarData)
            Next
        End If
        _listCoreWallRebar.Clear()
        ' Core walls follow the same pattern as foundations, copying their three rebar properties.
        listSin = m_DbM.MxDraw.GetXSymbleOfType(PelleVan.MxWork.ConstString.JzCoreWall)
        If Not listSin Is Nothing AndAlso listSin.Count > 0 Then
            For Each jz In listSin
                If jz.RevitID = 0 Then Continue For
                Dim col = CType(jz, XDbSymble.XSymbleCoreWall)
                Dim rebarData = New CoreWallRebar()
                rebarData.Name = col.FullName
                rebarData.spfb = col.spfb
                rebarData.czfb = col.czfb
                rebarData.qtljj = col.qtljj
                rebarData.RevitId = jz.RevitID
                Dim floorLevel = m_DbM.FloorManager.GetFloorLevelByFloorId(col.FloorId)
                rebarData.pFloor = GetFloorRevitId(floorLevel)
                rebarData.StructureType = col.StructureType
                Me._listCoreWallRebar.Add(rebarData)
            Next
        End If
        _listBeamXsymbleRebar.Clear()
        ' Both beam lists are cleared and both symbol sets fetched before either is processed,
        ' because their handles are merged into one filter string.
        Dim listSinBeam As List(Of XDbSymble.XSymble) = m_DbM.MxDraw.GetXSymbleOfType(PelleVan.MxWork.ConstString.JzBeam)
        _listFBeamXsymbleRebar.Clear()
        Dim listSinFBeam As List(Of XDbSymble.XSymble) = m_DbM.MxDraw.GetXSymbleOfType(PelleVan.MxWork.ConstString.JzFoundationBeam)
        Dim strNameList As String = ""
        If listSinBeam IsNot Nothing Then
            For Each jz In listSinBeam
                ' Each handle is prefixed with the separator StrSymbolGH; for handles 1A and 2B
                ' the text becomes sep 1A sep 2B.
                strNameList = strNameList & "" & CStr(PelleVan.MxWork.ConstVariable.StrSymbolGH) & "" & jz.GetHandle()
            Next
        End If
        If listSinFBeam IsNot Nothing Then
            For Each jz In listSinFBeam
                strNameList = strNameList & "" & CStr(PelleVan.MxWork.ConstVariable.StrSymbolGH) & "" & jz.GetHandle()
            Next
        End If
        ' Mid from position 2 drops the leading separator, so the example above becomes 1A sep 2B;
        ' with no beams the string stays empty.
        If strNameList <> "" Then strNameList = Mid(strNameList, 2)
        ' The merged handle list is passed as the value for BarName extended data, so one filter
        ' call serves both beams and foundation beams.
        Dim ents As List(Of MxDrawXLib.MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityOfXData(PelleVan.MxWork.ConstString.BarName, strNameList, "", "")
        Dim listXInstanceBeam As List(Of XDbInstance.XInstanceBeam) = New List(Of XDbInstance.XInstanceBeam)()
        Dim listXInstanceFoundationBeam As List(Of XDbInstance.XInstanceFoundationBeam) = New List(Of XDbInstance.XInstanceFoundationBeam)()
        For Each ent As MxDrawXLib.MxDrawEntity In ents
            ' Each entity is turned into an XInstance; only beam and foundation beam instances are
            ' kept, and entities of any other type are dropped.
            Dim xInst As XDbInstance.XInstance = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, ent)
            If (TypeOf xInst Is XDbInstance.XInstanceBeam) Then
                listXInstanceBeam.Add(xInst)
            ElseIf (TypeOf xInst Is XDbInstance.XInstanceFoundationBeam) Then
                listXInstanceFoundationBeam.Add(xInst)
            End If
        Next
        ' Beam instances are grouped under the key FloorId followed by FullName, the same key the
        ' symbol loop below builds, so a symbol finds every instance with its floor and name.
        Dim groupXInstanceBeam As Dictionary(Of String, List(Of XInstanceBeam)) = New Dictionary(Of String, List(Of XInstanceBeam))()
        For Each xinstBeam In listXInstanceBeam
            If groupXInstanceBeam.ContainsKey(xinstBeam.FloorId & xinstBeam.FullName) Then
                groupXInstanceBeam(xinstBeam.FloorId & xinstBeam.FullName).Add(xinstBeam)
            Else
                groupXInstanceBeam.Add(xinstBeam.FloorId & xinstBeam.FullName, New List(Of XInstanceBeam))
                groupXInstanceBeam(xinstBeam.FloorId & xinstBeam.FullName).Add(xinstBeam)
            End If
        Next
        ' Foundation beam instances are grouped the same way in their own dictionary.
        Dim groupXInstanceFoundationBeam As Dictionary(Of String, List(Of XInstanceFoundationBeam)) = New Dictionary(Of String, List(Of XInstanceFoundationBeam))()
        For Each xinst In listXInstanceFoundationBeam
            If groupXInstanceFoundationBeam.ContainsKey(xinst.FloorId & xinst.FullName) Then
                groupXInstanceFoundationBeam(xinst.FloorId & xinst.FullName).Add(xinst)
            Else
                groupXInstanceFoundationBeam.Add(xinst.FloorId & xinst.FullName, New List(Of XInstanceFoundationBeam))
                groupXInstanceFoundationBeam(xinst.FloorId & xinst.FullName).Add(xinst)
            End If
        Next
        ' For each beam symbol a record is built from its own rebar data, then one BeamRebar is
        ' added for each matching instance that has spans.
        If listSinBeam IsNot Nothing AndAlso listSinBeam.Count > 0 Then
            For Each jz In listSinBeam
                If jz.RevitID = 0 Then Continue For
                Dim bb = CType(jz, XDbSymble.XSymbleBeam)
                Dim rebarData = New BeamXsymbleRebar()
                rebarData.Name = bb.FullName
                rebarData.RevitId = bb.RevitID
                rebarData.JzInfo.JzUp = bb.JzUp
                rebarData.JzInfo.JzDown = bb.JzDown
                rebarData.JzInfo.Sidesteel = bb.Sidesteel
                rebarData.JzInfo.Hooppj = bb.Hooppj
                rebarData.JzInfo.Brace = bb.Brace
                rebarData.JzInfo.StirrupsNum = bb.StirrupsNum
                Dim floorLevel = m_DbM.FloorManager.GetFloorLevelByFloorId(bb.FloorId)
                rebarData.pFloor = GetFloorRevitId(floorLevel)
                rebarData.pFloorNumDisplay = GetFloorNumDisplay(floorLevel)

                Dim listXInstance As List(Of XInstanceBeam) = New List(Of XInstanceBeam)
                ' A symbol with no instance under its key keeps an empty list here and gets a
                ' record with no BeamRebars.
                If groupXInstanceBeam.ContainsKey(bb.FloorId & bb.FullName) Then
                    listXInstance = groupXInstanceBeam(bb.FloorId & bb.FullName)
                End If
                For Each xInst In listXInstance
                    Dim spans As List(Of XDbInstance.XInstanceBaseBeamSpan) = xInst.GetSpans()
                    ' Instances without spans add nothing, not even an empty BeamRebar.
                    If spans.Count = 0 Then Continue For
                    Dim bbrebar = New BeamRebar()
                    Dim spanCount = spans.Count
                    ' SpanNum is 1-based while the list is 0-based; an instance with three spans
                    ' gives SpanNum 1, 2 and 3 from indexes 0, 1 and 2.
                    For i = 1 To spanCount
                        Dim span = spans(i - 1)
                        If span.XSymbleRevitId <> bb.RevitID Then
                            Dim isAdd = False
                            For Each ji In _listBeamXsymbleRebar
                                If ji.RevitId = span.XSymbleRevitId Then
                                    If ji.pFloorNumDisplay = rebarData.pFloorNumDisplay Then
                                        isAdd = True
                                    End If
                                End If
                            Next
                            If Not isAdd Then
                                Dim bbStart = New BeamXsymbleRebar()
                                bbStart.Name = bb.FullName
                                bbStart.RevitId = span.XSymbleRevitId
                                bbStart.JzInfo.JzUp = bb.JzUp
                                bbStart.JzInfo.JzDown = bb.JzDown
                                bbStart.JzInfo.Sidesteel = bb.Sidesteel
                                bbStart.JzInfo.Hooppj = bb.Hooppj
                                bbStart.JzInfo.Brace = bb.Brace
                                bbStart.JzInfo.StirrupsNum = bb.StirrupsNum
                                bbStart.pFloor = rebarData.pFloor
                                bbStart.pFloorNumDisplay = rebarData.pFloorNumDisplay
                                _listBeamXsymbleRebar.Add(bbStart)
                            End If
                        End If
                        ' Every span becomes a SpanRebar with its own rebar data and the Revit ids
                        ' of its start and end supports, whichever symbol it belongs to.
                        Dim spanDb = New SpanRebar()
                        spanDb.RevitId = span.SpanRevitId
                        spanDb.SpanNum = i
                        spanDb.SituInfo.Leftsteel = span.Leftsteel
                        spanDb.SituInfo.Rightsteel = span.Rightsteel
                        spanDb.SituInfo.Centersteel = span.Centersteel
                        spanDb.SituInfo.Bottomsteel = span.Bottomsteel
                        spanDb.SituInfo.Sidesteel = span.Sidesteel
                        spanDb.SituInfo.Hooppj = span.Hooppj
                        spanDb.SituInfo.Brace = span.Brace
                        spanDb.SituInfo.LeftZzRevitId = span.StartSupportRevitId
                        spanDb.SituInfo.RightZzRevitId = span.EndSupportRevitId
                        spanDb.SituInfo.StirrupsNum = span.StirrupsNum
                        bbrebar.SpanRebars.Add(spanDb)
                    Next
                    ' StructureType is overwritten on each loop pass, so the record ends with the
                    ' type of its last instance that had spans.
                    rebarData.StructureType = xInst.StructureType
                    rebarData.BeamRebars.Add(bbrebar)
                Next
                Me._listBeamXsymbleRebar.RemoveAll(Function(ji) ji.RevitId = rebarData.RevitId AndAlso ji.pFloorNumDisplay = rebarData.pFloorNumDisplay)
                Me._listBeamXsymbleRebar.Add(rebarData)
            Next
        End If
        ' Foundation beams repeat the beam logic with FBeamXsymbleRebar and FBeamRebar records,
        ' reading instances from their own group.
        If listSinFBeam IsNot Nothing AndAlso listSinFBeam.Count > 0 Then
            For Each jz In listSinFBeam
                If jz.RevitID = 0 Then Continue For
                Dim bb = CType(jz, XDbSymble.XSymbleFoundationBeam)
                Dim rebarData = New FBeamXsymbleRebar()
                rebarData.Name = bb.FullName
                rebarData.RevitId = bb.RevitID
                rebarData.JzInfo.JzUp = bb.JzUp
                rebarData.JzInfo.JzDown = bb.JzDown
                rebarData.JzInfo.Sidesteel = bb.Sidesteel
                rebarData.JzInfo.Hooppj = bb.Hooppj
                rebarData.JzInfo.Brace = bb.Brace
                rebarData.JzInfo.StirrupsNum = bb.StirrupsNum
                Dim floorLevel = m_DbM.FloorManager.GetFloorLevelByFloorId(bb.FloorId)
                rebarData.pFloor = GetFloorRevitId(floorLevel)
                rebarData.pFloorNumDisplay = GetFloorNumDisplay(floorLevel)

                Dim listXInstance As List(Of XInstanceFoundationBeam) = New List(Of XInstanceFoundationBeam)
                If groupXInstanceFoundationBeam.ContainsKey(bb.FloorId & bb.FullName) Then
                    listXInstance = groupXInstanceFoundationBeam(bb.FloorId & bb.FullName)
                End If
                ' With no matching instances the loop is skipped, and the record is still added
                ' below with an empty FBeamRebars list.
                If listXInstance.Count <> 0 Then
                    For Each xInst In listXInstance
                        Dim spans As List(Of XDbInstance.XInstanceBaseBeamSpan) = xInst.GetSpans()
                        If spans.Count = 0 Then Continue For
                        Dim bbrebar = New FBeamRebar()
                        Dim spanCount = spans.Count
                        For i = 1 To spanCount
                            Dim span = spans(i - 1)
                            If span.XSymbleRevitId <> bb.RevitID Then
                                Dim isAdd = False
                                For Each ji In _listFBeamXsymbleRebar
                                    If ji.RevitId = span.XSymbleRevitId Then
                                        If ji.pFloorNumDisplay = rebarData.pFloorNumDisplay Then
                                            isAdd = True
                                        End If
                                    End If
                                Next
                                If Not isAdd Then
                                    Dim bbStart = New FBeamXsymbleRebar()
                                    bbStart.Name = bb.FullName
                                    bbStart.RevitId = span.XSymbleRevitId
                                    bbStart.JzInfo.JzUp = bb.JzUp
                                    bbStart.JzInfo.JzDown = bb.JzDown
                                    bbStart.JzInfo.Sidesteel = bb.Sidesteel
                                    bbStart.JzInfo.Hooppj = bb.Hooppj
                                    bbStart.JzInfo.Brace = bb.Brace
                                    bbStart.JzInfo.StirrupsNum = bb.StirrupsNum
                                    bbStart.pFloor = rebarData.pFloor
                                    bbStart.pFloorNumDisplay = rebarData.pFloorNumDisplay
                                    _listFBeamXsymbleRebar.Add(bbStart)
                                End If
                            End If
                            Dim spanDb = New SpanRebar()
                            spanDb.RevitId = span.SpanRevitId
                            ' Span numbers start at 1, matching the beam section.
                            spanDb.SpanNum = i
                            spanDb.SituInfo.Leftsteel = span.Leftsteel
                            spanDb.SituInfo.Rightsteel = span.Rightsteel
                            spanDb.SituInfo.Centersteel = span.Centersteel
                            spanDb.SituInfo.Bottomsteel = span.Bottomsteel
                            spanDb.SituInfo.Sidesteel = span.Sidesteel
                            spanDb.SituInfo.Hooppj = span.Hooppj
                            spanDb.SituInfo.Brace = span.Brace
                            spanDb.SituInfo.LeftZzRevitId = span.StartSupportRevitId
                            spanDb.SituInfo.RightZzRevitId = span.EndSupportRevitId
                            spanDb.SituInfo.StirrupsNum = span.StirrupsNum
                            bbrebar.SpanRebars.Add(spanDb)
                        Next
                        rebarData.StructureType = xInst.StructureType
                        rebarData.FBeamRebars.Add(bbrebar)
                    Next
                End If
                ' As with beams, any earlier entry for this id and floor display is replaced by
                ' the full record.
                Me._listFBeamXsymbleRebar.RemoveAll(Function(ji) ji.RevitId = rebarData.RevitId AndAlso ji.pFloorNumDisplay = rebarData.pFloorNumDisplay)
                Me._listFBeamXsymbleRebar.Add(rebarData)
            Next
        End If
        ' The board list is not rebuilt here: the field is set to the caller's list object, and
        ' later changes to that list show up in the next serialization.
        _listBoardRebar = listBoardRebar
        ' Beam support data is taken as is from the project database, with no filtering by Revit
        ' id.
        _listBeamZzData = m_DbM.ProjectDb.BeamZzDatas
    End Sub
End Class
