' Reads geometry and text out of MxDraw CAD entities and drawing files, and edits drawings by
' deleting layer contents, styling dimensions, storing a remark string and importing DWG content
' under prefixed layer and block names. Extraction methods walk an entity and explode block
' references, polylines, hatches and dimensions into pieces. Each line, arc, circle or text found
' is copied into a new object or into a CxText, MBText or MBHatch record, often grouped by layer
' name. File readers load a DWG into a fresh MxDrawDatabase and iterate its current space, while
' methods taking an AxMxDrawX work on that control's drawing, several of them first making it the
' current control. The remaining helpers classify a point against a line or arc, intersect
' extended polyline end segments, and estimate a drawing scale from a boundary polyline,
' perpendicular ticks and the numbers written beside them; the only shared state is one
' MxDrawService kept between calls of GetAllTextByStartService.
Imports RaldaZa, System.IO, MxDrawXLib.MxDrawResbufClass, System.Text.RegularExpressions
Imports MxDrawXLib
Imports System.Xml, System.Runtime.Serialization.Formatters.Binary, System.Runtime.Serialization, System.Drawing
Imports AxMxDrawXLib
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MDM.Common
Imports RaldaZa.MxBase.MxGraphic
Imports BelneVia.Geometry
Imports RaldaZa.MxBase.MxMath

Public Class MxDbOperation

    ''' <summary>
    ''' Created and opened with the drawing path of the first GetAllTextByStartService call, then
    ''' kept and reused by later calls without opening their paths; nothing here resets it.
    ''' </summary>
    Private Shared mxService As MxDrawService

    ''' <summary>
    ''' Has no state to set up; apart from this constructor, GetLineByEntity is the only member that
    ''' needs an instance.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' 获取实体集合中的文字
    ''' </summary>
    ''' <param name="listEntiy"></param>
    Public Shared Sub GetTextData(listEntiy As List(Of MxDrawEntity), ByRef listText As List(Of CxText))
        ' Each top-level entity passes its own ObjectID and layer, so every CxText found inside
        ' it, however deeply nested in blocks, is tagged with that outer entity's id and layer.
        For Each en As MxDrawEntity In listEntiy
            GetTextByEntiy(en, listText, en.ObjectID, en.Layer)
        Next
    End Sub

    ''' <summary>
    ''' 获取实体的文字 注意 从pEntity中获取出来的文字的位置是基于pEntity的坐标系的
    ''' </summary>
    ''' <param name="pEntity"></param>
    ''' <param name="listText"></param>
    ''' <param name="hostId">实体Id</param>
    Private Shared Sub GetTextByEntiy(pEntity As MxDrawEntity, ByRef listText As List(Of CxText), hostId As Long, layer As String)
        ' Only plain MxDrawText becomes a CxText; block references are opened recursively, and
        ' every other entity type yields nothing.
        If TypeOf pEntity Is MxDrawText Then
            Dim cxText As CxText
            cxText = New CxText(pEntity)
            ' Reference holds the outermost entity's id, while SetId records the text's own id, so
            ' both the text and the entity the caller passed in can be traced.
            cxText.Reference = hostId
            cxText.SetLayer(layer)
            cxText.SetId(pEntity.ObjectID)
            listText.Add(cxText)
        ElseIf TypeOf pEntity Is MxDrawBlockReference Then
            Dim pres As MxDrawResbuf
            ' The exploded pieces are searched with the same host id and layer, and each is erased
            ' only after its recursion returns, so it is still valid while CxText is built from
            ' it.
            pres = DirectCast(pEntity, MxDrawBlockReference).Explode()
            For i As Integer = 0 To pres.Count - 1
                Dim en As MxDrawEntity
                en = pres.AtObject(i)
                GetTextByEntiy(en, listText, hostId, layer)
                en.Erase()
            Next
        ElseIf TypeOf pEntity Is MxDrawLine Then

        End If
    End Sub

#Region "专门获取单线图的基本图元， 原来的专门用来画ETAP单线图的"

    ''' <summary>
    ''' All four ByRef lists are replaced with new empty lists before filling, so whatever the
    ''' caller passed, including Nothing, is discarded; the Object overload is the one that appends
    ''' to existing lists.
    ''' </summary>
    Public Shared Sub GetBaseData(inEnits As IEnumerable(Of MxDrawEntity), ByRef reLes As List(Of MxDrawLine), ByRef reArcs As List(Of MxDrawArc), ByRef reTexts As List(Of MxDrawText), ByRef reCircles As List(Of MxDrawCircle))

        reArcs = New List(Of MxDrawArc)(0)
        reLes = New List(Of MxDrawLine)(0)
        reTexts = New List(Of MxDrawText)(0)
        reCircles = New List(Of MxDrawCircle)(0)

        For Each de As MxDrawEntity In inEnits
            GetLineAndArc(de, reLes, reArcs, reTexts, reCircles)
        Next

    End Sub

    ''' <summary>
    ''' Same as the entity overload, for a sequence of polylines; each polyline is broken into
    ''' pieces by GetLineAndArc.
    ''' </summary>
    Public Shared Sub GetBaseData(inEnits As IEnumerable(Of MxDrawPolyline), ByRef reLes As List(Of MxDrawLine), ByRef reArcs As List(Of MxDrawArc), ByRef reTexts As List(Of MxDrawText), ByRef reCircles As List(Of MxDrawCircle))

        reArcs = New List(Of MxDrawArc)(0)
        reLes = New List(Of MxDrawLine)(0)
        reTexts = New List(Of MxDrawText)(0)
        reCircles = New List(Of MxDrawCircle)(0)

        For Each ent As MxDrawEntity In inEnits
            GetLineAndArc(ent, reLes, reArcs, reTexts, reCircles)
        Next

    End Sub

    ''' <summary>
    ''' Same as the entity overload, for curves; GetCxLineAndCxArc calls it with a one-element list
    ''' so a single polyline's segments come back in fresh lists.
    ''' </summary>
    Public Shared Sub GetBaseData(inEnits As IEnumerable(Of MxDrawCurve), ByRef reLes As List(Of MxDrawLine), ByRef reArcs As List(Of MxDrawArc), ByRef reTexts As List(Of MxDrawText), ByRef reCircles As List(Of MxDrawCircle))

        reArcs = New List(Of MxDrawArc)(0)
        reLes = New List(Of MxDrawLine)(0)
        reTexts = New List(Of MxDrawText)(0)
        reCircles = New List(Of MxDrawCircle)(0)

        For Each ent As MxDrawEntity In inEnits
            GetLineAndArc(ent, reLes, reArcs, reTexts, reCircles)
        Next

    End Sub

    ''' <summary>
    ''' Unlike the other overloads this one appends to the caller's lists and does not create them,
    ''' so the list for whatever type is found must already exist; an argument that is not an entity
    ''' is ignored.
    ''' </summary>
    Public Shared Sub GetBaseData(entObj As Object, ByRef listLine As List(Of MxDrawLine), ByRef listArc As List(Of MxDrawArc), ByRef reListText As List(Of MxDrawText), ByRef listCircle As List(Of MxDrawCircle))
        Dim pEnt As MxDrawEntity = TryCast(entObj, MxDrawEntity)
        If pEnt Is Nothing Then
            Return
        End If
        GetLineAndArc(pEnt, listLine, listArc, reListText, listCircle)
    End Sub

    ''' <summary>
    ''' Walks a work list that starts with pEnt and grows while it is processed: index k moves
    ''' forward and block contents are appended at the end, so nested blocks are opened level by
    ''' level without recursion. Lines, arcs, texts and circles are copied by GetMxBaseData,
    ''' polylines are exploded once, multiline text becomes single-line text, and other types add
    ''' nothing.
    ''' </summary>
    Private Shared Sub GetLineAndArc(pEnt As MxDrawEntity, ByRef listLine As List(Of MxDrawLine), ByRef listArc As List(Of MxDrawArc), ByRef reListText As List(Of MxDrawText), ByRef listCircle As List(Of MxDrawCircle))
        Dim ents As List(Of MxDrawEntity) = New List(Of MxDrawEntity)
        ents.Add(pEnt)

        Dim k As Integer = 0
        While k < ents.Count
            Dim entT As MxDrawEntity = ents(k)
            ' A basic entity has been copied and needs no further work, so the index just
            ' advances.
            If GetMxBaseData(entT, listLine, listArc, reListText, listCircle) Then
                k += 1
                Continue While
            End If


            If TypeOf entT Is MxDrawPolyline Then
                '这段多线段 分解后去重新判断
                Dim explodePloly() As MxDrawEntity = MxGraphic.GraphicParameter.ExplodeEntity(entT, False)
                For Each csEnt As MxDrawEntity In explodePloly
                    If csEnt Is Nothing Then
                        Continue For
                    End If
                    GetMxBaseData(csEnt, listLine, listArc, reListText, listCircle)
                Next
            ElseIf TypeOf entT Is MxDrawMText Then

                ' The clone supplies contents, location, rotation and text height, which
                ' ConstructText turns into one single-line MxDrawText added to the text list.
                Dim mtext As MxDrawMText = TryCast(entT.Clone(), MxDrawMText)

                Dim text As MxDrawText = MxGraphic.GraphicConstruct.ConstructText(mtext.Contents, mtext.Location, mtext.Rotation, mtext.TextHeight)

                reListText.Add(text)
            ElseIf TypeOf entT Is MxDrawBlockReference Then
                ' Children of a block reference are queued rather than handled here, so a block
                ' nested inside it is exploded on a later turn of the while loop.
                Dim explodeEent() As MxDrawEntity = MxGraphic.GraphicParameter.ExplodeEntity(entT, False)

                For Each csEnt As MxDrawEntity In explodeEent
                    If csEnt Is Nothing Then
                        Continue For
                    End If

                    ' entT is the block reference itself, which matches none of GetMxBaseData's
                    ' four types, so this test returns False and each non-null child reaches the
                    ' Add below.
                    If GetMxBaseData(entT, listLine, listArc, reListText, listCircle) Then
                        Continue For
                    End If
                    ents.Add(csEnt)
                Next

            End If
            ' Every branch falls through to this increment, so each work-list entry is visited
            ' exactly once.
            k += 1
        End While
    End Sub

    ''' <summary>
    ''' Copies the entity into a new object of the same kind through GraphicConstruct, built only
    ''' from its geometry (end points, angles, centre, radius) or, for text, a clone, and returns
    ''' True. False means the type is none of line, arc, text or circle and nothing was added.
    ''' </summary>
    Private Shared Function GetMxBaseData(pEntity As MxDrawEntity, ByRef listLine As List(Of MxDrawLine), ByRef listArc As List(Of MxDrawArc), ByRef reListText As List(Of MxDrawText), ByRef listCircle As List(Of MxDrawCircle)) As Boolean

        If TypeOf pEntity Is MxDrawLine Then
            Dim line As MxDrawLine = TryCast(pEntity, MxDrawLine)
            Dim lineNew As MxDrawLine = MxGraphic.GraphicConstruct.ConstructLine(line.StartPoint, line.EndPoint)
            listLine.Add(lineNew)
            Return True
        ElseIf TypeOf pEntity Is MxDrawArc Then
            Dim pArc As MxDrawArc = TryCast(pEntity, MxDrawArc)
            Dim newArc As MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(pArc.StartAngle, pArc.EndAngle, pArc.Center, pArc.Radius)
            listArc.Add(newArc)
            Return True
        ElseIf TypeOf pEntity Is MxDrawText Then
            Dim pText As MxDrawText = MxGraphic.GraphicConstruct.CloneText(pEntity)
            reListText.Add(pText)
            Return True
        ElseIf TypeOf pEntity Is MxDrawCircle Then

            Dim pCircle As MxDrawCircle = TryCast(pEntity, MxDrawCircle)

            Dim circleNews As MxDrawCircle = MxGraphic.GraphicConstruct.ConstructCircle(pCircle.Center, pCircle.Radius)

            listCircle.Add(circleNews)

            Return True
        End If
        Return False
    End Function

#End Region

#Region "获取曲线"

    ''' <summary>
    ''' Flattens the given entities into lines and arcs and returns them as curves, all arcs first
    ''' and then all lines. Passing Nothing for the text and circle lists is allowed because the
    ''' entity overload of GetBaseData replaces all four ByRef lists, which also means the two lists
    ''' created here are swapped for new ones.
    ''' </summary>
    Public Shared Function GetCurveData(ParamArray inEnits() As MxDrawEntity) As List(Of MxDrawCurve)


        Dim listArc As List(Of MxDrawArc) = New List(Of MxDrawArc)()
        Dim listLine As List(Of MxDrawLine) = New List(Of MxDrawLine)()

        GetBaseData(inEnits, listLine, listArc, Nothing, Nothing)


        Dim revuleList As List(Of MxDrawCurve) = New List(Of MxDrawCurve)(listArc.Count + listLine.Count)


        For Each arc As MxDrawArc In listArc
            revuleList.Add(arc)
        Next

        For Each li As MxDrawLine In listLine
            revuleList.Add(li)
        Next

        Return revuleList

    End Function

#End Region

    ''' <summary>
    ''' 删除一个图层中的所有实体
    ''' </summary>
    ''' <param name="cadObj"></param>
    Public Shared Function DeleteEntitys(cadObj As AxMxDrawX, layer As String, Optional isPrefix As Boolean = False) As Boolean
        ' Returns True on every path, including when nothing matches the layer or prefix, so the
        ' result does not tell whether anything was deleted.
        cadObj.MakeCurrentOcx()
        Dim layersName As String = Nothing
        If (isPrefix) Then
            ' With isPrefix the layer argument is treated as a prefix and the string returned for
            ' it becomes the layer filter; Nothing means no layer matched and the method stops.
            layersName = MxBase.Layer.LayerOperate.GetLayersByPrifix(cadObj, layer)
        Else
            layersName = layer
        End If
        If layersName Is Nothing Then
            Return True
        End If
        Dim pEnts As MxDrawEntity() = MxGraphic.GraphicFilter.GetAllEntity(layersName, Nothing, False)
        If pEnts Is Nothing Then
            Return True
        End If
        ' Unlike DeleteBaseGraphyById, no UpdateDisplay follows the erasing, so the caller
        ' refreshes the view when needed.
        For Each en As MxDrawEntity In pEnts
            en.Erase()
        Next
        Return True
    End Function

    ''' <summary>
    ''' 删除一个图层中的所有实体
    ''' </summary>
    ''' <param name="cadObj"></param>
    Public Shared Sub DeleteBaseGraphyById(cadObj As AxMxDrawX, id As Long)

        ' The layers of one item are looked up by passing COMMON_PROJECTNAME followed by the id to
        ' GetLayersByPrifix; for id 12 that is the constant with "12" appended.
        Dim strLayer As String = MxBase.Layer.LayerOperate.GetLayersByPrifix(cadObj, COMMON_PROJECTNAME & id)
        ' A Nothing or empty result ends the call before the control is made current, leaving the
        ' drawing untouched.
        If strLayer Is Nothing OrElse strLayer = "" Then
            Return
        End If
        cadObj.MakeCurrentOcx()
        Dim pEnts As MxDrawEntity() = MxGraphic.GraphicFilter.GetAllEntity(strLayer, Nothing, False)
        If pEnts Is Nothing Then
            Return
        End If
        For Each en As MxDrawEntity In pEnts
            en.Erase()
        Next
        ' The view is redrawn once after all erasures rather than per entity.
        cadObj.UpdateDisplay()

    End Sub

    ''' <summary>
    ''' 给标注设置上样式
    ''' </summary>
    ''' <param name="cadObj"></param>
    Public Shared Sub SetCxDimStyle(cadObj As AxMxDrawX, pDim As MxDrawDimension)
        ' Ensures a dimension style named COMMON_PROJECTNAME exists in the control's database,
        ' loading it on first use from a template drawing, then assigns it to pDim and applies one
        ' dimension variable.
        Dim database As MxDrawDatabase = cadObj.GetDatabase()
        Dim pDimstyle As MxDrawDimStyleTableRecord = database.GetDimStyleTable().GetAt(COMMON_PROJECTNAME, True)
        If pDimstyle Is Nothing Then
            ' GetCallingAssembly gives the assembly of the code that called this method, so
            ' cxDimstyle.dwg must sit next to that caller's binary.
            Dim tempFile As String = Path.GetDirectoryName(System.Reflection.Assembly.GetCallingAssembly().Location) & "\cxDimstyle.dwg"
            Dim service As New MxDrawService()
            ' A separate MxDrawService opens the template; on failure the user sees a message box,
            ' the service is released and pDim keeps its current style.
            If (Not service.Open(tempFile)) Then
                MsgBox("打开" + tempFile + "失败")
                Marshal.ReleaseComObject(service)
                Return
            End If
            Dim Database1 As MxDrawDatabase = service.GetDatabase()
            ' After inserting the template database under the style name, the style lookup is
            ' repeated to obtain the record that came in with it.
            database.Insert(Database1, COMMON_PROJECTNAME)
            ' The template database and service are COM objects and are released explicitly
            ' instead of waiting for garbage collection.
            Marshal.ReleaseComObject(Database1)
            Marshal.ReleaseComObject(service)
            pDimstyle = database.GetDimStyleTable().GetAt(COMMON_PROJECTNAME, True)
        End If
        pDim.DimensionStyle = pDimstyle.Name
        pDim.DimensionStyle = COMMON_PROJECTNAME
        ' Dimension variable 140 is set after the style is assigned, so the style assignment does
        ' not replace this value.
        pDim.SetDimVarDouble(140, 30)
        ' The dimension block is rebuilt so the new style and variable take effect in what is
        ' drawn.
        pDim.RecomputeDimBlock(True)
    End Sub

    ''' <summary>
    ''' 设置数据库文件的备注
    ''' </summary>
    ''' <param name="cadObj"></param>
    ''' <param name="remark"></param>
    Public Shared Sub SetDatabaseRemark(cadObj As AxMxDrawX, remark As String)
        SetDatabaseRemark(cadObj.GetDatabase, remark)
    End Sub

    ''' <summary>
    ''' 设置数据库文件的备注
    ''' </summary>
    ''' <param name="cadObj"></param>
    ''' <param name="remark"></param>
    Public Shared Sub SetDatabaseRemark(cadObj As MxDrawDatabase, remark As String)
        ' The remark lives in an XRecord in the named objects dictionary under the key
        ' COMMONREMARKDICTIONARY; the record is created the first time a remark is set.
        Dim xRecord As MxDrawXRecord = TryCast(cadObj.GetNamedObjectsDictionary.GetAt(COMMONREMARKDICTIONARY, False), MxDrawXRecord)
        If xRecord Is Nothing Then
            xRecord = cadObj.GetNamedObjectsDictionary.AddXRecord(COMMONREMARKDICTIONARY)
        End If

        ' The record's data is replaced by a buffer holding one string, so each call overwrites
        ' the previous remark rather than adding to it; GetDatabaseRemark reads that first string
        ' back.
        Dim bs As New MxDrawResbuf()
        bs.AddString(remark)
        xRecord.SetXRecordData(bs)
    End Sub


    ''' <summary>
    ''' 获取数据库文件的备注内容
    ''' </summary>
    ''' <param name="cadObj"></param>
    ''' <returns></returns>
    Public Shared Function GetDatabaseRemark(cadObj As AxMxDrawX) As String
        Return GetDatabaseRemark(cadObj.GetDatabase)
    End Function

    ''' <summary>
    ''' 获取数据库文件的备注内容
    ''' </summary>
    ''' <param name="cadObj"></param>
    ''' <returns></returns>
    Public Shared Function GetDatabaseRemark(cadObj As MxDrawDatabase) As String
        ' A drawing without the record yields an empty string, so callers cannot tell a missing
        ' remark from an empty one.
        Dim tadList As MxDrawXRecord = TryCast(cadObj.GetNamedObjectsDictionary.GetAt(COMMONREMARKDICTIONARY, False), MxDrawXRecord)
        If tadList Is Nothing Then
            Return ""
        End If
        Dim bufs As MxDrawResbuf = tadList.GetXRecordData()
        ' Only the first item is read, matching the single string that SetDatabaseRemark writes.
        Return bufs.AtString(0)
    End Function

    ''' <summary>
    ''' 获取图纸上的文字
    ''' </summary>
    ''' <param name="dwgPath">图纸路径</param>
    ''' <returns></returns>
    Public Shared Function GetAllTextByStartService(dwgPath As String) As Dictionary(Of String, List(Of MBText))

        ' Returns every text found in the file's current space grouped by layer, like
        ' GetAllTextByPath; the difference is that the shared MxDrawService is created and opened
        ' with dwgPath on the first call only.
        Dim database As MxDrawDatabase
        If (mxService Is Nothing) Then
            mxService = New MxDrawService
            mxService.Open(dwgPath)
            database = New MxDrawDatabase
        Else
            database = New MxDrawDatabase
        End If
        ' Each call still reads dwgPath into a new database, so the result comes from the file
        ' given now, not from the one the shared service opened.
        database.ReadDwgFile(dwgPath, "")
        Dim iter As MxDrawBlockTableRecordIterator = database.CurrentSpace().NewIterator()
        iter.Start(True, True)

        Dim dicText As New Dictionary(Of String, List(Of MBText))
        While Not iter.Done()
            Dim pEnt As MxDrawEntity = iter.GetEntity

            Dim res As MxDrawResbuf = pEnt.GetAllAppName()
            ' GetText receives Nothing as layer, so top-level entities are filed under their own
            ' layer while pieces found inside blocks and polylines take the layer of the entity
            ' they came from.
            GetText(pEnt, Nothing, dicText)
            iter.Step(True, True)
        End While

        Return dicText
    End Function

    ''' <summary>
    ''' 获取图纸上的填充
    ''' </summary>
    ''' <param name="dwgPath">图纸路径</param>
    ''' <returns></returns>
    Public Shared Function GetAllHATCHByPath(dwgPath As String) As Dictionary(Of String, List(Of MBHatch))

        ' Loads the file into a fresh database and collects hatch boundaries from its current
        ' space, keyed by layer; entities of other types add nothing.
        Dim database As MxDrawDatabase = New MxDrawDatabase

        database.ReadDwgFile(dwgPath, "")

        Dim iter As MxDrawBlockTableRecordIterator = database.CurrentSpace().NewIterator()

        iter.Start(True, True)

        Dim dicHatch As New Dictionary(Of String, List(Of MBHatch))

        While Not iter.Done()
            Dim pEnt As MxDrawEntity = iter.GetEntity

            GetHATCH(pEnt, Nothing, dicHatch)

            iter.Step(True, True)
        End While

        Return dicHatch
    End Function

    ''' <summary>
    ''' 获取实体包含的填充
    ''' </summary>
    ''' <param name="pEnt"></param>
    Private Shared Sub GetHATCH(pEnt As MxDrawEntity, pLayer As String, dicListHatch As Dictionary(Of String, List(Of MBHatch)))

        ' Only entities whose DXF name is HATCH are converted; unlike GetText, block references
        ' are not opened, so hatches inside blocks are not found.
        Dim pHatch As MBHatch = Nothing
        Select Case pEnt.Dxf0
            Case DxfNameEnum.HATCH
                '图廊图限 
                Dim mxHatch As MxDrawHatch = pEnt
                pHatch = NewHatch(mxHatch)
            Case Else
        End Select

        ' A hatch whose boundary produced no lines or arcs is skipped, so every stored MBHatch has
        ' at least one curve.
        If pHatch IsNot Nothing AndAlso pHatch.Curves.Count > 0 Then
            ' A layer given by the caller takes precedence over the hatch's own; each layer's list
            ' is created on first use and appended to afterwards.
            If pLayer Is Nothing Then
                pLayer = pEnt.Layer
            End If
            Dim hatchList As List(Of MBHatch) = Nothing
            If dicListHatch.TryGetValue(pLayer, hatchList) Then
                hatchList.Add(pHatch)
            Else
                hatchList = New List(Of MBHatch)
                hatchList.Add(pHatch)
                dicListHatch.Add(pLayer, hatchList)
            End If
        End If

    End Sub

    Private Shared Function NewHatch(pHatch As MxDrawHatch) As MBHatch
        ' Copies layer, style and pattern name, then rebuilds the boundary: each loop from
        ' GetPolylines is exploded, straight pieces become CxLine and curved pieces CxArc in loop
        ' order, and pieces of any other type are left out.
        Dim MBHatch As New MBHatch
        MBHatch.Layer = pHatch.Layer
        MBHatch.HatchStyle = pHatch.HatchStyle

        MBHatch.PatternName = pHatch.PatternName
        Dim ress As MxDrawResbuf = pHatch.GetPolylines()
        For i As Integer = 0 To ress.Count - 1
            Dim ent As MxDrawEntity = ress.AtObject(i)
            Dim explodeEent() As MxDrawEntity = MxGraphic.GraphicParameter.ExplodeEntity(ent, False)

            For Each csEnt As MxDrawEntity In explodeEent
                If csEnt Is Nothing Then
                    Continue For
                End If
                If TypeOf csEnt Is MxDrawLine Then
                    Dim pLine As MxDrawLine = TryCast(csEnt, MxDrawLine)
                    Dim pLnew As CxCurve = New CxLine(pLine.StartPoint, pLine.EndPoint)
                    MBHatch.Curves.Add(pLnew)
                ElseIf TypeOf csEnt Is MxDrawArc Then
                    Dim pArc As MxDrawArc = TryCast(csEnt, MxDrawArc)
                    Dim pLnew As CxCurve = New CxArc(pArc.StartAngle, pArc.EndAngle, pArc.Center, pArc.Radius)
                    MBHatch.Curves.Add(pLnew)
                End If
            Next
        Next

        Return MBHatch
    End Function

    ''' <summary>
    ''' 获取实体的曲线
    ''' </summary>
    ''' <param name="arr"></param>
    ''' <param name="allLine"></param>
    ''' <param name="allArc"></param>
    ''' <param name="allCircle"></param>
    Public Sub GetLineByEntity(arr As MxDrawEntity, ByRef allLine As List(Of MxDrawLine), ByRef allArc As List(Of MxDrawArc), ByRef allCircle As List(Of MxDrawCircle))
        ' Appends copies to the caller's three lists, which must already exist; a polyline is
        ' broken into lines and arcs through GetBaseData, whose fresh lists are then merged in.
        ' Texts, blocks and other types add nothing.
        If TypeOf arr Is MxDrawPolyline Then
            Dim listArc As List(Of MxDrawArc) = New List(Of MxDrawArc)()
            Dim listLine As List(Of MxDrawLine) = New List(Of MxDrawLine)()
            GetBaseData(New MxDrawEntity() {arr}, listLine, listArc, Nothing, Nothing)
            For Each arc As MxDrawArc In listArc
                allArc.Add(arc)
            Next
            For Each lineT As MxDrawLine In listLine
                allLine.Add(lineT)
            Next
        ElseIf TypeOf arr Is MxDrawLine Then
            Dim pLine As MxDrawLine = TryCast(arr, MxDrawLine)
            allLine.Add(MxGraphic.GraphicConstruct.ConstructLine(pLine.StartPoint, pLine.EndPoint))
        ElseIf TypeOf arr Is MxDrawArc Then
            Dim pArc As MxDrawArc = TryCast(arr, MxDrawArc)
            allArc.Add(MxGraphic.GraphicConstruct.ConstructArc(pArc.StartAngle, pArc.EndAngle, pArc.Center, pArc.Radius))
        ElseIf TypeOf arr Is MxDrawCircle Then
            Dim pCircle As MxDrawCircle = TryCast(arr, MxDrawCircle)
            allCircle.Add(MxGraphic.GraphicConstruct.ConstructCircle(pCircle.Center, pCircle.Radius))
        End If
    End Sub

    ''' <summary>
    ''' 获取图纸上的文字
    ''' </summary>
    ''' <param name="dwgPath">图纸路径</param>
    ''' <returns></returns>
    Public Shared Function GetAllTextByPath(dwgPath As String) As Dictionary(Of String, List(Of MBText))

        ' Reads the file into its own database on each call and returns text grouped by layer;
        ' nothing is written back to the file, so the block references GetText erases only leave
        ' this in-memory copy.
        Dim database As MxDrawDatabase = New MxDrawDatabase

        database.ReadDwgFile(dwgPath, "")

        Dim iter As MxDrawBlockTableRecordIterator = database.CurrentSpace().NewIterator()

        iter.Start(True, True)

        Dim dicText As New Dictionary(Of String, List(Of MBText))

        While Not iter.Done()
            Dim pEnt As MxDrawEntity = iter.GetEntity

            GetText(pEnt, Nothing, dicText)

            iter.Step(True, True)
        End While

        Return dicText
    End Function

    ''' <summary>
    ''' 获取实体包含的文字
    ''' </summary>
    ''' <param name="pEnt"></param>
    Private Shared Sub GetText(pEnt As MxDrawEntity, pLayer As String, dicListText As Dictionary(Of String, List(Of MBText)))

        ' Turns one entity into at most one MBText and recurses into block references and
        ' lightweight polylines. Dimensions are tested by type first, the rest by DXF name: TEXT
        ' is converted directly, INSERT and LWPOLYLINE are exploded and their pieces processed
        ' with the parent's layer, and ATTDEF records its tag. A result is filed under pLayer or,
        ' when pLayer is Nothing, the entity's own layer.
        Dim pText As MBText = Nothing
        If TypeOf pEnt Is MxDrawDimension Then
            Dim pet As MxDrawText = MxGraphic.GraphicParameter.GetDimensionMxDrawText(pEnt)
            If pet IsNot Nothing Then
                pText = NewMBText(pet)
                ' NewMBText returns Nothing for blank text, and the dimension then adds nothing.
                If pText Is Nothing Then
                    Return
                End If
                ' Dimension text can carry formatting; braces and the two listed font-switch codes
                ' are removed so a value written with either code comes out bare, while any other
                ' format code stays in the text.
                pText.Text = pText.Text.Replace("{", "")
                pText.Text = pText.Text.Replace("}", "")
                pText.Text = pText.Text.Replace("\f黑体|b0|i0|c0|p34;", "")
                pText.Text = pText.Text.Replace("\f宋体|b0|i0|c0|p2;", "")
            End If
        Else
            Select Case pEnt.Dxf0
                Case DxfNameEnum.TEXT
                    '图廊图限
                    Dim DxfText As MxDrawText = pEnt
                    pText = NewMBText(DxfText)
                Case DxfNameEnum.INSERT
                    Dim blockRef As MxDrawBlockReference = pEnt
                    Dim ress As MxDrawResbuf = blockRef.Explode()
                    For i As Integer = 0 To ress.Count - 1
                        Dim ent As MxDrawEntity
                        ent = ress.AtObject(i)
                        ' Children are filed under the block reference's layer, not their own,
                        ' because pEnt.Layer is passed down.
                        GetText(ent, pEnt.Layer, dicListText)
                    Next
                    ' The reference is erased only after all its children have been read; this
                    ' changes the database the caller loaded from file, which the readers here
                    ' never save.
                    blockRef.Erase()
                Case DxfNameEnum.LWPOLYLINE
                    ' Exploded pieces go through the same rules with the polyline's layer; a
                    ' Nothing result from ExplodeEntity is skipped.
                    Dim explodeEent() As MxDrawEntity = MxGraphic.GraphicParameter.ExplodeEntity(pEnt, False)
                    If explodeEent IsNot Nothing Then
                        For Each csEnt As MxDrawEntity In explodeEent
                            GetText(csEnt, pEnt.Layer, dicListText)
                        Next
                    End If
                Case DxfNameEnum.ATTDEF
                    Dim dxfText As MxDrawAttributeDefinition = pEnt
                    ' The definition is cloned as text and its string replaced by the tag, so the
                    ' stored text is the attribute's tag name rather than a value.
                    Dim attText As MxDrawText = MxGraphic.GraphicConstruct.CloneText(dxfText)
                    If attText IsNot Nothing Then
                        attText.TextString = dxfText.Tag
                        pText = NewMBText(attText)
                    End If

            End Select
        End If


        If pText IsNot Nothing Then
            If pLayer Is Nothing Then
                pLayer = pEnt.Layer
            End If
            Dim textList As List(Of MBText) = Nothing
            If dicListText.TryGetValue(pLayer, textList) Then
                textList.Add(pText)
            Else
                textList = New List(Of MBText)
                textList.Add(pText)
                dicListText.Add(pLayer, textList)
            End If
        End If

    End Sub

    Private Shared Function NewMBText(pText As MxDrawText) As MBText

        ' Returns Nothing when the string is Nothing, empty or only whitespace. The trimmed copy
        ' serves only that test: Text keeps the original string with its spaces.
        Dim strAbout As String = pText.TextString
        If (String.IsNullOrEmpty(strAbout)) Then

            Return Nothing
        End If

        strAbout = strAbout.Trim

        If String.IsNullOrEmpty(strAbout) Then
            Return Nothing
        End If
        Dim text As New MBText


        text.Width = MxGraphic.GraphicParameter.GetTextLength(pText)
        text.Height = pText.Height

        ' Rotation is read in radians and stored converted by RadianToAngle, e.g. π/2 becomes 90.
        text.Angle = MxMath.GeometryMath.RadianToAngle(pText.Rotation)
        text.Text = pText.TextString

        Dim pt As MxDrawPoint
        ' The stored position is the text's centre as computed by GetTextCenterPt, not its
        ' insertion point.
        pt = MxGraphic.GraphicParameter.GetTextCenterPt(pText)

        text.PointX = pt.x
        text.PointY = pt.y
        Return text

    End Function

    ''' <summary>
    ''' Collects MxDrawText copies from each entity in turn with the control-aware GetTextByEntiy;
    ''' the output list is appended to and must already exist.
    ''' </summary>
    Public Shared Sub GetTextData(cadObj As AxMxDrawX, listEntiy As List(Of MxDrawEntity), ByRef listText As List(Of MxDrawText))

        For Each en As MxDrawEntity In listEntiy

            GetTextByEntiy(cadObj, en, listText)
        Next
    End Sub

    ''' <summary>
    ''' 获取实体的文字 注意 从pEntity中获取出来的文字的位置是基于世界坐标系的
    ''' </summary>
    ''' <param name="pEntity"></param>
    ''' <param name="listText"></param>
    Public Shared Sub GetTextByEntiy(cadObj As AxMxDrawX, pEntity As MxDrawEntity, ByRef listText As List(Of MxDrawText))
        ' Text and multiline text are copied into new MxDrawText objects carrying only position,
        ' string and rotation, so height, layer and style are not copied; block references and
        ' aligned or rotated dimensions are exploded and searched recursively. GetZoomRatio relies
        ' on the rotation copied here to find labels parallel to an edge.
        If TypeOf pEntity Is MxDrawText Then
            Dim pText As MxDrawText = DirectCast(pEntity, MxDrawText)
            Dim newText As MxDrawText = New MxDrawText()
            newText.Position = pText.Position
            newText.TextString = pText.TextString
            newText.Rotation = pText.Rotation
            listText.Add(newText)
        ElseIf TypeOf pEntity Is MxDrawMText Then
            Dim pText As MxDrawMText = DirectCast(pEntity, MxDrawMText)
            Dim newText As MxDrawText = New MxDrawText()
            ' Multiline text is flattened into one MxDrawText placed at its location, with the
            ' whole contents as its string.
            newText.Position = pText.Location
            newText.TextString = pText.Contents
            newText.Rotation = pText.Rotation
            listText.Add(newText)
        ElseIf TypeOf pEntity Is MxDrawBlockReference Then
            Dim pre As MxDrawResbuf
            pre = DirectCast(pEntity, MxDrawBlockReference).Explode()
            For i As Integer = 0 To pre.Count - 1
                Dim en As MxDrawEntity
                en = pre.AtObject(i)
                GetTextByEntiy(cadObj, en, listText)
                ' Each exploded piece is erased after it has been searched, so the copies in
                ' listText are the only results that remain.
                en.Erase()
            Next
        ElseIf TypeOf pEntity Is MxDrawDimAligned Then
            '标注
            Dim list As List(Of MxDrawEntity) = MxGraphic.GraphicParameter.ExplodeEntity(cadObj, pEntity, False)
            For i As Integer = 0 To list.Count - 1
                GetTextByEntiy(cadObj, list(i), listText)
                list(i).Erase()
            Next
        ElseIf TypeOf pEntity Is MxDrawDimRotated Then
            '标注
            Dim list As List(Of MxDrawEntity) = MxGraphic.GraphicParameter.ExplodeEntity(cadObj, pEntity, False)
            For i As Integer = 0 To list.Count - 1
                GetTextByEntiy(cadObj, list(i), listText)
                list(i).Erase()
            Next

        End If
    End Sub

    ''' <summary>
    ''' 获取实体的曲线
    ''' </summary>
    ''' <param name="cadObj"></param>
    ''' <param name="selobj"></param>
    ''' <param name="allLine"></param>
    ''' <param name="allArc"></param>
    ''' <param name="allCircle"></param>
    Public Shared Sub GetCxLineAndCxArc(cadObj As AxMxDrawX, selobj As List(Of MxDrawEntity), ByRef allLine As List(Of MxDrawLine), ByRef allArc As List(Of MxDrawArc), ByRef allCircle As List(Of MxDrawCircle))
        ' Works in two passes: the first sorts the selection, holding curves back and exploding
        ' block references and aligned or rotated dimensions straight into lines; the second
        ' converts the held curves, breaking polylines into lines and arcs. Every result is a new
        ' object appended to the caller's lists, and temporary lines from explosions are erased
        ' once copied. Arcs and circles inside blocks or dimensions are not returned, since
        ' GetExplodeObj1 keeps only lines.
        Dim pCurvelist As New List(Of MxDrawCurve)
        For i As Integer = 0 To selobj.Count - 1
            If TypeOf selobj(i) Is MxDrawCurve Then
                pCurvelist.Add(TryCast(selobj(i), MxDrawCurve))
            ElseIf TypeOf selobj(i) Is MxDrawBlockReference Then
                Dim linelist As List(Of MxDrawLine)
                linelist = GetExplodeObj1(cadObj, selobj(i))
                ' GetExplodeObj1 returns Nothing when the explosion produced no line, hence the
                ' Nothing test before the loop.
                If linelist IsNot Nothing AndAlso linelist.Count > 0 Then
                    For Each p As MxDrawLine In linelist
                        allLine.Add(MxGraphic.GraphicConstruct.ConstructLine(p.StartPoint, p.EndPoint))
                        p.Erase()
                    Next
                End If
            ElseIf TypeOf selobj(i) Is MxDrawDimAligned Then
                Dim linelist As List(Of MxDrawLine)
                linelist = GetExplodeObj1(cadObj, selobj(i))
                If linelist IsNot Nothing AndAlso linelist.Count > 0 Then
                    For Each p As MxDrawLine In linelist
                        allLine.Add(MxGraphic.GraphicConstruct.ConstructLine(p.StartPoint, p.EndPoint))
                        p.Erase()
                    Next
                End If
            ElseIf TypeOf selobj(i) Is MxDrawDimRotated Then
                Dim linelist As List(Of MxDrawLine)
                linelist = GetExplodeObj1(cadObj, selobj(i))
                If linelist IsNot Nothing AndAlso linelist.Count > 0 Then
                    For Each p As MxDrawLine In linelist
                        allLine.Add(MxGraphic.GraphicConstruct.ConstructLine(p.StartPoint, p.EndPoint))
                        p.Erase()
                    Next
                End If
            End If
        Next

        For Each pCurve As MxDrawCurve In pCurvelist
            If TypeOf pCurve Is MxDrawPolyline Then
                Dim listArc As List(Of MxDrawArc) = New List(Of MxDrawArc)()
                Dim listLine As List(Of MxDrawLine) = New List(Of MxDrawLine)()
                ' A one-element list of MxDrawCurve selects the curve overload of GetBaseData,
                ' which fills fresh lists that are then merged into the caller's.
                GetBaseData(New List(Of MxDrawCurve) From {pCurve}, listLine, listArc, Nothing, Nothing)
                For Each lineT As MxDrawLine In listLine
                    allLine.Add(lineT)
                Next
                For Each arc As MxDrawArc In listArc
                    allArc.Add(arc)
                Next
            ElseIf TypeOf pCurve Is MxDrawLine Then
                Dim pLine As MxDrawLine = TryCast(pCurve, MxDrawLine)
                allLine.Add(MxGraphic.GraphicConstruct.ConstructLine(pLine.StartPoint, pLine.EndPoint))
            ElseIf TypeOf pCurve Is MxDrawArc Then
                Dim pArc As MxDrawArc = TryCast(pCurve, MxDrawArc)
                allArc.Add(MxGraphic.GraphicConstruct.ConstructArc(pArc.StartAngle, pArc.EndAngle, pArc.Center, pArc.Radius))
            ElseIf TypeOf pCurve Is MxDrawCircle Then
                Dim pCircle As MxDrawCircle = TryCast(pCurve, MxDrawCircle)
                allCircle.Add(MxGraphic.GraphicConstruct.ConstructCircle(pCircle.Center, pCircle.Radius))
            End If
        Next

    End Sub

    Public Shared Function GetExplodeObj1(cadObj As AxMxDrawX, entityObj As MxDrawEntity) As List(Of MxDrawLine)
        ' Explodes one entity through the control and keeps only straight segments: polylines are
        ' converted by PolylineUtil.ToLines and then erased, plain lines are kept as they are, and
        ' every other piece is erased at once. Kept lines are the exploded pieces themselves, so
        ' callers copy them and erase them afterwards. An empty result comes back as Nothing
        ' rather than an empty list.
        Dim selList As List(Of MxDrawEntity) = MxGraphic.GraphicParameter.ExplodeEntity(cadObj, entityObj, False)
        Dim turnList As New List(Of MxDrawLine)

        For Each p As MxDrawEntity In selList
            If TypeOf p Is MxDrawPolyline Then
                Dim pPolyline As MxDrawPolyline = TryCast(p, MxDrawPolyline)

                Dim linelist As List(Of MxDrawLine) = MxMath.PolylineUtil.ToLines(CType(p, MxDrawPolyline))
                For Each line As MxDrawLine In linelist
                    turnList.Add(line)
                Next
                pPolyline.Erase()
            ElseIf TypeOf p Is MxDrawLine Then
                Dim pline As MxDrawLine = TryCast(p, MxDrawLine)
                turnList.Add(pline)
            Else
                p.Erase()
            End If
        Next

        If turnList.Count > 0 Then
            Return turnList
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' 把dwg文件导入到图纸上替换图层
    ''' </summary>
    ''' <param name="targetCadObj">目标图纸对象</param>
    ''' <param name="dwgPath">被导入的dwg文件路径</param>
    ''' <param name="prefixName">图层加前缀</param>
    Public Shared Sub ImportDwgToMxCadObj(targetCadObj As AxMxDrawX, dwgPath As String, prefixName As String)

        ' Renames layers and blocks in a private database before inserting it into the target:
        ' every layer and every named block gets the prefix and a "#", block references in current
        ' space have their layer-0 content moved onto their own layer, and the database is handed
        ' to the control's MxDrawInsertDwg command. If the file cannot be read the target is left
        ' unchanged.
        Dim database As MxDrawDatabase = New MxDrawDatabase
        '加载模型文件
        If Not database.ReadDwgFile(dwgPath, "") Then
            Return
        End If

        '图层加前缀
        Dim layerIter As MxDrawLayerTableIterator = database.GetLayerTable.newIterator()
        While Not layerIter.Done()
            Dim record As MxDrawLayerTableRecord = layerIter.GetRecord()

            ' With prefix "A", layer "Wall" becomes "A#Wall" and layer "0" becomes "A#0", the name
            ' SetBlockLayer looks for later.
            record.Name = prefixName & "#" & record.Name
            record.IsLocked = False
            ' A layer that was off is turned on but frozen, so its content stays hidden through
            ' the frozen flag instead of the off flag.
            If (record.IsOff) Then

                record.IsOff = False
                record.IsFrozen = True
            End If

            layerIter.Step(True, True)
        End While

        Dim BlockIterator As MxDrawBlockTableIterator = database.GetBlockTable.NewIterator()
        While Not BlockIterator.Done()
            Dim BlockRecord As MxDrawBlockTableRecord = BlockIterator.GetRecord()
            ' Names containing "*" are left alone; in DWG these are reserved names such as the
            ' model and paper space blocks and anonymous blocks.
            If Not BlockRecord.Name.Contains("*") Then
                BlockRecord.Name = prefixName & "#" & BlockRecord.Name
            End If
            BlockIterator.Step(True, True)
        End While

        ' Only block references lying directly in current space are visited here; SetBlockLayer
        ' descends into nested references itself.
        Dim iter As MxDrawBlockTableRecordIterator = database.CurrentSpace.NewIterator()
        While Not iter.Done()
            Dim en As MxDrawEntity = iter.GetEntity()
            If TypeOf en Is MxDrawBlockReference Then
                SetBlockLayer(targetCadObj, en, prefixName)
            End If
            iter.Step(True, True)
        End While

        Dim ress As MxDrawResbuf = New MxDrawResbuf
        ' The prepared database reaches the MxDrawInsertDwg command through its InteriorPoint
        ' value placed in the argument buffer.
        ress.AddObjectId(database.InteriorPoint)
        ress.AddObjectId(132440)
        targetCadObj.CallEx("MxDrawInsertDwg", ress)
        targetCadObj.UpdateDisplay()

    End Sub


    ''' <summary>
    ''' 把dwg文件导入到图纸上
    ''' </summary>
    ''' <param name="targetCadObj">目标图纸对象</param>
    ''' <param name="dwgPath">被导入的dwg文件路径</param>
    Public Shared Sub ImportRecoverDwgToMxCadObj(targetCadObj As AxMxDrawX, dwgPath As String)

        ' Same insertion as ImportDwgToMxCadObj but with no renaming, so the file's layer and
        ' block names enter the target drawing unchanged.
        Dim database As MxDrawDatabase = New MxDrawDatabase
        '加载模型文件
        If Not database.ReadDwgFile(dwgPath, "") Then
            Return
        End If

        Dim ress As MxDrawResbuf = New MxDrawResbuf
        ress.AddObjectId(database.InteriorPoint)
        ress.AddObjectId(132440)
        targetCadObj.CallEx("MxDrawInsertDwg", ress)
        targetCadObj.UpdateDisplay()

    End Sub


    Private Shared Sub SetBlockLayer(targetCadObj As AxMxDrawX, blo As MxDrawBlockReference, prefixName As String)
        ' Walks the definition behind the reference, moving entities from the renamed layer
        ' "<prefix>#0" onto the reference's layer and recursing into nested references, then puts
        ' the reference's attributes on layer "0". The definition is shared by every reference to
        ' it, so the first reference visited decides the layer: afterwards its entities are no
        ' longer on "<prefix>#0" and later references change nothing.
        Dim iter As MxDrawBlockTableRecordIterator = blo.BlockTableRecord.NewIterator()
        iter.Start(True, True)
        While Not iter.Done()
            Dim en As MxDrawEntity = iter.GetEntity()

            If (en.Layer = prefixName & "#0") Then
                en.Layer = blo.Layer
            End If

            If TypeOf en Is MxDrawBlockReference Then
                ' A nested reference is followed with the same prefix; its layer-0 content takes
                ' the nested reference's layer, which may itself have just been changed above.
                SetBlockLayer(targetCadObj, en, prefixName)
            End If
            iter.Step(True, True)
        End While

        For i As Integer = 0 To blo.AttributeCount - 1

            Dim att As MxDrawAttribute = blo.AttributeItem(i)
            If att Is Nothing Then
                Continue For
            End If
            ' Attributes belong to the reference rather than the definition, so each is set here;
            ' items returned as Nothing are skipped.
            att.Layer = "0"
        Next


    End Sub

    ''' <summary>
    ''' 把dwg文件导入到图纸上替换图层
    ''' </summary>
    ''' <param name="targetCadObj">目标图纸对象</param>
    ''' <param name="soreStream">被导入的dwg文件数据流</param>
    ''' <param name="prefixName">图层加前缀</param>
    Public Shared Function ImportDwgToMxCadObj(targetCadObj As MxDrawDatabase, soreStream As Stream, prefixName As String) As MxDrawBlockReference

        ' Writes the stream to temp.dwg in the application folder, reads it into a private
        ' database and deletes the file, prefixes every layer, inserts the database into
        ' targetCadObj as a block, places one reference of it, explodes that reference and erases
        ' it. The reference returned to the caller has already been erased.
        Dim tempName As String = Application.StartupPath + "\temp.dwg"

        Using fileStream As New FileStream(tempName, FileMode.Create)
            ' Rewinding first copies the whole stream even if it was read before; setting Position
            ' requires a seekable stream.
            soreStream.Position = 0
            soreStream.CopyTo(fileStream)
        End Using

        Dim database As MxDrawDatabase = New MxDrawDatabase
        '加载模型文件

        database.ReadDwgFile(tempName, "")

        ' The file is needed only while ReadDwgFile runs and is removed right after.
        File.Delete(tempName)

        Dim layerIter As MxDrawLayerTableIterator = database.GetLayerTable.newIterator()
        While Not layerIter.Done()
            Dim record As MxDrawLayerTableRecord = layerIter.GetRecord()
            ' Layer "0" is renamed exactly like every other layer, so no layer of the source keeps
            ' its original name.
            If (record.Name = "0") Then
                record.Name = prefixName + "#" + record.Name
            Else
                record.Name = prefixName + "#" + record.Name
            End If

            ' Every layer is switched on; unlike the path overload, none are frozen or unlocked
            ' here.
            record.IsOff = False
            layerIter.Step(True, True)
        End While

        Dim blockname As String = "vvvvvvvvtempIImportName"
        ' A block definition left from an earlier import under this fixed name is erased first, so
        ' Insert can create it again.
        Dim bre As MxDrawBlockTableRecord = targetCadObj.GetBlockTable().GetAt(blockname, False)
        If (bre IsNot Nothing) Then

            bre.Erase()

        End If

        Dim pt As New MxDrawPoint()

        ' Insert returns the id of the block record built from the source database; it is turned
        ' into an object so its name can be passed to InsertBlock.
        Dim id As Long = targetCadObj.Insert(database, blockname)

        Dim brs As MxDrawBlockTableRecord = targetCadObj.ObjectIdToObject(id)

        ' The reference is placed at the coordinates of a new MxDrawPoint with scale 1 and
        ' rotation 0, in the current space of the database that owns the block record.
        Dim insertBlock As MxDrawBlockReference = brs.Database.CurrentSpace().InsertBlock(pt.x, pt.y, brs.Name, 1, 0)

        insertBlock.Layer = "0"

        ' Explode is called while the reference still exists; afterwards the reference is erased,
        ' and that erased object is what the caller receives.
        insertBlock.Explode()
        insertBlock.Erase()

        ' Only the temporary source database is released here; the returned reference belongs to
        ' targetCadObj.
        Marshal.ReleaseComObject(database)
        Return insertBlock
    End Function

    Public Shared Function JudgePtOrientation(linePt0 As MxDrawPoint, linePt1 As MxDrawPoint, pt As MxDrawPoint) As String
        Dim res As Double
        ' res is the cross product of the line direction with the vector from linePt0 to pt:
        ' positive maps to COMMON_POINT_RIGHT, negative to COMMON_POINT_LEFT, and within 0.0001 of
        ' zero to COMMON_POINT_IN_LINE. Example: line (0,0) to (1,0) and point (0,1) give 0*0 +
        ' 1*1 + 0*1 - 1*0 = 1, so COMMON_POINT_RIGHT. res equals line length times the point's
        ' distance, so a point counts as on the line only when its distance is below 0.0001
        ' divided by that length.
        res = (linePt0.y - linePt1.y) * pt.x + (linePt1.x - linePt0.x) * pt.y + linePt0.x * linePt1.y - linePt1.x * linePt0.y
        Dim str As String = String.Empty
        If (System.Math.Abs(res) < 0.0001) Then
            str = COMMON_POINT_IN_LINE
        ElseIf (res < 0) Then
            str = COMMON_POINT_LEFT
        ElseIf (res > 0) Then
            str = COMMON_POINT_RIGHT
        End If
        Return str
    End Function

    Public Shared Function JudgePtOrientation(pt As MxDrawPoint, pArc As MxDrawArc) As String

        ' The arc's angles are ignored: the full circle from its centre and radius is turned into
        ' a polyline, a point inside it is reported as COMMON_POINT_RIGHT and any other as
        ' COMMON_POINT_LEFT. A Nothing arc gives COMMON_POINT_IN_LINE, the only way that value is
        ' returned here.
        If pArc Is Nothing Then
            Return COMMON_POINT_IN_LINE
        End If
        Dim orientation As String = ""
        Dim cir As MxDrawCircle = MxGraphic.GraphicConstruct.ConstructCircle(pArc.Center, pArc.Radius)
        Dim poly As MxDrawPolyline = MxMath.PolylineUtil.NewPolyline(cir)
        If MxMath.PolylineUtil.IsPointInPolygon2(pt, poly, 1) Then
            orientation = COMMON_POINT_RIGHT
        Else
            orientation = COMMON_POINT_LEFT
        End If
        Return orientation

    End Function

    ''' <summary>
    ''' 判断id是否是这个被选中的实体
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns></returns>
    Public Shared Function IsSelectEntity(id As Long) As Boolean
        ' Checks the current selection set for an entity with this id; ids below 1 are rejected
        ' before the selection is read, and an empty selection gives False.
        If id < 1 Then
            Return False
        End If
        Dim mxdrawSel As MxDrawSelectionSet = New MxDrawSelectionSet
        mxdrawSel.CurrentSelect(Nothing)
        If mxdrawSel.Count = 0 Then
            Return False
        End If

        For i As Integer = 0 To mxdrawSel.Count - 1
            If mxdrawSel.Item(i).ObjectID = id Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' 获取延长到最近处的点集
    ''' </summary>
    ''' <param name="pCadObj">图纸</param>
    ''' <param name="polyline1">多段线</param>
    ''' <param name="polyline2">多段线</param>
    ''' <param name="extendObj">延长对象 0不延长，1延长第一个，2都延长</param>
    Public Shared Function GetPolylineIntersectWithPolyline(pCadObj As AxMxDrawX, polyline1 As MxDrawPolyline, polyline2 As MxDrawPolyline, extendObj As Integer) As MxDrawPoints

        ' extendObj picks the mode: 0 intersects the polylines as drawn, 1 extends polyline1 past
        ' both ends, 2 extends both. A polyline of more than two vertices is extended by treating
        ' only its first and last segments as rays, each probed by IntersectWithPts, so in those
        ' cases its middle segments are not intersected; a two-vertex polyline is left to the
        ' library's extend option. Any other extendObj value returns an empty collection.
        Dim intersectPoints As MxDrawPoints = New MxDrawPoints()

        If extendObj = 0 Then

            intersectPoints = polyline1.IntersectWith(polyline2, MxDrawXLib.MCAD_McExtendOption.Acad_NotExtend)

        ElseIf extendObj = 1 Then

            If polyline1.NumVerts > 2 Then

                Dim aBulge As Double = polyline1.GetBulgeAt(0)
                ' For the start, the first segment is passed reversed (vertex 1, then vertex 0)
                ' with isForward True, so the ray runs from vertex 1 back through vertex 0 and
                ' beyond the polyline's start.
                Dim aPt1 As MxDrawPoint = polyline1.GetPointAt(0)
                Dim aPt2 As MxDrawPoint = polyline1.GetPointAt(1)

                Dim intersectPts As MxDrawPoints = IntersectWithPts(pCadObj, aBulge, aPt2, aPt1, polyline2, True)

                If intersectPts IsNot Nothing Then
                    For k As Integer = 0 To intersectPts.Count - 1

                        intersectPoints.Add2(intersectPts.Item(k))
                    Next
                End If

                ' For the end, the last segment runs from vertex NumVerts-2 to NumVerts-1; with 5
                ' vertices that is vertices 3 and 4 and the bulge stored at vertex 3.
                Dim eBulge As Double = polyline1.GetBulgeAt(polyline1.NumVerts - 2)
                Dim ePt1 As MxDrawPoint = polyline1.GetPointAt(polyline1.NumVerts - 2)
                Dim ePt2 As MxDrawPoint = polyline1.GetPointAt(polyline1.NumVerts - 1)

                intersectPts = IntersectWithPts(pCadObj, eBulge, ePt1, ePt2, polyline2, False)
                If intersectPts IsNot Nothing Then
                    For k As Integer = 0 To intersectPts.Count - 1

                        intersectPoints.Add2(intersectPts.Item(k))
                    Next
                End If
            Else
                ' A two-vertex polyline is a single segment, so the library's extension of the
                ' first argument serves instead of the ray probes.
                intersectPoints = polyline1.IntersectWith(polyline2, MxDrawXLib.MCAD_McExtendOption.Acad_ExtendArg1Boundary)
            End If
        ElseIf extendObj = 2 Then

            If polyline1.NumVerts > 2 Then
                If polyline2.NumVerts > 2 Then
                    Dim aBulge As Double = polyline1.GetBulgeAt(0)
                    Dim aPt1 As MxDrawPoint = polyline1.GetPointAt(0)
                    Dim aPt2 As MxDrawPoint = polyline1.GetPointAt(1)

                    Dim EBulge As Double = polyline1.GetBulgeAt(polyline1.NumVerts - 2)
                    Dim EPt1 As MxDrawPoint = polyline1.GetPointAt(polyline1.NumVerts - 2)
                    Dim EPt2 As MxDrawPoint = polyline1.GetPointAt(polyline1.NumVerts - 1)

                    Dim aBulge1 As Double = polyline2.GetBulgeAt(0)
                    Dim aPt11 As MxDrawPoint = polyline2.GetPointAt(0)
                    Dim aPt21 As MxDrawPoint = polyline2.GetPointAt(1)

                    Dim EBulge1 As Double = polyline2.GetBulgeAt(polyline2.NumVerts - 2)
                    Dim EPt11 As MxDrawPoint = polyline2.GetPointAt(polyline2.NumVerts - 2)
                    Dim EPt21 As MxDrawPoint = polyline2.GetPointAt(polyline2.NumVerts - 1)

                    Dim intersectPts As MxDrawPoints
                    ' The four calls pair each extended end of polyline1 with each extended end of
                    ' polyline2: start with start, end with start, start with end and end with
                    ' end.
                    intersectPts = IntersectWithPts(pCadObj, aBulge, aPt2, aPt1, True, aBulge1, aPt21, aPt11, True)

                    If intersectPts IsNot Nothing Then
                        For k As Integer = 0 To intersectPts.Count - 1

                            intersectPoints.Add2(intersectPts.Item(k))
                        Next
                    End If


                    intersectPts = IntersectWithPts(pCadObj, EBulge, EPt1, EPt2, False, aBulge1, aPt21, aPt11, True)
                    If intersectPts IsNot Nothing Then
                        For k As Integer = 0 To intersectPts.Count - 1

                            intersectPoints.Add2(intersectPts.Item(k))
                        Next
                    End If


                    intersectPts = IntersectWithPts(pCadObj, aBulge, aPt2, aPt1, True, EBulge1, EPt11, EPt21, False)
                    If intersectPts IsNot Nothing Then
                        For k As Integer = 0 To intersectPts.Count - 1

                            intersectPoints.Add2(intersectPts.Item(k))
                        Next
                    End If

                    intersectPts = IntersectWithPts(pCadObj, EBulge, EPt1, EPt2, False, EBulge1, EPt11, EPt21, False)
                    If intersectPts IsNot Nothing Then
                        For k As Integer = 0 To intersectPts.Count - 1

                            intersectPoints.Add2(intersectPts.Item(k))
                        Next
                    End If
                Else
                    ' Only polyline1 has more than two vertices here, so its two end rays are
                    ' tested against polyline2 as drawn.
                    Dim aBulge As Double = polyline1.GetBulgeAt(0)
                    Dim aPt1 As MxDrawPoint = polyline1.GetPointAt(0)
                    Dim aPt2 As MxDrawPoint = polyline1.GetPointAt(1)

                    Dim intersectPts As MxDrawPoints = IntersectWithPts(pCadObj, aBulge, aPt2, aPt1, polyline2, True)

                    If intersectPts IsNot Nothing Then
                        For k As Integer = 0 To intersectPts.Count - 1

                            intersectPoints.Add2(intersectPts.Item(k))
                        Next
                    End If

                    Dim eBulge As Double = polyline1.GetBulgeAt(polyline1.NumVerts - 2)
                    Dim ePt1 As MxDrawPoint = polyline1.GetPointAt(polyline1.NumVerts - 2)
                    Dim ePt2 As MxDrawPoint = polyline1.GetPointAt(polyline1.NumVerts - 1)

                    intersectPts = IntersectWithPts(pCadObj, eBulge, ePt1, ePt2, polyline2, False)
                    If intersectPts IsNot Nothing Then
                        For k As Integer = 0 To intersectPts.Count - 1

                            intersectPoints.Add2(intersectPts.Item(k))
                        Next
                    End If
                End If
            Else
                If polyline2.NumVerts > 2 Then
                    ' Only polyline2 is long enough for end rays, so the roles are swapped and its
                    ' rays are tested against polyline1 as drawn.
                    Dim aBulge As Double = polyline2.GetBulgeAt(0)
                    Dim aPt1 As MxDrawPoint = polyline2.GetPointAt(0)
                    Dim aPt2 As MxDrawPoint = polyline2.GetPointAt(1)

                    Dim intersectPts As MxDrawPoints = IntersectWithPts(pCadObj, aBulge, aPt2, aPt1, polyline1, True)

                    If intersectPts IsNot Nothing Then
                        For k As Integer = 0 To intersectPts.Count - 1

                            intersectPoints.Add2(intersectPts.Item(k))
                        Next
                    End If

                    Dim eBulge As Double = polyline2.GetBulgeAt(polyline2.NumVerts - 2)
                    Dim ePt1 As MxDrawPoint = polyline2.GetPointAt(polyline2.NumVerts - 2)
                    Dim ePt2 As MxDrawPoint = polyline2.GetPointAt(polyline2.NumVerts - 1)

                    intersectPts = IntersectWithPts(pCadObj, eBulge, ePt1, ePt2, polyline1, False)
                    If intersectPts IsNot Nothing Then
                        For k As Integer = 0 To intersectPts.Count - 1

                            intersectPoints.Add2(intersectPts.Item(k))
                        Next
                    End If
                Else
                    ' With both polylines single segments, the library extends both of them.
                    intersectPoints = polyline1.IntersectWith(polyline2, MxDrawXLib.MCAD_McExtendOption.Acad_ExtendBothBoundary)
                End If
            End If
        End If


        Return intersectPoints
    End Function

    Public Shared Sub Regon(pCadObj As AxMxDrawX)

        pCadObj.MakeCurrentOcx()
        pCadObj.Regen()

    End Sub

    ''' <summary>
    ''' 实体向点处延长与多段线的交点
    ''' </summary>
    ''' <param name="pCadObj"></param>
    ''' <param name="bulge"></param>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    ''' <param name="polyline2"></param>
    ''' <param name="isForward"></param>
    ''' <returns></returns>
    Public Shared Function IntersectWithPts(pCadObj As AxMxDrawX, bulge As Double, pt1 As MxDrawPoint, pt2 As MxDrawPoint, polyline2 As MxDrawPolyline, isForward As Boolean) As MxDrawPoints

        Dim intersectPts As New MxDrawPoints()
        ' A zero bulge means a straight segment: it is replaced by a line from pt1 to the point
        ' GetExtendPoint gives for pt1, pt2 and 10000, and intersected with polyline2 as drawn. A
        ' non-zero bulge means an arc segment, rebuilt from its two points and bulge and extended
        ' by the library along its circle.
        If bulge = 0 Then

            Dim extendPt As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(pt1, pt2, 10000)
            Dim pline As MxDrawLine = MxGraphic.GraphicConstruct.ConstructLine(pt1, extendPt)

            intersectPts = pline.IntersectWith(polyline2, MxDrawXLib.MCAD_McExtendOption.Acad_NotExtend)

        Else

            ' Callers pass a start segment reversed; isForward swaps the points back so the arc is
            ' built in the polyline's own vertex order, which the sign of the bulge refers to.
            If isForward Then
                Dim arc As MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(pCadObj, pt2, pt1, bulge)
                intersectPts = arc.IntersectWith(polyline2, MxDrawXLib.MCAD_McExtendOption.Acad_ExtendArg1Boundary)

            Else
                Dim arc As MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(pCadObj, pt1, pt2, bulge)
                intersectPts = arc.IntersectWith(polyline2, MxDrawXLib.MCAD_McExtendOption.Acad_ExtendArg1Boundary)
            End If

        End If

        Return intersectPts
    End Function

    Public Shared Function IntersectWithPts(pCadObj As AxMxDrawX, bulge As Double, pt1 As MxDrawPoint, pt2 As MxDrawPoint, isForward As Boolean,
                                            bulge1 As Double, pt3 As MxDrawPoint, pt4 As MxDrawPoint, isForward1 As Boolean) As MxDrawPoints

        ' Same segment rules as the overload above, applied to two segments: each is either a line
        ' lengthened through GetExtendPoint or an arc rebuilt from its bulge, and the extend
        ' option only grows arcs because the lines are already long. Line with line uses no
        ' extension, line with arc extends the second argument, arc with line the first, and arc
        ' with arc both.
        Dim intersectPts As New MxDrawPoints()


        If bulge = 0 Then
            Dim extendPt As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(pt1, pt2, 10000)
            Dim pline As MxDrawLine = MxGraphic.GraphicConstruct.ConstructLine(pt1, extendPt)
            If bulge1 = 0 Then
                Dim extendPt1 As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(pt3, pt4, 10000)
                Dim pline1 As MxDrawLine = MxGraphic.GraphicConstruct.ConstructLine(pt3, extendPt1)

                intersectPts = pline.IntersectWith(pline1, MxDrawXLib.MCAD_McExtendOption.Acad_NotExtend)
            Else
                If isForward1 Then
                    Dim arc As MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(pCadObj, pt4, pt3, bulge1)
                    intersectPts = pline.IntersectWith(arc, MxDrawXLib.MCAD_McExtendOption.Acad_ExtendArg2Boundary)
                Else
                    Dim arc As MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(pCadObj, pt3, pt4, bulge1)
                    intersectPts = pline.IntersectWith(arc, MxDrawXLib.MCAD_McExtendOption.Acad_ExtendArg2Boundary)
                End If

            End If
        Else
            Dim a1 As New MxDrawArc
            If isForward Then
                a1 = MxGraphic.GraphicConstruct.ConstructArc(pCadObj, pt2, pt1, bulge)

            Else

                a1 = MxGraphic.GraphicConstruct.ConstructArc(pCadObj, pt1, pt2, bulge)
            End If
            If bulge1 = 0 Then
                Dim extendPt1 As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(pt3, pt4, 10000)
                Dim pline1 As MxDrawLine = MxGraphic.GraphicConstruct.ConstructLine(pt3, extendPt1)

                intersectPts = a1.IntersectWith(pline1, MxDrawXLib.MCAD_McExtendOption.Acad_ExtendArg1Boundary)
            Else
                If isForward1 Then
                    Dim a2 As MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(pCadObj, pt4, pt3, bulge1)
                    intersectPts = a1.IntersectWith(a2, MxDrawXLib.MCAD_McExtendOption.Acad_ExtendBothBoundary)
                Else

                    Dim a2 As MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(pCadObj, pt3, pt4, bulge1)
                    intersectPts = a1.IntersectWith(a2, MxDrawXLib.MCAD_McExtendOption.Acad_ExtendBothBoundary)
                End If

            End If
        End If
        Return intersectPts
    End Function

    ''' <summary>
    ''' 获取实体的左下角和右上角
    ''' </summary>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    ''' <param name="minPt"></param>
    ''' <param name="maxPt"></param>
    Public Shared Sub GetCoorPt(pt1 As MxDrawPoint, pt2 As MxDrawPoint, ByRef minPt As MxDrawPoint, ByRef maxPt As MxDrawPoint)
        ' Sorts the coordinates of two corner points into the smallest and largest x and y,
        ' writing into the existing minPt and maxPt objects, which must not be Nothing. Example:
        ' (5,1) and (2,4) give minPt (2,1) and maxPt (5,4).
        If pt1.x < pt2.x Then
            minPt.x = pt1.x
            maxPt.x = pt2.x
        Else
            minPt.x = pt2.x
            maxPt.x = pt1.x
        End If
        If pt1.y < pt2.y Then
            minPt.y = pt1.y
            maxPt.y = pt2.y
        Else
            minPt.y = pt2.y
            maxPt.y = pt1.y
        End If
    End Sub
    ' /// <summary>
    ' /// 过滤字符串中的汉字（必需是汉字部分）
    ' /// </summary>
    ' /// <param name="pStr"></param>
    ' /// <param name="pC"></param>
    ' /// <returns></returns>
    Public Shared Function FiltTextAboutChinese(pStr As String, pC As Integer) As Boolean
        ' The pattern accepts a string made only of characters from U+4E00 to U+9FA5, or an empty
        ' one, so any other character makes the result False. Once the whole string matched, every
        ' character matches too, so the count equals the length and the result is True when the
        ' length exceeds pC; three such characters give True with pC 2 and False with pC 3.
        Dim reg As String = "^[\u4e00-\u9fa5]{0,}$"
        If Regex.IsMatch(pStr, reg) Then
            Dim strList As List(Of Char) = CType(pStr.ToArray(), Char()).ToList()
            Dim tempC As Integer = 0
            For Each o As Object In strList
                If Regex.IsMatch(o.ToString(), reg) Then
                    tempC += 1
                End If
            Next
            If tempC > pC Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' 根据选择的l范围线获取到图的比例 1:m
    ''' </summary>
    ''' <param name="cadObj"></param>
    ''' <param name="pPolyline"></param>
    ''' <param name="ExitLayer">带清除的图层</param>
    ''' <returns></returns>
    Public Shared Function GetZoomRatio(cadObj As AxMxDrawX, pPolyline As MxDrawPolyline, ExitLayer As String) As Double
        ' Estimates the scale from a closed boundary polyline: for each edge it looks for a group
        ' of lines perpendicular to the edge whose feet span the whole edge, sums the numbers in
        ' texts parallel to the edge and returns that sum divided by the edge length. The first
        ' edge that yields a value ends the search.
        Dim lineList = New List(Of MxDrawLine)
        ' The turn of the first three vertices decides edge direction: for COMMON_POINT_LEFT each
        ' edge runs from vertex i+1 back to i, for COMMON_POINT_RIGHT from i to i+1, and the last
        ' edge closes the loop through vertex 0. If the three points are collinear neither branch
        ' runs, lineList stays empty and 0 is returned.
        Dim orientation = JudgePtOrientation(pPolyline.GetPointAt(0), pPolyline.GetPointAt(1), pPolyline.GetPointAt(2))
        If orientation = COMMON_POINT_LEFT Then
            For i = 0 To pPolyline.NumVerts - 1
                Dim pt2 As MxDrawPoint = New MxDrawPoint()
                Dim pt3 As MxDrawPoint = New MxDrawPoint()
                If i = pPolyline.NumVerts - 1 Then
                    pt2 = pPolyline.GetPointAt(0)
                    pt3 = pPolyline.GetPointAt(i)
                Else
                    pt2 = pPolyline.GetPointAt(i + 1)
                    pt3 = pPolyline.GetPointAt(i)
                End If
                Dim line = MxGraphic.GraphicConstruct.ConstructLine(pt2, pt3)
                lineList.Add(line)
            Next
        ElseIf orientation = COMMON_POINT_RIGHT Then
            For i = 0 To pPolyline.NumVerts - 1
                Dim pt2 As MxDrawPoint = New MxDrawPoint()
                Dim pt3 As MxDrawPoint = New MxDrawPoint()
                If i = pPolyline.NumVerts - 1 Then
                    pt2 = pPolyline.GetPointAt(i)
                    pt3 = pPolyline.GetPointAt(0)
                Else
                    pt2 = pPolyline.GetPointAt(i)
                    pt3 = pPolyline.GetPointAt(i + 1)
                End If
                Dim line = MxGraphic.GraphicConstruct.ConstructLine(pt2, pt3)
                lineList.Add(line)
            Next
        End If
        Dim relPercent As Double = 0
        For j = 0 To lineList.Count - 1
            '求出这个线的角度
            Dim angle1 = MxMath.GeometryMath.GetLineAngle(lineList(j).StartPoint, lineList(j).EndPoint)
            ' angle1 and distance1 describe the edge; the search area pts around it comes from
            ' GetLineBoundPoints, and entities in it are fetched with the AcDbLine filter.
            Dim distance1 = MxMath.GeometryMath.CalcDistance(lineList(j).StartPoint, lineList(j).EndPoint, False)
            Dim pts = MxMath.GeometryMath.GetLineBoundPoints(lineList(j).StartPoint, lineList(j).EndPoint, 0, 1, 1000, 1)
            cadObj.MakeCurrentOcx()
            Dim listText1 As List(Of MxDrawPoint) = New List(Of MxDrawPoint)()
            Dim listText As List(Of String) = New List(Of String)()
            Dim entitys = MxGraphic.GraphicFilter.GetEntityOfPs(pts, "", "AcDbLine", True, False)
            If entitys IsNot Nothing AndAlso entitys.Count > 0 Then
                Dim i = 0
                While True
                    If i > entitys.Count - 1 Then Exit While
                    Dim curve = entitys(i)
                    ' Entities on ExitLayer are removed in place; the index advances only when
                    ' nothing was removed, so no entity is skipped.
                    If curve.Layer = ExitLayer Then
                        entitys.RemoveAt(i)
                    Else
                        i = i + 1
                    End If
                End While
                For k = 0 To entitys.Count - 1
                    Dim tempEntity = New List(Of MxDrawEntity)()
                    tempEntity.Add(entitys(k))
                    Dim xLines = New List(Of MxDrawLine)()
                    Dim xArcs = New List(Of MxDrawArc)()
                    Dim xCircles = New List(Of MxDrawCircle)()
                    ' Each candidate is reduced to its own lines, so a block or dimension
                    ' contributes the lines it contains.
                    GetCxLineAndCxArc(cadObj, tempEntity, xLines, xArcs, xCircles)

                    Dim pedalPoints As List(Of MxDrawPoint) = New List(Of MxDrawPoint)()
                    Dim pointCount As Integer = 0
                    For Each item In xLines

                        Dim angle2 = MxMath.GeometryMath.GetLineAngle(item.StartPoint, item.EndPoint)
                        '角度小于一定的范围
                        If MxMath.GeometryMath.IsTwoAngleVerticle(angle1, angle2, 0.5) Then
                            Dim pt = MxMath.GeometryMath.GetPedalPoint(item.StartPoint, lineList(j).StartPoint, lineList(j).EndPoint)
                            '的垂足是否在线上
                            If MxMath.GeometryMath.IsPointOnLine(pt, lineList(j).StartPoint, lineList(j).EndPoint, False, 3) Then
                                pointCount += 1
                                pedalPoints.Add(pt)
                            End If
                        End If
                    Next
                    ' At least two ticks are needed before the candidate's feet and parallel texts
                    ' are kept; a text counts as parallel when its rotation differs from the edge
                    ' angle by less than 3 degrees or by nearly 180, so labels read either way
                    ' along the edge.
                    If pointCount >= 2 Then
                        listText1.AddRange(pedalPoints)
                        Dim xTexts = New List(Of MxDrawText)()
                        GetTextData(cadObj, tempEntity, xTexts)
                        '可能有多个文字
                        For Each pText In xTexts

                            Dim angle2 = MxMath.GeometryMath.RadianToAngle(pText.Rotation)
                            Dim n1 = Math.Abs(angle2 - angle1)
                            If Math.Abs(n1 - 0) < 3 OrElse Math.Abs(n1 - 180) < 3 Then
                                '该文字可能是我们需要的比例文字
                                listText.Add(pText.TextString)
                            End If
                        Next
                    End If
                Next
                Dim isFind = False
                If listText1.Count >= 2 Then

                    Dim points = listText1.ToArray()
                    '两点间只有最大的那个
                    Dim ptOuts = MxMath.GeometryMath.GetMaxLenTwoPoint(points)
                    Dim len1 = MxMath.GeometryMath.CalcDistance(ptOuts.Item(0), ptOuts.Item(1), False)
                    If distance1 > len1 - 3 AndAlso distance1 < len1 + 3 Then
                        isFind = True
                        '是范围线
                    End If
                End If
                If isFind Then
                    If listText.Count > 0 Then
                        Dim count3 = 0

                        For Each str1 As String In listText
                            ' Each label is split on ";" and every numeric part no larger than the
                            ' edge length is rounded by CInt and added. Example: an edge of length
                            ' 1000 with the label "400;600" gives 1000 / 1000 = 1. Larger parts
                            ' are skipped, so "2000;3000" on that edge gives 0, which is still
                            ' returned at once.
                            Dim arrStr = str1.Split(";"c)
                            For i = 0 To arrStr.Length - 1
                                If IsNumeric(arrStr(i)) Then
                                    If CDbl(arrStr(i)) > distance1 Then Continue For
                                    count3 += CInt(arrStr(i))
                                End If
                            Next
                        Next
                        relPercent = count3 / distance1
                        Return relPercent
                    End If
                End If
            End If

            ' Second attempt for this edge when the first found nothing: entities selected with
            ' the AcDbPolyline filter are inspected directly as lines, texts and multiline texts,
            ' with the same perpendicular, foot, span and parallel-text tests and no explosion.
            If relPercent = 0 Then

                listText1.Clear()
                listText.Clear()
                entitys = MxGraphic.GraphicFilter.GetEntityOfPs(pts, "", "AcDbPolyline", True, False)
                ' A Nothing result from the filter moves on to the next edge.
                If entitys Is Nothing Then Continue For
                Dim xlines = New List(Of MxDrawLine)()
                Dim xTexts = New List(Of MxDrawText)()
                Dim xMTexts = New List(Of MxDrawMText)()
                For Each en In entitys
                    If en.Layer = ExitLayer Then Continue For
                    If TypeOf en Is MxDrawLine Then
                        xlines.Add(TryCast(en, MxDrawLine))
                    ElseIf TypeOf en Is MxDrawText Then
                        xTexts.Add(TryCast(en, MxDrawText))
                    ElseIf TypeOf en Is MxDrawMText Then
                        xMTexts.Add(TryCast(en, MxDrawMText))
                    End If
                Next
                Dim pedalPointCount = 0
                For Each item In xlines
                    Dim angle2 = MxMath.GeometryMath.GetLineAngle(item.StartPoint, item.EndPoint)
                    If MxMath.GeometryMath.IsTwoAngleVerticle(angle1, angle2, 0.5) Then
                        Dim pt = MxMath.GeometryMath.GetPedalPoint(item.StartPoint, lineList(j).StartPoint, lineList(j).EndPoint)
                        '的垂足是否在线上
                        If MxMath.GeometryMath.IsPointOnLine(pt, lineList(j).StartPoint, lineList(j).EndPoint, False, 3) Then
                            pedalPointCount += 1
                            listText1.Add(pt)
                        End If
                    End If
                Next
                If pedalPointCount >= 2 Then
                    For Each text1 In xTexts
                        Dim angle2 = MxMath.GeometryMath.RadianToAngle(text1.Rotation)
                        Dim n1 = Math.Abs(angle2 - angle1)
                        If Math.Abs(n1 - 0) < 3 OrElse Math.Abs(n1 - 180) < 3 Then
                            '该文字可能是我们需要的比例文字
                            listText.Add(text1.TextString)
                        End If
                    Next
                    ' Multiline texts are accepted in this attempt too, with their full contents
                    ' as the label.
                    For Each text1 In xMTexts
                        Dim angle2 = MxMath.GeometryMath.RadianToAngle(text1.Rotation)
                        Dim n1 = Math.Abs(angle2 - angle1)
                        If Math.Abs(n1 - 0) < 3 OrElse Math.Abs(n1 - 180) < 3 Then
                            '该文字可能是我们需要的比例文字
                            listText.Add(text1.Contents)
                        End If
                    Next
                End If

                Dim isFind = False
                If listText1.Count >= 2 Then
                    Dim points = listText1.ToArray()
                    '两点间只有最大的那个
                    Dim ptOuts = MxMath.GeometryMath.GetMaxLenTwoPoint(points)
                    Dim len1 = MxMath.GeometryMath.CalcDistance(ptOuts.Item(0), ptOuts.Item(1), False)
                    If distance1 > len1 - 3 AndAlso distance1 < len1 + 3 Then
                        isFind = True
                        '是范围线
                    End If
                End If
                If isFind Then
                    If listText.Count > 0 Then
                        Dim count3 = 0
                        ' Summed the same way as in the first attempt, so the ratio means the same
                        ' whichever attempt finds it.
                        For Each str As String In listText
                            Dim arrStr = str.Split(";"c)
                            For i = 0 To arrStr.Length - 1
                                If IsNumeric(arrStr(i)) Then
                                    If CDbl(arrStr(i)) > distance1 Then Continue For
                                    count3 += CInt(arrStr(i))
                                End If
                            Next
                        Next
                        relPercent = count3 / distance1
                        Return relPercent
                    End If
                End If
            End If

        Next
        ' Reached when no edge produced a ratio; 0 tells the caller that no scale was found.
        Return relPercent
    End Function

End Class
